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
                            outlines[bar] = GrilleBarCutting.Outline(bar);
            LayerContainer layer = new LayerContainer("Combined Grille");
            foreach (GrilleBar bar in outlines.Keys)
                foreach (ISegment segment in bar.GrilleBarSegments)
                {
                    RadiusSegment arc = segment as RadiusSegment;
                    if (arc == null)
                    {
                        PointF start = segment.GetStartPoint(), end = segment.GetEndPoint();
                        float dx = end.X - start.X, dy = end.Y - start.Y;
                        foreach (var piece in GrilleBarCutting.KeptPieces(outlines, bar, start, end))
                            layer.AddPrime(new DrawLine((float)(start.X + dx * piece.Key), (float)(start.Y + dy * piece.Key), (float)(start.X + dx * piece.Value), (float)(start.Y + dy * piece.Value)));
                        continue;
                    }
                    if (GrilleBarCutting.ArcInsideAnother(outlines, bar, arc)) continue;
                    double from = arc.StartAngle, to = arc.StartAngle + arc.EndAngle;
                    if (to < from) { double turn = from; from = to; to = turn; }
                    layer.AddPrime(new DrawArc(arc.CenterX, arc.CenterY, arc.Radius, (float)(from * 180 / Math.PI), (float)(to * 180 / Math.PI), 0, Color.Black));
                }
            PrimeContainer container = new PrimeContainer();
            container.AddLayer(layer);
            return new ArrayList { container };
        }
    }
}
