using System;
using System.Collections.Generic;
using System.Drawing;

namespace WeltaRia
{
    /// <summary>
    /// How the CNC cuts crossing grille bars, shared by the group's join (AWindowGroup.CombineGrilleBars)
    /// and the PK library's (GrilleBarRemoval): a line is split where another bar's outline crosses it and
    /// the pieces inside another bar are dropped.
    /// </summary>
    public static class GrilleBarCutting
    {
        /// <summary>A bar's outline as a closed polygon: each line's start, each arc in 16 steps.</summary>
        public static List<PointF> Outline(GrilleBar bar)
        {
            var points = new List<PointF>();
            foreach (ISegment segment in bar.GrilleBarSegments)
            {
                RadiusSegment arc = segment as RadiusSegment;
                if (arc == null)
                    points.Add(new PointF(segment.GetStartPoint().X, segment.GetStartPoint().Y));
                else
                    for (int step = 0; step < 16; step++)
                    {
                        double angle = arc.StartAngle + arc.EndAngle * step / 16;
                        points.Add(new PointF((float)(arc.CenterX + arc.Radius * Math.Cos(angle)), (float)(arc.CenterY + arc.Radius * Math.Sin(angle))));
                    }
            }
            return points;
        }

        /// <summary>Whether the point lies inside the outline of a bar other than the one named.</summary>
        public static bool InsideAnother(Dictionary<GrilleBar, List<PointF>> outlines, GrilleBar bar, PointF point)
        {
            foreach (var other in outlines)
            {
                if (other.Key == bar || other.Value.Count < 3) continue;
                bool inside = false;
                for (int i = 0; i < other.Value.Count; i++)
                {
                    PointF a = other.Value[i], b = other.Value[(i + 1) % other.Value.Count];
                    if ((a.Y > point.Y) != (b.Y > point.Y) && point.X < a.X + (point.Y - a.Y) * (b.X - a.X) / (b.Y - a.Y)) inside = !inside;
                }
                if (inside) return true;
            }
            return false;
        }

        /// <summary>Whether an arc's middle lies inside another bar (an arc is kept whole or dropped).</summary>
        public static bool ArcInsideAnother(Dictionary<GrilleBar, List<PointF>> outlines, GrilleBar bar, RadiusSegment arc)
        {
            double half = arc.StartAngle + arc.EndAngle / 2;
            return InsideAnother(outlines, bar, new PointF((float)(arc.CenterX + arc.Radius * Math.Cos(half)), (float)(arc.CenterY + arc.Radius * Math.Sin(half))));
        }

        /// <summary>
        /// The pieces of the bar's line from start to end that are kept, as (from, to) fractions of the line:
        /// cut where other bars' outlines cross it, the pieces inside another bar left out.
        /// </summary>
        public static List<KeyValuePair<double, double>> KeptPieces(Dictionary<GrilleBar, List<PointF>> outlines, GrilleBar bar, PointF start, PointF end)
        {
            double dx = end.X - start.X, dy = end.Y - start.Y;
            var cuts = new List<double> { 0.0, 1.0 };
            foreach (var other in outlines)
            {
                if (other.Key == bar) continue;
                for (int i = 0; i < other.Value.Count; i++)
                {
                    PointF a = other.Value[i], b = other.Value[(i + 1) % other.Value.Count];
                    double ex = b.X - a.X, ey = b.Y - a.Y, denominator = dx * ey - dy * ex;
                    if (Math.Abs(denominator) < 0.000001) continue;
                    double t = ((a.X - start.X) * ey - (a.Y - start.Y) * ex) / denominator;
                    double u = ((a.X - start.X) * dy - (a.Y - start.Y) * dx) / denominator;
                    if (t > 0 && t < 1 && u >= 0 && u <= 1) cuts.Add(t);
                }
            }
            cuts.Sort();
            var kept = new List<KeyValuePair<double, double>>();
            for (int i = 0; i < cuts.Count - 1; i++)
            {
                double middle = (cuts[i] + cuts[i + 1]) / 2;
                if (cuts[i + 1] - cuts[i] < 0.000001 || InsideAnother(outlines, bar, new PointF((float)(start.X + dx * middle), (float)(start.Y + dy * middle)))) continue;
                kept.Add(new KeyValuePair<double, double>(cuts[i], cuts[i + 1]));
            }
            return kept;
        }
    }
}
