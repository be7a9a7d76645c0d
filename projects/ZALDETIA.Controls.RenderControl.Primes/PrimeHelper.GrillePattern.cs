using System;
using System.Collections.Generic;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    // The grille bar routines test a glass outline's line or arc (as the first prime) against a bar's line or arc.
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

        /// <summary>Where two arcs cross (the sunburst's minor and major radii): the first crossing goes to IntersectPt1, a second to IntersectPt2.</summary>
        public static IntersectPoint DoTheyIntersect(DrawArc ArcA, DrawArc ArcB, ref PointF IntersectPt1, ref PointF IntersectPt2, float Tolerance)
        {
            List<PointF> points = Crossings(ArcA, ArcB, Tolerance);
            if (points.Count > 0)
                IntersectPt1 = points[0];
            if (points.Count > 1)
                IntersectPt2 = points[1];
            return points.Count > 1 ? IntersectPoint.OnBoth : points.Count == 1 ? IntersectPoint.OnOne : IntersectPoint.None;
        }

        /// <summary>As above, for a curved glass edge against a bar's arc: IntersectAngle receives the angle on ArcB of the first crossing found.</summary>
        public static IntersectPoint DoTheyIntersect(DrawArc ArcA, DrawArc ArcB, ref PointF IntersectPt1, ref PointF IntersectPt2, ref float IntersectAngle, float Tolerance)
        {
            IntersectPoint hit = DoTheyIntersect(ArcA, ArcB, ref IntersectPt1, ref IntersectPt2, Tolerance);
            if (hit != IntersectPoint.None)
                IntersectAngle = (float)GetAbsoluteAngleInDegrees(ConvertRadiansToDegrees(Math.Atan2(IntersectPt1.Y - ArcB.CenterY, IntersectPt1.X - ArcB.CenterX)));
            return hit;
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
