/*
 * Draws a chart whose categories run down the vertical axis and whose values extend horizontally
 * from the zero line. Each series is drawn as a line, bar or area in flat 2D, in perspective
 * (View3D) or in true 3D (Real3D). One dispatcher per view picks the drawer from the series chart
 * type. Each drawer renders through Plot, cast to Graphics2D or Graphics3D, and adds hit-test
 * regions to ChartHitTest for tooltips. InitializeDataRange sets the starting range and records
 * the largest per-row sum, and PreRender uses that sum to recompute auto-adjusting axis ranges
 * before drawing. Handlers for cluster and series changes adjust the 3D depth, the Y range and the
 * legend.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Drawing2D;


using Valdezo.Utils;
using Valdezo.Elements;
using Valdezo.Elements.Markers;
using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Glib;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Styles;
using Valdezo.Charts.Line;
using Valdezo.Utils.HitTest;
using AxisScaleType = Valdezo.Glib.Axis.AxisScaleTypes;
using MarkerTypes = Valdezo.Elements.Markers.MarkerType;

namespace Valdezo.Charts.Multiple
{
	public sealed partial class HorizontrolMultipleChart : BaseChart	
	{
		/// <summary>
		/// Container created by InitializeComponent and released by Dispose only when disposing is
		/// true.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Order matters here: the designer container is created first, then chart-area clipping is
		/// enabled and the cluster and series handlers are attached to BaseChartStyle before
		/// BindAllEvent and PostInitializeComponent run, so any cluster or series change raised
		/// during post-initialisation already reaches these handlers.
		/// </summary>
		public HorizontrolMultipleChart(bool webmode) : base(webmode)
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent ();
			ClipChartArea = true;
			BaseChartStyle.ClusterChanged += new System.EventHandler(this.MultipleChart_ClusterChanged);
			BaseChartStyle.SeriesChanged += new System.EventHandler(this.MultipleChart_SeriesChanged);
			BindAllEvent();

			PostInitializeComponent();
		}
	
		/// <summary>
		/// Parameterless form for designer and default use; it passes false as webmode.
		/// </summary>
		public HorizontrolMultipleChart() : this(false)
		{
		}

        /// <summary>
        /// Demo content comes from AutoDataSet using the Normal demo type.
        /// </summary>
        protected override ValdezoDataSet InitializeDemoData()
		{
            return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Normal);
		}

		/// <summary>
		/// Releases the designer container only on an explicit dispose (disposing true);
		/// finaliser-driven calls skip it and go straight to the base class.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose();
			
			base.Dispose(disposing);
		}

		/// <summary>
		/// Shortcut to the series list held by BaseChartStyle; PreRender reads it to aggregate
		/// minimum, maximum and point count across series.
		/// </summary>
		private SeriesCollection Series
		{
			get {return BaseChartStyle.Series;}
		}

		/// <summary> This method is required for Designer support 
		/// - do not modify the contents of this method 
		/// with the code editor.</summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#region Draw 2D Methods.

		/// <summary>
		/// Draws one marker per screen point, and only when the series has ShowMarker set; marker
		/// shape and size come from the series properties, with the size scaled by the 0.0025
		/// factor passed to SetMarkerSize.
		/// </summary>
		private void Draw2DMarker(Graphics g, PointF[] data, Color seriesColor, MultipleProperties properties) 
		{
			if (properties.ShowMarker == true ) 
			{			
				Marker iMarker = SetSeriesMarker(properties.MarkerType);
				Size mSize = SetMarkerSize(properties.MarkerSize, 0.0025f);
				Color color = seriesColor;
				Point point = Point.Empty;

				for(int i = 0; i < data.Length; i++) 
				{
					point = Point.Round(data[i]);
					// The shadow is drawn first, two pixels right and down, in a half-transparent
					// colour, so the real marker drawn afterwards sits on top of it.
					if (properties.MarkerShadow == true) 
					{
						point.Offset(2, 2);
						iMarker.Draw(g, mSize, point, Color.FromArgb(128, 128, 0, 0));
					}				

					// Colour rule per point: with outline-same-colour or wireframe on, every
					// marker uses ForeColor; otherwise MultiColor takes palette colour i, a drawn
					// fill style takes its back colour, and failing both the series colour is
					// kept.
					if (!BaseChartStyle.OutLineSameColor && !BaseChartStyle.ColorPalette.Wireframe) 
					{
						if (properties.MultiColor == true)				
							color = GetStyleColor(i);					
						else if (properties.FillStyle.IsDraw == true)
							color = properties.FillStyle.FillObject.BackColor;
					}
					else color = BaseChartStyle.ForeColor;
					// Re-rounds the original point instead of reusing point, because point may
					// have been shifted for the shadow.
					iMarker.Draw(g, mSize, Point.Round(data[i]), color);
				}			
			}
		}
		
		/// <summary>
		/// Chooses the 2D drawer from the series chart type; a chart type with no case here draws
		/// nothing. Bars and areas get the previous series' points and the Stacked flag so they can
		/// start from the running stack instead of zero.
		/// </summary>
		private void DrawHorizontal2DSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties) 
		{
			switch (properties.Chart) 
			{
				case MultipleChartType.Line :	
					DrawHorizontal2DLineSeries(g, data, seriesNumber, seriesColor, properties);
					break;
				case MultipleChartType.Bar :
					DrawHorizontal2DBarSeries(g, oldData, data, oldCount, count,  seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
					break;
				case MultipleChartType.Area :
					DrawHorizontal2DAreaSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
					break;									
			}			
		}	
	
		/// <summary>
		/// Draws one 2D line series and then registers a circular hit region per labelled point.
		/// The pen is chosen in priority order: ForeColor when outlines share one colour, then the
		/// fill style's brush at its alpha, then the plain series colour, always with the series
		/// thickness and dash style.
		/// </summary>
		private void DrawHorizontal2DLineSeries(Graphics g, PointF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties) 
		{
			Pen iPen = null;
			Graphics2D graphic = Plot as Graphics2D;
			if (BaseChartStyle.OutLineSameColor == true)
				iPen = new Pen(BaseChartStyle.ForeColor, (float)properties.Tickness);
			else if (properties.FillStyle.IsDraw == true)
				iPen = new Pen(properties.FillStyle.FillObject.GetBrush(properties.FillStyle.Alpha), (float)properties.Tickness);
			else iPen = new Pen(seriesColor, (float)properties.Tickness);
			// Reverses the caller's array in place when the X axis is inverted, so the hit regions
			// built below also follow the reversed order.
			if (XAxisStyle.Inverted == true) Array.Reverse(data, 0, data.Length);
			iPen.DashStyle = properties.DashStyle;

			// Multi-colour lines are drawn band by band in DrawMultiColorLine; the pen built above
			// then only supplies nothing but its disposal.
			if ((BaseChartStyle.OutLineSameColor == false) && (properties.MultiColor == true)) 			
				DrawMultiColorLine(g, data, properties);			
			else 
			{
				// Any line type other than StepLine or Curved falls through to straight segments.
				if (properties.LineType == LineSeriesType.StepLine) 
					graphic.DrawStepLines(g, iPen, data);
				else if (properties.LineType == LineSeriesType.Curved) 
					graphic.DrawCurve(g, iPen, data, properties.Tension / 100);  
				else graphic.DrawLines(g, iPen, data);
			}

			//ToolTipManager
			for(int i = 0; i < data.Length; i++)
			{
				DataPoint dp;
				HitTestInfo info = new HitTestInfo();
				dp = DataPointLabel.GetDataPoint(seriesNumber, i);
				// Only points that have a data-point label entry for this series and index get a
				// tooltip region, a 20-pixel circle centred on the point, carrying that entry's
				// row, column, labels and value.
				if(!dp.IsEmpty) 
				{
					PointF pt = data[i];
					GraphicsPath gp = new GraphicsPath();
					gp.AddEllipse(new RectangleF(pt.X-10, pt.Y-10, 20, 20));
					info.SetRegion(gp);
					info.ColumnNumber = dp.ColumnNumber;
					info.RowNumber = dp.RowNumber;
					info.ColumnLabel = dp.ColumnLabel;
					info.RowLabel = dp.RowLabel;
					info.Value = dp.Value;
					ChartHitTest.Add(info);
				}
			}			

			// The pen is released only after hit testing, although hit testing does not use it.
			iPen.Dispose();
		}

		/// <summary>
		/// Draws the whole line once per point, each time clipped to a horizontal band that starts
		/// at that point's Y, so the stretch of line inside the band takes palette colour i. With
		/// points at Y 100, 140 and 180, the bands are 100–140, 140–180 and 180–220, each cut to
		/// the viewport.
		/// </summary>
		private void DrawMultiColorLine(Graphics g, PointF[] data, MultipleProperties properties)
		{
			// Band height is the gap between the first two points, so the method needs at least
			// two points and assumes evenly spaced categories.
			RectangleF bound = new RectangleF(Plot.ViewportBound.X, 0, Plot.ViewportBound.Width, (float)System.Math.Abs(data[1].Y - data[0].Y));
			RectangleF viewBound = Plot.ViewportBound;
			Graphics2D graphic = Plot as Graphics2D;
			
			Pen iPen = new Pen(BaseChartStyle.ForeColor, (float)properties.Tickness);
			GraphicsContainer graphicContainer = null;
			Region iRegion = null;
			for (int i = 0; i < data.Length; i++) 
			{
				bound.Y = data[i].Y; 
				iRegion = new Region(bound);
				iRegion.Intersect(viewBound);

				// Each band runs inside its own graphics container so that the clip and smoothing
				// settings set here are undone by EndContainer before the next band.
				graphicContainer = g.BeginContainer();
				g.Clip = iRegion;
				g.SmoothingMode = SmoothingMode;
				g.TextRenderingHint = TextSmoothing;	
				
				iPen.Color = GetStyleColor(i);
				if (properties.LineType == LineSeriesType.StepLine) 
					graphic.DrawStepLines(g, iPen, data);					
				else if (properties.LineType == LineSeriesType.Curved) 
					graphic.DrawCurve(g, iPen, data, properties.Tension / 100);  				
				else graphic.DrawLines(g, iPen, data);
				g.EndContainer(graphicContainer);
				iRegion.Dispose();
			}
			iPen.Dispose();
		}		

		/// <summary>
		/// Draws 2D horizontal bars for one series, skipping points whose Y lies outside the
		/// viewport. Thickness follows the spacing between neighbouring category points. Stacked
		/// series after the first start at the previous series' point, and all others start at the
		/// zero line.
		/// </summary>
		private void DrawHorizontal2DBarSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties, bool stacked) 
		{			
			RectangleF barArea = Rectangle.Empty;
			// The first bar takes its thickness from the gap between points 0 and 1, or one Y unit
			// when there is a single point; later bars use the gap to the previous point.
			float barWidth = data.Length > 1 ? (float)System.Math.Abs(data[1].Y - data[0].Y)
											 : (float)System.Math.Abs(Plot.World2Screen(0, 1).Y - Plot.World2Screen(0, 0).Y);

			for(int index = 0; index < data.Length; index++)
			{
				// Both checks are inclusive, so a point exactly on the top or bottom edge of the
				// viewport still gets a bar.
				if ((data[index].Y - Plot.ViewportBound.Top) >= 0)
				{
					if ((Plot.ViewportBound.Bottom - data[index].Y) >= 0)
					{
						// From the second point on, thickness is the distance to the previous
						// point; with points at Y 50, 90 and 130 every bar gets a 40-pixel gap to
						// work with.
						if (index != 0)
							barWidth = (float)System.Math.Abs(data[index].Y - data[index-1].Y);

						// Only series after the first stack; series 0 always starts from the zero
						// line even when Stacked is set.
						if (stacked && (seriesNumber != 0)) 
							barArea = MakeBar(oldData[index], data[index], properties.BarSpacing, barWidth); 
						else barArea = MakeBar(data[index], properties.BarSpacing, barWidth);
						
						// Zero-width bars, such as zero values, and empty bars produce neither a
						// tooltip nor any drawing.
						if ((barArea.Height <= 0) || (barArea.Width <= 0))
						{
							continue;
						}

						// The tooltip region is the flat bar rectangle, added before painting and
						// also in wireframe mode.
						UpdateToolTip(barArea, seriesNumber, index);
						if (BaseChartStyle.ColorPalette.Wireframe == false)
						{
							if (properties.MultiColor == true)							
								FillMultiColorBar(g, index, barArea);							
							else if (properties.FillStyle.IsDraw)
								properties.FillStyle.ApplyBackgroundStyle(g, Rectangle.Round(barArea));
							else
							{
								System.Drawing.SolidBrush sb = new SolidBrush(seriesColor);	
								g.FillRectangle(sb, barArea);									
								sb.Dispose();
							}
							if (properties.CylinderBar == true)
								Draw2DCylinderShadow(g, barArea, false);
						}

						// Wireframe or shared-outline mode draws a ForeColor rectangle; otherwise
						// the fill style's own border is applied at the fill alpha.
						if ((BaseChartStyle.ColorPalette.Wireframe == true) || (BaseChartStyle.OutLineSameColor == true))
						{
							System.Drawing.Pen iPen = new Pen(BaseChartStyle.ForeColor);
							g.DrawRectangle(iPen, Rectangle.Round(barArea));
							iPen.Dispose();									
						}
						else properties.FillStyle.BorderObject.ApplyBorder(g, properties.FillStyle.Alpha, Rectangle.Round(barArea));
					}
				}
			}
		}

		/// <summary>
		/// Fills a bar with the palette colour chosen by the point index, so bars in one series
		/// cycle through the palette.
		/// </summary>
		private void FillMultiColorBar(Graphics g, int indexofValue, RectangleF bar) 
		{
			Color color = GetStyleColor(indexofValue);
			SolidBrush iBrush = new SolidBrush(color);
			g.FillRectangle(iBrush, bar);
			iBrush.Dispose();
		}

		/// <summary>
		/// Builds a bar from the screen X of world zero to the point's X, centred on the point's Y.
		/// The half-thickness is (100 − spacing − 1) / 200 of the gap: with spacing 20 and a gap of
		/// 40 that is 79 / 200 × 40 = 15.8, giving a bar 31.6 pixels tall from Y − 15.8.
		/// </summary>
		private RectangleF MakeBar(PointF barpoint, int spacing, float barWidth) 
		{
			float height = (float)(100 - spacing - 1) / 200 * (float)barWidth; 
			float y = barpoint.Y - height;

			// Taking the smaller X and the absolute distance lets negative values grow left from
			// zero and positive ones grow right, with a positive width either way.
			float x = (float)System.Math.Min(barpoint.X, Plot.World2Screen(0,0).X);
			float barHeight = height * 2;
			float barWidths = (float)System.Math.Abs(barpoint.X - Plot.World2Screen(0,0).X);

			return new RectangleF(x, y, barWidths, barHeight);
		}

		/// <summary>
		/// Stacked variant: the bar spans from the previous series' point basePoint to this point,
		/// using the same thickness rule as the unstacked form.
		/// </summary>
		private RectangleF MakeBar(PointF basePoint, PointF barpoint, int spacing, float barWidth) 
		{
			float height = (float)(100 - spacing - 1) / 200 * (float)barWidth; 
			float y = barpoint.Y - height;
			float x = (float)System.Math.Min(barpoint.X, basePoint.X);
			float barHeight = height * 2;
			float barWidths = (float)System.Math.Abs(barpoint.X - basePoint.X);

			return new RectangleF(x, y, barWidths, barHeight);
		}	
		#endregion

		#region Draw View3D Methods.
		
		/// <summary>
		/// Chooses the perspective drawer from the series chart type, passing the previous series'
		/// points for stacking; types with no case draw nothing.
		/// </summary>
		private void DrawHorizontalView3DSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int seriesNumber, Color seriesColor, MultipleProperties properties)
		{	
			switch (properties.Chart) 
			{
				case MultipleChartType.Line :		
					DrawHorizontalView3DLineSeries(g, seriesNumber, data, seriesColor, properties);
					break;
				case MultipleChartType.Bar :				
					DrawHorizontalView3DBarSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
					break;
				case MultipleChartType.Area :		
					DrawHorizontalView3DAreaSeries(g, oldData, data, oldCount, count, seriesNumber, seriesColor, properties, BaseChartStyle.Stacked);
					break;
			}
		}
	
		/// <summary>
		/// Draws one line series as a perspective ribbon inside a depth slot given as percentages
		/// from left to right minus spacing. Wireframe outlines it with ForeColor; otherwise it is
		/// filled with the palette, the fill style or the series colour. Hit regions are added
		/// afterwards.
		/// </summary>
		private void DrawHorizontalView3DLineSeries(Graphics g, int numofSeries, PointF[] data, Color seriesColor, MultipleProperties properties)
		{				
			Graphics2D graphic = Plot as Graphics2D;
			float left, right;
			int noOfPEvert = BaseChartStyle.Series.Count;
			// The slot width uses integer division before the 10% factor: with 3 series, 100 / 3
			// is 33 and the gap is 3.3.
			float spacing = 100 / noOfPEvert * 0.10F;
			if ((BaseChartStyle.Series.Count == 1) || (BaseChartStyle.Cluster == false))
			{
				left = 0;
				right = 100;
			}
			else
			{	
				// Clustered series take slots in reverse order: with 4 series, series 0 gets 75 to
				// 100 and series 3 gets 0 to 25, each trimmed by a 2.5 gap at the right end.
				left = (BaseChartStyle.Series.Count - numofSeries - 1) * (100/noOfPEvert);
				right = (BaseChartStyle.Series.Count - numofSeries) * (100/noOfPEvert);
			}

			// Wireframe uses plain ForeColor outlines and ignores MultiColor and fill style; an
			// unlisted line type draws nothing in either branch.
			if (BaseChartStyle.ColorPalette.Wireframe == true)
			{
				Pen iPen = new Pen(BaseChartStyle.ForeColor);
				if (properties.LineType == LineSeriesType.Line) 
					graphic.DrawPerspectiveLines(g, iPen, data, BaseChartStyle.Depth, left, right - spacing);
				else if (properties.LineType == LineSeriesType.StepLine)
					graphic.DrawPerspectiveStepLines(g, iPen, data, BaseChartStyle.Depth, left, right - spacing);
				else if (properties.LineType == LineSeriesType.Curved)
					graphic.DrawPerspectiveCurves(g, iPen, data, properties.Tension / 100, BaseChartStyle.Depth, left, right - spacing);							
				iPen.Dispose();
			}
			else 
			{		
				if (properties.LineType == LineSeriesType.Line) 
				{
					if (properties.MultiColor == true)					
						graphic.FillPerspectiveLines(g, data, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);					
					else if (properties.FillStyle.IsDraw == true)
						graphic.FillPerspectiveLines(g, data, BaseChartStyle.Depth, left, right - spacing, properties.FillStyle);
					else
						graphic.FillPerspectiveLines(g, data, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, new Color[] {seriesColor});					
				}
				else if (properties.LineType == LineSeriesType.StepLine) 
				{
					if (properties.MultiColor == true)					
						graphic.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);					
					else if (properties.FillStyle.IsDraw == true)
						graphic.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, left, right - spacing, properties.FillStyle);
					else
						graphic.FillPerspectiveStepLines(g, data, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, new Color[] { seriesColor});										
				}
				else if (properties.LineType == LineSeriesType.Curved) 
				{
					if (properties.MultiColor == true)					
						graphic.FillPerspectiveCurves(g, data, properties.Tension / 100, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, BaseChartStyle.ColorPalette.Palettes);					
					else if (properties.FillStyle.IsDraw == true)
						graphic.FillPerspectiveCurves(g, data, properties.Tension / 100, BaseChartStyle.Depth, left, right - spacing, properties.FillStyle);
					else 
						graphic.FillPerspectiveCurves(g, data, properties.Tension / 100, BaseChartStyle.Depth, left, right - spacing, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor, new Color[] { seriesColor});
				}
			}
			// Hit regions use the same slot bounds as the drawing so that tooltips line up with
			// the ribbon.
			UpdateView3DLineToolTip(data, numofSeries, BaseChartStyle.Depth, left, right-spacing, properties.LineType, properties.Tension / 100);
		}

		/// <summary>
		/// Draws perspective horizontal bars or cylinders for one series in the same depth slots as
		/// the line drawer. Bar rectangles come from MakeBar exactly as in 2D, and the depth slot
		/// is added by the Graphics2D helpers.
		/// </summary>
		private void DrawHorizontalView3DBarSeries(Graphics g, PointF[] oldData, PointF[] data, int oldCount, int count, int numofSeries, Color seriesColor, MultipleProperties properties, bool stacked) 
		{
			Graphics2D graphic = Plot as Graphics2D;
			RectangleF barArea = Rectangle.Empty;

			float left, right;
			int noOfPEvert = BaseChartStyle.Series.Count;
			float spacing = 100 / noOfPEvert * 0.10F;

			float barWidth = data.Length > 1 ? (float)System.Math.Abs(data[1].Y - data[0].Y)
											 : (float)System.Math.Abs(Plot.World2Screen(0, 1).Y - Plot.World2Screen(0, 0).Y);
			if ((BaseChartStyle.Series.Count == 1) || (BaseChartStyle.Cluster == false))
			{
				left = 0;
				right = 100;
			}
			else
			{	
				left = (BaseChartStyle.Series.Count - numofSeries - 1) * (100/noOfPEvert);
				right = (BaseChartStyle.Series.Count - numofSeries) * (100/noOfPEvert);
			}

			Pen iPen = null;
				
			for(int index = 0; index < data.Length; index++)
			{
				if ((data[index].Y - Plot.ViewportBound.Top) >= 0)
				{
					if ((Plot.ViewportBound.Bottom - data[index].Y) >= 0)
					{
						if (index != 0)
							barWidth = (float)System.Math.Abs(data[index].Y - data[index-1].Y);

						// Stacking applies only when series are not clustered; clustered series
						// each sit in their own depth slot, so each starts from zero.
						if (stacked && (numofSeries != 0)  && BaseChartStyle.Cluster == false) 							
							barArea = MakeBar(oldData[index], data[index], properties.BarSpacing, barWidth); 
						else barArea = MakeBar(data[index], properties.BarSpacing, barWidth);
						
						if ((barArea.Width <= 0) || (barArea.Height <= 0))
						{
							continue;
						}
						else 
						{										
							// Tooltip regions follow the 3D outline, a cylinder or a box segment,
							// rather than the flat rectangle.
							if (properties.CylinderBar == true)
								UpdateToolTip(graphic.GetView3DCylinderSegment(barArea, BaseChartStyle.Depth, left, right - spacing), numofSeries, index);
							else UpdateToolTip(graphic.GetView3DBoxSegment(barArea, BaseChartStyle.Depth, left, right - spacing), numofSeries, index);
							
							if (BaseChartStyle.ColorPalette.Wireframe == true)
							{
								// The wireframe pen is created once on first use and reused; its
								// colour switches to palette colour index only for multi-colour
								// series without shared outlines.
								if (iPen == null) iPen = new Pen(BaseChartStyle.ForeColor);
								if ((properties.MultiColor == true) && (BaseChartStyle.OutLineSameColor == false))
									iPen.Color = GetStyleColor(index);

								if (properties.CylinderBar == true)
								{
									graphic.DrawCylinder(g, iPen, barArea, left, right - spacing, BaseChartStyle.Depth);
								}
								else graphic.DrawPerspectiveBox(g, iPen, barArea, left, right - spacing, BaseChartStyle.Depth);
								
							}
							else if (properties.MultiColor == true)
							{								
								if (properties.CylinderBar == true)
									graphic.FillHorizontalCylinder(g, barArea, left, right - spacing, BaseChartStyle.Depth, GetStyleColor(index), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);								
								else
									graphic.FillPerspectiveBox(g, barArea, left, right - spacing, BaseChartStyle.Depth, GetStyleColor(index), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
							}
							else if (properties.FillStyle.IsDraw == true)
							{
								if (properties.CylinderBar == true)
									graphic.FillHorizontalCylinder(g, properties.FillStyle, barArea, left, right - spacing, BaseChartStyle.Depth);
								else graphic.FillPerspectiveBox(g, properties.FillStyle, barArea, left, right - spacing, BaseChartStyle.Depth);								
							}
							else 
							{
								if (properties.CylinderBar == true)
									graphic.FillHorizontalCylinder(g, barArea, left, right - spacing, BaseChartStyle.Depth, seriesColor, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);																									
								else graphic.FillPerspectiveBox(g, barArea, left, right - spacing, BaseChartStyle.Depth, seriesColor, BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
							}
						}
					}						
				}
			}	
			// The pen is null when wireframe mode never drew, so it is disposed only if it was
			// created.
			if (iPen != null) iPen.Dispose();				
		}
		#endregion

		#region Real3D Methods.
		
		/// <summary>
		/// Chooses the Real3D drawer from the series chart type; types with no case draw nothing.
		/// </summary>
		private void DrawHorizontalReal3DSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties) 
		{			
			switch (properties.Chart) 
			{
				case MultipleChartType.Line :		
					DrawHorizontalReal3DLineSeries(g, data, seriesNumber, seriesColor, properties);
					break;
				case MultipleChartType.Bar :
					DrawHorizontalReal3DBarSeries(g, data, seriesNumber, seriesColor, properties);
					break;
				case MultipleChartType.Area :
					DrawHorizontalReal3DAreaSeries(g, data, seriesNumber, seriesColor, properties);
					break;
			}
		}
		
		/// <summary>
		/// Draws a Real3D line as one piece per pair of neighbouring points, so n points give n − 1
		/// pieces and a single point draws nothing. Curved lines pass the whole array plus the
		/// segment index; the other types pass only the two endpoints.
		/// </summary>
		private void DrawHorizontalReal3DLineSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties) 
		{	
			Graphics3D graphic3D = Plot as Graphics3D;
			int count = data.Length;
			float depth = 0.05f;
			Color color, outlinecolor;
			color = outlinecolor = seriesColor;
			if (BaseChartStyle.OutLineSameColor == true)
				outlinecolor = BaseChartStyle.ForeColor;

			// Line pieces are drawn as simple objects; the bar drawer switches ComplexType back on
			// for its solids.
			graphic3D.ComplexType = false;

			for(int i = 0; i < count - 1; i++) 
			{
				// MultiColor changes the fill colour per segment while the outline stays the
				// series colour, or ForeColor when outlines share one colour.
				if (properties.MultiColor == true) color = GetStyleColor(i);

				if (properties.LineType == LineSeriesType.Line) 
				{
					Draw3DLine(g, graphic3D, color, outlinecolor, data[i], data[i+1],  depth, 0.9f, seriesNumber, i);
				}
				else if (properties.LineType == LineSeriesType.StepLine) 
					Draw3DLineStep(g, graphic3D, color, outlinecolor, data[i], data[i+1], depth, 0.9f, seriesNumber, i);
				else if (properties.LineType == LineSeriesType.Curved) 
					Draw3DCurveSeries(g, graphic3D, color, outlinecolor, data, properties.Tension / 100, 0.9f, seriesNumber, i);
			}
		}

		/// <summary>
		/// Builds one solid per point, from world X 0 to the value along X and placed at the
		/// point's Y and Z, then draws it and registers its projected outline as the tooltip
		/// region.
		/// </summary>
		private void DrawHorizontalReal3DBarSeries(Graphics g, Point3DF[] data, int seriesNumber, Color seriesColor, MultipleProperties properties) 
		{
			Graphics3D graphic3D = Plot as Graphics3D;
			Point3DF minpoint;
			Object3D bar;
			
			float width = 1.0f;
			// Half-depth as a fraction of a unit slot: with BarSpacing 20 it is 79 / 200 = 0.395,
			// so a box is 0.79 deep.
			float height = (float)(100 - properties.BarSpacing - 1) / 200 * (float)width; 
			
			for (int i = 0; i < data.Length; i++) 
			{
				if (properties.CylinderBar == true)
				{
					// The cylinder's start point is raised half a unit in Y, and the cylinder
					// takes the half-depth and the number 30 as its remaining arguments.
					minpoint = new Point3DF((float)System.Math.Min(0, data[i].X), data[i].Y + 0.5f, data[i].Z);
					bar = new HCylinder(minpoint, (float)System.Math.Abs(data[i].X - 0), height, 30);
				}
				else
				{
					// The box starts 0.05 above the point's Y and is 0.9 tall, leaving a 0.05
					// margin on each side of a unit slot, and is centred in Z on the point.
					minpoint = new Point3DF((float)System.Math.Min(0, data[i].X), data[i].Y + 0.05f, data[i].Z - height);
					bar = new Cube(new Box3D(minpoint, (float)System.Math.Abs(data[i].X - 0), 0.9f, height * 2));
				}

				graphic3D.ComplexType = true;
				if (properties.MultiColor == true)
				{
					bar.EdgeColor = bar.FillColor = GetStyleColor(i);
				}
				else if (properties.FillStyle.IsDraw == true)
				{
					bar.EdgeColor = properties.FillStyle.BorderObject.Color;
					bar.FillColor = properties.FillStyle.FillObject.BackColor;

				}
				else bar.EdgeColor = bar.FillColor = seriesColor;

				// A shared outline colour overrides every edge colour chosen above; this branch
				// reads Style.ForeColor, not BaseChartStyle.ForeColor.
				if (BaseChartStyle.OutLineSameColor == true)
					bar.EdgeColor = Style.ForeColor;
				graphic3D.DrawObject3D(g, bar, BaseChartStyle.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor, true);	
				UpdateToolTip(graphic3D.GetObject3DPath(bar), seriesNumber, i);
			}
		}
		#endregion

		#region Calculate
		/// <summary>
		/// Copies every value into datapoint, indexed by column and then by row.
		/// </summary>
		protected override void MapData(IValdezoData data)
		{
			int columncount = data.GetColumnCount();
			int rowcount = data.GetRowCount();
			datapoint = new double[columncount, rowcount];
			for(int j=0;j<columncount;j++) 
			{
				for(int i=0;i<rowcount;i++)
					datapoint[j, i] = data.GetValue(j, i);				
			}	//Finish Pre process Data
		}
		#endregion

		#region DataRange Methods.

		/// <summary>
		/// Recomputes the X, Y and Z ranges from the current ranges and applies them to the axes
		/// only when some range changed. Multi-binding charts are scaled from the series
		/// themselves; other charts restore auto-adjusting axes toward the original data range.
		/// </summary>
		protected override void PreRender()
		{
			#region Check
			float left = CurrentDataRange.Left;
			float right = CurrentDataRange.Right;
			float top = CurrentDataRange.Top;
			float bottom = CurrentDataRange.Bottom;
			float nearZ = CurrentZDataRange.X;
			float farZ = CurrentZDataRange.Y;

			bool autoScale = false;
			bool stacked = BaseChartStyle.Stacked;
			
			// The series count is never stored below 1, even with no series.
			SeriesCount = Series.Count;
			if (SeriesCount <= 0) SeriesCount = 1;
			#endregion

			if (BaseChartStyle.MultiDataBinding == true)
			{
				// Minimum and maximum start at 0 and count starts at 2, so the value range always
				// includes zero and the category range always covers at least two points.
				double max = 0, min = 0, temp = 0;
				int count = 2;
				if (Series.Count > 0)
				{
					// Stacked 2D sums each series' minimum and maximum: minima −1 and 2 with
					// maxima 5 and 7 give −1 + 2 = 1 and 12. The rule below then lowers that
					// minimum to 0.
					if (stacked && !IsReal3D())
					{						
						for (int i = 0; i < Series.Count; i++)
						{
							temp = Series[i].Data.Min;
							min += temp;
							temp = Series[i].Data.Max;
							max += temp;
							if (Series[i].Data.Count > count) count = Series[i].Data.Count;
						}
					}
					else
					{
						// Unstacked or Real3D takes the overall extremes across series.
						for (int i = 0; i < Series.Count; i++)
						{
							temp = Series[i].Data.Min;
							if (temp < min) min = temp;
							
							temp = Series[i].Data.Max;
							if (temp > max) max = temp;
							if (Series[i].Data.Count > count) count = Series[i].Data.Count;
						}
					}
				}
				// All-zero data would give an empty range, so the maximum becomes 5.
				if ((max == 0) && (min == 0)) max = 5;
				if (stacked && (min > 0)) min = 0;					
				// In Real3D the Y axis holds one slot per series and Z holds categories from 0 to
				// count − 1; autoScale is set unconditionally, so the ranges are always reapplied.
				if (IsReal3D())
				{
					if (YAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						bottom = SeriesCount;
						top = 0;
					}
					if (ZAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						farZ = count - 1;
						nearZ = 0;
						autoScale = true;
					}
					autoScale = true;
				}
				else
				{
					// In 2D values run along X from min to max and categories run along Y from 0
					// to count − 1.
					if (XAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						right = (float)max;
						left = (float)min;
						autoScale = true;
					}
				
					if (YAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						bottom = count - 1;
						top = 0;
						autoScale = true;
					}
				}
				CategoryCount = count;						
			}
			else
			{
				// Without multi-binding, the category count is one more than the current Y span; a
				// 0 to 4 range means 5 categories.
				CategoryCount = (int)CurrentDataRange.Height + 1;
				if (IsReal3D())
				{
					// X is restored from the original range only when the current range has grown
					// wider than it, so a zoom into a narrower span is kept.
					if (XAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
						if (CurrentDataRange.Width > OriginalDataRange.Width)
						{
							right = OriginalDataRange.Right;
							left = OriginalDataRange.Left;
							autoScale = true;
						}
					
					if (YAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						bottom = SeriesCount;
						top = 0;
						autoScale = true;
					}
					if (ZAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
					{
						farZ = (float)OriginalDataRange.Height;
						nearZ = 0;
						autoScale = true;
					}
				}
				else
				{	
					// Any change in Y span is reset to the original rows.
					if (YAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
						if (CurrentDataRange.Height != OriginalDataRange.Height)
						{
							bottom = OriginalDataRange.Bottom;
							top = OriginalDataRange.Top;
							autoScale = true;
						}
					// Stacked X runs from 0 to the largest per-row sum recorded by
					// InitializeDataRange; it is reset when the axis auto-adjusts or the view has
					// become narrower than the original.
					if (stacked)
					{
						if ((XAxisStyle.ScaleType == AxisScaleType.AutoAdjust) || (CurrentDataRange.Width < OriginalDataRange.Width))
						{
							right = (float)singleStackedMax;
							left = 0;
							autoScale = true;
						}
					}
					else
						if (XAxisStyle.ScaleType == AxisScaleType.AutoAdjust)
							if (CurrentDataRange.Width > OriginalDataRange.Width)
							{
								right = OriginalDataRange.Right;
								left = OriginalDataRange.Left;
								autoScale = true;
							}
				}
			}

			// Applies the new range to both axes and, in Real3D, the Z axis, which receives the
			// far value first, and then calls DataRangeManager.
			if (autoScale == true)
			{
				CurrentDataRange = RectangleF.FromLTRB(left, top, right, bottom);
				XAxis.SetDataBound(CurrentDataRange);
				YAxis.SetDataBound(CurrentDataRange);
				if (IsReal3D())
				{
					CurrentZDataRange = new PointF(nearZ, farZ);
					ZAxis.SetDataBound(farZ, nearZ);
				}
				DataRangeManager();
			}
		}

		protected override void Pre_Layout() 
		{
		}

		/// <summary>
		/// Largest per-row total, set by InitializeDataRange and used by PreRender as the stacked X
		/// maximum.
		/// </summary>
		private double singleStackedMax;
		/// <summary>
		/// Sums each row across all columns and keeps the largest sum, starting from 0; rows 2, 3,
		/// −1 and 1, 1, 1 give 4. If every row sums below zero the result stays 0.
		/// </summary>
		private float GetDataMaximum(IValdezoData data)
		{
			int columncount = data.GetColumnCount();
			int rowcount = data.GetRowCount();	
			float temp = 0;
			float max = 0;
			for(int i=0;i<rowcount;i++) 
			{
				temp = 0;
				for(int j=0;j<columncount;j++)
					temp += (float)data.GetValue(j, i);
		
				max = (float)System.Math.Max(max,temp);
			}
			return max;
		}

		/// <summary>
		/// The X range runs from the data minimum, or from 0 when nothing is negative, to the data
		/// maximum. Y runs from 0 to row count − 1, so 5 rows give 0 to 4. It also records the
		/// stacked maximum and resets the series count to 1.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data) 
		{
			RectangleF dataRange;
			double dataMin;
			dataMin = data.GetDataMin();			

			singleStackedMax = GetDataMaximum(data);
			SeriesCount = 1;
			if (dataMin < 0)
				dataRange = RectangleF.FromLTRB((float)dataMin, 0, (float)data.GetDataMax(), (float)(data.GetRowCount() - 1));
			else dataRange = RectangleF.FromLTRB(0, 0, (float)data.GetDataMax(), (float)(data.GetRowCount() - 1));
			return dataRange;
		}

		/// <summary>
		/// After the base setup, X shows value labels while Y is labelled by series name and
		/// number; Z gets numeric labels.
		/// </summary>
		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);

			//Default Label Type
			XAxis.LabelType = AxisLabelTypes.ValueLabel; 
			YAxis.StringLabelType = StringLabelTypes.Series; 
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			ZAxis.LabelType = AxisLabelTypes.NumericLabel;
		}

		#endregion

		#region Draw Method.
		/// <summary>
		/// Clears FitBorder on Y and Z; PreYAxis3D and PreAxis2D then set Y's value again for their
		/// views.
		/// </summary>
		protected override void Pre_AxisProperties() 
		{
			YAxisStyle.FitBorder = false;
			ZAxisStyle.FitBorder = false;
		}

		/// <summary>
		/// The 3D Y axis fits the border, unlike the 2D and Z axes.
		/// </summary>
		protected override void PreYAxis3D()
		{			
			YAxisStyle.FitBorder = true;
		}

		/// <summary>
		/// The base class runs first, then Y's FitBorder is cleared for the 2D axis.
		/// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin) 
		{
			base.PreAxis2D(oldOrigin);

			YAxisStyle.FitBorder = false;
		}

		#endregion

		#region Calculate Method

		/// <summary>
		/// Maps a value to screen X through the first additional axis whose name matches
		/// refAxisName, returning that axis' result as is; when none matches, the main X axis maps
		/// it instead.
		/// </summary>
		private float CheckValueRef(string refAxisName, double dataValue)
		{
			double result = dataValue;
			bool mainAxis = true;
			if (this.AdditionalAxis.Count > 0)
			{
				for (int i =0; i < AdditionalAxis.Count; i++)
					if (refAxisName.Equals(this.AdditionalAxis[i].Name))
					{
						result = this.AdditionalAxis[i].MapValue(dataValue);
						mainAxis = false;
						break;
					}
			}

			if (mainAxis == true)
				return (float)this.XAxis.MapValue(result);
			else return (float)result;
		}

		/// <summary>
		/// Same lookup as CheckValueRef, but an unmatched name falls back to the main Y axis.
		/// </summary>
		private float CheckLabelRef(string refAxisName, double dataValue)
		{
			double result = dataValue;
			bool mainAxis = true;
			if (this.AdditionalAxis.Count > 0)
			{
				for (int i =0; i < AdditionalAxis.Count; i++)
					if (refAxisName.Equals(AdditionalAxis[i].Name))
					{
						result = this.AdditionalAxis[i].MapValue(dataValue);
						mainAxis = false;
						break;
					}
			}

			if (mainAxis == true)
				return (float)YAxis.MapValue(result);
			else return (float)result;
		}
		#endregion

		#region Chart Event Handler
		
		/// <summary>
		/// When the view switches to View3D with clustering on, the depth is kept only if both
		/// dimensions exceed 10; otherwise it is set to 30 by 50 so that the clustered slots have
		/// room.
		/// </summary>
		protected override void OnChartViewChanged(ChartViewEventArgs vea)
		{
			base.OnChartViewChanged (vea);
			if ((vea.ChartView == ChartViews.View3D) && 
				(BaseChartStyle.Cluster == true))
			{
				if (BaseChartStyle.Depth.Width > 10)
				{
					if (BaseChartStyle.Depth.Height > 10)
					{
						return;
					}					
				}
				BaseChartStyle.Depth = new Size(30, 50);
			}
		}

		/// <summary>
		/// In View3D, turning clustering off shrinks the depth to 10 by 10 and turning it on
		/// restores 30 by 50. In Real3D the Y range is rebuilt as 0 to the series count when
		/// clustered, or 0 to 1 when all series share one slot, and pushed to the Y axis.
		/// </summary>
		private void MultipleChart_ClusterChanged(object sender, System.EventArgs e)
		{
			WriteLog(" (MultipleChart) MultipleChart_ClusterChanged ");
			if (IsView3D())
			{
				if (BaseChartStyle.Cluster == false)
					BaseChartStyle.Depth = new Size(10, 10);
				else BaseChartStyle.Depth = new Size(30, 50);
			}
			else if  (IsReal3D())
			{
				SeriesCount = BaseChartStyle.Series.Count;
				if (BaseChartStyle.Cluster == true)
					CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, SeriesCount);
				else CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, 1);
				YAxis.SetDataBound(CurrentDataRange);
				DataRangeManager();
			}
		}

		/// <summary>
		/// A series change only marks the legend for rebuilding, since the legend holds one item
		/// per series.
		/// </summary>
		private void MultipleChart_SeriesChanged(object sender, System.EventArgs e)
		{
			WriteLog(" (MultipleChart) MultipleChart_SeriesChanged ");
			InvalidateLegend();
		}

		#endregion

		#region ToolTip Update and Draw Data Point
					
		
		/// <summary>
		/// Adds a label per point raised half a unit in Y to the middle of its slot, and only when
		/// data-point labels are visible. Each value must be a boxed double, because unboxing any
		/// other type throws.
		/// </summary>
		private void UpdateReal3DMultipleChartDataPoint(Point3DF[] points, object[] data, int columnNumber)
		{
			if (BaseChartStyle.DataPointLabel.Visible)
			{
				Point3DF p = Point3DF.Empty;
				for (int i =0; i < points.Length; i++)
				{
					p.X = points[i].X;
					p.Y = points[i].Y + 0.5F;
					p.Z = points[i].Z;
					DataPointLabel.Add(new DataPoint(p, p, "", columnNumber, "", i, (float)(double)data[i]));
				}
			}
		}
		
		/// <summary>
		/// Clustered charts place labels at the front of the series' depth slot, its left bound
		/// plus the gap; with 4 series, series 1 lands at 50 + 2.5 = 52.5. Unclustered charts use
		/// the flat 2D positions.
		/// </summary>
		private void UpdateView3DMultipleChartDataPoint(PointF[] points, object[] data, int columnNumber, int realSeriesNumber)
		{
			if (BaseChartStyle.Cluster == true)
			{
				if (BaseChartStyle.DataPointLabel.Visible)
				{
					float order;
					int noOfPEvert = BaseChartStyle.Series.Count;
					SizeF depth = BaseChartStyle.Depth;
					float spacing = 100 / noOfPEvert * 0.10F;
					if (noOfPEvert == 1)
						order = 0;
					else order = (BaseChartStyle.Series.Count - realSeriesNumber - 1) * (100/noOfPEvert) + spacing;
				
					for (int i =0; i < points.Length; i++)
						DataPointLabel.Add(new DataPoint(Graphics2D.MakeDepth(points[i], depth, order), Graphics2D.MakeDepth(points[i], depth, order), "", columnNumber, "", i, (float)(double)data[i]));					
				}
			}
			else Update2DMultipleChartDataPoint(points, data, columnNumber);
		}
		
		/// <summary>
		/// Adds one label per point at its screen position when labels are visible; values must be
		/// boxed doubles.
		/// </summary>
		private void Update2DMultipleChartDataPoint(PointF[] points, object[] data, int columnNumber)
		{
			if (BaseChartStyle.DataPointLabel.Visible)
			{
				for (int i =0; i < points.Length; i++)
					DataPointLabel.Add(new DataPoint(points[i], points[i], "", columnNumber, "", i, (float)(double)data[i]));
			}
		}

		/// <summary>
		/// Before the base class draws the labels, it fixes half-unit offsets and turns UsePlot
		/// off.
		/// </summary>
		protected override void OnDrawDataPoint(Graphics g, DataPointLabelStyle style) 
		{		
			DataPointLabel.VerticalOffSet = 0.5f;
			DataPointLabel.HorizontalOffSet = 0.5f;
			DataPointLabel.UsePlot = false;
			base.OnDrawDataPoint (g, style);
		}

		#endregion


		#region LegendItems
		/// <summary>
		/// Builds one legend item per series: bars and areas use a square symbol and lines a line
		/// symbol. Markers appear only in 2D. MultiColor shows the whole palette, and a drawn fill
		/// style supplies the background fill instead. It returns null when there is no series
		/// list.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			if (BaseChartStyle.Series == null) return null;
			LegendItemsEventArgs e = new LegendItemsEventArgs();
			
			LegendItem legend;
			for (int i = 0; i < BaseChartStyle.Series.Count; i++)
			{
				legend = new LegendItem();
				legend.Text = BaseChartStyle.Series[i].Name;
				switch (BaseChartStyle.Series[i].Chart)
				{
					case MultipleChartType.Bar :
						legend.Symbol = LegendSymbol.Square;
						break;
					case MultipleChartType.Area :
						legend.Symbol = LegendSymbol.Square;
						break;
					case MultipleChartType.Line :
						legend.Symbol = LegendSymbol.Line;
						break;
				}
				legend.SymbolColors = new Color[] { GetStyleColor(i)};
				if ((BaseChartStyle.Series[i].ShowMarker == true) && IsView2D())
					legend.MarkerType = ((MarkerTypes)BaseChartStyle.Series[i].MarkerType).ToString();

				if (BaseChartStyle.Series[i].MultiColor == true)
					legend.SymbolColors = BaseChartStyle.ColorPalette.Palettes;
				else if (BaseChartStyle.Series[i].FillStyle.IsDraw == true)
					legend.BackgroundFillObject = BaseChartStyle.Series[i].FillStyle.FillObject;

				e.Items.Add(legend);
			}
			return e;
		}

		#endregion

		#region Private


		#region Update3DCharts
		/// <summary>
		/// Recomputes the same depth slot as the View3D line drawer for a series, then builds its
		/// tooltip regions.
		/// </summary>
		private void UpdateView3DLineToolTip(int seriesNumber, PointF[] data, MultipleProperties properties)
		{
			Graphics2D graphic = Plot as Graphics2D;
			float left, right;
			int noOfPEvert = BaseChartStyle.Series.Count;
			float spacing = 100 / noOfPEvert * 0.10F;
			if ((BaseChartStyle.Series.Count == 1) || (BaseChartStyle.Cluster == false))
			{
				left = 0;
				right = 100;
			}
			else
			{	
				left = (BaseChartStyle.Series.Count - seriesNumber - 1) * (100 / noOfPEvert);
				right = (BaseChartStyle.Series.Count - seriesNumber) * (100 / noOfPEvert);
			}
			UpdateView3DLineToolTip(data, seriesNumber, BaseChartStyle.Depth, left, right-spacing, properties.LineType, properties.Tension / 100);
		}
	
		/// <summary>
		/// Adds one hit region per segment between neighbouring points, shaped by the line type; an
		/// unlisted type leaves the region unset. Each region carries the label data stored for
		/// that series and segment index.
		/// </summary>
		private void UpdateView3DLineToolTip(PointF[] points, int seriesNumber, Size depth, float fromZOrder, float toZOrder, LineSeriesType lineType, float tension)
		{
			Graphics2D graphic = Plot as Graphics2D;
			for(int i = 0; i < points.Length-1; i++)
			{
				DataPoint dp;
				HitTestInfo info = new HitTestInfo();
				dp = DataPointLabel.GetDataPoint(seriesNumber, i);
				if (lineType == LineSeriesType.Line)
					info.SetRegion(graphic.GetView3DLineSegment(points, depth, fromZOrder, toZOrder, i));
				else if (lineType == LineSeriesType.Curved)
					info.SetRegion(graphic.GetView3DCurvedSegment(points, tension, depth, fromZOrder, toZOrder, i));
				else if (lineType == LineSeriesType.StepLine)
					info.SetRegion(graphic.GetView3DStepLineSegment(points, depth, fromZOrder, toZOrder, i));

				info.ColumnNumber = dp.ColumnNumber;
				info.RowNumber = dp.RowNumber;
				info.ColumnLabel = dp.ColumnLabel;
				info.RowLabel = dp.RowLabel;
				info.Value = dp.Value;
				ChartHitTest.Add(info);
			}
		}
		#endregion
		
		/// <summary>
		/// Values copied by MapData, indexed by column and then by row.
		/// </summary>
		private double[,] datapoint;

		#endregion

	}
}
