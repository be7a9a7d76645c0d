// Stand-in for MindFusion's brush (see Contact.cs): the colour a calendar element is filled with.
using System.Drawing;

namespace MindFusion.Drawing
{
    public class Brush
    {
        public Brush(Color color)
        {
            this.Color = color;
        }

        public Color Color { get; private set; }
    }

    /// <summary>Drawing objects kept as text.</summary>
    public static class GraphicObject
    {
        /// <summary>A brush from its text form, "kind:angle;#AARRGGBB;#AARRGGBB;...": it fills with its first colour.</summary>
        public static object Deserialize(string text)
        {
            foreach (string part in text.Split(';'))
                if (part.StartsWith("#") && part.Length == 9)
                    return new Brush(Color.FromArgb(int.Parse(part.Substring(1), System.Globalization.NumberStyles.HexNumber)));
            throw new System.FormatException("No colour in brush text " + text);
        }
    }
}
