/*
 * Draws a line chart from a matrix of mapped values, where each row is one series and each column
 * one point along the X axis. It has three modes: flat 2D, pseudo-3D with a depth offset, and real
 * 3D. Each render method fills the matrix through MapData when it is still null. It then computes
 * each point's value, summing rows 0 through r of the same column when stacking is on, draws the
 * series, and refreshes the data-point labels and hit-test regions. Turning stacking on or off
 * raises StackedChanged, which sets stackedDirty. Pre_Layout then resets the Y or Z axis bounds
 * once, using the stackedMax computed when the data range is initialized.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

using Valdezo;
using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Elements.Markers;
using Valdezo.Glib.Axis;
using Valdezo.Advanced;
using Valdezo.Glib.Design;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Utils.HitTest;
using ScaleType = Valdezo.Glib.Axis.AxisScaleTypes;

namespace Valdezo.Charts.Line
{
	/// <summary>
	/// The LineChart class enables you to generate charts as Line Chart
	/// </summary>
	public sealed partial class LineChart : BaseChart
	{
		/// <summary>
		/// Mapped values indexed [series row, point column]; stays null until MapData fills it, and
		/// every render path checks it again afterward.
		/// </summary>
		private float[,] datapoint;
		private float[] maxpoint;
		/// <summary>
		/// Radius in screen pixels of the circular hover region placed around each 2D data point.
		/// </summary>
		private float datapointRadius = 5;
		/// <summary>
		/// Set when stacking changes and at construction, so the next Pre_Layout recomputes axis
		/// bounds; cleared once that is done.
		/// </summary>
		private bool stackedDirty;
		/// <summary>
		/// Largest per-row sum of the raw data, used as the top of the value axis when stacking is
		/// on.
		/// </summary>
		private double stackedMax;
        private System.ComponentModel.Container components = null;

		public LineChart(bool webmode): base(webmode)
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			// This subscription is what turns a change to Stacked into a dirty flag and fresh
			// data-point labels; without it the axes would keep the unstacked range.
			Properties.StackedChanged += new EventHandler(LineChartStacked);

			#region Initialize Chart Style

			ClipChartArea = true;
			BaseChartStyle.Focus.Y = false;

			BindAllEvent();
			PostInitializeComponent();
			// Starts dirty so the first Pre_Layout applies the stacked or original bounds.
			stackedDirty = true;

			#endregion
		}

		public LineChart():this(false)
		{
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are released only on an explicit dispose, not during
			// finalization.
			if( disposing )
			{
				if(components != null) components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Properties

		private LineProperties Properties
		{
			get { return BaseChartStyle.LineProperties; }
		}

		#endregion

		#region "Method Code activate renderer"

		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		/// <summary>
		/// Draws the chart for 2D Axis
		/// </summary>
		/// <param name="g">Defines a drawing surface</param>
		/// <param name="plot">Defines an axis coordinate system</param>
		protected override void Render(Graphics g, Plot plot)
		{
			// Maps the data on first use; if mapping leaves the matrix null, nothing is drawn.
			if(datapoint == null) MapData();
			if(datapoint != null)
			{
				int rows = datapoint.GetLength(0);
				int cols = datapoint.GetLength(1);
				PointF[] points = new PointF[cols];
				InternalConnectedStyle[] style = new InternalConnectedStyle[cols];
				EmptyDataPointStyle emptyStyle = BaseChartStyle.EmptyDataPointStyle;
				float val = 0;
				Graphics2D g2D = plot as Graphics2D;
				
				#region Draw Lines
				
				g2D.Clipping = false;
				for(int r=0; r<rows; r++) 
				{
					for(int c=0; c<cols; c++) 
					{
						val = 0;
						// Stacking accumulates earlier rows in the same column: with rows holding
						// 3, 4 and 5 at column c, row 2 is drawn at 3+4+5 = 12.
						if(Properties.Stacked) 
						{
							for(int i=0; i<=r; i++) val += datapoint[i,c];
						} 
						else val = datapoint[r,c];
						// The X position is the column index mapped through the X axis, so points
						// are evenly spaced by position, not by any X value.
						points[c] = g2D.World2Screen((float)XAxis.MapValue(c), (float)YAxis.MapValue(val));
						// A point whose value equals the empty-point hidden value takes the
						// configured connected style; every other point uses None.
						if(emptyStyle.IsApply && 
							emptyStyle.GetHiddenValue() != Double.NaN && 
							emptyStyle.GetHiddenValue() == val) 
						{
							// Converts between the two enums by name, so each public
							// ConnectedStyle name must also exist in InternalConnectedStyle or
							// Enum.Parse throws.
							style[c] = (InternalConnectedStyle) Enum.Parse(typeof(InternalConnectedStyle), emptyStyle.ConnectedStyle.ToString());
						} else style[c] = InternalConnectedStyle.None;
					}
					// A series needs at least two columns to form a line, so single-point series
					// are not drawn.
					if(points != null && points.Length > 1) 
					{
						Draw2DLineSeries(g, Properties, r, points, style);
					}
				}
				
				#endregion

				#region Update DataPoint + HitTest
                
				// Labels are rebuilt before the hit-test pass because Update2DLineToolTip reads
				// its positions from DataPointLabel.
				UpdateLineDatapoint();
				Update2DLineToolTip();
				
				#endregion
			}
		}

		/// <summary>
		/// Draws the Pseudo 3D view chart.
		/// </summary>
		/// <param name="g">Defines a drawing surface.</param>
		/// <param name="plot">Defines a plotting area coordinate system.</param>
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			if(datapoint == null)MapData();
			if(datapoint != null)
			{
				int rows = datapoint.GetLength(0);
				int cols = datapoint.GetLength(1);
				PointF[] points = new PointF[cols];
				float val = 0;
				Graphics2D g2D = plot as Graphics2D;

				g2D.Clipping = false;
				for(int r=0; r<rows; r++) 
				{
					for(int c=0; c<cols; c++) 
					{
						val = 0;
						if(Properties.Stacked) 
						{
							for(int i=0; i<=r; i++) val += datapoint[i,c];
						} else val = datapoint[r,c];
						// Same stacked or plain value calculation as the 2D path, but no
						// empty-point styles are collected here.
						points[c] = g2D.World2Screen((float)XAxis.MapValue(c), (float)YAxis.MapValue(val));
					}
					if(points != null && points.Length > 1) 
					{
						DrawView3DLineSeries(g, Properties, BaseChartStyle.Depth, points, r);
						// Labels and hit-test regions are refreshed after each series is drawn, so
						// tooltips follow the perspective geometry of that series.
						UpdateLineDatapoint();
						UpdateView3DLineToolTip(Properties, BaseChartStyle.Depth, points, r);
					}
				}
			}
		}
		
		private void DrawView3DLineSeries(Graphics g, LineProperties lineProperties, System.Drawing.Size depth, System.Drawing.PointF[] points, int seriesNumber) 
		{
			switch (lineProperties.LineSeriesType) 
			{
				case LineSeriesType.Line:
					DrawLineChartView3DLine(g, lineProperties, depth, points, seriesNumber);
					break;
				case LineSeriesType.Curved:
					DrawLineChartView3DCurved(g, lineProperties, depth, points, seriesNumber);
					break;
				case LineSeriesType.StepLine:
					DrawLineChartView3DStepLine(g, lineProperties, depth, points, seriesNumber);
					break;
			}
		}
		
		private void DrawLineChartView3DLine(Graphics g, LineProperties lineProperties, System.Drawing.Size depth, System.Drawing.PointF[] points, int seriesNumber) 
		{
			Graphics2D g2D = Plot as Graphics2D;
			if(BaseChartStyle.ColorPalette.Wireframe) 
			{
				Pen p = new Pen(GetStyleColor(seriesNumber));
				if(BaseChartStyle.OutLineSameColor) p.Color = BaseChartStyle.ForeColor;
				g2D.DrawPerspectiveLines(g, p, points, depth, 5, 95);
				p.Dispose();
			} else g2D.FillPerspectiveLines(g, points, depth, GetStyleColor(seriesNumber), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
		}
		
		private void DrawLineChartView3DCurved(Graphics g, LineProperties lineProperties, System.Drawing.Size depth, System.Drawing.PointF[] points, int seriesNumber) 
		{
			Graphics2D g2D = Plot as Graphics2D;
			// Tension is kept as 0 to 100 and scaled to a fraction here, so the default 50 becomes
			// 0.5.
			float tension = lineProperties.Tension / 100f;
			if(BaseChartStyle.ColorPalette.Wireframe) 
			{
				Pen p = new Pen(GetStyleColor(seriesNumber));
				if(BaseChartStyle.OutLineSameColor) p.Color = BaseChartStyle.ForeColor;
				g2D.DrawPerspectiveCurves(g, p, points, tension, depth, 5, 95);
				p.Dispose();
			} else g2D.FillPerspectiveCurves(g, points, tension, depth, GetStyleColor(seriesNumber), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
		}
		
		private void DrawLineChartView3DStepLine(Graphics g, LineProperties lineProperties, System.Drawing.Size depth, System.Drawing.PointF[] points, int seriesNumber) 
		{
			Graphics2D g2D = Plot as Graphics2D;
			if(BaseChartStyle.ColorPalette.Wireframe) 
			{
				Pen p = new Pen(GetStyleColor(seriesNumber));
				if(BaseChartStyle.OutLineSameColor) p.Color = BaseChartStyle.ForeColor;
				g2D.DrawPerspectiveStepLines(g, p, points, depth, 5, 95);
				p.Dispose();
			} else g2D.FillPerspectiveStepLines(g, points, depth, GetStyleColor(seriesNumber), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
		}
		
		/// <summary>
		/// Draws the real 3D chart
		/// </summary>
		/// <param name="g">Defines a drawing surface</param>
		/// <param name="plot">Defines an axis coordinate system</param>
		protected override void Render3D(Graphics g, Plot plot)
		{
			if(datapoint == null) MapData();
			if(datapoint != null)
			{
				Point3DF p;
				int rows = datapoint.GetLength(0);
				int cols = datapoint.GetLength(1);
				Point3DF[][] points = new Point3DF[rows][];
				float val = 0;
				for(int r=0; r<rows; r++) 
				{
					points[r] = new Point3DF[cols];
					for(int c=0; c<cols; c++) 
					{
						val = 0;
						if(Properties.Stacked) 
						{
							for(int i = 0; i <= r; i++) val += datapoint[i,c];
						} else val = datapoint[r,c];
						// In real 3D the Y axis carries the series index and the Z axis carries
						// the value, unlike the 2D paths where Y holds the value.
						p = new Point3DF((float)XAxis.MapValue(c), (float)YAxis.MapValue(r), (float)ZAxis.MapValue(val));
						points[r][c] = p;
					}
				}
				UpdateLineDatapoint();
				// The line width argument evaluates to 0.9 in world units.
				Draw3DLineSeries(g, (Graphics3D)plot, points, rows, cols, 90 * 1f /100);
			}
		}
		
		private void Draw3DLineSeries(System.Drawing.Graphics g, Graphics3D plot, Point3DF[][] data, int nSeries, int nValue, float lineWidth) 
		{
			float dotRadius = 5f / 100;
			for(int i=0; i<nSeries; i++) 
			{
				Color color1, color2;
				// Both colors start as the series color; color1, the outline color, switches to
				// the fore color when outlines share one color, while color2 keeps the fill.
				color1 = color2 = GetStyleColor(i);
				
				for(int j=0; j<nValue-1; j++) 
				{
					if(BaseChartStyle.OutLineSameColor) color1 = this.Style.ForeColor;
					if(Properties.LineSeriesType == LineSeriesType.Line) 
					{
						Draw3DLine(g, plot, color2, color1, data[i][j], data[i][j+1], dotRadius, lineWidth, i, j);
					} else if(Properties.LineSeriesType == LineSeriesType.StepLine) 
					{
						Draw3DLineStep(g, plot, color2, color1, data[i][j], data[i][j+1], dotRadius, lineWidth, i, j);
					} else if(Properties.LineSeriesType == LineSeriesType.Curved) 
					{
						// A curve needs the whole series, so the full row is passed for every
						// segment index j, with j telling the call which part to draw.
						Draw3DCurveSeries(g, plot, color2, color1, data[i], Properties.Tension / 100f, lineWidth, i, j);
					}
				}
			}
		}
		
		/// <summary>
		/// Overide Pre_Layout for maximum.
		/// </summary>
		protected override void Pre_Layout() 
		{
			// Real 3D never stacks; setting Stacked to false raises StackedChanged, which marks
			// the layout dirty through LineChartStacked.
			if(IsReal3D()) Properties.Stacked = false;
			UpdateLineDatapoint();
			if(stackedDirty) 
			{
				if(!IsReal3D()) 
				{
					SuspendLayout();
					// Axis bounds are only rewritten for a linear Y scale; other scale types keep
					// their current range.
					if(this.YAxisStyle.ScaleType == ScaleType.Linear) 
					{
						if(Properties.Stacked) 
						{
							// Stacked values start from zero and reach at most the largest row
							// sum, so the vertical range becomes 0 to stackedMax.
							CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, (float)stackedMax);
							YAxis.SetDataBound(CurrentDataRange);
						} else 
						{
							// Unstacked layout restores the original vertical extent, but only
							// when the current height differs from it, keeping the current
							// horizontal extent.
							if(CurrentDataRange.Height != OriginalDataRange.Height) CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, OriginalDataRange.Top, CurrentDataRange.Right, OriginalDataRange.Bottom);
							YAxis.SetDataBound(CurrentDataRange);
						}
						Plot.WorldBound = CurrentDataRange;
					}
					this.ResumeLayout(true);
				} else 
				{
					if(Properties.Stacked) 
					{
						// Z bounds are passed as (max, min); CurrentZDataRange keeps X as the
						// lower and Y as the upper bound, as the stacked branch shows.
						ZAxis.SetDataBound((float)stackedMax, 0);
						CurrentZDataRange = new PointF(0, (float)stackedMax);
					} 
					else 
					{
						ZAxis.SetDataBound(OriginalZDataRange.Y, OriginalZDataRange.X);
						CurrentZDataRange = OriginalZDataRange;
					}
					DataRangeManager();
				}
				stackedDirty = false;
			}
		}

		/// <summary>
		/// Sums each row across all columns and keeps the largest sum, starting from 0. For rows
		/// summing to 7 and 12 it returns 12; if every row sum is negative, or there are no rows,
		/// it returns 0.
		/// </summary>
		private float GetDataMaximum(IValdezoData data) 
		{
			int cols = data.GetColumnCount();
			int rows = data.GetRowCount();
			float val = 0;
			float max = 0;
			for(int r=0; r<rows; r++) 
			{
				val = 0;
				for(int c=0; c<cols; c++) val += (float)data.GetValue(c, r);
				max = (float)Math.Max(max, val);
			}
			return max;
		}
		
		private void UpdateView3DLineToolTip(LineProperties lineProperties, Size depth, PointF[] points, int seriesNumber) 
		{
			Graphics2D g2D = Plot as Graphics2D;
			// One region per segment from point i to i+1, tagged with the data point at i, so a
			// series of n points yields n-1 regions.
			for (int i = 0; i < points.Length - 1; i++) 
			{
				HitTestInfo hitTest = new HitTestInfo();
				DataPoint dPoint = DataPointLabel.GetDataPoint(seriesNumber, i);
				if(lineProperties.LineSeriesType == LineSeriesType.Line) hitTest.SetRegion(g2D.GetView3DLineSegment(points, depth, 0, 100, i));
					else if(lineProperties.LineSeriesType == LineSeriesType.Curved) hitTest.SetRegion(g2D.GetView3DCurvedSegment(points, lineProperties.Tension / 100f, depth, 0, 100, i));
					else if(lineProperties.LineSeriesType == LineSeriesType.StepLine) hitTest.SetRegion(g2D.GetView3DStepLineSegment(points, depth, 0, 100, i));
				
				hitTest.ColumnNumber = dPoint.ColumnNumber;
				hitTest.RowNumber = dPoint.RowNumber;
				hitTest.ColumnLabel = dPoint.ColumnLabel;
				hitTest.RowLabel = dPoint.RowLabel;
				hitTest.Value = dPoint.Value;
				ChartHitTest.Add(hitTest);
			}
		}
		
		private void Update2DLineToolTip() 
		{
			// The hit-test list is rebuilt from scratch on each 2D render, one circle per labeled
			// data point.
			ChartHitTest.Clear();
			for(int i=0; i<DataPointLabel.Count; i++) 
			{
				HitTestInfo hitTest = new HitTestInfo();
				DataPoint dPoint = DataPointLabel.GetDataPoint(i);
				Point p = Plot.World2Screen(dPoint.Point.X, dPoint.Point.Y);
				GraphicsPath mouseHoursGP = new GraphicsPath();
				// With the 5-pixel radius, each hover region is a circle in a 10 by 10 pixel box
				// centered on the point's screen position.
				mouseHoursGP.AddEllipse(new RectangleF(p.X - datapointRadius, p.Y - datapointRadius, datapointRadius * 2, datapointRadius * 2));
				hitTest.SetRegion(mouseHoursGP);
				hitTest.ColumnNumber = dPoint.ColumnNumber;
				hitTest.RowNumber = dPoint.RowNumber;
				hitTest.ColumnLabel = dPoint.ColumnLabel;
				hitTest.RowLabel = dPoint.RowLabel;
				hitTest.Value = dPoint.Value;
				ChartHitTest.Add(hitTest);
			}
		}
		
		protected override ValdezoDataSet InitializeDemoData() 
		{
			return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Normal);
		}
		
		protected override RectangleF InitializeDataRange(IValdezoData data) 
		{
			//Write Log
			WriteLog(" ( LineChart ) InitializeDataRange ");
			RectangleF da = new RectangleF();
			double minval = data.GetDataMin();
			stackedMax = GetDataMaximum(data);
			// With negative data the range starts at the minimum: min -5, max 20 and 4 rows give x
			// 0, y -5, width 3, height 25. Otherwise it starts at 0 with height equal to the
			// maximum. stackedMax is refreshed here too, so Pre_Layout uses the current data.
			if(minval < 0) da = new RectangleF(0, (float)data.GetDataMin(), data.GetRowCount() - 1, (float)data.GetDataMax() - (float)data.GetDataMin());
				else da = new RectangleF(0, 0, data.GetRowCount() - 1, (float)data.GetDataMax());
			return da;
		}

		/// <summary>
		/// Initializes each axis with its specific data range.
		/// </summary>
		/// <param name="dataRange">Defines the range of data to be set.</param>
		protected override void InitializeAxisDataRange(RectangleF dataRange) 
		{
			base.InitializeAxisDataRange(dataRange);
			XAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;
		}

		/// <summary>
		/// Override Pre_AxisProperties
		/// </summary>
		protected override void Pre_AxisProperties() 
		{
			//Write Log
			WriteLog(" (LineChart) Pre_AxisProperties");
			XAxis.StringLabelType = StringLabelTypes.Series;
		}
		
		/// <summary>
		/// Prepares the Y axis for 3D charts.
		/// </summary>
		protected override void PreYAxis3D() 
		{
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
		}
		
		/// <summary>
		/// Prepares the Z axis for 3D charts.
		/// </summary>
		protected override void PreZAxis3D() 
		{
			//Write Log
			WriteLog(" (LineChart) PreZAxis3D");
		}
		
		/// <summary>
		/// Prepares the axes for 2D charts.
		/// </summary>
		/// <param name="oldOrigin">The previous origin.</param>
		protected override void PreAxis2D(RectangleF oldOrigin) 
		{
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			base.PreAxis2D(oldOrigin);
		}

		protected override LegendItemsEventArgs GetPrimaryLegendItems() 
		{
			LegendItemsEventArgs items = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;
			String[] markerTypeArray = Enum.GetNames(typeof(MarkerType));
			// Legend entries follow the series direction: column labels when series are in columns
			// or no layout is set, row labels otherwise.
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns) 
			{
				for(int i = 0; i < ColumnsLabel.Length; i++) 
				{
					// Series colors are used only when outlines are not forced to the fore color.
					if(!BaseChartStyle.OutLineSameColor) color = GetStyleColor(i);
					LegendItem item = new LegendItem(LegendSymbol.Line , color, ColumnsLabel[i]);
					if(BaseChartStyle.Marker && IsView2D()) 
					{
						// Marker choice takes a per-series style first when one exists for this
						// index, then a marker cycled by index when multi-marker is on, and
						// otherwise the single chart-wide marker type.
						if(Properties.Series && i < Properties.SeriesStyle.Count) item.MarkerType = ((MarkerType)Properties.SeriesStyle[i].MarkerType).ToString();
						else if(Properties.MultiMarker) 
						{
							int pos = i % 13;
							item.MarkerType = markerTypeArray[pos];
						} else item.MarkerType = BaseChartStyle.MarkerProperties.MarkerType.ToString();
					}
					items.Items.Add(item);
				}
			} else 
			{
				for(int i = 0; i < RowsLabel.Length; i++) 
				{
					if(!BaseChartStyle.OutLineSameColor) color = GetStyleColor(i);
					LegendItem item = new LegendItem(LegendSymbol.Line, color, RowsLabel[i]);
					if(BaseChartStyle.Marker && IsView2D()) 
					{
						if(Properties.Series && i < Properties.SeriesStyle.Count) item.MarkerType = ((MarkerType)Properties.SeriesStyle[i].MarkerType).ToString();
						else if(Properties.MultiMarker) item.MarkerType = markerTypeArray[i % markerTypeArray.Length];
						else item.MarkerType = BaseChartStyle.MarkerProperties.MarkerType.ToString();
					}
					items.Items.Add(item);
				}
			}
			return items;
		}

		protected override LegendItemsEventArgs GetSecondaryLegendItems() 
		{
			LegendItemsEventArgs items = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns) 
			{
				// Secondary entries list the other label direction, all drawn in the fore color.
				for(int i = 0; i < RowsLabel.Length; i++) items.Items.Add(new LegendItem(LegendSymbol.Line, color, RowsLabel[i]));
			} 
			else 
			{
				for(int i = 0; i < ColumnsLabel.Length; i++) items.Items.Add(new LegendItem(LegendSymbol.Line, color, ColumnsLabel[i]));
			}
			return items;
		}
		
		internal void LineChartStacked(object sender, EventArgs e) 
		{
			//Write Log
			WriteLog(" (LineChart) LineChartStacked ");
			stackedDirty = true;
			UpdateLineDatapoint();
		}
		
		/// <summary>
		/// Rebuilds the data-point labels from the mapped matrix, swapping which label array names
		/// the series according to the data layout, and honoring the stacked flag.
		/// </summary>
		private void UpdateLineDatapoint() 
		{
			DataPointLabel.VerticalOffSet = 1;
			DataPointLabel.HorizontalOffSet = 0.50f;
			DataPointLabel.Clear();
			if(ChartDataLayout != null && ChartDataLayout.DataSeriesInRows) AddDataPoint(datapoint, maxpoint, RowsLabel, ColumnsLabel, Properties.Stacked);
			else AddDataPoint(datapoint, maxpoint, ColumnsLabel, RowsLabel, Properties.Stacked);
		}

		#endregion
	}
}
