/*
 * Draws line, bar and area series in three views: flat 2D, View3D (2D with perspective depth) and
 * Real3D. PreRender works out the axis data range from the series' minimum and maximum values,
 * summing them when stacked, and pushes it to the axes. InitializeDataRange and MapData prepare
 * the first range and the value grid. Each dispatcher routes a series by its chart type to a line,
 * bar or area routine, and these routines also register hit-test regions for tooltips. Event
 * handlers resize depth, re-bound the Y axis or invalidate the legend, and GetPrimaryLegendItems
 * builds one legend item per series.
 */
using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Styles;
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Utils.HitTest;
using Valdezo.Elements.Markers;
using Valdezo.Charts.Line;
using Valdezo.Glib.Axis;
using Valdezo.Elements.Background;

namespace Valdezo.Charts.Multiple
{
    /// <summary>
    /// MultipleChart is basic chart class for line,bar and area chart type
    /// </summary>
    /// <remarks>This derived from BaseChart class</remarks>
    public sealed partial class MultipleChart : BaseChart
    {
        /// <summary>
        /// Created in InitializeComponent and disposed in Dispose only when disposing is true.
        /// </summary>
        private System.ComponentModel.Container components = null;
        /// <summary>
        /// Filled by MapData: the first index runs over the source's column count and the second
        /// over its row count.
        /// </summary>
        private double[,] datapoint;
        /// <summary>
        /// Largest per-row sum across all columns, set by GetDataMaximum during
        /// InitializeDataRange; PreRender uses it as the Y maximum for single-series stacked
        /// charts.
        /// </summary>
        private double singleStackedMax = 0; 

        /// <summary>
        /// Runs InitializeComponent, turns on chart-area clipping, subscribes to the style's
        /// ClusterChanged and SeriesChanged events, binds the remaining events, then finishes with
        /// PostInitializeComponent.
        /// </summary>
        public MultipleChart(bool webmode)
            : base(webmode)
        {
            InitializeComponent();
            ClipChartArea = true;
            BaseChartStyle.ClusterChanged += new EventHandler(MultipleChart_ClusterChanged);
            BaseChartStyle.SeriesChanged += new EventHandler(MultipleChart_SeriesChanged);
            BindAllEvent();
            PostInitializeComponent();
         }

        /// <summary>
        /// Parameterless form passes false for webmode.
        /// </summary>
        public MultipleChart()
            : this(false) { }

        /// <summary>
        /// Used when no data is bound; supplies the Normal demo data set.
        /// </summary>
        protected override ValdezoDataSet InitializeDemoData()
        {
            return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Normal);
        }

        /// <summary>
        /// Managed components are released only on an explicit dispose; the base class is always
        /// given the call.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
                if (components != null) components.Dispose();

