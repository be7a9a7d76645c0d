/*
 * Keeps a rectangle as a corner plus a size, with its pen width, color and style. Its covered area
 * is that corner and size as stored. Its DXF export builds four DrawLine objects from them, and
 * each one writes its own LINE entity.
 */
using System;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A rectangle with its corner at (X1,Y1).
    /// </summary>
    [Serializable]
    public class DrawRectangle : ADrawItems
    {
        public float X1;
        public float Y1;
        public float Width;
        public float Height;
        public float LineWidth;
        public Color LineColor;
        public int LineStyle;

        public DrawRectangle(float X1, float Y1, float Width, float Height, float LineWidth, Color LineColor, int LineStyle = 0)
        {
            this.X1 = X1;
            this.Y1 = Y1;
            this.Width = Width;
            this.Height = Height;
            this.LineWidth = LineWidth;
            this.LineColor = LineColor;
            this.LineStyle = LineStyle;
        }

        public override RectangleF GetThisPrimeBounds()
        {
            // Width and Height are used as stored, without the Min/Max ordering that DrawLine
            // applies to its ends.
            return new RectangleF(X1, Y1, Width, Height);
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Rectangle; } }

        /// <summary>Its four sides, each a LINE.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            // With corner (2,3), width 4 and height 5, x2 is 6 and y2 is 8, so the sides run
            // (2,3)-(6,3)-(6,8)-(2,8) and back to (2,3).
            float x2 = X1 + Width, y2 = Y1 + Height;
            new DrawLine(X1, Y1, x2, Y1, LineWidth, LineColor).DrawThisPrimeDXF(ref sb, LayerName);
            new DrawLine(x2, Y1, x2, y2, LineWidth, LineColor).DrawThisPrimeDXF(ref sb, LayerName);
            new DrawLine(x2, y2, X1, y2, LineWidth, LineColor).DrawThisPrimeDXF(ref sb, LayerName);
            new DrawLine(X1, y2, X1, Y1, LineWidth, LineColor).DrawThisPrimeDXF(ref sb, LayerName);
        }
    }
}
