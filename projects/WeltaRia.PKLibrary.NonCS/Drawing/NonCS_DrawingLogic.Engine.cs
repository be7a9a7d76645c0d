using System.Collections.Generic;
using System.Drawing;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// The drawing engine's steps that the brand's WindowDrawing overrides, which no project holds: a unit is drawn
    /// by WindowDrawMe (the unit's own hook, as WRAP1 hands its wrapping to WrappingDrawMe) between
    /// its before and after hooks: the drawing information's parameters, then the unit's outline
    /// and glass, then its grille pattern's bars. The cross-section, stile and rail and other
    /// detail steps draw nothing by themselves.
    /// </summary>
    public partial class NonCS_DrawingLogic
    {
        /// <summary>A cross-section of the units, as the cross-section steps hand it on.</summary>
        public class CrossSectionDetail
        {
        }

        /// <summary>Draws the unit afresh into its prime container, as library 220's class is asked by the unit.</summary>
        public virtual void WindowDrawMe(AWindow window)
        {
            window.oPC.ClearPrimes();
            BeforeWindowDrawMe(window);
            if (ValidForDrawing(window))
            {
                DrawingInformation info = new DrawingInformation { DrawUnit = true };
                GetParametricName(window, ref info);
                GetParameters(window, ref info, 0);
                GetOperationParameters(window, ref info);
                GetProportionParameters(window, ref info);
                GetGlassOffsetParameters(window, ref info);
                GetDLOOffsetParameters(window, ref info);
                GetAdditionalDetailsOffsetParameters(window, ref info);
                GetGlassCount(window, ref info);
                if (info.DrawUnit)
                    DrawUnit(window, ref info);
                foreach (LayerContainer layer in window.oPC.oLayers)
                    SetDrawingLayerOrder(layer, window);
                OldDrawingLogic(window, 0);
            }
            AfterWindowDrawMe(window);
        }

        /// <summary>Draws the wrapping, as WRAP1 hands it to library 220's class.</summary>
        public virtual void WrappingDrawMe(AVSAWrapping SourceWrap)
        {
            IndexedWrappingDrawMe(SourceWrap, 0);
        }

        public virtual void BeforeWindowDrawMe(AWindow window) { }
        public virtual void BeforeIndexedWindowDrawMe(AWindow SourceWindow, int DrawSection) { }
        public virtual void BeforeSectionedWindowDrawMe(AWindow SourceWindow, DrawingSection DrawSection) { }
        public virtual void AfterWindowDrawMe(AWindow window) { }
        public virtual void AfterIndexedWindowDrawMe(AWindow SourceWindow, int DrawSection) { }
        public virtual void AfterSectionedWindowDrawMe(AWindow SourceWindow, DrawingSection DrawSection) { }

        /// <summary>The glass the unit is drawn with: its own.</summary>
        public virtual void GetGlassCount(AWindow window, ref DrawingInformation DrawingInfo)
        {
            DrawingInfo.GlassCount = window.glass.Count;
        }

        public virtual void GetProportionParameters(AWindow window, ref DrawingInformation DrawingInfo) { }
        public virtual void GetGlassOffsetParameters(AWindow window, ref DrawingInformation DrawingInfo) { }
        public virtual void GetDLOOffsetParameters(AWindow window, ref DrawingInformation DrawingInfo) { }
        public virtual void GetAdditionalDetailsOffsetParameters(AWindow window, ref DrawingInformation DrawingInfo) { }

        /// <summary>
        /// The unit's outline ("Frame"), its glass ("Glass") and its grille pattern's bars, each
        /// bar through DrawGrilleBar; the drawn glass is the drawing's final glass list.
        /// </summary>
        public virtual void DrawUnit(AWindow window, ref DrawingInformation DrawingInfo)
        {
            LayerContainer frame = new LayerContainer("Frame");
            frame.AddPrime(new DrawRectangle(window.StartX, window.StartY, window.Width, window.Height, 0, Color.Black));
            window.oPC.AddLayer(frame);
            DrawingInfo.FinalGlassList = new GlassList();
            LayerContainer glassLayer = new LayerContainer("Glass");
            foreach (Glass oGlass in window.glass)
            {
                glassLayer.AddPrime(new DrawRectangle(oGlass.StartX, oGlass.StartY, oGlass.Width, oGlass.Height, 0, Color.Blue));
                DrawingInfo.FinalGlassList.Add(oGlass);
            }
            window.oPC.AddLayer(glassLayer);
            AGrillePattern pattern = window.Grillepattern;
            if (pattern != null)
            {
                pattern.oPC.ClearPrimes();
                foreach (GrilleBar bar in pattern.GrilleBars)
                    DrawGrilleBar(bar, window.Grilleapp, pattern);
            }
        }

        /// <summary>
        /// Draws the bar into its own prime container, on a "Grilles" layer: its outline segments (an arc's in degrees from its start through its sweep), or
        /// the line from its drawn start to its drawn end when it has none.
        /// </summary>
        public virtual void DrawGrilleBar(GrilleBar bar, AGrilleApp app, AGrillePattern pat)
        {
            bar.oPC.ClearPrimes();
            LayerContainer layer = new LayerContainer("Grilles");
            foreach (object segment in bar.GrilleBarSegments)
            {
                LineSegment line = segment as LineSegment;
                RadiusSegment arc = segment as RadiusSegment;
                if (line != null)
                    layer.AddPrime(new DrawLine(line.StartX, line.StartY, line.EndX, line.EndY, 0, Color.Black));
                else if (arc != null)
                    layer.AddPrime(DrawArc.GenerateFromAbsoluteStartEndAngles(arc.CenterX, arc.CenterY, arc.Radius, (float)(arc.StartAngle * 180 / System.Math.PI), (float)((arc.StartAngle + arc.EndAngle) * 180 / System.Math.PI), false, 0, Color.Black, 0));
            }
            if (layer.oPrimes.Count == 0)
                layer.AddPrime(new DrawLine(bar.DrawStartX, bar.DrawStartY, bar.DrawEndX, bar.DrawEndY, 0, Color.Black));
            bar.oPC.AddLayer(layer);
        }

        /// <summary>Labels each glass of the unit that IsGlassTempered finds tempered with a "T" at its middle, on a "Tempered" layer.</summary>
        protected void AddTemperedLabels(AWindow window)
        {
            LayerContainer layer = new LayerContainer("Tempered");
            foreach (Glass oGlass in window.glass)
            {
                if (IsGlassTempered(window, oGlass))
                    layer.AddPrime(new DrawText(oGlass.StartX + oGlass.Width / 2, oGlass.StartY + oGlass.Height / 2, 1, Color.Black, "T", "Arial"));
            }
            if (layer.oPrimes.Count > 0)
                window.oPC.AddLayer(layer);
        }

        /// <summary>A rectangle's outline from (X, Y): its top, right, bottom and left sides, in that order.</summary>
        protected SegmentList DrawRectangleSegments(float X, float Y, float Width, float Height)
        {
            SegmentList segments = new SegmentList();
            segments.AddLineSegment(X, Y, X + Width, Y);
            segments.AddLineSegment(X + Width, Y, X + Width, Y + Height);
            segments.AddLineSegment(X + Width, Y + Height, X, Y + Height);
            segments.AddLineSegment(X, Y + Height, X, Y);
            return segments;
        }

        /// <summary>The segments moved by (X, Y).</summary>
        protected SegmentList MoveSegmentList(float X, float Y, SegmentList Segments)
        {
            SegmentList moved = new SegmentList();
            foreach (object segment in Segments)
            {
                LineSegment line = segment as LineSegment;
                RadiusSegment arc = segment as RadiusSegment;
                if (line != null)
                    moved.AddLineSegment(line.StartX + X, line.StartY + Y, line.EndX + X, line.EndY + Y);
                else if (arc != null)
                    moved.AddRadiusSegment(arc.Radius, arc.CenterX + X, arc.CenterY + Y, arc.StartAngle, arc.EndAngle);
            }
            return moved;
        }

        /// <summary>The segments turned about (X, Y) by Angle (radians).</summary>
        protected SegmentList RotateSegmentList(float X, float Y, double Angle, SegmentList Segments)
        {
            SegmentList turned = new SegmentList();
            float cos = (float)System.Math.Cos(Angle), sin = (float)System.Math.Sin(Angle);
            System.Func<float, float, PointF> turn = (px, py) => new PointF(X + (px - X) * cos - (py - Y) * sin, Y + (px - X) * sin + (py - Y) * cos);
            foreach (object segment in Segments)
            {
                LineSegment line = segment as LineSegment;
                RadiusSegment arc = segment as RadiusSegment;
                if (line != null)
                {
                    PointF start = turn(line.StartX, line.StartY), end = turn(line.EndX, line.EndY);
                    turned.AddLineSegment(start.X, start.Y, end.X, end.Y);
                }
                else if (arc != null)
                {
                    PointF center = turn(arc.CenterX, arc.CenterY);
                    turned.AddRadiusSegment(arc.Radius, center.X, center.Y, arc.StartAngle + (float)Angle, arc.EndAngle);
                }
            }
            return turned;
        }

        public virtual void IndexedDrawGrilleBar(GrilleBar bar, AGrilleApp app, AGrillePattern pat, int DrawSection)
        {
            DrawGrilleBar(bar, app, pat);
        }

        public virtual void SectionedDrawGrilleBar(GrilleBar bar, AGrilleApp app, AGrillePattern pat, DrawingSection DrawSection)
        {
            DrawGrilleBar(bar, app, pat);
        }

        public virtual void CommonDrawMe(AVSACommon SourceCommon) { }
        public virtual void IndexedCommonDrawMe(AVSACommon SourceCommon, int DrawSection) { }
        public virtual void SectionedCommonDrawMe(AVSACommon SourceCommon, DrawingSection DrawSection) { }
        public virtual void IndexedWrappingDrawMe(AVSAWrapping SourceWrap, int DrawSection) { }
        protected virtual void DrawAngledUnitTopDownView(AVSACommon SourceCommon) { }
        protected virtual void DrawBowBaySection(AVSACommon SourceCommon) { }
        protected virtual void DrawUEFWindow(AWindow window) { }
        public virtual bool IsGlassTempered(AWindow SourceWindow, Glass SourceGlass) { return false; }
        public virtual void SetDrawingLayerOrder(LayerContainer CurrentLayer, AWindow CurrentWindow) { }
        public virtual void OldDrawingLogic(AWindow window, int DrawSection) { }

        public virtual List<CrossSectionDetail> GetCrossSectionDetails(AWindow SourceWindow) { return new List<CrossSectionDetail>(); }
        public virtual bool CrossSectionDetailsEqual(CrossSectionDetail SourceDetail, CrossSectionDetail CompairDetail, List<SubUnitTypes> SubUnitTypeToCheck) { return SourceDetail == CompairDetail; }
        public virtual void CrossSectionedElevationDrawingLogic(AWindow[] SourceWindows, PrimeContainer CommonPC, DrawingSection ds) { }
        public virtual void StandardCrossSectionedElevationDrawingLogic(AWindow[] SourceWindows, PrimeContainer CommonPC, DrawingSection ds) { }
        public virtual DrawingSection GetCrossSectionedElevationDrawingSection() { return null; }
        public virtual DrawingSection GetCrossSectionDrawingSection() { return null; }
        public virtual double GetCrossSectionBorderMarginOffset() { return 0; }
        public virtual List<AAdvacnedDrawingParametric> GetCrossSectionADPs(CrossSectionDetail SourceDetail, ref Dictionary<AAdvacnedDrawingParametric, AWindow> ADPToWindowList) { return new List<AAdvacnedDrawingParametric>(); }
        public virtual List<IComponent> GetCurrentDetailComponents(DrawingSection DrawSection, AVSACommon oC) { return new List<IComponent>(); }
        public virtual bool GFWOffsets(AAdvacnedDrawingParametric ADP, AWindow window) { return false; }
        protected virtual OffsetSettings GetOffsetsStileRailBeadingDetail(AWindow panel, ref DrawingOffsetList lOffsets, string StickingOptionName, int DetailNumber) { return null; }
        protected virtual OffsetSettings GetOffsetsStileRailPanelPrefit(AWindow panel, ref DrawingOffsetList lOffsets) { return null; }
        protected virtual OffsetSettings GetOffsetsStileRailRaisedDetail(AWindow panel, ref DrawingOffsetList lOffsets, string PanelTypeName, int DetailNumber) { return null; }
    }
}