            base.Dispose(disposing);
        }

        /// <summary>
        /// Shortcut to the style's series collection, which PreRender scans for range and point
        /// counts.
        /// </summary>
        private SeriesCollection Series { get { return BaseChartStyle.Series; } }
        #region ChartObject Create method

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
        #endregion

        #region draw method

        /// <summary>
        /// Does nothing when ShowMarker is false. When MarkerShadow is on, a shadow marker is drawn
        /// first, 2 pixels right and down, in semi-transparent dark red. The real marker then goes
        /// on top at the unshifted point.
        /// </summary>
        private void Draw2DMarker(Graphics g, PointF[] data,Color seriesColor, MultipleProperties properties)
        {
            if (properties.ShowMarker ==true)
            {
                Marker marker = SetSeriesMarker(properties.MarkerType);
                Size s = SetMarkerSize(properties.MarkerSize, 0.0025f);
                Color lc = seriesColor;
                Point pp = Point.Empty;
                for (int i = 0; i < data.Length; i++)
                {

                    // Rounded to whole pixels because the marker draw call takes a Point.
                    pp = Point.Round(data[i]);
                    if (properties.MarkerShadow == true)//the marker has 3d effect
                    {
                        // Offset changes only this local copy; the real marker below rounds
                        // data[i] again and so is not shifted.
                        pp.Offset(2, 2);
                        marker.Draw(g, s, pp, Color.FromArgb(128, 128, 0, 0));
                    }
                    // Colour precedence: outline-same-colour or wireframe forces ForeColor, then
                    // per-point style colour for MultiColor, then the fill's back colour.
                    // Otherwise lc stays at seriesColor.
                    if (BaseChartStyle.OutLineSameColor==false && BaseChartStyle.ColorPalette.Wireframe==false)
                    {
                        if (properties.MultiColor == true)
                            lc = this.GetStyleColor(i);
                        else if (properties.FillStyle.IsDraw == true)
                            lc = properties.FillStyle.FillObject.BackColor;
                    }
                    else
                        lc = BaseChartStyle.ForeColor;
                    marker.Draw(g, s, Point.Round(data[i]), lc);
                }
            }
        }

        /// <summary>
        /// Bar and area routines receive the style's Stacked flag and the previous series' points,
        /// so stacked bars can start where the prior series ended. A chart type other than the
        /// three cases draws nothing.
        /// </summary>
        private void Draw2DSeries(Graphics g, PointF[] oldData, PointF[] data,
                                     int oldCount, int count, int seriesNumber, Color seriesColor, 
                                MultipleProperties properties)
        {
            switch (properties.Chart)//out chart type
            {
                case MultipleChartType.Line:
                    Draw2DLineSeries(g, data, seriesNumber, seriesColor, properties);
                    break;
                case MultipleChartType.Bar:
                    Draw2DBarSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
                    break;
                case MultipleChartType.Area:
                    Draw2DAreaSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
                    break;
            }
        }

        /// <summary>
        /// Pen precedence: ForeColor when outlines share one colour, then a brush from the fill
        /// style at its alpha, otherwise the plain series colour. Width comes from Tickness in
        /// every case.
        /// </summary>
        private void Draw2DLineSeries(Graphics g, PointF[] data, int seriesNumber,
                                       Color seriesColor, MultipleProperties properties)
        {
            Pen p =null;
            Graphics2D plot = Plot as Graphics2D;

            if (BaseChartStyle.OutLineSameColor == true)
                p = new Pen(BaseChartStyle.ForeColor, properties.Tickness);
            else if (properties.FillStyle.IsDraw == true)
                p = new Pen(properties.FillStyle.FillObject.GetBrush(properties.FillStyle.Alpha),properties.Tickness);
            else
                p = new Pen(seriesColor, properties.Tickness);

            //check if XAxis is inverted or not
            if (XAxisStyle.Inverted == true)
                Array.Reverse(data, 0, data.Length); //then resersed the coordinate

            // The dash style reaches the step, curve and straight paths only; DrawMultiColorLine
            // builds its own solid pen.
            p.DashStyle = properties.DashStyle;
            // Multi-colour drawing is ignored when OutLineSameColor is on, so such lines fall
            // through to the line-type branches.
            if (BaseChartStyle.OutLineSameColor == false && properties.MultiColor == true)
                DrawMultiColorLine(g, data, properties);
            else if (properties.LineType == LineSeriesType.StepLine)
                plot.DrawStepLines(g, p, data);
            else if (properties.LineType == LineSeriesType.Curved)

                plot.DrawCurve(g, p, data, properties.Tension / 100f);
            else
                plot.DrawLines(g, p, data);

            //Calculate ToolTip
            for (int i = 0; i < data.Length; i++)
            {
                PointF tp;
                Valdezo.Charts.DataPoint dp;
                // A new hit-test record is made each pass, but it is added only for non-empty data
                // points.
                Valdezo.Utils.HitTest.HitTestInfo hti = new HitTestInfo();

                // Looks up the label entry for this series and point index, so data point labels
                // must already be registered before drawing. Points with an empty entry get no
                // tooltip.
                dp = this.DataPointLabel.GetDataPoint(seriesNumber, i);
                if (dp.IsEmpty == false)
                {
                    // Array.Reverse above changed data in place, so with an inverted X axis point
                    // i is read from the mirrored slot. This keeps the region on the same value
                    // the label describes.
                    tp = XAxisStyle.Inverted ? data[data.Length - 1 - i] : data[i];
                    System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();
                    // The hit region is a 20 by 20 pixel circle centred on the point, so hovering
                    // within 10 pixels counts.
                    gp.AddEllipse(new RectangleF(tp.X - 10, tp.Y - 10, 20, 20));
                    hti.SetRegion(gp);
                    hti.ColumnNumber = dp.ColumnNumber;
                    hti.RowNumber = dp.RowNumber;
                    hti.ColumnLabel = dp.ColumnLabel;
                    hti.RowLabel = dp.RowLabel;
                    hti.Value = dp.Value;
                    ChartHitTest.Add(hti);
                }
            }
            // The pen was created in this method, so it is disposed here after both drawing and
            // tooltip work.
            p.Dispose();
        }

        /// <summary>
        /// Draws the whole line once per point, each time clipped to a vertical strip that starts
        /// at that point's X and is as wide as the first gap. Each strip is also intersected with
        /// the viewport and painted in style colour i. For points at X 50, 70 and 90 the strips are
        /// 50–70, 70–90 and 90–110. Reading data[1] means at least two points are needed.
        /// </summary>
        private void DrawMultiColorLine(Graphics g, PointF[] data, MultipleProperties properties)
        {
            RectangleF clip = new RectangleF(0, Plot.ViewportBound.Y,
                                               data[1].X - data[0].X, Plot.ViewportBound.Height);
            RectangleF pc = Plot.ViewportBound;
            Graphics2D plot = Plot as Graphics2D;
            Pen p = new Pen(BaseChartStyle.ForeColor, properties.Tickness);
            GraphicsContainer gc = null;
            Region r = null;

            for (int i = 0; i < data.Length; i++)
            {
                clip.X = data[i].X;
                r = new Region(clip);
                r.Intersect(pc);
                // BeginContainer saves the graphics state so the strip clip and the smoothing
                // settings set below are undone by EndContainer. Without it, each clip would carry
                // over to the next strip.
                gc = g.BeginContainer();
                g.Clip = r;
                g.SmoothingMode = SmoothingMode;
                g.TextRenderingHint = TextSmoothing;
                p.Color = GetStyleColor(i);
                if (properties.LineType == LineSeriesType.StepLine)
                    plot.DrawStepLines(g, p, data);
                else if (properties.LineType == LineSeriesType.Curved)

                    plot.DrawCurve(g, p, data, properties.Tension / 100f);
                else
                    plot.DrawLines(g, p, data);

                g.EndContainer(gc);
                // Each pass makes a new Region, so it is released before the next strip.
                r.Dispose();
            }
            p.Dispose();
        }

        /// <summary>
        /// Draws one rectangle per visible point, sets up its tooltip, fills it by the colour rules
        /// and then outlines it. Points whose X lies outside the viewport are skipped entirely.
        /// </summary>
        private void Draw2DBarSeries(Graphics g,PointF[] oldData, PointF[] data, int oldCount,
                                          int count, int seriesNumber, Color seriesColor,
                                          MultipleProperties properties, bool stacked)
        {
            RectangleF barpoint = RectangleF.Empty;
            // The first bar's width comes from the gap between the first two points, or one X unit
            // when there is a single point. Later bars use the gap to the previous point.
            float barWidth = data.Length > 1 ? (float)Math.Abs(data[1].X - data[0].X)
                                             : (float)Math.Abs(Plot.World2Screen(1, 0).X - Plot.World2Screen(0, 0).X);

            for (int i = 0; i < data.Length; i++)
            {
                if (data[i].X < Plot.ViewportBound.Left)
                    continue;
                if (data[i].X > Plot.ViewportBound.Right)
                    continue;

                // Later bars take their width from the gap to the previous point even if that
                // point was skipped as off-screen. For X 10, 40 and 60, the second bar is 30 wide
                // and the third is 20.
                if (i != 0)
                    barWidth = (float)Math.Abs(data[i].X - data[i - 1].X);

                //  Make a bar rectangle
                if (stacked==false || (stacked==true && seriesNumber==0))
                    barpoint = MakeBar(data[i], properties.BarSpacing, barWidth);
                else
                    barpoint = MakeBar(oldData[i],data[i], properties.BarSpacing, barWidth);

                // Bars with no height, where the value sits on the baseline, get neither a tooltip
                // nor any drawing.
                if (barpoint.Height <= 0 || barpoint.Width <= 0)
                    continue;

                // The tooltip region is the flat bar rectangle, and it is added before filling so
                // hit-testing does not depend on the fill mode.
                UpdateToolTip(barpoint, seriesNumber, i);
                // In wireframe mode no fill or cylinder shading is drawn, only the outline below.
                if (BaseChartStyle.ColorPalette.Wireframe == false)
                {
                    if (properties.MultiColor == true)
                        FillMultiColorBar(g, i, barpoint);
                    else if (properties.FillStyle.IsDraw == true )
                    {
                        properties.FillStyle.ApplyBackgroundStyle(g, Rectangle.Round(barpoint));
                    }
                    else
                    {
                        SolidBrush fillClr = new SolidBrush(seriesColor);
                        g.FillRectangle(fillClr, barpoint);
                        fillClr.Dispose();
                    }

                    // Cylinder shading is laid over the already filled bar, so it comes after
                    // every fill branch.
                    if (properties.CylinderBar ==true )
                        Draw2DCylinderShadow(g, barpoint, true);
                }
                // Wireframe and outline-same-colour both use a plain ForeColor pen; otherwise the
                // series' own border style draws at the fill's alpha.
                if (BaseChartStyle.ColorPalette.Wireframe == true || BaseChartStyle.OutLineSameColor == true)
                {
                    Pen linePen = new Pen(BaseChartStyle.ForeColor);
                    g.DrawRectangle(linePen, Rectangle.Round(barpoint));
                    linePen.Dispose();
                }
                else
                    properties.FillStyle.BorderObject.ApplyBorder(g, properties.FillStyle.Alpha,Rectangle.Round(barpoint));

            } //end for loop
        }

        /// <summary>
        /// Colour is chosen by the point index within the series, so the same category gets the
        /// same colour in every multi-colour series.
        /// </summary>
        private void FillMultiColorBar(Graphics g, int indexofValue, RectangleF bar)
        {
            Color barColor = GetStyleColor(indexofValue);
            SolidBrush fillClr = new SolidBrush(barColor);// Create brush
            g.FillRectangle(fillClr, bar);
            fillClr.Dispose();
        }

        /// <summary>
        /// Half-width is (100 - spacing - 1) / 200 of the slot width; for spacing 20 and a slot of
        /// 40 pixels that gives 15.8, so the bar is 31.6 wide and centred on the point. The bar
        /// runs from the point to the screen Y of world zero, which also handles negative values.
        /// When the Y axis is inverted, the top edge is pinned to the viewport top.
        /// </summary>
        private RectangleF MakeBar(PointF barpoint, int spacing, float barWidth)
        {
            float w = ((100 - spacing - 1) / 200f) * barWidth;
            float x = (float)(barpoint.X - w);
            float y = (float)Math.Min(barpoint.Y, (float)(Plot.World2Screen(0, 0).Y));
            float wd = w * 2;
            float ht = (float)Math.Abs(barpoint.Y - Plot.World2Screen(0, 0).Y);

            if (YAxisStyle.Inverted)
                y = (float)Plot.ViewportBound.Top;

            return new RectangleF(x, y, wd, ht);
        }

        /// <summary>
        /// Stacked form: same width rule, but the bar spans between the previous series' point and
        /// this series' point instead of the zero baseline.
        /// </summary>
        private RectangleF MakeBar(PointF basePoint, PointF barpoint, int spacing, float barWidth)
        {
            float w = ((100 - spacing - 1) / 200f) * barWidth;
            float x = (float)(barpoint.X - w);
            float y = (float)Math.Min(barpoint.Y, basePoint.Y);
            float wd = w * 2;
            float ht = (float)Math.Abs(barpoint.Y - basePoint.Y);

            return new RectangleF(x, y, wd, ht);
        }

        /// <summary>
        /// View3D counterpart of Draw2DSeries; it passes the same arguments to perspective
        /// routines.
        /// </summary>
        private void DrawView3DSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor,
                            MultipleProperties properties)
        {
            switch (properties.Chart)
            {
                case MultipleChartType.Line:
                    DrawView3DLineSeries(g, seriesNumber, data, seriesColor, properties);
                    break;
                case MultipleChartType.Bar:
                    DrawView3DBarSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
                    break;
                case MultipleChartType.Area:
                    DrawView3DAreaSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
                    break;
            }
        }

        /// <summary>
        /// Here numofSeries is the series index and numofseries the series count. With clustering,
        /// each series gets its own depth band: for 4 series, index 1 gets 50 to 75 and index 0
        /// gets 75 to 100. Without clustering, or with one series, every series spans 0 to 100.
        /// </summary>
        private void DrawView3DLineSeries(Graphics g, int numofSeries, PointF[] data, Color seriesColor, MultipleProperties properties)
        {
            Graphics2D plot = Plot as Graphics2D;
            float fromZOrder;
            float toZOrder;
            int numofseries = BaseChartStyle.Series.Count;
            // Band gap is a tenth of the band width, taken after integer division. For 3 series,
            // 100/3 is 33, so the gap is 3.3. Series.Count must be nonzero here.
            float barspacing = (float)(100 / numofseries * 0.1f);

            if (numofseries == 1 || BaseChartStyle.Cluster == false)
            {
                fromZOrder = 0;
                toZOrder = 100;
            }
            else
            {
                fromZOrder = (numofseries - numofSeries - 1) * (100 / numofseries);
                toZOrder = (numofseries - numofSeries) * (100 / numofseries);
            }
            // Wireframe mode only outlines the perspective shape with ForeColor; multi-colour and
            // fill styles are not used.
            if (BaseChartStyle.ColorPalette.Wireframe == true)
            {
                Pen p = new Pen(BaseChartStyle.ForeColor);
                if (properties.LineType == LineSeriesType.Continuous)
                    plot.DrawPerspectiveLines(g, p, data, BaseChartStyle.Depth,fromZOrder, toZOrder - barspacing);
                else if (properties.LineType == LineSeriesType.StepLine)
                    plot.DrawPerspectiveStepLines(g, p, data, BaseChartStyle.Depth,fromZOrder, toZOrder - barspacing);
                else if (properties.LineType == LineSeriesType.Curved)
                    plot.DrawPerspectiveCurves(g, p, data, properties.Tension / 100f, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing);
                
                p.Dispose();
            }
            else
            {
                // Filled mode picks colours per line type: the whole palette for MultiColor, the
                // fill style when IsDraw is set, otherwise a one-entry array with the series
                // colour. OutLineSameColor decides the edge colour inside the palette-based calls.
                if (properties.LineType == LineSeriesType.Continuous)
                {
                    if (properties.MultiColor == true)
                        plot.FillPerspectiveLines(g, data, BaseChartStyle.Depth,fromZOrder, toZOrder - barspacing, BaseChartStyle.ForeColor,
                                                   BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);
                    else if (properties.FillStyle.IsDraw ==true )
                        plot.FillPerspectiveLines(g, data, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, properties.FillStyle);
                    else
                        plot.FillPerspectiveLines(g, data, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, BaseChartStyle.ForeColor,
                                                   BaseChartStyle.OutLineSameColor, new Color[] { seriesColor });
                }
                else if (properties.LineType == LineSeriesType.StepLine)
                {
                    if (properties.MultiColor == true)
                        plot.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, BaseChartStyle.ForeColor,
                                                         BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);
                    else if (properties.FillStyle.IsDraw == true)
                        plot.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, properties.FillStyle);
                    else
                        plot.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, BaseChartStyle.ForeColor,
                                                        BaseChartStyle.OutLineSameColor, new Color[] { seriesColor });

                }
                else if (properties.LineType == LineSeriesType.Curved)
                {
                    if (properties.MultiColor == true)
                        plot.FillPerspectiveCurves(g, data, properties.Tension / 100f, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, BaseChartStyle.ForeColor,
                                                      BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);
                    else if (properties.FillStyle.IsDraw ==true )
                        plot.FillPerspectiveCurves(g, data, properties.Tension / 100f, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, properties.FillStyle);
                    else
                        plot.FillPerspectiveCurves(g, data, properties.Tension / 100f, BaseChartStyle.Depth, fromZOrder, toZOrder-barspacing, BaseChartStyle.ForeColor,
                                                      BaseChartStyle.OutLineSameColor, new Color[] { seriesColor });
                }
            }
            // Tooltips use the same depth band and tension as the drawing, so hit regions line up
            // with the drawn shape.
            UpdateView3DLineToolTip(data, numofSeries, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing, properties.LineType, properties.Tension / 100f);           
        }

        /// <summary>
        /// Same depth banding as DrawView3DLineSeries. Each visible bar becomes a perspective box
        /// or cylinder and gets a tooltip region from its projected outline.
        /// </summary>
        private void DrawView3DBarSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int numofSeries,
                                            Color seriesColor,
                                          MultipleProperties properties, bool stacked)
        {
            Graphics2D plot = Plot as Graphics2D;
            RectangleF barpoint = RectangleF.Empty;
            float fromZOrder;
            float toZOrder;
            int numofseries = BaseChartStyle.Series.Count;
            float barspacing = (float)(100 / numofseries * 0.1f);
            float barWidth = data.Length > 1 ? (float)Math.Abs(data[1].X - data[0].X)
                                             : (float)Math.Abs(Plot.World2Screen(1, 0).X - Plot.World2Screen(0, 0).X);

            if (numofseries == 1 || BaseChartStyle.Cluster == false)
            {
                fromZOrder = 0;
                toZOrder = 100;
            }
            else
            {
                fromZOrder = (numofseries - numofSeries - 1) * (100 / numofseries);
                toZOrder = (numofseries - numofSeries) * (100 / numofseries);
            }
            Pen linePen = null;
            for (int i = 0; i < data.Length; i++)
            {
                if (data[i].X < Plot.ViewportBound.Left)
                    continue;
                if (data[i].X > Plot.ViewportBound.Right)
                    continue;
                // Stacking is ignored when clustered, because each series then sits in its own
                // depth band and starts from the zero baseline. Otherwise later stacked series
                // start at the previous series' point.
                if (i != 0)
                    barWidth = (float)Math.Abs(data[i].X - data[i - 1].X);
                //  Draw a bar
                if (stacked==false || (stacked==true && numofSeries==0) || BaseChartStyle.Cluster==true)
                    barpoint = MakeBar(data[i], properties.BarSpacing, barWidth);
                else
                    barpoint = MakeBar(oldData[i], data[i], properties.BarSpacing, barWidth);
                if (barpoint.Width <= 0 || barpoint.Height <= 0)
                    continue;
                // The hit region is the projected cylinder or box outline, not the flat rectangle,
                // so hovering the depth faces also counts.
                if (properties.CylinderBar == true)
                    UpdateToolTip(plot.GetView3DCylinderSegment(barpoint, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing), numofSeries, i);
                else
                    UpdateToolTip(plot.GetView3DBoxSegment(barpoint, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing), numofSeries, i);
                
                if (BaseChartStyle.ColorPalette.Wireframe == true)
                {
                    // One pen is created on first use and reused for every bar, with its colour
                    // changed per bar for multi-colour series. It is disposed after the loop.
                    if (linePen == null)
                        linePen = new Pen(BaseChartStyle.ForeColor);
                    if (properties.MultiColor == true && BaseChartStyle.OutLineSameColor == false)
                        linePen.Color = GetStyleColor(i);

                    if (properties.CylinderBar == true)
                        plot.DrawCylinder(g, linePen, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth);
                    else
                        plot.DrawPerspectiveBox(g, linePen, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth);
                }
                else
                {
                    // Fill precedence matches the 2D bars: per-point style colour, then fill
                    // style, then series colour. The ForeColor and OutLineSameColor arguments
                    // decide the edge colour.
                    if (properties.MultiColor == true)
                    {
                        if (properties.CylinderBar == true)
                            plot.FillCylinder(g, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth,
                                            GetStyleColor(i), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
                        else
                            plot.FillPerspectiveBox(g, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth,
                                            GetStyleColor(i), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
                    }
                    else if (properties.FillStyle.IsDraw == true)
                    {
                        if (properties.CylinderBar == true)
                            plot.FillCylinder(g, properties.FillStyle, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth);
                        else
                            plot.FillPerspectiveBox(g, properties.FillStyle, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth);
                    }
                    else
                    {
                        if (properties.CylinderBar == true)
                            plot.FillCylinder(g, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth,
                                                seriesColor, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
                        else
                            plot.FillPerspectiveBox(g, barpoint, fromZOrder, toZOrder - barspacing, BaseChartStyle.Depth,
                                                  seriesColor, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
                    }
                }
            }
            if(linePen !=null)
                linePen.Dispose();

        }

        //draw Real3D chart
        private void DrawReal3DSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties)
        {
            // Real3D dispatcher; points here are full 3D coordinates, and no previous-series data
            // is passed, so Real3D does not stack.
            switch (properties.Chart)
            {
                case MultipleChartType.Line:
                    DrawReal3DLineSeries(g, data, seriesNumber, seriesColor, properties);
                    break;
                case MultipleChartType.Bar:
                    DrawReal3DBarSeries(g, data, seriesNumber, seriesColor, properties);
                    break;
                case MultipleChartType.Area:
                    DrawReal3DAreaSeries(g, data, seriesNumber, seriesColor, properties);
                    break;
            }
        }

        /// <summary>
        /// Draws one segment per pair of neighbouring points, so n points give n - 1 segments and
        /// fewer than two draw nothing. Every segment uses the same thickness and depth value. The
        /// curved case receives the whole array with the segment index.
        /// </summary>
        private void DrawReal3DLineSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor,
                                           MultipleProperties properties)
        {
            Graphics3D plot = Plot as Graphics3D;
           
            int numofPoints = data.Length;
            float thickness = 0.05f;
            Color fillColor, lineColor;

            // Fill starts as the series colour; the edge becomes ForeColor only when outlines
            // share one colour.
            lineColor = fillColor = seriesColor;

            if (BaseChartStyle.OutLineSameColor == true)
                lineColor = BaseChartStyle.ForeColor;

            plot.ComplexType = false;
            for (int i = 0; i < numofPoints - 1; i++)
            {
                if (properties.MultiColor == true)
                    fillColor = GetStyleColor(i);

                if (properties.LineType == LineSeriesType.Continuous)
                    Draw3DLine(g, plot, fillColor, lineColor, data[i], data[i + 1], thickness, 0.9f, seriesNumber, i);
                else if (properties.LineType == LineSeriesType.StepLine)
                    Draw3DLineStep(g, plot, fillColor, lineColor, data[i], data[i + 1], thickness, 0.9f, seriesNumber, i);
                else if (properties.LineType == LineSeriesType.Curved)
                    Draw3DCurveSeries(g, plot, fillColor, lineColor, data, properties.Tension / 100f, 0.9f, seriesNumber, i);
            }
        }

        /// <summary>
        /// Each bar is a box or cylinder whose half-thickness is (100 - spacing - 1) / 200 of one
        /// unit; spacing 20 gives 0.395. The shape rises from min(0, Z) by |Z|, so negative values
        /// extend below zero. Boxes fill the row from Y + 0.05 to Y + 0.95, and cylinders are
        /// centred at Y + 0.5.
        /// </summary>
        private void DrawReal3DBarSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties)
        {
            Graphics3D plot = Plot as Graphics3D;

            Point3DF p;
            Object3D cube;
            float barSize = 1;
            float tickness = (float)((100 - properties.BarSpacing - 1) / 200f * barSize);

            for (int i = 0; i < data.Length; i++)
            {
                if (properties.CylinderBar == true)
                {
                    p = new Point3DF(data[i].X, data[i].Y + 0.5f, (float)Math.Min(0, data[i].Z));
                    cube = new VCylinder(p, (float)Math.Abs(data[i].Z - 0), tickness, 30);
                }
                else
                {
                    p = new Point3DF(data[i].X - tickness, data[i].Y + 0.05f, (float)Math.Min(0, data[i].Z));
                    cube = new Cube(new Box3D(p, tickness * 2, 0.9f, (float)Math.Abs(data[i].Z - 0)));
                }
                // Set for each bar object, unlike the line routine, which sets it false once
                // before its loop.
                plot.ComplexType = true;
                if (properties.MultiColor == true)
                    cube.EdgeColor = cube.FillColor = GetStyleColor(i);
                else if (properties.FillStyle.IsDraw == true)
                {
                    cube.EdgeColor = properties.FillStyle.BorderObject.Color;
                    cube.FillColor = properties.FillStyle.FillObject.BackColor;
                }
                else
                    cube.EdgeColor = cube.FillColor = seriesColor;

                // OutLineSameColor overrides any edge colour chosen above, using the chart Style's
                // ForeColor.
                if (BaseChartStyle.OutLineSameColor == true)
                    cube.EdgeColor = this.Style.ForeColor;

                plot.DrawObject3D(g, cube, BaseChartStyle.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor, true);

                // Hit region is the projected path of the drawn 3D object.
                UpdateToolTip(plot.GetObject3DPath(cube), seriesNumber, i);
            }
        }

        #endregion

        #region Region Code
        /// <summary>
        /// Copies every value into the grid; the outer loop runs over the source's column count. So
        /// GetValue's first argument is used as a column index, the same way GetDataMaximum uses
        /// it.
        /// </summary>
        protected override void MapData(IValdezoData data)
        {
            int rowCount = data.GetColumnCount();
            int colCount = data.GetRowCount();

            datapoint = new double[rowCount, colCount];
            for (int row = 0; row < rowCount; row++)
            {
                for (int col = 0; col < colCount; col++)
                    datapoint[row, col] = data.GetValue(row, col);
            }
        }

        /// <summary>
        /// Recomputes the X, Y and, in Real3D, Z data ranges for axes set to automatic scale. It
        /// starts from the current range and writes back to the axes only when something was
        /// changed.
        /// </summary>
        protected override void PreRender()
        {
            float minX =CurrentDataRange.Left;
            float maxX =CurrentDataRange.Right;
            float minY = CurrentDataRange.Top;
            float maxY = CurrentDataRange.Bottom;
            float minZ = CurrentZDataRange.X;
            float maxZ = CurrentZDataRange.Y;
            bool minMaxChanged = false;

            bool stacked = BaseChartStyle.Stacked;
            // At least 1, even with no series, so later code that divides by the count has a
            // nonzero value.
            SeriesCount = Series.Count;
            if (SeriesCount <= 0)
                SeriesCount = 1;
           
            // Multi-series binding takes the range from each series' own Min, Max and Count, not
            // from the bound grid.
            if (BaseChartStyle.MultiDataBinding == true)	//For multiple series
            {
                double newMax = 0;
                double newMin = 0;
                double seriesValue = 0;

                // Despite the name, this ends up as the largest point count among the series, with
                // a floor of 2; series with 5 and 8 points give 8, so X runs 0 to 7.
                int minNumOfPoints = 2;
                // Stacked 2D or View3D charts add up the per-series minimums and maximums. Mins of
                // -2 and 1 with maxes of 10 and 6 give a range of -1 to 16.
                if (Series.Count > 0 && stacked==true && IsReal3D() == false)
                {
                    for (int i = 0; i < Series.Count; i++)
                    {
                        seriesValue = Series[i].Data.Min;
                        newMin += seriesValue;

                        seriesValue = Series[i].Data.Max;
                        newMax += seriesValue;

                        if (Series[i].Data.Count > minNumOfPoints)
                            minNumOfPoints = Series[i].Data.Count;
                    }
                }
                else
                {
                    // Unstacked charts, and all Real3D charts, take the overall minimum and
                    // maximum. Both start at 0, so the range always includes zero; positive-only
                    // data keeps a minimum of 0.
                    for (int i = 0; i < Series.Count; i++)
                    {
                        seriesValue = Series[i].Data.Min;
                        if (seriesValue < newMin)       // get minimum value
                            newMin = seriesValue;

                        seriesValue = Series[i].Data.Max;
                        if (seriesValue > newMax)
                            newMax = seriesValue;

                        if (Series[i].Data.Count > minNumOfPoints)
                            minNumOfPoints = Series[i].Data.Count;
                    }
                }
                // All-zero data gets 0 to 5 so the value axis is not collapsed to a single value.
                if (newMax == 0 && newMin == 0)
                    newMax = 5;

                // A stacked chart's value axis always starts at zero or below.
                if (stacked == true && newMin >0)
                    newMin = 0;

                // X is a category index from 0 to one less than the largest point count.
                if (XAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                {
                    //setting for X axis
                    maxX = minNumOfPoints - 1;
                    minX = 0;
                    minMaxChanged = true;
                }

                // In Real3D, Y holds series rows from 0 to SeriesCount and Z holds values. The
                // range is marked changed even when neither axis is automatic.
                if (IsReal3D() == true)
                {
                    if (YAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        maxY = SeriesCount;
                        minY = 0;
                    }
                    if (ZAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        maxZ = (float)newMax;
                        minZ = (float)newMin;
                    }
                    minMaxChanged = true;
                }
                else
                {
                    if (YAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        maxY = (float)newMax;
                        minY = (float)newMin;
                        minMaxChanged = true;
                    }
                }

                // Categories equal the largest series point count, with at least 2.
                CategoryCount = minNumOfPoints;
            }
            else //for single series
            {
                // Single-series charts restore the original X range only when the current width
                // differs from it.
                if (XAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                {   //when we need auto scaling and the range has change
                    if (CurrentDataRange.Width !=OriginalDataRange.Width)
                    {
                        maxX = OriginalDataRange.Right;
                        minX = OriginalDataRange.Left;
                        minMaxChanged = true;
                    }
                }
                // Category count is the integer part of the range width plus one: a width of 9
                // gives 10 categories.
                CategoryCount = (int)CurrentDataRange.Width + 1;
                if (IsReal3D() == true)
                {
                    if (YAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        maxY = SeriesCount;
                        minY = 0;
                        minMaxChanged = true;
                    }
                    if (ZAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        maxZ = OriginalZDataRange.Y;
                        minZ = OriginalZDataRange.X;
                        minMaxChanged = true;
                    }
                }
                else if (stacked == true)
                {
                    // A single-series stacked chart uses 0 to the largest row sum. This happens
                    // when Y is automatic, or when the current range is shorter than the original.
                    if (YAxisStyle.ScaleType == AxisScaleTypes.Automatic || 
                        CurrentDataRange.Height < OriginalDataRange.Height)
                    {
                        maxY = (float)this.singleStackedMax;
                        minY = 0;
                        minMaxChanged = true;
                    }
                }
                else
                {
                    // An unstacked single series falls back to the original Y range only if the
                    // current one has grown taller than it.
                    if (YAxisStyle.ScaleType == AxisScaleTypes.Automatic)
                    {
                        if (CurrentDataRange.Height > OriginalDataRange.Height)
                        {
                            maxY = OriginalDataRange.Bottom;
                            minY = OriginalDataRange.Top;
                            minMaxChanged = true;
                        }
                    }
                }
            }

            if (minMaxChanged == true)
            {
                // Top holds the minimum and Bottom the maximum, matching how they were read at the
                // start. Both X and Y axes get the same rectangle.
                CurrentDataRange = RectangleF.FromLTRB(minX, minY, maxX, maxY);
                XAxis.SetDataBound(CurrentDataRange);
                YAxis.SetDataBound(CurrentDataRange);
                if (IsReal3D() == true)
                {
                    CurrentZDataRange = new PointF(minZ, maxZ);
                    // Z bounds are passed maximum first.
                    ZAxis.SetDataBound(maxZ, minZ);
                }

                // Called only after a change, once the axes hold their new bounds.
                DataRangeManager();
            }
        }
        protected override void Pre_Layout()
        {
        }

        /// <summary>
        /// For each row index, sums the values across all columns and keeps the largest sum. The
        /// maximum starts at 0, so a negative-only grid gives 0. A row of 3, 4 and -2 sums to 5.
        /// </summary>
        private float GetDataMaximum(IValdezoData data)
        {
            int colCount = data.GetColumnCount();
            int rowCount = data.GetRowCount();
            float rowSum = 0;
            float stackedMax = 0;
            for (int y = 0; y < rowCount; y++)
            {
                rowSum = 0;
                for (int x = 0; x < colCount; x++)
                    rowSum += (float)data.GetValue(x, y);

                stackedMax = Math.Max(stackedMax, rowSum);
            }

            return stackedMax;
        }

        //initialize axis data bound
        protected override RectangleF InitializeDataRange(IValdezoData data)
        {
            RectangleF tempRectangle;

            // X spans 0 to one less than the row count. Y starts at the minimum when it is
            // negative, otherwise at zero; for min -3 and max 7, Y starts at -3 with height 10.
            double minValue = data.GetDataMin();

            // Worked out here, once per data binding, for PreRender's single-series stacked case.
            singleStackedMax = GetDataMaximum(data);
            
            // A single bound grid counts as one series.
            SeriesCount = 1;

            if (minValue < 0)
   
                tempRectangle = new RectangleF(0,(float)data.GetDataMin(),
                                            data.GetRowCount() - 1,(float)data.GetDataMax() - 
                                            (float)data.GetDataMin());   
            else
            tempRectangle = new RectangleF(0,0,
                            data.GetRowCount()-1,(float)data.GetDataMax());
            
            return tempRectangle;
        }

        /// <summary>
        /// After the base setup, X gets numeric labels named by series, while Y and Z show values.
        /// </summary>
        protected override void InitializeAxisDataRange(RectangleF dataRange)
        {
            base.InitializeAxisDataRange(dataRange);
            XAxis.LabelType = AxisLabelTypes.NumericLabel;
            XAxis.StringLabelType = StringLabelTypes.Series;
            YAxis.LabelType = AxisLabelTypes.ValueLabel;
            ZAxis.LabelType = AxisLabelTypes.ValueLabel;
        }

        protected override void Pre_AxisProperties()
        {
            // Turns off FitBorder on the X axis before axis properties are applied.
            this.XAxisStyle.FitBorder = false;
        }
        /// <summary>
        /// Maps a value through the first additional axis whose name matches exactly, using a
        /// case-sensitive Equals. When none matches, it maps through the Y axis. refAxisName must
        /// not be null, since Equals is called on it.
        /// </summary>
        private float CheckValueRef(string refAxisName,double dataValue)
        {
            double data = dataValue;
            bool isNullReference = true;
            if(this.AdditionalAxis.Count >0)
            {
                for(int i=0;i<this.AdditionalAxis.Count;i++)
                {
                    if(refAxisName.Equals(this.AdditionalAxis[i].Name))
                    {
                        data = this.AdditionalAxis[i].MapValue(dataValue);
                        isNullReference = false;
                        break;
                    }
                }
            }
            if (isNullReference == true)
                return (float)this.YAxis.MapValue(data);
            else
                return (float)data;
        }
        /// <summary>
        /// Same lookup as CheckValueRef, but falls back to the X axis when no additional axis name
        /// matches.
        /// </summary>
        private float CheckLabelRef(string refAxisName,double dataValue)
        {
            double data = dataValue;
            bool isNullReference = true;
            if(this.AdditionalAxis.Count >0)
            {
                for(int i=0;i<this.AdditionalAxis.Count;i++)
                {
                    if(refAxisName.Equals(this.AdditionalAxis[i].Name))
                    {
                        data = this.AdditionalAxis[i].MapValue(dataValue);
                        isNullReference = false;
                        break;
                    }
                }
            }
            if (isNullReference == true)
                return (float)this.XAxis.MapValue(data);
            else
                return (float)data;
        }
        protected override void OnChartViewChanged(ChartViewEventArgs vea)
        {
            base.OnChartViewChanged(vea);
            // Switching to View3D while clustered resets the depth to 30 by 50 unless both
            // dimensions already exceed 10; a depth of 20 by 8 is replaced.
            if (vea.ChartView == ChartViews.View3D && this.BaseChartStyle.Cluster)
            {
                if (!(BaseChartStyle.Depth.Width > 10 && BaseChartStyle.Depth.Height > 10))
                    BaseChartStyle.Depth =new Size( 30, 50);
            }
        }

        /// <summary>
        /// In View3D, the depth becomes 10 by 10 unclustered or 30 by 50 clustered. In Real3D, the
        /// Y range becomes 0 to SeriesCount when clustered or 0 to 1 otherwise, keeping the X
        /// range. In 2D only the log entry is written.
        /// </summary>
        private void MultipleChart_ClusterChanged(object sender, System.EventArgs e)
        {
            WriteLog(" (MultipleChart) MultipleChart_ClusterChanged ");
            if (IsView3D())
            {
                if (!(BaseChartStyle.Cluster))
                    BaseChartStyle.Depth = new Size(10, 10);
                else
                    BaseChartStyle.Depth = new Size(30, 50);
            }
            //invalidate axis and auto scale
            else if (IsReal3D())
            {
                //re calculuate z depth
                SeriesCount = BaseChartStyle.Series.Count;
                if (BaseChartStyle.Cluster)
                    CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, SeriesCount);
                else
                    CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, 1);
                YAxis.SetDataBound(CurrentDataRange);
                DataRangeManager();
            }
        }

        /// <summary>
        /// MultipleChart_SeriesChanged
        /// </summary>
        /// <remarks>Is raise when none, a new or existing series property is changed</remarks>
        private void MultipleChart_SeriesChanged(object sender, System.EventArgs e)
        {
           // Any series change rebuilds the legend, since names, types and colours feed
           // GetPrimaryLegendItems.
           WriteLog(" (MultipleChart) MultipleChart_SeriesChanged ");
            InvalidateLegend();
        }

        /// <summary>
        /// Update directional chart data point
        /// </summary>
        /// <param name="points"><see cref="Point3DF"/> point collection</param>
        /// <param name="data">value collection</param>
        /// <param name="columnNumber">column number</param>
        private void UpdateReal3DMultipleChartDataPoint(Point3DF[] points, object[] data, int columnNumber)
        {
            // Adds labels only when data point labels are visible. Y is lifted by 0.5 to the row
            // centre, where Real3D cylinders are centred. Each data element must be a boxed double
            // or the unboxing cast throws.
            if (BaseChartStyle.DataPointLabel.Visible == true)
            {
                Point3DF tempPoint = Point3DF.Empty;

                for (int i = 0; i < points.Length; i++)
                {
                    tempPoint.X = points[i].X;
                    tempPoint.Y = points[i].Y + 0.5f;
                    tempPoint.Z = points[i].Z;
                    DataPointLabel.Add(new DataPoint(tempPoint, tempPoint, "",
                                                  columnNumber, "", i, (float)(double)data[i]));
                }
            }
        }

        /// <summary>
        /// With clustering, labels are pushed into this series' depth band. fromZorder adds the
        /// gap, so 4 series at index 1 give 2 × 25 + 2.5 = 52.5. Unclustered charts use the flat 2D
        /// labels without a depth shift.
        /// </summary>
        private void UpdateView3DMultipleChartDataPoint(PointF[] points, object[] data, int columnNumber, int realSeriesNumber)
        {
            if (BaseChartStyle.Cluster == true)
            {
                if (BaseChartStyle.DataPointLabel.Visible == true)
                {
                    float fromZorder;
                    int numofseries = BaseChartStyle.Series.Count;
                    SizeF depth = BaseChartStyle.Depth;
                    float spacing = (float)(100 / numofseries * 0.1f);
                    if (numofseries == 1)
                        fromZorder = 0;
                    else
                        fromZorder = (numofseries - realSeriesNumber - 1) * (100 / numofseries) + spacing;
                    
                    
                    for (int i = 0; i < points.Length; i++)
                        DataPointLabel.Add(new DataPoint(Graphics2D.MakeDepth(points[i], depth, fromZorder), Graphics2D.MakeDepth(points[i], depth, fromZorder), "",
                                                columnNumber, "", i, (float)(double)data[i]));
                                            
                }
            }
            else
                Update2DMultipleChartDataPoint(points, data, columnNumber);
        }
        /// <summary>
        /// Registers one label per point at its screen position, with column number as the series
        /// and the loop index as the row. These are the entries the tooltip code later looks up.
        /// </summary>
        private void Update2DMultipleChartDataPoint(PointF[] points, object[] data, int columnNumber)
        {
            if (BaseChartStyle.DataPointLabel.Visible == true)
            {
                for (int i = 0; i < points.Length; i++)
                    DataPointLabel.Add(new DataPoint(points[i], points[i], "",
                                                 columnNumber, "", i, (float)(double)data[i]));
            }
        }

        protected override void OnDrawDataPoint(Graphics g, DataPointLabelStyle style)
        {            
            // Offsets and UsePlot are set on every draw before the base class renders the labels.
            DataPointLabel.VerticalOffSet = 0.5f;
            DataPointLabel.HorizontalOffSet = 0.5f;
            DataPointLabel.UsePlot = false;

            base.OnDrawDataPoint(g, style);
        }
        /// <summary>
        /// Chart legend
        /// </summary>
        ///<returns>LegendItemsEventArgs</returns>        
        protected override LegendItemsEventArgs GetPrimaryLegendItems()
        {
            // Returns null, not an empty list, when the series collection is null.
            if (BaseChartStyle.Series == null)
                return null;
            
            LegendItemsEventArgs leas = new LegendItemsEventArgs();
            LegendItem litem;

            for (int i = 0; i < BaseChartStyle.Series.Count; i++)
            {
                litem = new LegendItem();
                litem.Text = BaseChartStyle.Series[i].Name;
                // Bar and Area get a square symbol and Line gets a line; any other type keeps the
                // item's default symbol.
                switch (BaseChartStyle.Series[i].Chart)
                {
                    case MultipleChartType.Bar :
                        litem.Symbol = LegendSymbol.Square;
						break;
					case MultipleChartType.Area :
                        litem.Symbol = LegendSymbol.Square;
						break;
					case MultipleChartType.Line :
                        litem.Symbol = LegendSymbol.Line;
						break;
				}
                // The default colour is picked by series index; the MultiColor branch below
                // replaces it with the whole palette.
                litem.SymbolColors = new Color[]{GetStyleColor(i)};
                // Markers are shown in the legend only in the 2D view, matching Draw2DMarker being
                // the only marker drawer.
                if (BaseChartStyle.Series[i].ShowMarker == true && IsView2D())
                    litem.MarkerType = BaseChartStyle.Series[i].MarkerType.ToString();
                if (BaseChartStyle.Series[i].MultiColor == true)
                    litem.SymbolColors = BaseChartStyle.ColorPalette.Palettes;
                else if (BaseChartStyle.Series[i].FillStyle.IsDraw == true )
                    litem.BackgroundFillObject = BaseChartStyle.Series[i].FillStyle.FillObject;
                leas.Items.Add(litem);
            }

            return leas;
        }

        /// <summary>
        /// Works out the same depth band as DrawView3DLineSeries and then hands off to the overload
        /// below.
        /// </summary>
        private void UpdateView3DLineToolTip(int seriesNumber, PointF[] data,MultipleProperties properties)
        {
            Graphics2D plot = Plot as Graphics2D;
            float fromZOrder;
            float toZOrder;
            int numofseries = BaseChartStyle.Series.Count;
            float barspacing = (float)(100 / numofseries * 0.1f);

            if (numofseries == 1 || BaseChartStyle.Cluster == false)
            {
                fromZOrder = 0;
                toZOrder = 100;
            }
            else
            {
                fromZOrder = (numofseries - seriesNumber - 1) * (100 / numofseries);
                toZOrder = (numofseries - seriesNumber) * (100 / numofseries);
            }
            UpdateView3DLineToolTip(data, seriesNumber, BaseChartStyle.Depth, fromZOrder, toZOrder - barspacing,
                                properties.LineType, properties.Tension / 100f);           
        }
        /// <summary>
        /// Adds one hit region per segment, points.Length - 1 in all, shaped for the line type.
        /// Each region carries the label data of the point at its start. Unlike the 2D tooltip
        /// loop, empty data points are not skipped.
        /// </summary>
        private void UpdateView3DLineToolTip(PointF[] points, int seriesNumber, Size depth, float fromZOrder,
                                                float toZOrder, LineSeriesType lineType, float tension)
        {
            Graphics2D plot = Plot as Graphics2D;
            DataPoint dp;
            Valdezo.Utils.HitTest.HitTestInfo hti;
            for (int p = 0; p < (points.Length - 1); p++)
            {
                hti = new HitTestInfo();
                dp = this.DataPointLabel.GetDataPoint(seriesNumber, p);

                if (lineType == LineSeriesType.Continuous)
                    hti.SetRegion(plot.GetView3DLineSegment(points, depth, fromZOrder, toZOrder, p));
                else if (lineType == LineSeriesType.Curved)
                    hti.SetRegion(plot.GetView3DCurvedSegment(points, tension, depth, fromZOrder, toZOrder, p));
                else if (lineType == LineSeriesType.StepLine)
                    hti.SetRegion(plot.GetView3DStepLineSegment(points, depth, fromZOrder, toZOrder, p));

                hti.ColumnNumber = dp.ColumnNumber;
                hti.RowNumber = dp.RowNumber;
                hti.ColumnLabel = dp.ColumnLabel;
                hti.RowLabel = dp.RowLabel;
                hti.Value = dp.Value;
                ChartHitTest.Add(hti);
            }
        }
        #endregion
    }
}
