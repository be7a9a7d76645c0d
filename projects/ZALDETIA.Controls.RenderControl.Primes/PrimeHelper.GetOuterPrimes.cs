/*
 * Provides the plane geometry for building outlines from lines and arcs: converting angles,
 * rotating points, bounding arcs, and finding where lines and arcs cross. Segmentize uses
 * Crossings to find every crossing of each pair, turns it into a 0-to-1 position along each piece
 * with Position, and rebuilds the pieces with Piece before recalculating the layer's limits.
 * CombinePrimes repeatedly merges pairs through Join until no pair merges. SortPrimesClockWise
 * chains pieces end to end through Start, End and Add, collecting a point path whose signed area
 * decides whether the chain is reversed. The methods taking ref lists replace the caller's list or
 * prime array with a rebuilt one.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;

namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// The geometry that the outline searches of PrimeHelper rest on: angles, arc bounds,
    /// limits, crossings of lines and arcs, splitting pieces where they cross, joining pieces
    /// that continue each other, and ordering pieces end to end. Angles are in degrees,
    /// counter-clockwise from the +x axis, with y up.
    /// </summary>
    public partial class PrimeHelper
    {
        /// <summary>
        /// Absolute per-axis tolerance in drawing units, used by CompareEnds and by the
        /// intersection overloads that take no tolerance.
        /// </summary>
        private const float EndTolerance = 0.0001f;

        /// <summary>The outer pieces of all layers of the containers (GetOuterPrimes with no layer filter).</summary>
        public static ArrayList GetOuterPrimes(ArrayList PrimeContainers, bool TryCombinePrimes, bool SortClockWise, float SortTolerance, float LoopTolerance)
        {
            // A null layer filter means every layer is considered; the two tolerances are passed
            // on separately.
            return GetOuterPrimes(PrimeContainers, null, TryCombinePrimes, SortClockWise, SortTolerance, LoopTolerance);
        }

        /// <summary>As above, with one tolerance for sorting and for closing loops.</summary>
        public static ArrayList GetOuterPrimes(ArrayList PrimeContainers, bool TryCombinePrimes, bool SortClockWise, float Tolerance)
        {
            // The single tolerance is passed both as the sort tolerance and as the loop tolerance.
            return GetOuterPrimes(PrimeContainers, null, TryCombinePrimes, SortClockWise, Tolerance, Tolerance);
        }

        public static double ConvertDegreesToRadians(double Degrees)
        {
            // For example, 90 degrees gives pi/2 and 180 degrees gives pi.
            return Degrees * Math.PI / 180;
        }

        /// <summary>Turns the point about the pivot by that many degrees, counterclockwise.</summary>
        public static void Rotate(ref PointF Point, double Degrees, PointF Pivot)
        {
            double radians = ConvertDegreesToRadians(Degrees);
            // Standard rotation of the offset from the pivot; with y up a positive angle turns
            // counterclockwise, so (1,0) turned 90 degrees about (0,0) lands at about (0,1), with
            // float rounding.
            double dx = Point.X - Pivot.X, dy = Point.Y - Pivot.Y;
            Point = new PointF((float)(Pivot.X + dx * Math.Cos(radians) - dy * Math.Sin(radians)), (float)(Pivot.Y + dx * Math.Sin(radians) + dy * Math.Cos(radians)));
        }

        public static double ConvertRadiansToDegrees(double Radians)
        {
            return Radians * 180.0 / Math.PI;
        }

        /// <summary>The angle brought into [0, 360).</summary>
        public static double GetAbsoluteAngleInDegrees(double Degrees)
        {
            // The C# % operator keeps the sign of the dividend, so -30 % 360 is -30 and needs 360
            // added to give 330; 725 gives 5, and 360 gives 0.
            double a = Degrees % 360.0;
            return a < 0 ? a + 360.0 : a;
        }

        /// <summary>
        /// Returns 0 when the segments share ends in the same direction, 1 when they share them
        /// reversed (a (0,0)-(1,0) against b (1,0)-(0,0)), and -1 otherwise.
        /// </summary>
        internal static int CompareEnds(float ax1, float ay1, float ax2, float ay2, float bx1, float by1, float bx2, float by2)
        {
            if (Near(ax1, ay1, bx1, by1, EndTolerance) && Near(ax2, ay2, bx2, by2, EndTolerance))
                return 0;
            if (Near(ax1, ay1, bx2, by2, EndTolerance) && Near(ax2, ay2, bx1, by1, EndTolerance))
                return 1;
            return -1;
        }

        private static bool Near(double x1, double y1, double x2, double y2, double tolerance)
        {
            // A square box test per axis, not a circular distance: (0,0) and (t,t) count as near
            // even though they are t times the square root of 2 apart.
            return Math.Abs(x1 - x2) <= tolerance && Math.Abs(y1 - y2) <= tolerance;
        }

        private static bool IsAngleOnArc(DrawArc Arc, double Degrees, double ToleranceDegrees)
        {
            // Measures the angle counterclockwise from the arc's start, so the sweep is taken as
            // running counterclockwise from StartAngleRaw. With start 350 and sweep 30, angle 10
            // gives offset 20, which lies on the arc; the second test lets angles just before the
            // start count within the tolerance.
            double offset = GetAbsoluteAngleInDegrees(Degrees - Arc.StartAngleRaw);
            return offset <= Arc.SweepAngle + ToleranceDegrees || offset >= 360.0 - ToleranceDegrees;
        }

        /// <summary>
        /// The rectangle an arc covers: its end points and every quadrant point it passes.
        /// </summary>
        public RectangleF GetArcBounds(DrawArc Arc)
        {
            // The end points alone give the bounds unless the arc passes an axis extreme, and each
            // extreme it passes widens one side to the full radius.
            float minX = Math.Min(Arc.X1, Arc.X2), maxX = Math.Max(Arc.X1, Arc.X2);
            float minY = Math.Min(Arc.Y1, Arc.Y2), maxY = Math.Max(Arc.Y1, Arc.Y2);
            // Zero tolerance; a quarter arc at center (0,0), radius 1, start 0 and sweep 90 passes
            // 0 and 90 at its own ends, giving bounds from 0 to 1 on both axes.
            if (IsAngleOnArc(Arc, 0, 0)) maxX = Arc.CenterX + Arc.Radius;
            if (IsAngleOnArc(Arc, 90, 0)) maxY = Arc.CenterY + Arc.Radius;
            if (IsAngleOnArc(Arc, 180, 0)) minX = Arc.CenterX - Arc.Radius;
            if (IsAngleOnArc(Arc, 270, 0)) minY = Arc.CenterY - Arc.Radius;
            return RectangleF.FromLTRB(minX, minY, maxX, maxY);
        }

        /// <summary>
        /// Sets the container's limits to the rectangle its primitives cover.
        /// </summary>
        public static void RecalculateLimits(LayerContainer LC)
        {
            ArrayList primes = LC.oPrimes;
            // Starting from an empty list makes AddPrime take the first prime's bounds outright
            // instead of uniting them with the stale limits; a layer with no primes is left with
            // RectangleF.Empty.
            LC.oPrimes = new ArrayList();
            LC.Limits = RectangleF.Empty;
            foreach (IDrawItems prime in primes)
                LC.AddPrime(prime);
        }

        public static IntersectPoint DoTheyIntersect(DrawLine LineA, DrawLine LineB, ref PointF IntersectPt1, ref PointF IntersectPt2)
        {
            // Uses EndTolerance as the tolerance at the ends of the lines.
            return DoTheyIntersect(LineA, LineB, ref IntersectPt1, ref IntersectPt2, EndTolerance);
        }

        /// <summary>
        /// Where two lines cross. IntersectPt1 receives the crossing of the lines extended
        /// whenever they are not parallel; the result is OnOne only when it lies on both
        /// (within Tolerance of their ends).
        /// </summary>
        public static IntersectPoint DoTheyIntersect(DrawLine LineA, DrawLine LineB, ref PointF IntersectPt1, ref PointF IntersectPt2, float Tolerance)
        {
            double dax = (double)LineA.X2 - LineA.X1, day = (double)LineA.Y2 - LineA.Y1;
            double dbx = (double)LineB.X2 - LineB.X1, dby = (double)LineB.Y2 - LineB.Y1;
            // denom is the cross product of the two directions. Comparing it with the product of
            // the lengths makes the parallel test independent of scale; zero-length, parallel or
            // overlapping collinear lines return None and leave IntersectPt1 as it was.
            double denom = dax * dby - day * dbx;
            double lenA = Math.Sqrt(dax * dax + day * day), lenB = Math.Sqrt(dbx * dbx + dby * dby);
            if (lenA == 0 || lenB == 0 || Math.Abs(denom) <= 1e-12 * lenA * lenB)
                return IntersectPoint.None;

            double ex = (double)LineB.X1 - LineA.X1, ey = (double)LineB.Y1 - LineA.Y1;
            // Solves for t along A and u along B. For A (0,0)-(2,0) and B (1,-1)-(1,1), denom is
            // 4, t and u are both 0.5, and the crossing is (1,0).
            double t = (ex * dby - ey * dbx) / denom;
            double u = (ex * day - ey * dax) / denom;
            IntersectPt1 = new PointF((float)(LineA.X1 + t * dax), (float)(LineA.Y1 + t * day));

            // Converts the distance tolerance into parameter units so each line may overshoot its
            // ends by Tolerance, measured along the line.
            double tolA = Tolerance / lenA, tolB = Tolerance / lenB;
            if (t >= -tolA && t <= 1 + tolA && u >= -tolB && u <= 1 + tolB)
                return IntersectPoint.OnOne;
            return IntersectPoint.None;
        }

        public static IntersectPoint DoTheyIntersect(DrawLine Line, DrawArc Arc, ref PointF IntersectPt1, ref PointF IntersectPt2, ref float IntersectAngle)
        {
            return DoTheyIntersect(Line, Arc, ref IntersectPt1, ref IntersectPt2, ref IntersectAngle, EndTolerance);
        }

        /// <summary>
        /// Where a line crosses an arc: the crossing nearer the line's start goes to
        /// IntersectPt1, the other to IntersectPt2, each only if it lies on both (within
        /// Tolerance). IntersectAngle receives the angle on the arc of the first crossing found.
        /// </summary>
        public static IntersectPoint DoTheyIntersect(DrawLine Line, DrawArc Arc, ref PointF IntersectPt1, ref PointF IntersectPt2, ref float IntersectAngle, float Tolerance)
        {
            double dx = (double)Line.X2 - Line.X1, dy = (double)Line.Y2 - Line.Y1;
            double fx = (double)Line.X1 - Arc.CenterX, fy = (double)Line.Y1 - Arc.CenterY;
            // Substituting the line's parametric point into the circle equation gives a t² + b t +
            // c = 0; a of zero means a zero-length line, and a negative discriminant means the
            // full circle is missed.
            double a = dx * dx + dy * dy;
            double b = 2 * (fx * dx + fy * dy);
            double c = fx * fx + fy * fy - (double)Arc.Radius * Arc.Radius;
            double disc = b * b - 4 * a * c;
            if (a == 0 || disc < 0)
                return IntersectPoint.None;

            double root = Math.Sqrt(disc);
            // Since a is positive and root is not negative, ts[0] is never larger than ts[1],
            // which is why the first root is the crossing nearer the line's start.
            double[] ts = { (-b - root) / (2 * a), (-b + root) / (2 * a) };
            double tolT = Tolerance / Math.Sqrt(a);
            // Turns the distance tolerance into degrees along the arc: Tolerance divided by
            // Radius, in radians.
            double tolDeg = Arc.Radius > 0 ? ConvertRadiansToDegrees(Tolerance / Arc.Radius) : 0;
            bool[] hit = new bool[2];
            for (int i = 0; i < 2; i++)
            {
                // A tangent line gives equal roots, so the second is skipped to keep one touch
                // from being reported as OnBoth.
                if (i == 1 && root == 0)
                    break;
                if (ts[i] < -tolT || ts[i] > 1 + tolT)
                    continue;
                PointF p = new PointF((float)(Line.X1 + ts[i] * dx), (float)(Line.Y1 + ts[i] * dy));
                double angle = GetAbsoluteAngleInDegrees(ConvertRadiansToDegrees(Math.Atan2(p.Y - Arc.CenterY, p.X - Arc.CenterX)));
                if (!IsAngleOnArc(Arc, angle, tolDeg))
                    continue;
                hit[i] = true;
                if (i == 0)
                    IntersectPt1 = p;
                else
                    IntersectPt2 = p;
                // The angle comes from the first root when that root is a hit, otherwise from the
                // second root.
                if (i == 0 || !hit[0])
                    IntersectAngle = (float)angle;
            }
            // For the line (-2,0)-(2,0) against an arc at center (0,0) with radius 1, start 0 and
            // sweep 180, the roots are 0.25 at (-1,0) and 0.75 at (1,0); both lie on the arc, so
            // the result is OnBoth.
            if (hit[0] && hit[1])
                return IntersectPoint.OnBoth;
            return hit[0] ? IntersectPoint.OnOne : hit[1] ? IntersectPoint.OnTwo : IntersectPoint.None;
        }

        /// <summary>
        /// Both arguments must each be a DrawLine or a DrawArc; any other type falls into the mixed
        /// branch and fails its cast. The points returned lie on both primitives within Tolerance.
        /// </summary>
        private static List<PointF> Crossings(object A, object B, float Tolerance)
        {
            List<PointF> points = new List<PointF>();
            PointF p1 = PointF.Empty, p2 = PointF.Empty;
            float angle = 0;
            if (A is DrawLine && B is DrawLine)
            {
                if (DoTheyIntersect((DrawLine)A, (DrawLine)B, ref p1, ref p2, Tolerance) == IntersectPoint.OnOne)
                    points.Add(p1);
            }
            else if (A is DrawArc && B is DrawArc)
            {
                DrawArc a = (DrawArc)A, b = (DrawArc)B;
                double dx = b.CenterX - a.CenterX, dy = b.CenterY - a.CenterY;
                double d = Math.Sqrt(dx * dx + dy * dy);
                // Concentric or identical circles, circles too far apart, and a circle lying
                // inside the other give no points.
                if (d == 0 || d > a.Radius + b.Radius + Tolerance || d < Math.Abs(a.Radius - b.Radius) - Tolerance)
                    return points;
                // along is the distance from a's center to the chord's midpoint. For centers (0,0)
                // and (8,0) with both radii 5, along is 4 and h is 3, giving the points (4,3) and
                // (4,-3).
                double along = ((double)a.Radius * a.Radius - (double)b.Radius * b.Radius + d * d) / (2 * d);
                // Clamping to zero absorbs small negative values when the circles only touch
                // within Tolerance.
                double h = Math.Sqrt(Math.Max(0, (double)a.Radius * a.Radius - along * along));
                double mx = a.CenterX + along * dx / d, my = a.CenterY + along * dy / d;
                foreach (int sign in new[] { 1, -1 })
                {
                    PointF p = new PointF((float)(mx - sign * h * dy / d), (float)(my + sign * h * dx / d));
                    if (IsAngleOnArc(a, ConvertRadiansToDegrees(Math.Atan2(p.Y - a.CenterY, p.X - a.CenterX)), ConvertRadiansToDegrees(Tolerance / a.Radius)) &&
                        IsAngleOnArc(b, ConvertRadiansToDegrees(Math.Atan2(p.Y - b.CenterY, p.X - b.CenterX)), ConvertRadiansToDegrees(Tolerance / b.Radius)))
                        points.Add(p);
                    // Touching circles (h = 0) give a single point, not two copies of it.
                    if (h == 0)
                        break;
                }
            }
            else
            {
                // The mixed pair is put in line-then-arc order for DoTheyIntersect, whichever
                // argument is the line.
                DrawLine line = (DrawLine)(A is DrawLine ? A : B);
                DrawArc arc = (DrawArc)(A is DrawArc ? A : B);
                IntersectPoint hit = DoTheyIntersect(line, arc, ref p1, ref p2, ref angle, Tolerance);
                if (hit == IntersectPoint.OnOne || hit == IntersectPoint.OnBoth)
                    points.Add(p1);
                if (hit == IntersectPoint.OnTwo || hit == IntersectPoint.OnBoth)
                    points.Add(p2);
            }
            return points;
        }

        /// <summary>
        /// Splits every line and arc of the container, in place, where it crosses another, so
        /// that pieces meet only at their ends. Cuts closer than MinLength to an end or to
        /// another cut are not made. Other primitives are kept as they are.
        /// </summary>
        public static void Segmentize(ref LayerContainer LC, float MinLength, float Tolerance)
        {
            int n = LC.oPrimes.Count;
            // cuts[i] collects positions from 0 to 1 along prime i where it crosses other primes.
            List<double>[] cuts = new List<double>[n];
            for (int i = 0; i < n; i++)
                cuts[i] = new List<double>();

            for (int i = 0; i < n; i++)
            {
                if (!(LC.oPrimes[i] is DrawLine) && !(LC.oPrimes[i] is DrawArc))
                    continue;
                // Each unordered pair is tested once, and each crossing is recorded on both
                // primes.
                for (int j = i + 1; j < n; j++)
                {
                    if (!(LC.oPrimes[j] is DrawLine) && !(LC.oPrimes[j] is DrawArc))
                        continue;
                    foreach (PointF p in Crossings(LC.oPrimes[i], LC.oPrimes[j], Tolerance))
                    {
                        cuts[i].Add(Position(LC.oPrimes[i], p));
                        cuts[j].Add(Position(LC.oPrimes[j], p));
                    }
                }
            }

            ArrayList pieces = new ArrayList();
            for (int i = 0; i < n; i++)
            {
                object prime = LC.oPrimes[i];
                if (!(prime is DrawLine) && !(prime is DrawArc))
                {
                    pieces.Add(prime);
                    continue;
                }
                // Line length is Euclidean; arc length is the radius times the sweep in radians.
                // Both turn position gaps into distances for MinLength.
                double length = prime is DrawLine ? Length((DrawLine)prime) : ((DrawArc)prime).Radius * ((DrawArc)prime).SweepAngle * Math.PI / 180.0;
                cuts[i].Sort();
                List<double> at = new List<double> { 0 };
                // For a line of length 10 with MinLength 1 and cuts at 0.05, 0.5, 0.55 and 0.95,
                // only 0.5 is kept: the others lie within 1 unit of the start, of the previous
                // kept cut, or of the end. Duplicate crossings collapse the same way.
                foreach (double c in cuts[i])
                    if ((c - at[at.Count - 1]) * length >= MinLength && (1 - c) * length >= MinLength)
                        at.Add(c);
                at.Add(1);
                // With no cut kept, the original object stays in place rather than a copy.
                if (at.Count == 2)
                {
                    pieces.Add(prime);
                    continue;
                }
                for (int k = 0; k + 1 < at.Count; k++)
                    pieces.Add(Piece(prime, at[k], at[k + 1]));
            }
            // The container passed by ref is changed in place; its limits are rebuilt from the new
            // pieces.
            LC.oPrimes = pieces;
            RecalculateLimits(LC);
        }

        private static double Length(DrawLine Line)
        {
            return Math.Sqrt(Math.Pow(Line.X2 - Line.X1, 2) + Math.Pow(Line.Y2 - Line.Y1, 2));
        }

        /// <summary>How far along a line or arc the point lies, from 0 at its start to 1 at its end.</summary>
        private static double Position(object Prime, PointF P)
        {
            if (Prime is DrawLine)
            {
                DrawLine l = (DrawLine)Prime;
                double dx = l.X2 - l.X1, dy = l.Y2 - l.Y1;
                // Projects the point onto the line and clamps the result, so a crossing found
                // slightly past an end counts as 0 or 1.
                return Math.Min(1, Math.Max(0, ((P.X - l.X1) * dx + (P.Y - l.Y1) * dy) / (dx * dx + dy * dy)));
            }
            DrawArc a = (DrawArc)Prime;
            double offset = GetAbsoluteAngleInDegrees(ConvertRadiansToDegrees(Math.Atan2(P.Y - a.CenterY, P.X - a.CenterX)) - a.StartAngleRaw);
            // An offset past the sweep, in the tolerance band, snaps to the nearer end. With sweep
            // 90, offset 91 gives 1, while offset 359 is 1 degree before the start and gives 0.
            return offset > a.SweepAngle ? (offset - a.SweepAngle < 360 - offset ? 1 : 0) : offset / a.SweepAngle;
        }

        private static object Piece(object Prime, double From, double To)
        {
            if (Prime is DrawLine)
            {
                DrawLine l = (DrawLine)Prime;
                // The piece keeps the width, color and style of the line it came from.
                return new DrawLine((float)(l.X1 + From * (l.X2 - l.X1)), (float)(l.Y1 + From * (l.Y2 - l.Y1)),
                    (float)(l.X1 + To * (l.X2 - l.X1)), (float)(l.Y1 + To * (l.Y2 - l.Y1)), l.LineWidth, l.LineColor, l.LineStyle);
            }
            DrawArc a = (DrawArc)Prime;
            // The start and end angles are interpolated over the sweep; Group is copied, and RectF
            // is set from the piece's own bounds.
            DrawArc piece = new DrawArc(a.CenterX, a.CenterY, a.Radius, (float)(a.StartAngleRaw + From * a.SweepAngle),
                (float)(a.StartAngleRaw + To * a.SweepAngle), a.LineWidth, a.LineColor, a.LineStyle);
            piece.Group = a.Group;
            piece.RectF = new PrimeHelper().GetArcBounds(piece);
            return piece;
        }

        /// <summary>
        /// Joins, until none is left, each pair of lines that lie on one line and meet end to
        /// end, and each pair of arcs of one circle where one ends where the other starts
        /// (within Tolerance).
        /// </summary>
        public static void CombinePrimes(ref ArrayList Primes, float Tolerance)
        {
            bool joined = true;
            while (joined)
            {
                joined = false;
                // After every merge the scan starts over, because RemoveAt shifts the indices.
                // Both orders of each pair are tried, since Join is directional for arcs.
                for (int i = 0; i < Primes.Count && !joined; i++)
                {
                    for (int j = 0; j < Primes.Count && !joined; j++)
                    {
                        if (i == j)
                            continue;
                        object merged = Join(Primes[i], Primes[j], Tolerance);
                        if (merged != null)
                        {
                            Primes[i] = merged;
                            Primes.RemoveAt(j);
                            joined = true;
                        }
                    }
                }
            }
        }

        private static object Join(object A, object B, float Tolerance)
        {
            if (A is DrawLine && B is DrawLine)
            {
                DrawLine a = (DrawLine)A, b = (DrawLine)B;
                double cross1 = (a.X2 - a.X1) * (b.Y1 - a.Y1) - (a.Y2 - a.Y1) * (b.X1 - a.X1);
                double cross2 = (a.X2 - a.X1) * (b.Y2 - a.Y1) - (a.Y2 - a.Y1) * (b.X2 - a.X1);
                double lenA = Length(a);
                // Each end of b must lie within Tolerance of a's extended line, measured as the
                // cross product divided by a's length.
                if (lenA == 0 || Math.Abs(cross1) / lenA > Tolerance || Math.Abs(cross2) / lenA > Tolerance)
                    return null;
                PointF[] ea = { new PointF(a.X1, a.Y1), new PointF(a.X2, a.Y2) };
                PointF[] eb = { new PointF(b.X1, b.Y1), new PointF(b.X2, b.Y2) };
                // The first pair of near ends found decides the result. For a (0,0)-(1,0) and b
                // (3,0)-(1,0), a's end meets b's end, giving (0,0)-(3,0) with a's style.
                for (int i = 0; i < 2; i++)
                    for (int j = 0; j < 2; j++)
                        if (Near(ea[i].X, ea[i].Y, eb[j].X, eb[j].Y, Tolerance))
                            return new DrawLine(ea[1 - i].X, ea[1 - i].Y, eb[1 - j].X, eb[1 - j].Y, a.LineWidth, a.LineColor, a.LineStyle);
                return null;
            }
            if (A is DrawArc && B is DrawArc)
            {
                DrawArc a = (DrawArc)A, b = (DrawArc)B;
                // Arcs merge only when they share a circle within Tolerance and have the same
                // Group.
                if (!Near(a.CenterX, a.CenterY, b.CenterX, b.CenterY, Tolerance) || Math.Abs(a.Radius - b.Radius) > Tolerance || a.Group != b.Group)
                    return null;
                // Only a's end meeting b's start is accepted, and only while the combined sweep is
                // at most one full turn.
                if (!Near(a.X2, a.Y2, b.X1, b.Y1, Tolerance) || a.SweepAngle + b.SweepAngle > 360)
                    return null;
                DrawArc arc = new DrawArc(a.CenterX, a.CenterY, a.Radius, a.StartAngleRaw, a.StartAngleRaw + a.SweepAngle + b.SweepAngle, a.LineWidth, a.LineColor, a.LineStyle);
                arc.Group = a.Group;
                arc.RectF = new PrimeHelper().GetArcBounds(arc);
                return arc;
            }
            return null;
        }

        /// <summary>
        /// Orders the lines and arcs end to end, starting from the first, each next piece being
        /// the one with an end nearest the chain's free end; then, if the chain runs the other
        /// way round, reverses it (lines are turned around; an arc keeps its own direction).
        /// </summary>
        public static void SortPrimesClockWise(ref ArrayList Primes, bool ClockWise, float Tolerance)
        {
            // With fewer than two pieces the list is left unchanged.
            if (Primes.Count < 2)
                return;
            // The order is built in copies and then assigned to Primes, so other references to the
            // old list keep the old order.
            ArrayList left = new ArrayList(Primes);
            ArrayList chain = new ArrayList();
            List<PointF> path = new List<PointF>();

            object current = left[0];
            left.RemoveAt(0);
            // The first piece sets the chain's direction and is not reversed.
            PointF end = Add(chain, path, current, false);
            while (left.Count > 0)
            {
                int best = 0;
                bool reversed = false;
                double bestDistance = double.MaxValue;
                for (int i = 0; i < left.Count; i++)
                {
                    PointF s = Start(left[i]), e = End(left[i]);
                    double ds = Math.Pow(s.X - end.X, 2) + Math.Pow(s.Y - end.Y, 2);
                    double de = Math.Pow(e.X - end.X, 2) + Math.Pow(e.Y - end.Y, 2);
                    // Squared distances are compared, and a piece's start is tested before its
                    // end, so a tie keeps the piece unreversed. The nearest piece is taken however
                    // large the gap.
                    if (ds < bestDistance) { bestDistance = ds; best = i; reversed = false; }
                    if (de < bestDistance) { bestDistance = de; best = i; reversed = true; }
                }
                end = Add(chain, path, left[best], reversed);
                left.RemoveAt(best);
            }

            double area = 0;
            // Shoelace sum, equal to twice the signed area, with positive meaning counterclockwise
            // when y points up. The square (0,0), (1,0), (1,1), (0,1) sums to 2.
            for (int i = 0; i < path.Count; i++)
            {
                PointF p = path[i], q = path[(i + 1) % path.Count];
                area += (double)p.X * q.Y - (double)q.X * p.Y;
            }
            // ClockWise asks for a negative area; a chain of zero area is left as built.
            if ((area < 0) != ClockWise && area != 0)
            {
                // Reversal flips the order and turns each line around; arcs keep the direction
                // they have.
                chain.Reverse();
                for (int i = 0; i < chain.Count; i++)
                {
                    if (chain[i] is DrawLine)
                    {
                        DrawLine l = (DrawLine)chain[i];
                        chain[i] = new DrawLine(l.X2, l.Y2, l.X1, l.Y1, l.LineWidth, l.LineColor, l.LineStyle);
                    }
                }
            }
            Primes = chain;
        }

        private static PointF Start(object Prime)
        {
            return Prime is DrawArc ? new PointF(((DrawArc)Prime).X1, ((DrawArc)Prime).Y1) : new PointF(((DrawLine)Prime).X1, ((DrawLine)Prime).Y1);
        }

        private static PointF End(object Prime)
        {
            return Prime is DrawArc ? new PointF(((DrawArc)Prime).X2, ((DrawArc)Prime).Y2) : new PointF(((DrawLine)Prime).X2, ((DrawLine)Prime).Y2);
        }

        /// <summary>Adds a piece to the chain, turning a line around when reversed; returns the new free end.</summary>
        private static PointF Add(ArrayList Chain, List<PointF> Path, object Prime, bool Reversed)
        {
            // A reversed line is rebuilt turned around and then treated as forward, so only an arc
            // can stay reversed below.
            if (Prime is DrawLine && Reversed)
            {
                DrawLine l = (DrawLine)Prime;
                Prime = new DrawLine(l.X2, l.Y2, l.X1, l.Y1, l.LineWidth, l.LineColor, l.LineStyle);
                Reversed = false;
            }
            Chain.Add(Prime);
            PointF s = Start(Prime), e = End(Prime);
            // For a reversed arc the path takes its end as the start and returns its start as the
            // new free end.
            if (Reversed)
            {
                PointF t = s; s = e; e = t;
            }
            Path.Add(s);
            // The arc's midpoint is added so its bulge counts in the area; a semicircle closed by
            // its diameter would otherwise give zero.
            if (Prime is DrawArc)
            {
                DrawArc a = (DrawArc)Prime;
                double mid = (a.StartAngleRaw + a.SweepAngle / 2) * Math.PI / 180;
                Path.Add(new PointF(a.CenterX + a.Radius * (float)Math.Cos(mid), a.CenterY + a.Radius * (float)Math.Sin(mid)));
            }
            // Only starts and arc midpoints go into the path; the modulo in the area loop closes
            // it back to the first point.
            return e;
        }
    }
}
