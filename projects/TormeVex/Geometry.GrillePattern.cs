using System;
using System.Collections.Generic;
using System.Drawing;
using WPoint = System.Windows.Point;

namespace TormeVex
{
    /// <summary>
    /// The angle, crossing and winding helpers of the grille bar routines. Angles are in radians,
    /// measured from the +x axis towards +y (the drawing's y runs down), in [0, 2 PI); an arc is
    /// a start angle and a sweep, a negative sweep running the other way.
    /// </summary>
    public static partial class Geometry
    {
        private const double FullCircle = 2 * Math.PI;
        private const double Tolerance = 0.0001;

        /// <summary>
        /// The distance from a drawing point to a mesh point (a System.Windows.Point). The mesh point
        /// is taken as a value so that callers of Distance need no reference to WindowsBase.
        /// </summary>
        public static double Distance(PointF Point1, ValueType Point2)
        {
            WPoint point = (WPoint)Point2;
            return Distance(Point1, new PointF((float)point.X, (float)point.Y));
        }

        /// <summary>The direction from (X1, Y1) to (X2, Y2).</summary>
        public static float GetAngle(double X1, double Y1, double X2, double Y2)
        {
            return (float)Normalize(Math.Atan2(Y2 - Y1, X2 - X1));
        }

        /// <summary>The opposite direction.</summary>
        public static float ReverseAngle(double Angle)
        {
            return (float)Normalize(Angle + Math.PI);
        }

        /// <summary>The quarter (1 to 4) an angle falls in.</summary>
        public static int Quadrant(double Angle)
        {
            return Math.Min(4, (int)(Normalize(Angle) / (Math.PI / 2)) + 1);
        }

        /// <summary>-1, 0 or 1 as A is below, within 0.0001 of, or above B.</summary>
        public static int CompareFloat(double A, double B)
        {
            return CompareFloat1(A, B, Tolerance);
        }

        /// <summary>-1, 0 or 1 as A is below, within Tolerance of, or above B.</summary>
        public static int CompareFloat1(double A, double B, double Tolerance)
        {
            return Math.Abs(A - B) <= Tolerance ? 0 : A < B ? -1 : 1;
        }

        /// <summary>Where the line through (X, Y) at Angle crosses the segment (StartX, StartY)-(EndX, EndY).</summary>
        public static bool GetLineLineConnection(ref PointF Result, float X, float Y, double Angle, float StartX, float StartY, float EndX, float EndY)
        {
            double dx = Math.Cos(Angle), dy = Math.Sin(Angle);
            double sx = EndX - StartX, sy = EndY - StartY;
            double denom = dx * sy - dy * sx;
            if (Math.Abs(denom) < 1e-12)
                return false;
            double u = ((StartX - X) * dy - (StartY - Y) * dx) / denom;
            double length = Math.Sqrt(sx * sx + sy * sy);
            double tol = length > 0 ? Tolerance / length : 0;
            if (u < -tol || u > 1 + tol)
                return false;
            Result = new PointF((float)(StartX + u * sx), (float)(StartY + u * sy));
            return true;
        }

        /// <summary>
        /// Where the line through (X, Y) at Angle (or, when Bounded, the segment from (X, Y) to
        /// (EndX, EndY)) crosses the arc; of two crossings, the one nearer (X, Y).
        /// </summary>
        public static bool GetLineRadiusConnection(ref PointF Result, float X, float Y, double Angle, bool Bounded, float EndX, float EndY,
                                                   float CenterX, float CenterY, float Radius, float StartAngle, float SweepAngle)
        {
            double dx = Bounded ? EndX - X : Math.Cos(Angle), dy = Bounded ? EndY - Y : Math.Sin(Angle);
            bool found = false;
            double best = double.MaxValue;
            foreach (double t in LineCircle(X, Y, dx, dy, CenterX, CenterY, Radius))
            {
                if (Bounded && (t < -Tolerance || t > 1 + Tolerance))
                    continue;
                PointF p = new PointF((float)(X + t * dx), (float)(Y + t * dy));
                if (!OnArc(CenterX, CenterY, p, StartAngle, SweepAngle) || Math.Abs(t) >= best)
                    continue;
                best = Math.Abs(t);
                Result = p;
                found = true;
            }
            return found;
        }

        /// <summary>Where the segment (X1, Y1)-(X2, Y2) crosses the circle: the hits go to Result(0) and Result(1).</summary>
        public static bool GetLineRadiusConnection(PointF[] Result, float X1, float Y1, float X2, float Y2, float CenterX, float CenterY, float Radius)
        {
            int n = 0;
            foreach (double t in LineCircle(X1, Y1, X2 - X1, Y2 - Y1, CenterX, CenterY, Radius))
                if (t >= -Tolerance && t <= 1 + Tolerance)
                    Result[n++] = new PointF((float)(X1 + t * (X2 - X1)), (float)(Y1 + t * (Y2 - Y1)));
            return n > 0;
        }

