using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A text placed at (X,Y) with the given height.
    /// </summary>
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
    }
}
