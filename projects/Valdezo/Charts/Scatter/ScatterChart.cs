using System;
using System.Drawing;
using Valdezo.Charts;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Utils.HitTest;
using Valdezo.Elements.Legend;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Styles;
using Valdezo.Elements.Markers;

namespace Valdezo.Charts.Scatter
{
	/// <summary>
	/// Summary description for ScatterChart.
	/// </summary>
	public partial class ScatterChart : BaseChart
	{
		private float[,]			datapoint;
		
		private Marker				marker;

		private Point[,]			point; // for regrssion equation

		// define variables
		private float xmax;
		private float xmin;
		private float ymax;
		private float ymin;
		private float zmin, zmax;	// for third parameter(3D plot), set min and max value of this parameter
		private float totalmin, totalmax;

		private System.ComponentModel.Container components = null;

		private string[]			markerName = System.Enum.GetNames(typeof(MarkerType));

		private float a = 0f;
		private float b = 0f;

		private int						datapointRadius = 8;

		// For all types of charts, we should have a constructor that supports WebMode
		public ScatterChart(bool webmode) : base (webmode)
		{
			InitializeComponent();

			marker = new Marker();

			// Clip Chart Area              
			this.ClipChartArea = true;

			Real3DView.Horizontal_Rotate = -29;
			Real3DView.Vertical_Rotate = 12;
			Real3DView.Zoom = -3;
	
			this.BindAllEvent();

			PostInitializeComponent();
		}

		// Need to initialize all the charts the same way.
		public ScatterChart() : this (false)
		{ }

		protected override ValdezoDataSet InitializeDemoData()
		{
			return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Scatter);
		}

		//----------------------------------------------------------------------------------------------------------------------
		// checking out hi low value in x points, y points and z points

		protected override RectangleF InitializeDataRange(Valdezo.Data.DataSet.IValdezoData data)
		{
			RectangleF returnMe;

			// need to know if we're using x's and y's to determine the minimums.
			if (data.GetDataMin() < 0.0)
			{
				// With a negative value anywhere in the data, the range is built from the extremes
				// of all X columns and all Y columns. For example, X values from -5 to 15 give
				// Left = -5 and Width = 20.
				returnMe = new RectangleF(
					(float)this.GetDataMinColumn(data, "X"),
					(float)this.GetDataMinColumn(data, "Y"),
					(float)(this.GetDataMaxColumn(data, "X") - this.GetDataMinColumn(data, "X")),
					(float)(this.GetDataMaxColumn(data, "Y") - this.GetDataMinColumn(data, "Y"))
					);
			}
			else
			{
				// With no negative values, the range is anchored at the origin. Its size comes
				// from the largest values of all X columns and all Y columns.
				returnMe = new RectangleF(0, 0, (float)this.GetDataMaxColumn(data, "X"), (float)this.GetDataMaxColumn(data, "Y"));
			}

			// The bounds are cached in fields because rendering and tooltips read them later.
			// RectangleF.Top is the smaller Y and Bottom is Top plus Height, so ymin and ymax keep
			// the data order, not the screen order.
			xmin = returnMe.Left;
			xmax = returnMe.Right;
			ymin = returnMe.Top;
			ymax = returnMe.Bottom;

			// Z extremes are scanned with a column step of 2 starting at column 2. That matches
			// the X/Y pairing, not the X/Y/Z triples used by the 3D renderer.
			zmin = (float)this.GetDataMinColumn(data, "Z");
			zmax = (float)this.GetDataMaxColumn(data, "Z");
			totalmin = (float)data.GetDataMin();
			totalmax = (float)data.GetDataMax();

			return returnMe;
		}
		/// <summary>
		/// Scans every second column from the start column over all rows. This means X/Y pairs:
		/// columns 0, 2, 4 hold X and columns 1, 3, 5 hold Y. Any key other than "X" or "Y" starts
		/// at column 2.
		/// </summary>
		private double GetDataMaxColumn(Valdezo.Data.DataSet.IValdezoData data, string xy)
		{
			double tmp, total;
			int start;
			if(xy == "X") start = 0;
			else if(xy == "Y") start = 1;
			else start = 2;

			// Seeding with the first row of the start column means the result is always a real
			// data value, never a sentinel. There must be at least one row and start + 1 columns.
			total = data.GetValue(start, 0);

			for (int i = start; i< data.GetColumnCount(); i += 2)
				for (int j=0; j<data.GetRowCount(); j++)
				{
					tmp = data.GetValue(i,j);
					if (tmp > total) total = tmp;
				}
			return total;
		}
		private double GetDataMinColumn(Valdezo.Data.DataSet.IValdezoData data, string xy)
		{
			double tmp, total;

			int start;
			if(xy == "X") start = 0;
			else if(xy == "Y") start = 1;
			else start = 2;

			total = data.GetValue(start, 0);

			for (int i = start; i< data.GetColumnCount(); i+= 2)
				for (int j=0; j<data.GetRowCount(); j++)
				{
					tmp = data.GetValue(i,j);
					if (tmp < total) total = tmp;
				}
			return total;
		}
		/// <summary>
		/// Extreme of a single column by index, unlike the string overloads, which cover every
		/// second column.
		/// </summary>
		private double GetDataMaxColumn(Valdezo.Data.DataSet.IValdezoData data, int index)
		{
			double tmpMax;
			double tmp;

			tmpMax = data.GetValue(index, 0);
			tmp = 0.0d;

			for (int j=0; j<data.GetRowCount(); j++)
			{
				tmp = data.GetValue(index,j);
				if (tmp > tmpMax) tmpMax = tmp;
			}
			return tmpMax;
		}
		private double GetDataMinColumn(Valdezo.Data.DataSet.IValdezoData data, int index)
		{
			double tmpMin;
			double tmp;

			tmpMin = data.GetValue(index, 0);
			tmp = 0.0d;

			for (int j=0; j<data.GetRowCount(); j++)
			{
				tmp = data.GetValue(index,j);
				if (tmp < tmpMin) tmpMin = tmp;
			}
			return tmpMin;
		}

