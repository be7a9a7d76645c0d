/*
 * Draws a bubble chart in three modes: Render places flat bubbles on a 2D plot, RenderView3D draws
 * the same bubbles for the 3D view without the border offset, and Render3D builds spheres once and
 * redraws them. Each mode calls MapData when datapoint is null and draws only if datapoint is then
 * set. datapoint[0,i] gives bubble i's Y position. Its size comes from datapoint[1,i], or
 * datapoint[2,i] for spheres, as a share of that slice's total. InitializeDataRange and the axis
 * hooks fix the value range and label types, and the legend methods emit one circle item per row
 * or column label.
 */
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Design;

using Valdezo.Glib.Axis;
using Valdezo.Data;
using Valdezo.Elements.Legend;
using Valdezo.Elements.Markers;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Styles;
using Valdezo.Utils.Debug;


namespace Valdezo.Charts.Bubble
{
	public partial class BubbleChart : BaseChart
	{
		/// <summary>
		/// Values are indexed [slice, series], and the second dimension sets how many bubbles are
		/// drawn. Slice 0 is the Y position in every render mode.
		/// </summary>
		private float[,] datapoint = null;

		/// <summary>
		/// Spheres for Render3D are built only while this is null and are then reused, so later
		/// passes only update their colors.
		/// </summary>
		private Valdezo.Glib.Drawing.Drawing3D.Object3D[] sphere = null;

		private Marker marker;
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// webmode is passed straight to the base chart, and the parameterless constructor passes
		/// false.
		/// </summary>
		public BubbleChart(bool webmode) : base(webmode)
		{
			InitializeComponent();
			marker = new Marker();
			BindAllEvent();
			PostInitializeComponent();
		}

		public BubbleChart()  : this (false)
		{
		}

		protected override ValdezoDataSet InitializeDemoData()
		{
			AutoDataSet data = new AutoDataSet();
			return data.GetValdezoDemoDataSet(DemoDataType.Normal);

		}
	
		/// <summary>
		/// X spans 0 to row count minus one. Y starts at 0 unless the data's overall minimum is
		/// negative; in that case it runs from the minimum to the maximum of column 0. Example:
		/// column 0 holding -5, 3, 8 over three rows gives X 0 to 2 and Y -5 with height 13.
		/// Holding 2, 3, 8 it gives Y 0 with height 8.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
			RectangleF range;
			double A = data.GetDataMin();

			if (A < 0)
			{
				range = new RectangleF(0f,(float)GetDataMinColumn(data,0),(float)(data.GetRowCount()-1),(float)GetDataMaxColumn(data,0)-(float)GetDataMinColumn(data,0));
			}
			else 
			{
				range = new RectangleF(0f,0.0f,(float)(data.GetRowCount()-1),(float)GetDataMaxColumn(data,0));
			}
			return range;
		}

		/// <summary>
		/// Scans column index across rows 0 to row count minus one, seeded with the row 0 value,
		/// and keeps the largest value read.
		/// </summary>
		private double GetDataMaxColumn(IValdezoData data, int index)
		{
			double m = 0.0;
			double maxvalue = data.GetValue(index,0);
			for (int i = 0;i < data.GetRowCount();i++)
			{
				m = data.GetValue(index,i);
				if (m > maxvalue)
					maxvalue = m;
			}

			return maxvalue;
		}

		/// <summary>
		/// Works the same way as GetDataMaxColumn but keeps the smallest value read.
		/// </summary>
		private double GetDataMinColumn(IValdezoData data, int index)
		{
			double m = 0.0;
			double minvalue = data.GetValue(index,0);
			for (int i = 0;i < data.GetRowCount();i++)
			{
				m = data.GetValue(index,i);
				if (m < minvalue)
					minvalue = m;
			}

			return minvalue;
		}

