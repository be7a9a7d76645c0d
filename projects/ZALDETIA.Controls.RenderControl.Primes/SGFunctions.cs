using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ZALDETIA.Controls.RenderControl.Primes;

namespace ZALDETIA.Controls
{
    /// <summary>
    /// Stand-in for the render control's shape geometry (not in the first commit): the primes of
    /// a layer, ordered end to end, and offset uniformly into the closed shape they outline.
    /// </summary>
    public static class SGFunctions
    {
        public static ADrawItems[] GetPrimes(LayerContainer Layer)
        {
            return Layer.oPrimes.OfType<ADrawItems>().ToArray();
        }

        /// <summary>The lines and arcs ordered end to end, clockwise; other primes are left out.</summary>
        public static ADrawItems[] GetSortedPrimes(ADrawItems[] Primes, double LineTolerance, double AngleTolerance, ArrayList LeftOut, ArrayList Messages)
        {
            ArrayList list = new ArrayList();
            foreach (ADrawItems prime in Primes)
            {
                if (prime is DrawLine || prime is DrawArc)
                    list.Add(prime);
                else if (LeftOut != null)
                    LeftOut.Add(prime);
            }
            PrimeHelper.SortPrimesClockWise(ref list, true, (float)LineTolerance);
            return list.Cast<ADrawItems>().ToArray();
        }

        /// <summary>
        /// The sorted outline moved OffsetAmount into the shape (outward when negative): each line
        /// parallel to itself, each arc about its own center; neighbouring lines are joined again
        /// where they cross.
        /// </summary>
        public static ADrawItems[] GetOffsettedPrimes(ADrawItems[] Primes, double OffsetAmount, double LineTolerance, double AngleTolerance, ArrayList LeftOut, ArrayList Messages)
        {
            List<PointF> outline = new List<PointF>();
            foreach (ADrawItems prime in Primes)
            {
                DrawArc arc = prime as DrawArc;
                if (arc == null)
                    outline.Add(new PointF(((DrawLine)prime).X1, ((DrawLine)prime).Y1));
                else
                    for (int i = 0; i <= 8; i++)
                        outline.Add(ArcPoint(arc, arc.Radius, arc.StartAngleRaw + arc.SweepAngle * i / 8f));
            }
            float amount = (float)OffsetAmount;
            ADrawItems[] result = new ADrawItems[Primes.Length];
            for (int i = 0; i < Primes.Length; i++)
            {
                DrawArc arc = Primes[i] as DrawArc;
                if (arc != null)
                {
                    float middle = arc.StartAngleRaw + arc.SweepAngle / 2f;
                    float radius = Inside(outline, ArcPoint(arc, arc.Radius - amount, middle)) == amount > 0 ? arc.Radius - amount : arc.Radius + amount;
                    result[i] = new DrawArc(arc.CenterX, arc.CenterY, radius, arc.StartAngleRaw, arc.EndAngleRaw, arc.LineWidth, arc.LineColor, arc.LineStyle);
                    continue;
                }
                DrawLine line = (DrawLine)Primes[i];
                double length = Math.Sqrt(Math.Pow(line.X2 - line.X1, 2) + Math.Pow(line.Y2 - line.Y1, 2));
                float nx = length == 0 ? 0 : (float)((line.Y2 - line.Y1) / length), ny = length == 0 ? 0 : (float)(-(line.X2 - line.X1) / length);
                PointF probe = new PointF((line.X1 + line.X2) / 2 + nx * amount, (line.Y1 + line.Y2) / 2 + ny * amount);
                float side = Inside(outline, probe) == amount > 0 ? amount : -amount;
                result[i] = new DrawLine(line.X1 + nx * side, line.Y1 + ny * side, line.X2 + nx * side, line.Y2 + ny * side, line.LineWidth, line.LineColor, line.LineStyle);
            }
            for (int i = 0; i < result.Length && result.Length > 1; i++)
            {
                DrawLine a = result[i] as DrawLine, b = result[(i + 1) % result.Length] as DrawLine;
                PointF cross;
                if (a != null && b != null && Crossing(a, b, out cross))
                {
                    result[i] = new DrawLine(a.X1, a.Y1, cross.X, cross.Y, a.LineWidth, a.LineColor, a.LineStyle);
                    result[(i + 1) % result.Length] = new DrawLine(cross.X, cross.Y, b.X2, b.Y2, b.LineWidth, b.LineColor, b.LineStyle);
                }
            }
            return result;
        }

        private static PointF ArcPoint(DrawArc Arc, float Radius, float Degrees)
        {
            double radians = Degrees * Math.PI / 180;
            return new PointF(Arc.CenterX + Radius * (float)Math.Cos(radians), Arc.CenterY + Radius * (float)Math.Sin(radians));
        }

        private static bool Inside(List<PointF> Outline, PointF Point)
        {
            bool inside = false;
            for (int i = 0, j = Outline.Count - 1; i < Outline.Count; j = i++)
                if ((Outline[i].Y > Point.Y) != (Outline[j].Y > Point.Y)
                    && Point.X < (Outline[j].X - Outline[i].X) * (Point.Y - Outline[i].Y) / (Outline[j].Y - Outline[i].Y) + Outline[i].X)
                    inside = !inside;
            return inside;
        }

        private static bool Crossing(DrawLine A, DrawLine B, out PointF Cross)
        {
            double d = (A.X2 - A.X1) * (B.Y2 - B.Y1) - (A.Y2 - A.Y1) * (B.X2 - B.X1);
            Cross = PointF.Empty;
            if (Math.Abs(d) < 1e-9)
                return false;
            double t = ((B.X1 - A.X1) * (B.Y2 - B.Y1) - (B.Y1 - A.Y1) * (B.X2 - B.X1)) / d;
            Cross = new PointF((float)(A.X1 + t * (A.X2 - A.X1)), (float)(A.Y1 + t * (A.Y2 - A.Y1)));
            return true;
        }
    }
}