		//----------------------------------------------------------------------------------------------------------------------

		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);
			XAxis.LabelType = AxisLabelTypes.ValueLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;
		}

		//----------------------------------------------------------------------------------------------------------------------
		// Override Methods of Base Chart
		//----------------------------------------------------------------------------------------------------------------------
		/// Configure3DAxis() -- Method to initialize the chart
		//----------------------------------------------------------------------------------------------------------------------
		protected override void PreXAxis3D()
		{
		}

		protected override void PreYAxis3D()
		{
			// The Y axis bounds are reset to the original data range each time, so a previous zoom
			// or change of range does not carry over into the 3D layout.
			this.CurrentDataRange = this.OriginalDataRange;
			this.YAxis.SetDataBound(this.CurrentDataRange);
			this.DataRangeManager();
		}

		protected override void PreZAxis3D()
		{
		}

		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);
		}

		protected override void Pre_AxisProperties()
		{

		}

		//----------------------------------------------------------------------------------------------------------------------
		/// End Configure3DAxis()
		//----------------------------------------------------------------------------------------------------------------------


		//----------------------------------------------------------------------------------------------------------------------
		/// Component Destructor 
		//----------------------------------------------------------------------------------------------------------------------
		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}


		//----------------------------------------------------------------------------------------------------------------------
		/// Designer Properties
		//----------------------------------------------------------------------------------------------------------------------
		public ScatterProperties Properties
		{
			get
			{
				return this.BaseChartStyle.ScatterProperties;
			}
		}

		//----------------------------------------------------------------------------------------------------------------------

		//summation of one dimensional array
		private float Summation(float[] data)
		{
			float sum = 0.0f;

			foreach (float i in data)
			{
				float tmp = (float)i;
				sum += tmp;
			}
			return sum;
		}


		//find Average of one dimensional array
		private float Average(float[] data)
		{
			float avg = 0;

			avg = Summation(data) / data.Length;

			return avg;
		}

		//multiplication between two arrays then do the summation
		private float SummationMultiple(float[] first, float[] second)
		{
			float sum = 0;

			float[] multdata = new float[first.Length];

			for(int j=0; j<first.Length; j++)
			{
				multdata[j] = first[j] * second[j];
			}

			sum = Summation(multdata);
			return sum;


		}

		// square all the numbers in the array
		private float[] Square(float[] data)
		{
			float[] squaredata = new float[data.Length];

			for (int j=0; j<data.Length; j++)
			{
				squaredata[j] = data[j] * data[j];
			}
			return squaredata;
		}


		//square the number
		private double	Square(double data)
		{
			double sum = 0;

			sum = data * data;

			return sum;
		}

		//square the number
		private float Square(float data)
		{
			float sum = 0;

			sum = data * data;

			return sum;
		}
		//a is the y-intercept and b is the slope
		private float LinearEquationY(float x, float a, float b)
		{
			float newy = 0f;

			newy = a + (b * x);

			return newy;
		}

		//a is the y-intercept and b is the slope
		private float LinearEquationX(float y, float a, float b)
		{
			float newx = 0f;

			newx = ( y - a ) / b;

			return newx;
		}


		/// Inkluded the Designer support code
		//----------------------------------------------------------------------------------------------------------------------
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		//----------------------------------------------------------------------------------------------------------------------
		private void DrawScatter3D(Graphics g)
		{
			Graphics3D g3d = this.Plot as Graphics3D;
			Point3DF unit;
			int m = this.datapoint.GetLength(0);
			int n = this.datapoint.GetLength(1);

			// We need atleast three columns/x, y and z to plot this kind of chart, however, we don't have to prompt any kind of
			// rendeering message
			if (m < 3) return;

			Object3D sph;
			int numseries = 0;
			// The cube edge is one tenth of the power of ten just below the largest value. For
			// example, totalmax = 250 gives exp = 2 and r = 10. If totalmax is 0, Log10 returns
			// negative infinity and the cast to int does not give a usable exponent.
			int exp = (int)Math.Floor(Math.Log10(Math.Abs(this.totalmax)));
			float r = 0.1f * (float)Math.Pow(10, exp);
			
			// The data is read as X/Y/Z triples. Trailing columns that do not fill a whole triple
			// are ignored: the condition i < m - 2 stops before an incomplete group.
			for(int i = 0; i < m - 2; i+= 3)
			{
				numseries++;
				for (int j = 0; j < n; j++)
				{
					// The cube corner is moved back by half the edge on every axis, so the cube is
					// centred on the data point.
					unit = new Point3DF(datapoint[i, j] - r / 2, datapoint[i + 1, j] - r / 2, datapoint[i + 2, j] - r / 2);
					sph = new Cube(new Box3D(unit, r, r, r));
					sph.FillColor = base.GetStyleColor(numseries - 1);
					g3d.ComplexType = true;
					g3d.DrawObject3D(g, sph, this.BaseChartStyle.ColorPalette.Wireframe);
					// numseries is 1-based here because it is incremented before the rows are
					// drawn. Tooltips therefore number the series from 1, while GetStyleColor uses
					// numseries - 1.
					this.UpdateToolTip(g3d.GetObject3DPath(sph), numseries, j, true);
				}
			}
		}

		//--------------------------------------------------------------------------------------
		//---------------------------------Calculation Method-----------------------------------
		//--------------------------------------------------------------------------------------

		//compute y-intercept in linear regression
		private float ComputeA(float[] x, float[] y)
		{
			// This also sets the field b, because the intercept needs the slope. b = (Σxy −
			// ΣxΣy/n) / (Σx² − (Σx)²/n) and a = ȳ − b·x̄. If all x values are equal, the
			// denominator is zero.
			this.b = (SummationMultiple(x,y) - Summation(x)*Summation(y)/x.Length)/(Summation(Square(x)) - (Square(Summation(x)) / x.Length));
			a = Average(y) - b * Average(x);
			return this.a;
		}

		//compute the slope
		private float ComputeB(float[] x, float[] y)
		{
			// This is the same least-squares slope as in ComputeA, stored into the field b as
			// well.
			b = ( SummationMultiple( x, y ) - Summation( x ) * Summation( y ) / x.Length ) / ( Summation( Square( x ) ) - ( Square( Summation( x ) ) / x.Length ) );
			return b;
		}

		//compute R^2
		private double Compute_RSquare(float[] x, float[] y)
		{
			double RSquare = 0;

			// R² is the square of Pearson's r: (nΣxy − ΣxΣy) / √((nΣx² − (Σx)²)(nΣy² − (Σy)²)).
			// With constant x or y the square root is zero, so the result is not a finite number.
			RSquare = Square((x.Length * SummationMultiple(x,y) - Summation(x)*Summation(y)) / (Math.Sqrt((x.Length*Summation(Square(x)) - Square(Summation(x)))*(y.Length*Summation(Square(y)) - Square(Summation(y))))));
			return RSquare;
		}


		// this draws the elements, doesn't change the view everytime the chart is rendered.  recomputes the 
		// regression information every time the chart is renderd, putting the cost in computation time rather than memory
		protected override void Render(System.Drawing.Graphics g, Plot plot)
		{
			// Data is mapped lazily on the first render. It stays null if mapping produces
			// nothing, and then only the tooltip update runs.
			if (this.datapoint == null) MapData();

			if (this.datapoint != null)
			{
				// We need atleast two columns/x and y to plot this kind of chart, however, we don't have to prompt any kind of
				// rendeering message
				if (this.SeriesCount < 2)
				{
					this.DrawUserNotifyText(g, "Input Data was not in a correct format, the scatter chart View2D much have gather than or equal 2 series");
					return;
				}

				// Just call to re-compute the DataPointLabel collection
				this.Update2DScatterDataPoint();

				int m = datapoint.GetLength(0);
				int n = datapoint.GetLength(1);
				// Every two columns form one series (X, Y), so a trailing odd column is dropped.
				this.Properties.NumSeries = m / 2;
				bool scale = true;
				PointF unit = new PointF(0.0f, 0.0f);

				SolidBrush brush = new SolidBrush(Color.Black);
				Pen pen = new Pen(Color.Black);
				point = new Point[m/2,n];
				PointF worldpoint = new PointF(0,0);

				float[] _x = new float[n];
				float[] _y = new float[n];
				Point[,] pt = new Point[m/2, n]; //point for Regression equation
				Point[,] pt2 = new Point[m/2, n]; //point for Regression equation
				
				string[] reginfo = new string[m/2];

				int General = 0;

				for (int i=0; i< m/2; i++)
				{					
					for (int j = 0; j < n; j++)
					{
						// The regression is fitted on axis-mapped values, not raw data. On a log
						// axis the line and its equation therefore describe the mapped scale.
						unit.X = (float)this.XAxis.MapValue(datapoint[General, j]);
						unit.Y = (float)this.YAxis.MapValue(datapoint[General + 1, j]);
						_x[j] = unit.X;
						_y[j] = unit.Y;
						// scale is written by World2Screen but is not checked in this 2D path, so
						// markers are drawn even when it reports false.
						Point pnt = ((Graphics2D)plot).World2Screen(unit,ref scale);
						point[i,j] = pnt; 
					}

					//find the line to be drawn
					PointF[] linearray = MakeRegression(_x, _y);

					Point[] pt1 = new Point[linearray.Length];
					for (int j = 0; j < linearray.Length; j++)
					{
						pt1[j] = ((Graphics2D)plot).World2Screen(linearray[j]);
						pt2[i,j] = pt1[j];
					}

					// The coefficients are computed again here, so the equation text always
					// matches the _x and _y of the current series. ComputeB is called before
					// ComputeA, and both overwrite the fields a and b.
					reginfo[i] ="\nSeries " + i + "  Equation :\ny = (" + ComputeB(_x,_y).ToString("F4")
						+") x + (" + ComputeA(_x,_y).ToString("F4") + ")" +"\nR Square = " + Compute_RSquare(_x,_y).ToString("F4"); 


					General += 2;
				}

				//scatter plot for each series
				if( this.Properties.Series == true)
				{
					for (int i=0; i < m/2; i++)
					{
						if(this.Properties.SeriesStyle[i].Showline == true)
						{
							pen.Color = this.Properties.SeriesStyle[i].LineColor;
							pen.DashStyle =  this.Properties.SeriesStyle[i].LineStyle;
							pen.Width =  (float)this.Properties.SeriesStyle[i].LineThickness;
							for (int j=1; j< n; j++)
								g.DrawLine(pen, point[i,j-1], point[i,j]);
						}
					}
				}
					//scatter plot with no series just a line going through all the datapoints
				else if (this.Properties.ShowLine == true)
				{
					for (int i=0; i < m/2; i++)
					{
						pen.Color = this.Properties.LineColor;
						pen.Width = (float)this.Properties.LineThickness;
						pen.DashStyle =  this.Properties.LineStyle;
						for (int j=1; j< n; j++)
							g.DrawLine(pen, point[i,j-1], point[i,j]);
					}
				}


				if (this.Properties.Regression == true)
				{
					if( this.Properties.Series == true)
					{
						for (int i=0; i < m/2; i++)
						{
							pen.Color = this.Properties.SeriesStyle[i].SeriesColor;
							pen.DashStyle =  this.Properties.SeriesStyle[i].LineStyle;
							pen.Width = (float)this.Properties.SeriesStyle[i].LineThickness;
							// Only the first segment of the regression is drawn, between pt2[i,0]
							// and pt2[i,1].
							for (int j=1; j< 2; j++)
								g.DrawLine(pen, pt2[i,j-1], pt2[i,j]);
						}
					}
					else
					{
						//regression line for each series without series styles
						for (int i=0; i < m/2; i++)
						{						
							pen.Color = this.GetStyleColor(i);
							pen.Width = (float)this.Properties.LineThickness;
							pen.DashStyle =  this.Properties.LineStyle;
							for (int j=1; j< 2; j++)
								g.DrawLine(pen, pt2[i,j-1], pt2[i,j]);
						}
					}
				}

				if (this.Properties.RegressionInfo == true)
				{
					for (int i=0; i < m/2; i++)
					{
						SizeF stringsize = g.MeasureString(reginfo[i],this.Font);
						RectangleF drawablearea = this.InternalDrawableArea;
						RectangleF printplano = new RectangleF(0,0,0,0);
						printplano.Width = stringsize.Width;
						printplano.Height = stringsize.Height;
						printplano.X = drawablearea.X + 10;
						// Each series' equation block is stacked under the previous one at the
						// top-left of the drawable area. The height is measured with this.Font,
						// while the text is drawn with the DataPointLabel font.
						printplano.Y = drawablearea.Y + (i * stringsize.Height);

						brush.Color = this.Style.ForeColor;
						g.DrawString(reginfo[i], this.BaseChartStyle.DataPointLabel.Font,brush,printplano);
					}
				}

				//marker plot section
				System.Drawing.Size markerSize = new System.Drawing.Size(0,0);
				for(int i = 0; i < m/2; i++)
				{
					for (int j = 0; j < n; j++)
					{
						if (this.Properties.Series == true)
						{
							this.marker = MarkerFactory.MakeMarker(this.BaseChartStyle.ScatterProperties.SeriesStyle[i].MarkerType);
							markerSize = base.SetMarkerSize(this.Properties.SeriesStyle[i].MarkerSize,0.0025F);// new marker
						}
							//if marker type is multimarker the appointed markertype become:
							//marker number = number of series
							//marker type are the sequence of the required markertype
						else if (this.BaseChartStyle.ScatterProperties.MultiMarker == true)
						{
							// MultiMarker gives series i the i-th name in the MarkerType enum.
							// More series than enum members would run past the end of markerName.
							this.marker  = MarkerFactory.MakeMarker((MarkerType)Enum.Parse(typeof(MarkerType),markerName[i]));
							markerSize = base.SetMarkerSize(this.BaseChartStyle.MarkerProperties.MarkerSize, 0.0025F);
						}
						else
						{
							this.marker = MarkerFactory.MakeMarker(this.BaseChartStyle.MarkerProperties.MarkerType);
							markerSize = base.SetMarkerSize(this.BaseChartStyle.MarkerProperties.MarkerSize, 0.0025F);
						}

						if (this.Properties.Series == true)
							marker.Draw(g, markerSize, point[i, j], this.Properties.SeriesStyle[i].SeriesColor);
						else 
							marker.Draw(g, markerSize, point[i, j], this.GetStyleColor(i));
					}
				}
				
				pen.Dispose ();
				brush.Dispose ();
			}

			// add the use of HitTest class for trackball
			this.UpdateScatterToolTip();
		}

		protected override void RenderView3D (System.Drawing.Graphics g, Plot plot)
		{
			if (this.datapoint == null) MapData();

			if (this.datapoint != null)
			{
				if (this.SeriesCount < 2)
				{
					this.DrawUserNotifyText(g, "Input Data was not in a correct format, the scatter chart View3D much have gather than or equal 2 series");
					return;
				}

				int m = this.datapoint.GetLength(0);// update all points
				int n = this.datapoint.GetLength(1);
				// Just call to re-compute the DataPointLabel collection
				this.Update2DScatterDataPoint();

				this.Properties.NumSeries = m/2;
				bool scale = true;
				PointF unit = new PointF(0.0f, 0.0f);

				SolidBrush brush = new SolidBrush(Color.Black);
				Pen pen = new Pen(Color.Black);
				point = new Point[m/2,n];

				int General = 0;
				for (int i=0; i< m/2; i++)
				{					
					for (int j = 0; j < n; j++)
					{
						// This view maps values through DetectXLog and DetectYLog instead of the
						// axis MapValue used by Render.
						unit.X = (float)this.DetectXLog(datapoint[General,j]);
						unit.Y = (float)this.DetectYLog(datapoint[General+1,j]);
						Point pnt = ((Graphics2D)plot).World2Screen(unit,ref scale);
						point[i,j] = pnt; 
					}
					General += 2;
				}
			
				//Draw Line Section
				if(this.BaseChartStyle.ScatterProperties.Series == true)
				{
					for (int i=0; i < m/2; i++)
					{
						if(this.Properties.SeriesStyle[i].Showline == true)
						{
							pen.Color = this.Properties.SeriesStyle[i].LineColor;
							pen.DashStyle =  this.Properties.SeriesStyle[i].LineStyle;
							pen.Width =  (float)this.Properties.SeriesStyle[i].LineThickness;
							for (int j=1; j< n; j++)
								g.DrawLine(pen, point[i,j-1], point[i,j]);
						}
					}
				}
					//scatter plot with no series just a line going through all the datapoints
				else if (this.BaseChartStyle.ScatterProperties.ShowLine == true)
				{
					for (int i=0; i < m/2; i++)
					{
						pen.Color = this.BaseChartStyle.ScatterProperties.LineColor;
						pen.Width = (float)this.BaseChartStyle.ScatterProperties.LineThickness;
						pen.DashStyle =  this.BaseChartStyle.ScatterProperties.LineStyle;
						for (int j=1; j< n; j++)
							g.DrawLine(pen, point[i,j-1], point[i,j]);
					}
				}

				//basic looping of the data
				System.Drawing.Size markerSize = new System.Drawing.Size(0,0);
				for(int i = 0; i < m/2; i++)
				{
					for (int j = 0; j < n; j++)
					{
						if (this.BaseChartStyle.ScatterProperties.Series == true)
						{
							this.marker = MarkerFactory.MakeMarker(this.BaseChartStyle.ScatterProperties.SeriesStyle[i].MarkerType);
							markerSize = this.BaseChartStyle.ScatterProperties.SeriesStyle[i].MarkerSize;
						}
							//if marker type is multimarker the appointed markertype becomes:
							//marker number = number of series
							//marker type are the sequence of the required markertype
						else if (this.BaseChartStyle.ScatterProperties.MultiMarker == true)
						{
							this.marker  = MarkerFactory.MakeMarker((MarkerType)Enum.Parse(typeof(MarkerType),markerName[i]));
							markerSize = this.BaseChartStyle.MarkerProperties.MarkerSize;
						}
						else
						{
							this.marker = MarkerFactory.MakeMarker(this.BaseChartStyle.MarkerProperties.MarkerType);
							markerSize = this.BaseChartStyle.MarkerProperties.MarkerSize;
						}
						// scale holds only the value from the last World2Screen call, so one flag
						// decides for every marker.
						if (scale == true)
						{
							if (this.BaseChartStyle.ScatterProperties.Series == true)
								this.marker.Draw(g,markerSize,point[i,j],this.BaseChartStyle.ScatterProperties.SeriesStyle[i].SeriesColor);
							else 
								this.marker.Draw(g,markerSize, point[i,j],this.GetStyleColor(i));
						}
					}
				}
				pen.Dispose ();
				brush.Dispose ();
			}

			// add the use of HitTest class for trackball
			this.UpdateScatterToolTip();
		}

		//3D scatter chart using cubes
		protected override void Render3D(System.Drawing.Graphics g, Plot plot)
		{
			if (this.datapoint == null) MapData();

			if (this.datapoint != null)
			{
				if (this.SeriesCount < 3)
					this.DrawUserNotifyText(g, "This chart requires at least 3 series to define the datapoints.  Review the data and datalayout object to correct this issue.");
				else
				{
					this.UpdateReal3DScatterDataPoint();
					this.DrawScatter3D(g);
				}
			}
		}

		protected override void Pre_Layout ()
		{
		}
		
		/// <summary>
		/// Override this function to return the  LegendItemsEventArgs depends on each derived chart type
		/// </summary>
		/// <returns></returns>
		protected override LegendItemsEventArgs GetPrimaryLegendItems ()
		{
			if (datapoint != null)
			{
				LegendItemsEventArgs ea = new LegendItemsEventArgs();
				LegendItem li;

				int m = this.datapoint.GetLength(0);
				int j = 0;
				if (this.IsReal3D())
				{
					// In Real3D mode the legend counts X/Y/Z triples. Otherwise it counts X/Y
					// pairs, which matches the grouping used by each renderer.
					for (int i=0; i< m - 2; i+=3)
					{
						j = i/3;
						li = new LegendItem (LegendSymbol.Square, this.GetStyleColor(j),"Series#"+j);
						ea.Items.Add(li);
					}
				}
				else
				{
					Color curColor = this.BaseChartStyle.BackColor;
					for (int i=0; i< m - 1; i+=2)
					{
						j = i/2;
						if (this.Properties.Series)
							curColor = this.Properties.SeriesStyle[j].SeriesColor;
						else 
							curColor = this.GetStyleColor(j);

						li = new LegendItem (LegendSymbol.Scatter, curColor,"Series#"+j);
						if (this.Properties.Series)
							li.MarkerType	= this.Properties.SeriesStyle[j].MarkerType.ToString();
						else if (this.Properties.MultiMarker)
							li.MarkerType	= markerName[j];
						else 
							li.MarkerType	= this.BaseChartStyle.MarkerProperties.MarkerType.ToString();
						ea.Items.Add(li);
					}
				}
				
				return ea;
			}
			else return null;
		}
		// update datapoint for hittest in legend and tooltip
		private void Update2DScatterDataPoint()
		{// Since it happens in render and Update2d
			// and also has button2d and other stuffs depends on the datapointlabel associated with each special chart type
			if (this.datapoint != null)
			{
				this.DataPointLabel.HorizontalOffSet = 0.2F;
				this.DataPointLabel.VerticalOffSet = 0.2F;

				this.DataPointLabel.Clear();

				int m = this.datapoint.GetLength(0);// update all points
				int n = this.datapoint.GetLength(1);

				PointF pt = PointF.Empty;
				int cur = 0;
				// Series numbers start at 1 (cur is incremented first). The stored value is the X
				// value, and the label text is the (X, Y) pair. RowsLabel must have at least n
				// entries.
				for (int i=0; i< m - 1; i+=2)
				{
					// do scatter chart specific stuff here
					cur ++;
					for (int j = 0; j < n; j++)
					{
						pt.X = this.datapoint[i, j];
						pt.Y = this.datapoint[i+1, j];

						PointF point = new PointF(this.datapoint[i, j], this.datapoint[i+1, j]);
						this.DataPointLabel.Add(new DataPoint(point, point, pt.ToString(), "Series#"+cur, cur, this.RowsLabel[j], j, this.datapoint[i, j], 0.0F));
					}
				}
			}
		}

		// update datapoint for hittest in legend and tooltip
		private void UpdateReal3DScatterDataPoint()
		{// Since it happens in render and Update2d
			// and also has button2d and other stuffs depends on the datapointlabel associated with each special chart type
			if (this.datapoint != null)
			{
				this.DataPointLabel.HorizontalOffSet = 0.2F;
				this.DataPointLabel.VerticalOffSet = 0.2F;

				this.DataPointLabel.Clear();

				int m = this.datapoint.GetLength(0);// update all points
				int n = this.datapoint.GetLength(1);

				Point3DF pt = Point3DF.Empty;
				int cur = 0;
				for (int i=0; i< m - 2; i+=3)
				{
					// do scatter chart specific stuff here
					cur ++;
					for (int j = 0; j < n; j++)
					{
						pt.X = this.datapoint[i, j];
						pt.Y = this.datapoint[i+1, j];
						pt.Z = this.datapoint[i+2, j];

						Point3DF point = new Point3DF(this.datapoint[i, j], this.datapoint[i+1, j], this.datapoint[i+2, j]);
						this.DataPointLabel.Add(new DataPoint(point, point, pt.ToString(), "Series#"+cur, cur, this.RowsLabel[j], j, this.datapoint[i, j], 0.0F));
					}
				}
			}
		}

		private void UpdateScatterToolTip()// add more controll points
		{
			this.ChartHitTest.Clear();
			System.Drawing.Drawing2D.GraphicsPath path;

			for(int i = 0; i < this.DataPointLabel.Count; i++)
			{
				HitTestInfo hitTest = new HitTestInfo();
				DataPoint dp = this.DataPointLabel.GetDataPoint(i);
				// The hit region is a circle of radius datapointRadius in pixels, centred on the
				// screen position of the axis-mapped data point.
				Point pt = this.Plot.World2Screen((float)this.XAxis.MapValue(dp.Point.X), (float)this.YAxis.MapValue(dp.Point.Y));

				path = new System.Drawing.Drawing2D.GraphicsPath();
				path.AddEllipse(new RectangleF(pt.X - this.datapointRadius, pt.Y - this.datapointRadius, this.datapointRadius * 2, this.datapointRadius * 2));

				
				hitTest.SetRegion(path);
				hitTest.ColumnNumber	= dp.ColumnNumber;
				hitTest.RowNumber		= dp.RowNumber;
				hitTest.ColumnLabel		= dp.ColumnLabel;
				hitTest.RowLabel		= dp.RowLabel;
				hitTest.Value			= dp.Value;
				hitTest.Label			= dp.Label;
				this.ChartHitTest.Add(hitTest);
			}
		}


		protected override void OnChartViewChanged(ChartViewEventArgs vea)
		{
			base.OnChartViewChanged (vea);

			// The data point labels are rebuilt for the new view, so hit-testing and the legend
			// match the grouping of that view.
			if (vea.ChartView == ChartViews.Real3D)
				this.UpdateReal3DScatterDataPoint();
			else
				this.Update2DScatterDataPoint();

			this.InvalidateLegend();
		}
	}
}
