using System;
using System.Collections;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>
        /// The grille bars of all the group's units as one prime container whose "Combined Grille" layer
        /// holds a line or an arc for each bar segment. The flag its caller passes (False) is named by no
        /// part; the layer is the same either way.
        /// </summary>
        public ArrayList CombineGrilleBars(bool Flag)
        {
            LayerContainer layer = new LayerContainer("Combined Grille");
            foreach (AWindowset windowset in WindowSets)
                foreach (AWindow window in windowset.Windows)
                {
                    if (window.Grillepattern == null) continue;
                    foreach (GrilleBar bar in window.Grillepattern.GrilleBars)
                        foreach (ISegment segment in bar.GrilleBarSegments)
                        {
                            RadiusSegment arc = segment as RadiusSegment;
                            if (arc == null)
                            {
                                Point start = segment.GetStartPoint(), end = segment.GetEndPoint();
                                layer.AddPrime(new DrawLine(start.X, start.Y, end.X, end.Y));
                                continue;
                            }
                            double from = arc.StartAngle, to = arc.StartAngle + arc.EndAngle;
                            if (to < from) { double turn = from; from = to; to = turn; }
                            layer.AddPrime(new DrawArc(arc.CenterX, arc.CenterY, arc.Radius, (float)(from * 180 / Math.PI), (float)(to * 180 / Math.PI), 0, Color.Black));
                        }
                }
            PrimeContainer container = new PrimeContainer();
            container.AddLayer(layer);
            return new ArrayList { container };
        }
    }
}
