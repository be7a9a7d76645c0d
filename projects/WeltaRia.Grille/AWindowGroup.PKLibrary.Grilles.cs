using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>
        /// The grille bars of all the group's units as one prime container whose "Combined Grille" layer
        /// holds a line or an arc for each bar segment, joined as the CNC cuts crossing bars (as the PK
        /// library's GrilleBarRemoval joins a pattern's): a line is split where another bar's outline
        /// crosses it and the pieces inside another bar are dropped; an arc is kept whole unless its
        /// middle lies inside another bar. The flag its caller passes (False) is named by no part; the
        /// layer is the same either way.
        /// </summary>
        public ArrayList CombineGrilleBars(bool Flag)
        {
            var outlines = new Dictionary<GrilleBar, List<PointF>>();
            foreach (AWindowset windowset in WindowSets)
                foreach (AWindow window in windowset.Windows)
                    if (window.Grillepattern != null)
                        foreach (GrilleBar bar in window.Grillepattern.GrilleBars)
                            outlines[bar] = Outline(bar);
            LayerContainer layer = new LayerContainer("Combined Grille");
            foreach (GrilleBar bar in outlines.Keys)
                foreach (ISegment segment in bar.GrilleBarSegments)
                {
                    RadiusSegment arc = segment as RadiusSegment;
                    if (arc == null)
                    {
                        Point start = segment.GetStartPoint(), end = segment.GetEndPoint();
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
                        for (int i = 0; i < cuts.Count - 1; i++)
                        {
                            double middle = (cuts[i] + cuts[i + 1]) / 2;
                            if (cuts[i + 1] - cuts[i] < 0.000001 || InsideAnother(outlines, bar, new PointF((float)(start.X + dx * middle), (float)(start.Y + dy * middle)))) continue;
                            layer.AddPrime(new DrawLine((float)(start.X + dx * cuts[i]), (float)(start.Y + dy * cuts[i]), (float)(start.X + dx * cuts[i + 1]), (float)(start.Y + dy * cuts[i + 1])));
                        }
                        continue;
                    }
                    double half = arc.StartAngle + arc.EndAngle / 2;
                    if (InsideAnother(outlines, bar, new PointF((float)(arc.CenterX + arc.Radius * Math.Cos(half)), (float)(arc.CenterY + arc.Radius * Math.Sin(half))))) continue;
                    double from = arc.StartAngle, to = arc.StartAngle + arc.EndAngle;
                    if (to < from) { double turn = from; from = to; to = turn; }
                    layer.AddPrime(new DrawArc(arc.CenterX, arc.CenterY, arc.Radius, (float)(from * 180 / Math.PI), (float)(to * 180 / Math.PI), 0, Color.Black));
                }
            PrimeContainer container = new PrimeContainer();
            container.AddLayer(layer);
            return new ArrayList { container };
        }

        /// <summary>A bar's outline as a closed polygon: each line's start, each arc in 16 steps.</summary>
        private static List<PointF> Outline(GrilleBar bar)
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
        private static bool InsideAnother(Dictionary<GrilleBar, List<PointF>> outlines, GrilleBar bar, PointF point)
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
    }
}
