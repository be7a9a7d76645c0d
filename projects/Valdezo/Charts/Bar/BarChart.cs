/*
 * Base bar chart control that turns tabular data into a series-by-category grid of floats and
 * builds legend items from the row and column labels. The constructor subscribes to the Stacked
 * change of the style's bar properties, then calls BindAllEvent and PostInitializeComponent.
 * Pre_Layout adjusts spacing defaults when the view switches between real 3D and 2D, and it turns
 * stacking off in real 3D. Axis fit, data point visibility, view and stacking changes all end in
 * UpdateBarDataPoint, an empty virtual hook in this class, and the three render methods here draw
 * nothing.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

using Valdezo.Glib.Drawing;
using Valdezo.Glib.Design;
using Valdezo.Glib.Styles;

using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Elements;
using Valdezo.Advanced;
using Valdezo.Glib;
using Valdezo.Utils.Debug;

namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// Bar chart control.
	/// </summary>
	public partial class BarChart : BaseChart
	{
		/// <summary>
		/// These flags re-arm each other, so each switch between 2D and real 3D runs the spacing
		/// swap in Pre_Layout once rather than on every layout.
		/// </summary>
		bool firstTime3D = true;
		bool firstTime2D = true;

		/// <summary>
		/// Indexed [series, category], which is [column, row] of the source data; MapData fills it.
		/// </summary>
		internal protected float[,] datapoint;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Default Constructor
		/// </summary>
		/// <param name="webmode">Specify WebMode</param>
		#region BarChart(bool webmode)
		protected BarChart(bool webmode) : base (webmode)
		{
			WriteLog(" ( Bar ) Constructor with Web Mode");
			InitializeComponent ();
			ClipChartArea = true;

			// A stacking change, including the forced reset in Pre_Layout, reaches
			// BarChart_Stacked and from there UpdateBarDataPoint.
			this.Properties.StackedChanged += new EventHandler(this.BarChart_Stacked);
			BindAllEvent();
			PostInitializeComponent ();
		}
		#endregion

		/// <summary>
		/// Default Constructor
		/// </summary>
		#region BarChart()
		protected BarChart() : this (false)
		{
			WriteLog(" ( Bar ) Constructor");
		}
		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		#region Dispose(bool disposing)
		protected override void Dispose( bool disposing )
		{			
			// components is disposed only on an explicit dispose, not from a finalizer.
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}
		#endregion

		/// <summary>
		/// Initialize demo data
		/// </summary>
		/// <returns>ValdezoDataSet object with demo data</returns>
        protected override ValdezoDataSet InitializeDemoData()
        {
            AutoDataSet dataset = new AutoDataSet();
            return dataset.GetValdezoDemoDataSet(DemoDataType.Normal);
        }

		#region Properties

		/// <summary>
		/// Get current BarProperties
		/// </summary>
		#region Properties
		protected internal BarProperties Properties
		{
			get
			{
				// Casts Style on every read, so a Style that is not a ChartStyle throws
				// InvalidCastException.
				return ((ChartStyle) this.Style).BarProperties;
			}
		}
		#endregion


		#endregion

		#region Private Function
		#region InitializeComponent()
		/// <summary>
		/// Creates the components container.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container ();
		}
		#endregion

		/// <summary>
		/// Renders the chart.
		/// </summary>
		/// <param name="g">Graphic</param>
		/// <param name="plot">Plot</param>
		/// <returns>None</returns>
		#region Render(Graphics g)
		protected override void Render(Graphics g, Plot plot)
		{
		}
		#endregion

		#region RenderView3D()
	    protected override void RenderView3D(Graphics g, Plot plot)
		{
		}
		#endregion

		#region Render3D()
		protected override void Render3D(Graphics g, Plot plot)
		{
		}
		#endregion

	    protected override void MapData(IValdezoData data)
		{
			int cols = data.GetColumnCount();
			int rows = data.GetRowCount();
			// NumSeries ignores 0 and rebuilds the series style list only when its count differs
			// from the new value.
			this.Properties.NumSeries = cols;
			// For 3 columns and 4 rows this gives datapoint[3,4], and datapoint[1,2] holds the
			// value from column 1, row 2.
			datapoint = new float[(int)cols,(int)rows];

			for(int i = 0; i < cols; i++)
			{
				for(int j = 0; j < rows; j++)
                    datapoint[i, j] = (float)data.GetValue(i, j);
			}
			this.SeriesCount = cols;
			this.CategoryCount = rows;
			
		}

		protected override void Pre_Layout()
		{
			// Only the stock values are swapped: in real 3D, bar 0 with group 10 becomes bar 20
			// with group 30, and back in 2D, exactly 20/30 returns to 0/10; any other user values
			// are kept.
			if(IsReal3D() && firstTime3D)
			{
				if (Properties.BarSpacing == 0 && Properties.GroupSpacing == 10)
				{
					Properties.GroupSpacing = 30;
					Properties.BarSpacing = 20;
				}

				firstTime3D = false;
				firstTime2D = true;
			}
			
			if(!IsReal3D() && firstTime2D)
			{
				if (Properties.BarSpacing == 20 && Properties.GroupSpacing == 30)
				{
					Properties.GroupSpacing = 10;
					Properties.BarSpacing = 0;
				}
				firstTime2D = false;
				firstTime3D = true;
			}

			//check for reals 
			//not yet worked on stacked
			if(IsReal3D() && Properties.Stacked)
				Properties.Stacked = false;
		}

		/// <summary>
		/// Returns the largest per-category sum across all series, the height of the tallest stack.
		/// Because yMax starts at 0, empty or all-negative data gives 0. For rows (2, 3) and (5,
		/// -1), the sums are 5 and 4, so the result is 5.
		/// </summary>
		internal protected float GetDataMaximum(IValdezoData data)
		{
			int numSeries = data.GetColumnCount();
			int numCategories = data.GetRowCount();

			float tempMax = 0;
			float yMax = 0;

			for(int i = 0; i < numCategories; i++)
			{
				tempMax = 0;
				for(int j = 0; j < numSeries; j++)
					tempMax += (float)data.GetValue(j, i);
                
				yMax = (float)Math.Max(yMax,tempMax);
			}

			return yMax;
		}


		/// <summary>
		/// The zero substitution runs before the hidden check. With ShowZeroDataPoint on and a
		/// hidden value of 0, the input becomes 0.05, no longer matches, and so is drawn as a thin
		/// bar instead of 0.
		/// </summary>
		protected float DetectedEmptyDataPoint(float input)
		{
			EmptyDataPointStyle emptyDataPointStyle = BaseChartStyle.EmptyDataPointStyle;
			if(emptyDataPointStyle.IsApply)
			{
				if(emptyDataPointStyle.ShowZeroDataPoint && input == 0f) input = 0.05f;
				if( input == emptyDataPointStyle.GetHiddenValue() && emptyDataPointStyle.ConnectedStyle == ConnectedStyle.Hidden )
				{
					return 0;
				}
			}
			return input;
		}

		#region OnAxisXFitBorderChanged(object sender, EventArgs e)
		protected override void OnAxisXFitBorderChanged(object sender, EventArgs e)
		{
			// notify the concerned object
			UpdateBarDataPoint();
		}
		#endregion

		#region OnAxisYFitBorderChanged(object sender, EventArgs e)
		protected override void OnAxisYFitBorderChanged(object sender, EventArgs e)
		{
			// notify the concerned object 
			UpdateBarDataPoint();
		}
		#endregion 

		#region UpdateBarDataPoint()
        /// <summary>
        /// Empty here, yet axis fit border, visibility, view and stacking changes all call it.
        /// </summary>
        protected internal virtual void UpdateBarDataPoint(){}
		
		#endregion

		#region OnDataPointVisibleChanged(object sender, EventArgs e)
		protected override void OnDataPointVisibleChanged(object sender, EventArgs e)
		{
			UpdateBarDataPoint();
		}
		#endregion

		#region GetPrimaryLegendItems
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs liea = new LegendItemsEventArgs();
			LegendItem item ;
			// With no layout, series are taken as columns, and there is one entry per column
			// label; otherwise, one per row label. The series fill replaces the plain colour only
			// in 2D, with Series on and an index inside the style list.
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns)
			{
				for(int i = 0; i< ColumnsLabel.Length; i++)
				{
					item = new LegendItem(LegendSymbol.Square, GetStyleColor(i), ColumnsLabel[i]);
					if (this.IsReal3D() == false && this.Properties.Series == true && i < Properties.SeriesStyle.Count)
						item.BackgroundFillObject = ((BackgroundSeriesStyle)Properties.SeriesStyle[i]).FillObject;
					liea.Items.Add(item);
				}
			}
			else
			{
				for(int i = 0; i< RowsLabel.Length; i++)
				{
					item = new LegendItem(LegendSymbol.Square, GetStyleColor(i), RowsLabel[i]);
					if (this.IsReal3D() == false && this.Properties.Series == true && i < Properties.SeriesStyle.Count)
						item.BackgroundFillObject = ((BackgroundSeriesStyle)Properties.SeriesStyle[i]).FillObject;
					liea.Items.Add(item);
				}
			}

			return liea;
		}
		#endregion

		#region GetSecondaryLegendItems
		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs liea = new LegendItemsEventArgs();
			Color fontColor = this.BaseChartStyle.ForeColor;
			// The other dimension from the primary legend: each label uses the fore colour for
			// text and a solid brush of the style colour at its index.
			if(ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns)
			{
				for(int i = 0; i< RowsLabel.Length; i++)
				{
					LegendItem item = new LegendItem(LegendSymbol.Square, fontColor, RowsLabel[i]);
					item.Brush = new SolidBrush(GetStyleColor(i));
					liea.Items.Add(item);
				}
			}
			else
			{
				for(int i = 0; i < ColumnsLabel.Length; i++)
				{
					LegendItem item = new LegendItem(LegendSymbol.Square, fontColor, ColumnsLabel[i]);
					item.Brush = new SolidBrush(GetStyleColor(i));
					liea.Items.Add(item);
				}
			}

			return liea;
		}
		#endregion

		#region OnChartViewChanged
		protected override void OnChartViewChanged(ChartViewEventArgs vea)
		{
			// The legend is invalidated and the data points are updated before the base handler
			// runs.
			InvalidateLegend();
			UpdateBarDataPoint();
			base.OnChartViewChanged (vea);
		}
		#endregion

		#region BarChart_StackedChanged(object sender, EventArgs e)
		protected internal virtual void BarChart_Stacked(object sender, EventArgs e)
		{
			WriteLog(" (BarChart) BarChart_Stacked Changed ");
			UpdateBarDataPoint();
		}		
		#endregion

		#endregion 
	}
}
