using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    // The grille bar routines test a glass outline's line or arc (as the first prime) against a bar's line.
    public partial class PrimeHelper
    {
        public static IntersectPoint DoTheyIntersect(DrawLine LineA, DrawLine LineB, ref PointF IntersectPt1, ref PointF IntersectPt2, ref float IntersectAngle, float Tolerance)
        {
            return DoTheyIntersect(LineA, LineB, ref IntersectPt1, ref IntersectPt2, Tolerance);
        }

        public static IntersectPoint DoTheyIntersect(DrawArc Arc, DrawLine Line, ref PointF IntersectPt1, ref PointF IntersectPt2, ref float IntersectAngle, float Tolerance)
        {
            return DoTheyIntersect(Line, Arc, ref IntersectPt1, ref IntersectPt2, ref IntersectAngle, Tolerance);
        }

        /// <summary>Whether Limits holds the point: on its edges too when Inclusive.</summary>
        public static bool LimitsContains(PointF Point, bool Inclusive, RectangleF Limits)
        {
            if (Inclusive)
                return Point.X >= Limits.Left && Point.X <= Limits.Right && Point.Y >= Limits.Top && Point.Y <= Limits.Bottom;
            return Point.X > Limits.Left && Point.X < Limits.Right && Point.Y > Limits.Top && Point.Y < Limits.Bottom;
        }
    }
}
