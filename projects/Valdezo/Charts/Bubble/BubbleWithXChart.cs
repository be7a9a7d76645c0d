/*
 * Draws a bubble chart: for each data point, column 0 gives X, column 1 gives Y, and column 2 sets
 * the bubble's size as its share of that column's total. InitializeDataRange builds the X/Y
 * rectangle from columns 0 and 1 and stores a Z span from column 2 in zmin and zmax, which
 * PreZAxis3D later passes to the Z axis. The 2D, 3D-view and 3D renderers each call MapData when
 * datapoint is still null, then draw one shape per data point. The two flat renderers also record
 * a DataPoint label and a tooltip ellipse for each bubble. The legends show one circle per row or
 * column label, in either the single mono colour or the style's colour for that index.
 */
using System;
using System.Drawing;
using Valdezo.Charts;
using Valdezo.Glib.Axis;
using Valdezo.Utils.Debug;
using Valdezo.Glib.Drawing;
using Valdezo.Data.DataSet;
using Valdezo.Elements.Markers;
using Valdezo.Glib.Styles;
using Drawing3D = Valdezo.Glib.Drawing.Drawing3D;
using System.Drawing.Drawing2D;
using Valdezo.Elements.Legend;

namespace Valdezo.Charts.Bubble
{
	public partial class BubbleWithXChart : BaseChart
	{

		#region Variable
		/// <summary>
		/// Mapped values indexed as [column, point]: row 0 is X, row 1 is Y, row 2 is the bubble
		/// value. It stays null until MapData fills it, and every renderer checks it again
		/// afterwards and draws nothing if it is still null.
		/// </summary>
		float[,] datapoint = null;
		System.ComponentModel.Container components = null;
		Valdezo.Glib.Drawing.Drawing3D.Object3D[] object3Ds = null;
		Valdezo.Elements.Markers.Marker marker = null;
		/// <summary>
		/// Spheres for the 3D renderer, built once on the first Render3D call and reused on later
		/// calls.
		/// </summary>
		Valdezo.Glib.Drawing.Drawing3D.Object3D[] sphere = null;
		/// <summary>
		/// Z span taken from column 2 in InitializeDataRange and consumed by PreZAxis3D, so the
		/// range must be initialized first.
		/// </summary>
		float zmin = 0;
		float zmax = 0;
		#endregion

	
		#region Constructor 建構元
		/// <summary>
		/// The marker is created before BindAllEvent and PostInitializeComponent run, so it already
		/// exists when they run.
		/// </summary>
		public BubbleWithXChart(bool webmode) : base(webmode)
		{			
			// 此调用是 Windows.Forms 設計器所必須的。

			InitializeComponent();

			marker = new Marker();

			BindAllEvent();
			PostInitializeComponent();
		}

		public BubbleWithXChart() : this(false)
		{
		}


		#endregion

		#region Methods - Override Base Methods //覆盖Base methods

		protected override ValdezoDataSet InitializeDemoData()
		{
			return (new AutoDataSet()).GetValdezoDemoDataSet(DemoDataType.Normal);

		}

		/// <summary>
		/// The X range comes from column 0 and the Y range from column 1, taken over every row.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
			RectangleF rangeSpace;

			// If any value is negative, the rectangle spans each column's real min to max; for
			// example, X from -3 to 5 gives x = -3 and width 8. Otherwise it starts at the origin,
			// so X values from 2 to 8 give x = 0 and width 8.
			if (data.GetDataMin() < 0)
				rangeSpace = new RectangleF((float)GetDataMinColumn(data, 0), (float)GetDataMinColumn(data, 1), (float)GetDataMaxColumn(data, 0) - (float)GetDataMinColumn(data, 0), (float)GetDataMaxColumn(data, 1) - (float)GetDataMinColumn(data, 1));
			else
				rangeSpace = new RectangleF(0, 0, (float)GetDataMaxColumn(data, 0), (float)GetDataMaxColumn(data, 1));

			// zmin is clamped to at most 0 so the Z span always includes zero. For example, sizes
			// from 4 to 9 give a span of 0 to 9.
			zmin = (float)GetDataMinColumn(data, 2);
			if (zmin > 0)
				zmin = 0;
			zmax = (float)GetDataMaxColumn(data, 2);

			return rangeSpace;
		}


