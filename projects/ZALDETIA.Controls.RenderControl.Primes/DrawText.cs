using System;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A text placed at (X,Y) with the given height.
    /// </summary>
    [Serializable]
    public class DrawText : ADrawItems
    {
        public float X;
        public float Y;
        public float Height;
        public Color TextColor;
        public string Text;
        public string FontName;
        public float Rotation;
        public int Alignment;

        public DrawText(float X, float Y, float Height, Color TextColor, string Text, string FontName, float Rotation = 0, int Alignment = 0)
        {
            this.X = X;
            this.Y = Y;
            this.Height = Height;
            this.TextColor = TextColor;
            this.Text = Text;
            this.FontName = FontName;
            this.Rotation = Rotation;
            this.Alignment = Alignment;
        }

        public override RectangleF GetThisPrimeBounds()
        {
            return new RectangleF(X, Y, 0, Height);
        }

        // The names the PK libraries use for the text's corner, height, color, text and angle.
        public float X1 { get { return X; } set { X = value; } }
        public float Y1 { get { return Y; } set { Y = value; } }
        public float Size { get { return Height; } set { Height = value; } }
        public Color FontColor { get { return TextColor; } set { TextColor = value; } }
        public string TextToDraw { get { return Text; } set { Text = value; } }
        public float Angle { get { return Rotation; } set { Rotation = value; } }

        /// <summary>True when the text scales with the drawing; true when it turns about its corner.</summary>
        public bool ScaleSize;
        public bool RotateAtCorner = true;

        /// <summary>The rectangle the text covers, each character taken as 0.6 of its height wide.</summary>
        public RectangleF GetThisPrimeRect()
        {
            return new RectangleF(X, Y, (Text ?? "").Length * Height * 0.6f, Height);
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Text; } }

        /// <summary>A TEXT at its corner, of its height (a size that does not scale with the drawing is in points, 72 an inch) and angle.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            AppendEntity(sb, "TEXT", LayerName);
            AppendValue(sb, 10, X); AppendValue(sb, 20, Y); AppendValue(sb, 40, ScaleSize ? Height : Height / 72);
            sb.Append("  1\n" + Text + "\n");
            AppendValue(sb, 50, Rotation);
        }
    }
}
