using System;
using System.Drawing;
using System.Text;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>An ellipse filling the rectangle with its corner at (X1,Y1).</summary>
    [Serializable]
    public class DrawEllipse : ADrawItems
    {
        public float X1;
        public float Y1;
        public float Width;
        public float Height;

        public override RectangleF GetThisPrimeBounds()
        {
            return new RectangleF(X1, Y1, Width, Height);
        }

        public override PrimeTypes PrimeType { get { return PrimeTypes.Ellipse; } }

        /// <summary>An ELLIPSE about the rectangle's centre: its major axis (to its end, from the centre), the minor axis' ratio to it, all round.</summary>
        public override void DrawThisPrimeDXF(ref StringBuilder sb, string LayerName)
        {
            bool wide = Width >= Height;
            AppendEntity(sb, "ELLIPSE", LayerName);
            AppendValue(sb, 10, X1 + Width / 2); AppendValue(sb, 20, Y1 + Height / 2);
            AppendValue(sb, 11, wide ? Width / 2 : 0); AppendValue(sb, 21, wide ? 0 : Height / 2);
            AppendValue(sb, 40, wide ? Height / Width : Width / Height);
            AppendValue(sb, 41, 0); AppendValue(sb, 42, (float)(2 * Math.PI));
        }
    }
}