		/// <summary>
		/// Scans row by row with data.GetValue(column, row), starting from row 0's value. Because
		/// of that starting value, the result is always one of the column's own values.
		/// </summary>
		private double GetDataMaxColumn(IValdezoData data, int index)
		{
			double temp = 0;
			double max;

			max = data.GetValue(index, 0);

			for (int i = 0; i < data.GetRowCount(); i++)
			{
				temp = data.GetValue(index, i);
				if (temp > max)
					max = temp;
			}
			return max;
		}

		/// <summary>
		/// Mirror of GetDataMaxColumn: keeps the smallest value seen, starting from row 0.
		/// </summary>
		private double GetDataMinColumn(IValdezoData data, int index)
		{
			double temp = 0;
			double min;

			min = data.GetValue(index, 0);

			for (int i = 0; i < data.GetRowCount(); i++)
			{
				temp = data.GetValue(index, i);
				if (temp < min)
					min = temp;
			}
			return min;
		}

		/// <summary>
		/// 覆盖Base pre-Y-axis3D  address the start pointt for Y-axis3D
		/// </summary>

		protected override void PreYAxis3D()
		{
			// Resets to the original range before the Y bound is set, so any range change made
			// during an earlier pass is dropped.
			CurrentDataRange = OriginalDataRange;
			YAxis.SetDataBound(CurrentDataRange);
			DataRangeManager();
		}

		/// <summary>
		/// 覆盖Base pre-Z-axis3D  address the start pointt for Z-axis3D
		/// </summary>
		protected override void PreZAxis3D()
		{
			CurrentZDataRange = new PointF(zmin, zmax);
			// The maximum is passed first and the minimum second.
			ZAxis.SetDataBound(zmax, zmin);
			DataRangeManager();
		}