		/// <summary>
		/// Restores the original range before bounding the Y axis, so each pass starts from the
		/// unmodified data range rather than one left by an earlier pass. DataRangeManager then
		/// runs against that bound.
		/// </summary>
		protected override void PreYAxis3D()
		{
			CurrentDataRange = OriginalDataRange;
			YAxis.SetDataBound(CurrentDataRange);
			DataRangeManager();

		}

		protected override void PreZAxis3D()
		{
		}

		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);
		}

		/// <summary>
		/// Label types are set after the base call so they replace anything it assigns: numeric
		/// labels on X, value labels on Y and Z.
		/// </summary>
		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);
			XAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;
		}

		protected override void Pre_AxisProperties()
		{
			XAxis.StringLabelType = StringLabelTypes.Series;
			
		}

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		/// <summary>
		/// Reads the bubble settings from the style, which must be a ChartStyle or the cast throws.
		/// </summary>
		public BubbleProperties Properties
		{
			get
			{
				return ((ChartStyle)Style).BubbleProperties;
			}
		}
#region Designer Interface
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
#endregion

		/// <summary>
		/// Sums data[column, i] over every bubble, turns each value into a percentage of that sum
		/// and scales BubbleMaxSize by it, truncating to whole pixels; a zero sum gives 0 for all.
		/// Example: values 10, 30, 60 with the default 200x200 give 20x20, 60x60 and 120x120, and
		/// index picks one of them. The whole set is recomputed on every call.
		/// </summary>
		private Size CalBubbleSize(float[,] data, int index, int column)
		{
			Size bubblemaxsize = this.Properties.BubbleMaxSize;
		
			Size[] bubblesize = new Size[data.GetLength(1)];
			float[] datavalue = new float[data.GetLength(1)];
			float dataSum = 0;
			float[] percent = new float[data.GetLength(1)];

			for (int i = 0;i < datavalue.Length;i++)
			{
				datavalue[i] = (float)data[column,i];
				dataSum += datavalue[i];
			}
			for (int i = 0;i < datavalue.Length;i++)
				percent[i] = dataSum != 0 ? (datavalue[i] * 100)/dataSum : 0;

			for (int i = 0;i < datavalue.Length;i++)
			{
				bubblesize[i].Width = (int)(percent[i] * bubblemaxsize.Width / 100.0f);
				bubblesize[i].Height = (int)(percent[i] * bubblemaxsize.Height / 100.0f);
			}

			return bubblesize[index];
		}

		/// <summary>
		/// Computes the same percentage as CalBubbleSize without the pixel scaling: for values 10,
		/// 30, 60 and index 2 it returns 60.
		/// </summary>
		private float CalBubbleSizePercent(float[,] data, int index, int column)
		{
			Size bubblemaxsize = this.Properties.BubbleMaxSize;
		
			Size[] bubblesize = new Size[data.GetLength(1)];
			float[] datavalue = new float[data.GetLength(1)];
			float dataSum = 0;
			float[] percent = new float[data.GetLength(1)];

			for (int i = 0;i < datavalue.Length;i++)
			{
				datavalue[i] = (float)data[column,i];
				dataSum += datavalue[i];
			}
			for (int i = 0;i < datavalue.Length;i++)
				percent[i] = dataSum != 0 ? (datavalue[i] * 100)/dataSum : 0;

			return percent[index];
		}

		/// <summary>
		/// Draws one 2D bubble per series, centered on its world position, then records a label
		/// entry and a tooltip region for it.
		/// </summary>
		protected override void Render(Graphics g, Plot plot)
		{
			MDebug.Log("(BubbleChart) Render");
			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{
				int numrowcount = 0;
				int numcolumn = 0;

				Size basesize = new Size(500,500);
				int transparentsize = 250;
				
				numrowcount = datapoint.GetLength(0);
				numcolumn = datapoint.GetLength(1);


				int offSetOfFitBorder = 0;
				// When the chart is not filling the borders of both ends, and the xaxis value is numeric.
				if (!XAxisStyle.FitBorder) 
					offSetOfFitBorder = 1;

				// column represent 'series'
				for (int i = 0;i < numcolumn;i++)
				{
					SolidBrush filledBrush = new SolidBrush(Color.FromArgb(transparentsize, GetStyleColor(i)));
					Pen filledOutline = new Pen(GetStyleColor(i));

					// Y is truncated to an int before mapping, so a value of 7.8 is placed at 7. X
					// is the series index plus the border offset.
					Point marker  = plot.World2Screen(new Point((i+offSetOfFitBorder), ((int)datapoint[0,i])));
					Rectangle circle = new Rectangle(marker.X, marker.Y, CalBubbleSize(datapoint, i, 1).Width, CalBubbleSize(datapoint, i, 1).Height);

					// Shifts the rectangle so the mapped point lands at the bubble center; for
					// example, a 60x60 bubble at screen (100, 80) starts at (70, 50).
					circle.X = marker.X - (circle.Width/2); 
					circle.Y = marker.Y - (circle.Height/2);

					// There are four styles: mono or series color, each drawn with a
					// white-centered gradient and an outline when Lighting is on, or as a plain
					// fill with no outline when it is off.
					if (Properties.MonoColor)
					{
						if (Properties.Lighting )
						{
							GraphicsPath filledLight = new GraphicsPath();
							filledLight.AddEllipse(circle);

							PathGradientBrush filledPathGradient = new PathGradientBrush(filledLight);
							// The center uses integer division of the bounds before the float
							// cast, so it falls on a whole pixel.
							filledPathGradient.CenterPoint = new PointF((float)((circle.Left+circle.Right)/2), (float)((circle.Top+circle.Bottom)/2));
							filledPathGradient.CenterColor =  Color.White;
							filledPathGradient.SurroundColors = new Color[] {Color.FromArgb(transparentsize ,Properties.ChartMonoColor)};

							g.FillEllipse(filledPathGradient, circle);
							// The outline pen was created in the series color, so it is switched
							// to the mono color to match the fill.
							filledOutline.Color = Properties.ChartMonoColor;
							g.DrawEllipse(filledOutline, circle);
							filledLight.Dispose();
							filledPathGradient.Dispose();

						}
						else
						{
							// Unlike the series-color branch, this fill uses ChartMonoColor as it
							// is, without the alpha of 250.
							SolidBrush filledBrushColor = new SolidBrush(Properties.ChartMonoColor);					
							g.FillEllipse(filledBrushColor, circle);
							filledBrushColor.Dispose();
						}
					}
					else
					{
						if (Properties.Lighting )
						{
							GraphicsPath filledLight = new GraphicsPath();
							filledLight.AddEllipse(circle);

							PathGradientBrush filledPathGradient = new PathGradientBrush(filledLight);
							filledPathGradient.CenterPoint = new PointF((float)((circle.Left+circle.Right)/2), (float)((circle.Top+circle.Bottom)/2));
							filledPathGradient.CenterColor =  Color.White;
							filledPathGradient.SurroundColors = new Color[] {Color.FromArgb(transparentsize ,GetStyleColor(i))};

							g.FillEllipse(filledPathGradient, circle);
							g.DrawEllipse(filledOutline, circle);
							filledLight.Dispose();
							filledPathGradient.Dispose();

						}
						else
						{
							// filledBrush holds the series color at alpha 250.
							g.FillEllipse(filledBrush, circle);
						}
					}

					Point DataPoint = new Point((i+offSetOfFitBorder), ((int)datapoint[0,i]));
					// The label shows the size value datapoint[1,i] under column label 1 and row
					// label i, along with the bubble's share of the size total.
					this.DataPointLabel.Add(new DataPoint(DataPoint,  DataPoint, datapoint[1,i].ToString(), this.ColumnsLabel[1], 1, this.RowsLabel[i], i, datapoint[1, i], this.CalBubbleSizePercent(datapoint, i, 1)));

					GraphicsPath drawpath = new GraphicsPath();
					drawpath.AddEllipse(circle);
					// The same ellipse becomes the tooltip region, with 1 and i matching the
					// column and row used for the label.
					UpdateToolTip(drawpath, 1, i);
					filledBrush.Dispose();
					filledOutline.Dispose();
				}
			}
		}

		/// <summary>
		/// Draws the same bubbles as Render for the 3D view, but needs at least three series and
		/// places each bubble at X = i with no border offset.
		/// </summary>
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{				 
				int numRowcount = 0;
				int numColumn = 0;

				// With fewer than three series, a notice is shown and nothing is drawn.
				if (SeriesCount < 3)
				{
					DrawUserNotifyText(g, "This chart requires at least 3 series to define the datapoints.  Review the data and datalayout object to correct this issue.");
				}
				else
				{

				
					Size basesize = new Size(500,500);
					int transparentsize = 250;
				
					numRowcount = datapoint.GetLength(0);
					numColumn = datapoint.GetLength(1);

					// column represent 'series'
					for (int i = 0;i < numColumn;i++)
					{
						SolidBrush filledBrush = new SolidBrush(Color.FromArgb(transparentsize, GetStyleColor(i)));
						Pen filledOutline = new Pen(GetStyleColor(i));

						Point marker  = plot.World2Screen(new Point(i, ((int)datapoint[0,i])));
						Rectangle circle = new Rectangle(marker.X, marker.Y, CalBubbleSize(datapoint, i, 1).Width, CalBubbleSize(datapoint, i, 1).Height);

						circle.X = marker.X - (circle.Width/2); 
						circle.Y = marker.Y - (circle.Height/2);


						if (Properties.MonoColor)
						{
							if (Properties.Lighting )
							{
								GraphicsPath filledLight = new GraphicsPath();
								filledLight.AddEllipse(circle);

								PathGradientBrush filledPathGradient = new PathGradientBrush(filledLight);
								filledPathGradient.CenterPoint = new PointF((float)((circle.Left+circle.Right)/2), (float)((circle.Top+circle.Bottom)/2));
								filledPathGradient.CenterColor =  Color.White;
								filledPathGradient.SurroundColors = new Color[] {Color.FromArgb(transparentsize ,this.Properties.ChartMonoColor)};

								g.FillEllipse(filledPathGradient, circle);
								filledOutline.Color = this.Properties.ChartMonoColor;
								g.DrawEllipse(filledOutline, circle);
								filledLight.Dispose();
								filledPathGradient.Dispose();
								
							}
							else
							{
								SolidBrush filledBrushColor = new SolidBrush(Properties.ChartMonoColor);					
								g.FillEllipse(filledBrushColor, circle);
								filledBrushColor.Dispose();
							}
						}
						else
						{
							if (Properties.Lighting )
							{
								GraphicsPath filledLight = new GraphicsPath();
								filledLight.AddEllipse(circle);

								PathGradientBrush filledPathGradient = new PathGradientBrush(filledLight);
								filledPathGradient.CenterPoint = new PointF((float)((circle.Left+circle.Right)/2), (float)((circle.Top+circle.Bottom)/2));
								filledPathGradient.CenterColor =  Color.White;
								filledPathGradient.SurroundColors = new Color[] {Color.FromArgb(transparentsize ,GetStyleColor(i))};

								g.FillEllipse(filledPathGradient, circle);
								g.DrawEllipse(filledOutline, circle);
								filledLight.Dispose();
								filledPathGradient.Dispose();

							}
							else
							{
								g.FillEllipse(filledBrush, circle);
							}
						}

						Point DataPoint = new Point(i, ((int)datapoint[0,i]));
						this.DataPointLabel.Add(new DataPoint(DataPoint, DataPoint, datapoint[1,i].ToString(),this.ColumnsLabel[1], 1, this.RowsLabel[i], i, datapoint[1, i], this.CalBubbleSizePercent(datapoint, i, 1)));

						GraphicsPath drawpath = new GraphicsPath();
						drawpath.AddEllipse(circle);
						UpdateToolTip(drawpath, 1, i);
						filledBrush.Dispose();
						filledOutline.Dispose();
						
  
					} //for i	

				} //if else multiple series
					
			} //if data null

		} // end render view3d

		/// <summary>
		/// Draws each bubble as a sphere at (i, datapoint[0,i], datapoint[1,i]), sized by its share
		/// of slice 2, once at least three series exist.
		/// </summary>
		protected override void Render3D(Graphics g, Plot plot)
		{
			if (datapoint == null)
				MapData();
			if (datapoint != null)
			{
				
				if (SeriesCount < 3)
				{
					DrawUserNotifyText(g,"This chart requires at least 3 series to define the datapoints.  Review the data and datalayout object to correct this issue.");
				}
				else
				{
				
					Point3DF marker = new Point3DF(0.0f,0.0f,0.0f);
				
					int numRowcount = datapoint.GetLength(0);
					int numColumn = datapoint.GetLength(1);
					float sphereSize = 0.0f;

					((Graphics3D)plot).ComplexType = true;
					// Overwrites the style's foreground, which then becomes every sphere's edge
					// color below.
					Style.ForeColor = Color.DarkGray;

					if (sphere == null)
					{
						sphere = new Sphere[numColumn];
						
						for (int i = 0;i < numColumn;i++)
						{
							marker = new Point3DF(i, (float)datapoint[0,i], (float)datapoint[1,i]);
							// Multiplies the share of slice 2 by 0.05, so a bubble holding 40
							// percent of the total gets size 2.0.
							sphereSize = (this.CalBubbleSizePercent(datapoint, i, 2)*0.05f);
							sphere[i] = new Sphere(marker,sphereSize);
						}
	
					} // if (sphere == null)
				
					// column represent 'series'
					Graphics3D g3d = plot as Graphics3D;

					g3d.ComplexType = true;
					// Colors are reapplied on every pass even though the spheres are cached, so
					// palette changes still take effect.
					for (int i = 0;i < numColumn;i++)
					{
						sphere[i].EdgeColor = Style.ForeColor;
						
						sphere[i].FillColor = GetStyleColor(i); 
						g3d.DrawObject3D(g, sphere[i],
							BaseChartStyle.ColorPalette.Wireframe,
							BaseChartStyle.OutLineSameColor);
					}

				}
				
									
			} //end data not null
		

		} //end render 3D
		
		protected override void Pre_Layout()
		{
		}

		/// <summary>
		/// Adds one circle legend item per row label, colored by row index or all in the mono
		/// color, and each item carries the Lighting flag.
		/// </summary>
		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs args = new LegendItemsEventArgs();
			Color newcolor = BaseChartStyle.ForeColor;
			for (int i = 0;i < RowsLabel.Length;i++)
			{
				if (Properties.MonoColor)
				{
					newcolor = Properties.ChartMonoColor;
				}
				else
				{
					newcolor = GetStyleColor(i);
				}
				LegendItem item = new LegendItem(LegendSymbol.Circle, newcolor, RowsLabel[i]);
				item.BubbleLighting = Properties.Lighting;
				args.Items.Add(item);
			}

			return args;
			
		}

		/// <summary>
		/// Works the same way as GetSecondaryLegendItems, but adds one item per column label.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs args = new LegendItemsEventArgs();
			Color newcolor = BaseChartStyle.ForeColor;
			for (int i = 0;i < ColumnsLabel.Length;i++)
			{
				if (Properties.MonoColor)
				{
					newcolor = Properties.ChartMonoColor;
				}
				else
				{
					newcolor = GetStyleColor(i);
				}
				LegendItem item = new LegendItem(LegendSymbol.Circle, newcolor, ColumnsLabel[i]);
				item.BubbleLighting = Properties.Lighting;
				args.Items.Add(item);
			}

			return args;
		}

	}
}
