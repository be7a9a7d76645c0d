/*
 * Draws a candlestick chart in 2D only; the perspective and 3D paths just print a notice. MapData
 * copies the data source into datapoint, indexed by series and row, and Render reads series 0 to 3
 * as high, low, open and close for each row. InitializeDataRange sizes the value axis from the
 * smallest non-zero value and the data maximum, and the axis overrides set numeric category labels
 * without a major grid. Render maps the data when nothing is mapped yet, needs at least four
 * series, and draws a high-low line plus an open-close body for each row, using colours and pen
 * width from CandleStickProperties.
 */
using System.Drawing;
using System.Data;
using System.ComponentModel;
using System.Windows.Forms;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Axis;
using Valdezo.Elements.Legend;
using Valdezo.Charts;
namespace Valdezo.Charts.HightLowOpenClose
{
	/// <summary>
	/// Candlestick financial chart.
	/// </summary>
    public class CandleStickChart : BaseChart
    {
        /// <summary>
        /// Values as [series, row]; it stays null until MapData runs.
        /// </summary>
        private float[,] datapoint;
        private System.ComponentModel.Container components = null;

		#region Constructor

        public CandleStickChart (bool webmode): base (webmode) 
        {
            InitializeComponent();
            BindAllEvent();
            PostInitializeComponent();

        }

        public CandleStickChart():this(false)
        {
        }

		#endregion

        #region Dispose function

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
			if(disposing && (components != null))
            {
				components.Dispose();
			}
			base.Dispose( disposing );
        }

		#endregion

		#region Properties

        public Valdezo.Charts.HightLowOpenClose.CandleStickProperties Properties
        {
            get{return ((Valdezo.Glib.Styles.ChartStyle)Style).CandleStickProperties;}
        }

        #endregion		

