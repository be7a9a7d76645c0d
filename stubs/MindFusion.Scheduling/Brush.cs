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
}
