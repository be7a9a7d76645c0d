using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia
{
    /// <summary>A true divided lite: a pane of a glass between its bars, its outline in its primes.</summary>
    public class TDLGlass : Glass
    {
    }

    public class TDLGlassList : ArrayList
    {
    }

    public partial class Glass
    {
        /// <summary>The true divided lites last generated for the glass.</summary>
        public TDLGlassList TDLGlass { get; } = new TDLGlassList();

        /// <summary>
        /// The glass's daylight opening divided by its straight bars into true divided lites, each
        /// inset OffsetFromGlass from the opening's edges and OffsetFromCLGrille from a bar's
        /// center line; kept as the glass's TDLGlass.
        /// </summary>
        public TDLGlassList GenerateTDLGlass(GrilleBarList Bars, float OffsetFromGlass, float OffsetFromCLGrille)
        {
            TDLGlassList panes = Divide(Bars, OffsetFromGlass, OffsetFromCLGrille, 0, 0);
            TDLGlass.Clear();
            TDLGlass.AddRange(panes);
            return panes;
        }

        /// <summary>The lites (not inset) at least MinWidth wide and MinHeight high; kept as the glass's TDLGlass when Keep.</summary>
        public TDLGlassList GenerateTDLGlass(GrilleBarList Bars, float MinWidth, float MinHeight, bool Keep)
        {
            TDLGlassList panes = Divide(Bars, 0, 0, MinWidth, MinHeight);
            if (Keep)
            {
                TDLGlass.Clear();
                TDLGlass.AddRange(panes);
            }
            return panes;
        }

        // The opening cut at each vertical and horizontal bar's center line.
        private TDLGlassList Divide(GrilleBarList Bars, float OffsetFromGlass, float OffsetFromCLGrille, float MinWidth, float MinHeight)
        {
            List<float> xs = new List<float> { DOStartX, DOStartX + DOWidth }, ys = new List<float> { DOStartY, DOStartY + DOHeight };
            foreach (GrilleBar bar in Bars)
            {
                if (bar.Radius != 0)
                    continue;
                if (Math.Abs(bar.DrawStartX - bar.DrawEndX) < 0.0001 && bar.DrawStartX > xs[0] && bar.DrawStartX < xs[1])
                    xs.Add(bar.DrawStartX);
                else if (Math.Abs(bar.DrawStartY - bar.DrawEndY) < 0.0001 && bar.DrawStartY > ys[0] && bar.DrawStartY < ys[1])
                    ys.Add(bar.DrawStartY);
            }
            xs.Sort();
            ys.Sort();
            TDLGlassList panes = new TDLGlassList();
            for (int i = 0; i + 1 < xs.Count; i++)
                for (int j = 0; j + 1 < ys.Count; j++)
                {
                    float left = xs[i] + (i == 0 ? OffsetFromGlass : OffsetFromCLGrille), right = xs[i + 1] - (i + 2 == xs.Count ? OffsetFromGlass : OffsetFromCLGrille);
                    float top = ys[j] + (j == 0 ? OffsetFromGlass : OffsetFromCLGrille), bottom = ys[j + 1] - (j + 2 == ys.Count ? OffsetFromGlass : OffsetFromCLGrille);
                    if (right - left <= Math.Max(MinWidth, 0.0001F) || bottom - top <= Math.Max(MinHeight, 0.0001F))
                        continue;
                    TDLGlass pane = new TDLGlass { GlassShape = GlassShape, GlassFacing = GlassFacing, DOStartX = left, DOStartY = top, DOWidth = right - left, DOHeight = bottom - top };
                    pane.StartX = left;
                    pane.StartY = top;
                    pane.Width = right - left;
                    pane.Height = bottom - top;
                    LayerContainer outline = new LayerContainer("TDL");
                    PointF[] corners = { new PointF(left, top), new PointF(right, top), new PointF(right, bottom), new PointF(left, bottom) };
                    for (int k = 0; k < 4; k++)
                    {
                        pane.DOSegments.AddLineSegment(corners[k].X, corners[k].Y, corners[(k + 1) % 4].X, corners[(k + 1) % 4].Y);
                        outline.AddPrime(new DrawLine(corners[k].X, corners[k].Y, corners[(k + 1) % 4].X, corners[(k + 1) % 4].Y, 0, Color.Black));
                    }
                    pane.oPC.AddLayer(outline);
                    panes.Add(pane);
                }
            return panes;
        }
        /// <summary>The way a pattern's bars run, or the side they start from.</summary>
        public enum Direction
        {
            none,
            horizontal,
            vertical,
            Left,
            Right,
            LeftAndRight,
            LeftToRight,
            RightToLeft
        }

        /// <summary>The kind of gothic arch a pattern draws at the pane's head.</summary>
        public enum Gothic
        {
            Standard,
            Flat,
            Divided,
            Undivided,
            undividedbottom
        }
    }
}