		#region Implement BaseChart Members
        protected override ValdezoDataSet InitializeDemoData()
        {
            return new AutoDataSet().GetValdezoDemoDataSet(DemoDataType.Financial);
        }
		#endregion 
        
        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
        }
		#endregion
		#region Rendering and Calculate Functions
		private void InitializeObject3D(){}

		/// <summary>
		/// X runs from 0 to rowCount-1 (20 rows give 0 to 19). Y starts at the ApproximateSize of
		/// the smallest non-zero value, and the height is the spread from that minimum to the
		/// maximum plus another ApproximateSize margin.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
            RectangleF dataRange = new RectangleF(
                0, 
                ApproximateSize((float)GetDataMinNotZero(data), 95.0f), 
                (float)data.GetRowCount() - 1.0f,
                (float)(data.GetDataMax()-GetDataMinNotZero(data)) + ApproximateSize((float)GetDataMinNotZero(data), 10.0f)
            );
			return dataRange;
		}

        /// <summary>
        /// Starts from cell (0,0), replaced when it is zero, then scans only columns from 1 onward
        /// for smaller non-zero values.
        /// </summary>
        private double GetDataMinNotZero(IValdezoData data)
        {
            // Needs at least one cell. Example: cell (0,0) is 0 and column 1 holds 5 and 3; the 0
            // seed is replaced by 5, then 3 is smaller, so the result is 3. When every scanned
            // value is zero, the result is 0.
            double min = data.GetValue(0,0);
            double value = 0;
            for(int col = 1 ; col < data.GetColumnCount() ; col++)
            {
                for(int row = 0 ; row < data.GetRowCount() ; row++)
                {
                    value = data.GetValue(col,row);
                    if ((value < min || min == 0) && value != 0)
                        min = value;
                }
            }
            return min;
        }

        /// <summary>
        /// Categories on X get numeric labels; Y and Z show values.
        /// </summary>
        protected override void InitializeAxisDataRange(RectangleF dataRange)
        { 
            base.InitializeAxisDataRange (dataRange);  
			// X as Category
			// Y as Value

            XAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;		
        }

        /// <summary>
        /// X labels come from the series, the axis does not fit to the border, and vertical major
        /// grid lines are hidden.
        /// </summary>
        protected override void Pre_AxisProperties()
        {
            XAxis.StringLabelType = StringLabelTypes.Series;
            XAxisStyle.FitBorder = false;
            XAxisStyle.MajorGrid.Visible = false;
        }

        protected override void PreYAxis3D(){}

        protected override void PreAxis2D(RectangleF oldOrigin)
        {
            // Nothing to do here, call the base class function.
            base.PreAxis2D(oldOrigin);
        }

		protected override void Render(Graphics g, Plot plot)
		{
			// The GDI+ brushes and pens made in this method are disposed before it returns.
			SolidBrush drawingBrush = new SolidBrush (Style.ForeColor);

			// When nothing has been mapped yet, the base MapData overload is called; the check
			// after it skips drawing if datapoint is still null.
			if(datapoint == null)
				MapData();
			if(datapoint != null)
            {
                // Series 0 to 3 are each read for every row, so fewer than four series shows a
                // notice instead.
                if(SeriesCount<4)
                    DrawUserNotifyText(g, "Input Data was not in a correct format, the CandleStick chart data series much be gather than or equal 4 series.");
                else
                {
					Point Hi = new Point(0, 0);
					Point Lo = new Point(0, 0);
					Point Open = new Point(0, 0);
					Point OpenLabel = new Point(0, 0);
					Point Close = new Point(0, 0);
					Point CloseLabel = new Point(0, 0);
					
					// Black by default; the RedWhite scheme turns both the line and the filled
					// bodies red.
					Pen drawingPen = new Pen (Color.Black, Properties.PenSize);
					SolidBrush candleBrush = new SolidBrush(Color.Black);
					if(Properties.CandleColor == CandleColor.RedWhite)
					{
						candleBrush.Color = Color.Red;
						drawingPen.Color = Color.Red;
					}
					SolidBrush blankBrush = new SolidBrush (Color.White);

					// draw line for each data point then draw candle for each data point
					for(int i = 0; i < datapoint.GetLength(1); i++)
					{
						Hi = Plot.World2Screen ((float)XAxis.MapValue(i),(float)YAxis.MapValue(datapoint[0,i]));
						Lo = Plot.World2Screen ((float)XAxis.MapValue(i),(float)YAxis.MapValue(datapoint[1,i]));
						Open = Plot.World2Screen ((float)XAxis.MapValue(i),(float)YAxis.MapValue(datapoint[2,i]));
						// The two label points are used only to measure the body width: from i-0.9
						// to i-0.1 is 0.8 category units.
						OpenLabel = Plot.World2Screen ((float)XAxis.MapValue(i - 0.9f),(float)YAxis.MapValue(datapoint[2,i]));
						Close = Plot.World2Screen ((float)XAxis.MapValue(i),(float)YAxis.MapValue(datapoint[3,i]));
						CloseLabel = Plot.World2Screen ((float)XAxis.MapValue(i - 0.1f),(float)YAxis.MapValue(datapoint[3,i]));

						// draw the line
						g.DrawLine (drawingPen, Hi, Lo);

						// draw the candle
						RectangleF CandleRect = new RectangleF (0, 0, 0, 0);
						// When open is at or above close, the body starts at the open value and is
						// filled with the candle colour. Otherwise it starts at the close value
						// and is drawn hollow: filled white with an outline.
						if (datapoint[2,i] >= datapoint[3, i])	// open is bigger than close
						{
							// The body's left edge sits 0.4 units left of the category, so
							// together with the 0.8-unit width it is centred on i.
							CandleRect.Location = Plot.World2Screen ((float)XAxis.MapValue(i - 0.4f),(float)YAxis.MapValue(datapoint[2,i]));
							CandleRect.Width = CloseLabel.X - OpenLabel.X;
							// The height is the screen Y distance between the open and close
							// points.
							CandleRect.Height = Close.Y - Open.Y;
							g.FillRectangle (candleBrush, CandleRect);
						}
						else	// close is bigger than open
						{
							CandleRect.Location = Plot.World2Screen ((float)XAxis.MapValue(i - 0.4f),(float)YAxis.MapValue(datapoint[3,i]));
							CandleRect.Width = CloseLabel.X - OpenLabel.X;
							CandleRect.Height = Open.Y - Close.Y;
							g.FillRectangle (blankBrush, CandleRect); 
							g.DrawRectangle (drawingPen, CandleRect.X, CandleRect.Y, CandleRect.Width, CandleRect.Height); 
						}
						
					}
					drawingPen.Dispose();
					candleBrush.Dispose();
					blankBrush.Dispose();
                }
			}
			drawingBrush.Dispose();
		}
		
		/// <summary>
		/// No perspective rendering exists; a notice is drawn instead.
		/// </summary>
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			DrawUserNotifyText(g, "Candle stick chart does not have a perspective view.");
		}

		protected override void Render3D(Graphics g, Plot plot)
		{		
			DrawUserNotifyText(g, "Candle stick chart does not have a real3D view.");
		}

		/// <summary>
		/// Copies every cell into a float array, [series, row], replacing any earlier mapping.
		/// </summary>
		protected override void MapData(IValdezoData data)
		{
			int SeriesCount = data.GetColumnCount();
			int CategoryCount = data.GetRowCount();
			datapoint = new float[SeriesCount, CategoryCount];
			for(int i = 0; i < SeriesCount; i++)
			{
				// get the y data for each series
				for(int j = 0; j < CategoryCount; j++)
				{
					datapoint[i, j] = (float)data.GetValue(i, j);
				}
			}
			// The locals shadow the members of the same name, hence the explicit this.
			this.SeriesCount = SeriesCount;
			this.CategoryCount = CategoryCount;
		}

        protected override void Pre_Layout()
        {
		}
		#endregion
		
		#region Utility Functions
		/// <summary>
		/// One Candle legend entry per column label, each filled with that series' style colour.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs items = new LegendItemsEventArgs();
			Color textColor = BaseChartStyle.ForeColor;

			for(int i = 0; i < ColumnsLabel.Length; i++)
            {
				LegendItem item = new LegendItem(LegendSymbol.Candle, textColor, ColumnsLabel[i]);
                item.Brush = new SolidBrush(GetStyleColor(i));
				items.Items.Add(item);
			}
			return items;
		}
		/// <summary>
		/// Builds the same entries as the primary legend.
		/// </summary>
		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs items = new LegendItemsEventArgs();
			Color textColor = BaseChartStyle.ForeColor;

			for(int i = 0; i < ColumnsLabel.Length; i++)
            {
				LegendItem item = new LegendItem(LegendSymbol.Candle, textColor, ColumnsLabel[i]);
                item.Brush = new SolidBrush(GetStyleColor(i));
                items.Items.Add(item);
			}
			return items;
		}
		#endregion
	}
}