		/// <summary>
		/// 覆盖Base pre-Axis - some adjust before Axis
		/// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin)// impelment call back method 
		{
			base.PreAxis2D(oldOrigin);
		}

		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);

			XAxis.LabelType = AxisLabelTypes.ValueLabel;// x-axis label type
			YAxis.LabelType = AxisLabelTypes.ValueLabel;// y-axis label type
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;// z-axis label type
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		/// <summary>
		/// 覆盖Base pre-Axis w/type Axis - some adjust before Axis
		/// </summary>
		protected override void Pre_AxisProperties()
		{
			XAxis.StringLabelType = StringLabelTypes.Default;// set the label type
		}


		#endregion

		#region Properties control UX 視窗組件

		
		/// <summary>
		/// Casts Style to ChartStyle, so the getter throws InvalidCastException if the style is of
		/// another type.
		/// </summary>
		public BubbleProperties Properties
		{
			get
			{
				return ((ChartStyle)this.Style).BubbleProperties;// get the bubble properties
			}
		}

		#endregion

		#region Private Methods According to the Model 模型方法


		/// <summary>
		/// Sums the given column over every point, turns each value into a percentage, scales
		/// BubbleMaxSize by it, truncates to int, and returns the entry for index. For example,
		/// values 10, 30 and 60 with a maximum of 200×200 give 20, 60 and 120 pixels. Every call
		/// recomputes the whole column and writes each percentage to the console.
		/// </summary>
		private Size CalBubbleSize(float[,] data, int index, int column)
		{
			Size BubbleMaxSize = Properties.BubbleMaxSize;
			Size[] BubbleSize = new Size[data.GetLength(1)];
			float[] dataValue = new float[data.GetLength(1)];
			float valueSum = 0;
			float[] percent = new float[data.GetLength(1)];

			for (int i = 0; i < dataValue.Length; i++)//calculate value sum
			{
				dataValue[i] = data[column, i];
				valueSum = valueSum + dataValue[i];
			}

			for (int i = 0; i < dataValue.Length; i++)//calculate percent
			{
				// Each bubble's size is its share of the column total. For example, values 10, 30
				// and 60 give 10, 30 and 60 percent. A zero total gives no share, so every
				// bubble is drawn at zero size.
				percent[i] = valueSum != 0 ? (dataValue[i] * 100) / valueSum : 0;
			}

			for (int i = 0; i < dataValue.Length; i++)//calculate bubble size
			{
				Console.WriteLine(percent[i].ToString());//print to console

				BubbleSize[i].Width = (int)(percent[i] * BubbleMaxSize.Width / 100);
				BubbleSize[i].Height = (int)(percent[i] * BubbleMaxSize.Height / 100);
			}

			// Only the size for the requested point is returned.
			return BubbleSize[index];
		}

		/// <summary>
		/// Same share calculation as CalBubbleSize, but returns the raw percentage (0 to 100 for
		/// non-negative data) instead of a pixel size.
		/// </summary>
		private float CalBubbleSizePercent(float[,] data, int index, int column)
		{
			Size BubbleMaxSize = Properties.BubbleMaxSize;
			Size[] BubbleSize = new Size[data.GetLength(1)];
			float[] dataValue = new float[data.GetLength(1)];
			float valueSum = 0;
			float[] percent = new float[data.GetLength(1)];

			for (int i = 0; i < dataValue.Length; i++)//calculate value sum
			{
				dataValue[i] = data[column, i];
				valueSum = valueSum + dataValue[i];
			}

			for (int i = 0; i < dataValue.Length; i++)//calculate percent
			{
				percent[i] = valueSum != 0 ? (dataValue[i] * 100) / valueSum : 0;
			}


			return percent[index];
		}

		/// <summary>
		/// Flat 2D bubbles. Each point's ellipse is centred on its screen position and sized from
		/// column 2.
		/// </summary>
		protected override void Render(Graphics g, Plot plot)
		{
			MDebug.Log("(BubbleChart) Render");

			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{
				Size BubbleMaxSize = new Size(400, 400);
				int BubbleMaxAlpha = 250;
				int RowCount,ColCount;
				RowCount = datapoint.GetLength(0);
				ColCount = datapoint.GetLength(1);

				SolidBrush solidbrush;
				Pen pen;
				for (int i = 0; i < ColCount; i++)
				{
					solidbrush = new SolidBrush(this.GetStyleColor(i));
					pen = new Pen(this.GetStyleColor(i));
					
					// The data coordinates are truncated to int before World2Screen maps them to
					// screen pixels.
					Point p = plot.World2Screen(new Point((int) datapoint[0,i],(int) datapoint[1,i]));
					
					Rectangle ellipserect = new Rectangle(p.X, p.Y, CalBubbleSize(datapoint, i, 2).Width, CalBubbleSize(datapoint, i, 2).Height);
					// Shifts the rectangle so the point lies at its centre. Odd sizes lose half a
					// pixel to integer division; for example, width 61 shifts by 30.
					ellipserect.X = p.X - ellipserect.Width/2;
					ellipserect.Y = p.Y - ellipserect.Height/2;

					// In mono mode every bubble uses Properties.ChartMonoColor. With lighting on,
					// a radial gradient runs from white at the centre to that colour at alpha 250
					// and the bubble gets an outline. Without lighting it is a flat fill with no
					// outline.
					if (Properties.MonoColor)///////////////mono color chart
					{
						if (Properties.Lighting)///////////////lighting
						{
							GraphicsPath graphpath = new GraphicsPath();
							graphpath.AddEllipse(ellipserect);
							PathGradientBrush pbrush = new PathGradientBrush(graphpath);

							//Set Center Point
							pbrush.CenterPoint = new PointF((ellipserect.Left + ellipserect.Right)/2, (ellipserect.Top + ellipserect.Bottom)/2);

							//Set CenterColor as White
							pbrush.CenterColor = Color.White;
							//Set Surround Color
							pbrush.SurroundColors = new Color[] {Color.FromArgb(BubbleMaxAlpha, Properties.ChartMonoColor)};
							g.FillEllipse(pbrush, ellipserect);
							pen.Color = Properties.ChartMonoColor;
							g.DrawEllipse(pen, ellipserect);
							graphpath.Dispose();
							pbrush.Dispose();

						}
						else///////////////no lighting
						{
							SolidBrush brush = new SolidBrush(Properties.ChartMonoColor);
							g.FillEllipse(brush, ellipserect);
							brush.Dispose();
						}
					}
					else////////////////////true color char
					{
						// In multi-colour mode the lighting gradient edge uses the palette colour
						// for this index, while the flat fill and the outline use
						// GetStyleColor(i).
						if(Properties.Lighting)///////////////lighting
						{
							GraphicsPath graphpath = new GraphicsPath();
							graphpath.AddEllipse(ellipserect);
							PathGradientBrush pbrush = new PathGradientBrush(graphpath);

							//Set Center Point
							pbrush.CenterPoint = new PointF((ellipserect.Left + ellipserect.Right)/2, (ellipserect.Top + ellipserect.Bottom)/2);

							//Set CenterColor as White
							pbrush.CenterColor = Color.White;
							//Set Surround Color
							pbrush.SurroundColors = new Color[] {Color.FromArgb(BubbleMaxAlpha, Style.ColorPalette.Palettes[i])};
							g.FillEllipse(pbrush, ellipserect);
							g.DrawEllipse(pen, ellipserect);
							graphpath.Dispose();
							pbrush.Dispose();

						}
						else///////////////no lighting
						{
							g.FillEllipse(solidbrush, ellipserect);
						}
					}

					// The label records the data coordinates, the column 2 value, and its
					// percentage share, which matches the size used to draw the bubble.
					Point pt = new Point((int) datapoint[0,i],(int) datapoint[1,i]);
					
					// Record the data point label
					this.DataPointLabel.Add(new DataPoint(pt, pt, datapoint[2, i].ToString(), ColumnsLabel[2], 2, RowsLabel[i], i, datapoint[2, i], CalBubbleSizePercent(datapoint, i, 2)));
					
					// The ellipse path becomes this bubble's tooltip hit region, bound to column 2
					// and point i.
					GraphicsPath ptr = new GraphicsPath();
					ptr.AddEllipse(ellipserect);
					UpdateToolTip(ptr, 2, i);
					solidbrush.Dispose();
					pen.Dispose();
				}
			}
		}

		/// <summary>
		/// Same drawing as Render, except that the solid brush and the pen come straight from the
		/// palette, with the brush at alpha 250 instead of GetStyleColor.
		/// </summary>
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{
				Size BubbleMaxSize = new Size(400, 400);
				int BubbleMaxAlpha = 250;
				int RowCount,ColCount;
				RowCount = datapoint.GetLength(0);
				ColCount = datapoint.GetLength(1);

				SolidBrush solidbrush;
				Pen pen;

				for (int i = 0; i < ColCount; i++)
				{
					solidbrush = new SolidBrush(Color.FromArgb(BubbleMaxAlpha, Style.ColorPalette.Palettes[i]));
					pen = new Pen(Style.ColorPalette.Palettes[i]);
					Point p = plot.World2Screen(new Point((int) datapoint[0,i],(int) datapoint[1,i]));
					
					Rectangle ellipserect = new Rectangle(p.X, p.Y, CalBubbleSize(datapoint, i, 2).Width, CalBubbleSize(datapoint, i, 2).Height);
					ellipserect.X = p.X - ellipserect.Width/2;
					ellipserect.Y = p.Y - ellipserect.Height/2;
					if (Properties.MonoColor)///////////////mono color chart
					{
						if (Properties.Lighting)///////////////lighting
						{
							GraphicsPath graphpath = new GraphicsPath();
							graphpath.AddEllipse(ellipserect);
							PathGradientBrush pbrush = new PathGradientBrush(graphpath);

							//Set Center Point
							pbrush.CenterPoint = new PointF((ellipserect.Left + ellipserect.Right)/2, (ellipserect.Top + ellipserect.Bottom)/2);

							//Set CenterColor as White
							pbrush.CenterColor = Color.White;
							//Set Surround Color
							pbrush.SurroundColors = new Color[] {Color.FromArgb(BubbleMaxAlpha, Properties.ChartMonoColor)};
							g.FillEllipse(pbrush, ellipserect);
							pen.Color = Properties.ChartMonoColor;
							g.DrawEllipse(pen, ellipserect);
							graphpath.Dispose();
							pbrush.Dispose();
						}
						else///////////////no lighting
						{
							SolidBrush brush = new SolidBrush(Properties.ChartMonoColor);
							g.FillEllipse(brush, ellipserect);
							brush.Dispose();
						}
					}
					else////////////////////true color char
					{
						if (Properties.Lighting)///////////////lighting
						{
							GraphicsPath graphpath = new GraphicsPath();
							graphpath.AddEllipse(ellipserect);
							PathGradientBrush pbrush = new PathGradientBrush(graphpath);

							//Set Center Point
							pbrush.CenterPoint = new PointF((ellipserect.Left + ellipserect.Right)/2, (ellipserect.Top + ellipserect.Bottom)/2);

							//Set CenterColor as White
							pbrush.CenterColor = Color.White;
							//Set Surround Color
							pbrush.SurroundColors = new Color[] {Color.FromArgb(BubbleMaxAlpha, Style.ColorPalette.Palettes[i])};
							g.FillEllipse(pbrush, ellipserect);
							g.DrawEllipse(pen, ellipserect);
							graphpath.Dispose();
							pbrush.Dispose();
						}
						else///////////////no lighting
						{
							g.FillEllipse(solidbrush, ellipserect);
						}
					}

					Point pt = new Point((int) datapoint[0,i],(int) datapoint[1,i]);
					
					// Record the data point label
					this.DataPointLabel.Add(new DataPoint(pt, pt, datapoint[2, i].ToString(), ColumnsLabel[2], 2, RowsLabel[i], i, datapoint[2, i], CalBubbleSizePercent(datapoint, i, 2)));
					
					GraphicsPath ptr = new GraphicsPath();
					ptr.AddEllipse(ellipserect);
					UpdateToolTip(ptr, 2, i);				
					solidbrush.Dispose();
					pen.Dispose();
				}
			}
		}

		/// <summary>
		/// Draws each point as a sphere at (column 0, column 1, column 2).
		/// </summary>
		protected override void Render3D(Graphics g, Plot plot)
		{
			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{
				int RowCount,ColCount;
				RowCount = datapoint.GetLength(0);
				ColCount = datapoint.GetLength(1);

				Drawing3D.Point3DF point3d;
				float cubesize = 0;

				((Drawing3D.Graphics3D)plot).ComplexType = true;
				Style.ForeColor = System.Drawing.Color.DarkGray;
				// Spheres are built only while the cache is empty. On later calls the cached
				// positions and sizes are reused, and only the edge and fill colours are updated.
				if (sphere == null)
				{
					sphere = new Drawing3D.Sphere[ColCount];
					for (int i = 0; i < ColCount; i++)
					{
						point3d = new Drawing3D.Point3DF(datapoint[0,i], datapoint[1,i], datapoint[2,i]);
						// The sphere size is the point's percentage share in column 3, scaled by
						// 0.05. For example, a 40 percent share gives 2.
						cubesize = CalBubbleSizePercent(datapoint, i, 3) * 0.05f;
						sphere[i] = new Drawing3D.Sphere(point3d, cubesize);
					}
				}

				Drawing3D.Graphics3D _graphics = (plot as Drawing3D.Graphics3D);
				_graphics.ComplexType = true;

				// Colours are reassigned on every render, so style changes still show on the
				// cached spheres.
				for (int i = 0; i < ColCount; i ++)
				{
					sphere[i].EdgeColor = Style.ForeColor;
					sphere[i].FillColor = this.GetStyleColor(i);
					_graphics.DrawObject3D(g, sphere[i], BaseChartStyle.ColorPalette.Wireframe, BaseChartStyle.OutLineSameColor);
				}
			}
		}

		protected override void Pre_Layout()
		{
			// overridable
		}

		/// <summary>
		/// Adds one circle entry per row label. Mono mode gives every entry the same colour, and
		/// the lighting flag is copied to each item.
		/// </summary>
		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs leic = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;
			for(int i=0;i<this.RowsLabel.Length;i++)
			{	
				if (Properties.MonoColor)
					color = Properties.ChartMonoColor;
				else
					color = GetStyleColor(i);

				LegendItem li = new LegendItem(LegendSymbol.Circle, color , RowsLabel[i]);
				li.BubbleLighting = Properties.Lighting;
				leic.Items.Add(li);
			}
			return leic;
		}

		/// <summary>
		/// Same as GetSecondaryLegendItems, but with one entry per column label.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs leic = new LegendItemsEventArgs();
			Color color = BaseChartStyle.ForeColor;
			for(int i=0;i<this.ColumnsLabel.Length;i++)
			{
				if (Properties.MonoColor)
					color = Properties.ChartMonoColor;
				else
					color = GetStyleColor(i);

				LegendItem li = new LegendItem(LegendSymbol.Circle, color, ColumnsLabel[i]);
				li.BubbleLighting = Properties.Lighting;
				leic.Items.Add(li);
			}
			return leic;
		}

		#endregion

	}	
}
