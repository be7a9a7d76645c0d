using System;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// A straight line from (X1,Y1) to (X2,Y2).
    /// </summary>
    [Serializable]
    public partial class DrawLine : ADrawItems
    {
        public float X1;
        public float Y1;
        public float X2;
        public float Y2;
        public float LineWidth;
        public Color LineColor;
        public int LineStyle;

        public DrawLine(float X1, float Y1, float X2, float Y2, float LineWidth, Color LineColor, int LineStyle = 0)
        {
            this.X1 = X1;
            this.Y1 = Y1;
            this.X2 = X2;
            this.Y2 = Y2;
            this.LineWidth = LineWidth;
            this.LineColor = LineColor;
            this.LineStyle = LineStyle;
        }

        public override RectangleF GetThisPrimeBounds()
        {
            return RectangleF.FromLTRB(Math.Min(X1, X2), Math.Min(Y1, Y2), Math.Max(X1, X2), Math.Max(Y1, Y2));
        }

        /// <summary>
        /// 0 when the other line has the same ends in the same order, 1 when reversed, -1 when
        /// the ends differ (within 0.0001).
        /// </summary>
        public int ComparePointsTo(DrawLine Other)
        {
            return PrimeHelper.CompareEnds(X1, Y1, X2, Y2, Other.X1, Other.Y1, Other.X2, Other.Y2);
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Line; } }

        /// <summary>A LINE from (X1,Y1) to (X2,Y2).</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            AppendEntity(sb, "LINE", LayerName);
            AppendValue(sb, 10, X1); AppendValue(sb, 20, Y1); AppendValue(sb, 11, X2); AppendValue(sb, 21, Y2);
        }
    }
}
