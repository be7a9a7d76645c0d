/*
 * Draws a high-low-open-close chart: for each row, a vertical line from high to low, a tick to the
 * left at the open value and a tick to the right at the close value. MapData copies the source
 * into datapoint, indexed by series and row, with series 0 to 3 read as high, low, open and close.
 * Render maps the data when nothing is mapped yet and draws only when at least four series exist.
 * InitializeDataRange spans the values from the smallest non-zero value to the data maximum; the
 * perspective and 3D views only print a notice.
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
	/// High-low-open-close financial chart.
	/// </summary>
	public class HightLowOpenCloseChart : BaseChart
	{
        /// <summary>
        /// Values as [series, row]; it stays null until MapData runs.
        /// </summary>
        private float[,] datapoint;
        private System.ComponentModel.Container components = null;

		#region Constructor

        public HightLowOpenCloseChart (bool webmode): base (webmode) 
        {
            InitializeComponent();
            BindAllEvent();
            PostInitializeComponent();
        }

        public HightLowOpenCloseChart():this(false)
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

        public Valdezo.Charts.HightLowOpenClose.HightLowOpenCloseProperties Properties
        {
            get{return ((Valdezo.Glib.Styles.ChartStyle)Style).HightLowOpenCloseProperties;}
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
		/// FromLTRB takes edges rather than a size: left 0, right rowCount-1, top at the
		/// ApproximateSize of the smallest non-zero value, and bottom at the data maximum. So,
		/// unlike the candlestick range, no extra margin is added above the maximum.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
            RectangleF dataRange = RectangleF.FromLTRB(
                0, 
                ApproximateSize((float)GetDataMinNotZero(data), 95.0f), 
                (float)data.GetRowCount() - 1.0f,
                (float)data.GetDataMax()
            );
			return dataRange;
		}

        /// <summary>
        /// Same scan as in the candlestick chart: the seed is cell (0,0), replaced when zero, and column
        /// 0 is otherwise skipped.
        /// </summary>
        private double GetDataMinNotZero(IValdezoData data)
        {
            // Needs at least one cell; when every scanned value is zero, the result is 0.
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

		protected override void Render(Graphics g, Plot plot)
		{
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

					Point Hi = new Point (0, 0);
					Point Lo = new Point (0, 0);
					Point Open = new Point (0, 0);
					Point OpenLabel = new Point (0, 0);
					Point Close = new Point (0, 0);
					Point CloseLabel = new Point (0, 0);
					float xindex, xoffsetopen, xoffsetclose;
					// Pen color and width come from the chart's properties. The pen is
					// disposed after drawing.
					Pen drawingPen = new Pen (Properties.PenColor, Properties.PenSize);

					// draw line for each data point then draw candle for each data point
					for(int i = 0; i < datapoint.GetLength(1); i++)
					{
						// Each tick is 0.4 category units long. Example: for row 2, the open tick
						// runs from 1.6 to 2 and the close tick from 2 to 2.4.
						xindex = (float)XAxis.MapValue(i);
						xoffsetopen = (float)XAxis.MapValue(i - 0.4f);
						xoffsetclose = (float)XAxis.MapValue(i + 0.4f);
						Hi = Plot.World2Screen (xindex,(float)YAxis.MapValue(datapoint[0,i]));
						Lo = Plot.World2Screen (xindex,(float)YAxis.MapValue(datapoint[1,i]));
						Open = Plot.World2Screen (xindex,(float)YAxis.MapValue(datapoint[2,i]));
						OpenLabel = Plot.World2Screen (xoffsetopen,(float)YAxis.MapValue(datapoint[2,i]));
						Close = Plot.World2Screen (xindex,(float)YAxis.MapValue(datapoint[3,i]));
						CloseLabel = Plot.World2Screen (xoffsetclose,(float)YAxis.MapValue(datapoint[3,i]));

						// draw the line
						g.DrawLine (drawingPen, Hi, Lo);

						// draw the rest
						g.DrawLine (drawingPen, Open, OpenLabel);
						g.DrawLine (drawingPen, Close, CloseLabel);
					}
					drawingPen.Dispose();
				}
			}
		}
		
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			DrawUserNotifyText(g, "Hi-Lo-Open-Close chart does not have a perspective view.");
		}

		protected override void Render3D(Graphics g, Plot plot)
		{		
			DrawUserNotifyText(g, "Hi-Lo-Open-Close chart does not have a real3D view.");
		}

		/// <summary>
		/// Copies every cell into a float array, [series, row], replacing any earlier mapping; the
		/// explicit this is needed because the locals shadow the members.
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
			this.SeriesCount = SeriesCount;
			this.CategoryCount = CategoryCount;
		}

        protected override void Pre_Layout()
        {
		}

		#endregion
		
		#region Utility Functions
		/// <summary>
		/// One HLOC legend entry per column label, each filled with that series' style colour.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs items = new LegendItemsEventArgs();
			Color textColor = BaseChartStyle.ForeColor;

			for(int i = 0; i < ColumnsLabel.Length; i++)
            {
				LegendItem item = new LegendItem(LegendSymbol.HLOC, textColor, ColumnsLabel[i]);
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
				LegendItem item = new LegendItem(LegendSymbol.HLOC, textColor, ColumnsLabel[i]);
                item.Brush = new SolidBrush(GetStyleColor(i));
				items.Items.Add(item);
			}
			return items;
		}
		#endregion
	}
}