        /// <summary>Where two arcs (each from a start to an end angle) cross: the hits go to Result(0) and Result(1).</summary>
        public static bool GetRadiusRadiusConnection(PointF[] Result, float CenterX1, float CenterY1, float Radius1, float StartAngle1, float EndAngle1,
                                                     float CenterX2, float CenterY2, float Radius2, float StartAngle2, float EndAngle2)
        {
            double dx = CenterX2 - CenterX1, dy = CenterY2 - CenterY1;
            double d = Math.Sqrt(dx * dx + dy * dy);
            if (d == 0 || d > Radius1 + Radius2 || d < Math.Abs(Radius1 - Radius2))
                return false;
            double a = (Radius1 * Radius1 - Radius2 * Radius2 + d * d) / (2 * d);
            double h = Math.Sqrt(Math.Max(0, Radius1 * Radius1 - a * a));
            double mx = CenterX1 + a * dx / d, my = CenterY1 + a * dy / d;
            int n = 0;
            foreach (int sign in h == 0 ? new[] { 1 } : new[] { 1, -1 })
            {
                PointF p = new PointF((float)(mx - sign * h * dy / d), (float)(my + sign * h * dx / d));
                if (OnArc(CenterX1, CenterY1, p, StartAngle1, EndAngle1 - StartAngle1) && OnArc(CenterX2, CenterY2, p, StartAngle2, EndAngle2 - StartAngle2))
                    Result[n++] = p;
            }
            return n > 0;
        }

        /// <summary>The angle of Point1 about Center, and the shorter sweep from it to Point2.</summary>
        public static void GetStartAndSweepAngle(ref float StartAngle, ref float SweepAngle, PointF Center, PointF Point1, PointF Point2)
        {
            StartAngle = GetAngle(Center.X, Center.Y, Point1.X, Point1.Y);
            double sweep = GetAngle(Center.X, Center.Y, Point2.X, Point2.Y) - StartAngle;
            SweepAngle = (float)(sweep > Math.PI ? sweep - FullCircle : sweep <= -Math.PI ? sweep + FullCircle : sweep);
        }

        /// <summary>Whether the polygon's points run clockwise (its signed area, x right and y up, is negative).</summary>
        public static bool PointsAreClockwise(IList<WPoint> Points)
        {
            return SignedArea(Points) < 0;
        }

        /// <summary>Point turned by Angle about Pivot.</summary>
        public static WPoint RotatePointAroundPivot(double Angle, WPoint Point, WPoint Pivot)
        {
            double c = Math.Cos(Angle), s = Math.Sin(Angle), x = Point.X - Pivot.X, y = Point.Y - Pivot.Y;
            return new WPoint(Pivot.X + x * c - y * s, Pivot.Y + x * s + y * c);
        }

        /// <summary>A counter-clockwise simple polygon as triangles: three indices into Points each.</summary>
        public static List<int> TriangulatePolygon(IList<WPoint> Points)
        {
            List<int> result = new List<int>();
            List<int> left = new List<int>();
            for (int i = 0; i < Points.Count; i++)
                left.Add(i);
            int guard = left.Count * left.Count;
            for (int i = 0; left.Count > 3 && guard-- > 0; i = (i + 1) % left.Count)
            {
                int a = left[(i + left.Count - 1) % left.Count], b = left[i], c = left[(i + 1) % left.Count];
                if (Cross(Points[a], Points[b], Points[c]) <= 0 || IsAnyInside(Points, left, a, b, c))
                    continue;
                result.AddRange(new[] { a, b, c });
                left.RemoveAt(i);
                i = Math.Max(-1, i - 2);
            }
            if (left.Count == 3)
                result.AddRange(left);
            return result;
        }

        private static bool IsAnyInside(IList<WPoint> Points, List<int> Left, int A, int B, int C)
        {
            foreach (int i in Left)
                if (i != A && i != B && i != C && Cross(Points[A], Points[B], Points[i]) > 0 && Cross(Points[B], Points[C], Points[i]) > 0 && Cross(Points[C], Points[A], Points[i]) > 0)
                    return true;
            return false;
        }

        private static double Cross(WPoint A, WPoint B, WPoint C)
        {
            return (B.X - A.X) * (C.Y - A.Y) - (B.Y - A.Y) * (C.X - A.X);
        }

        private static double SignedArea(IList<WPoint> Points)
        {
            double area = 0;
            for (int i = 0; i < Points.Count; i++)
            {
                WPoint p = Points[i], q = Points[(i + 1) % Points.Count];
                area += p.X * q.Y - q.X * p.Y;
            }
            return area / 2;
        }

        private static double Normalize(double Angle)
        {
            Angle %= FullCircle;
            return Angle < 0 ? Angle + FullCircle : Angle >= FullCircle ? 0 : Angle;
        }

        // The parameters t where (X + t DX, Y + t DY) lies on the circle.
        private static IEnumerable<double> LineCircle(double X, double Y, double DX, double DY, double CenterX, double CenterY, double Radius)
        {
            double fx = X - CenterX, fy = Y - CenterY;
            double a = DX * DX + DY * DY, b = 2 * (fx * DX + fy * DY), c = fx * fx + fy * fy - Radius * Radius;
            double disc = b * b - 4 * a * c;
            if (a == 0 || disc < 0)
                yield break;
            double root = Math.Sqrt(disc);
            yield return (-b - root) / (2 * a);
            if (root > 0)
                yield return (-b + root) / (2 * a);
        }

        private static bool OnArc(double CenterX, double CenterY, PointF P, double StartAngle, double Sweep)
        {
            if (Math.Abs(Sweep) >= FullCircle - Tolerance)
                return true;
            double from = Normalize(Math.Atan2(P.Y - CenterY, P.X - CenterX) - StartAngle);
            if (Sweep < 0)
                from = Normalize(-from);
            return from <= Math.Abs(Sweep) + Tolerance || from >= FullCircle - Tolerance;
        }
    }
}
