/*
 * Prepares grid data for a 3D surface chart. MapData copies the data set into a column-by-row
 * float array and sets the series and category counts, while InitializeDataRange records the data
 * minimum and maximum and turns them into the plotted range. Pre_Layout builds a color-palette
 * bitmap, and GetValueColor samples it to color a height. Both legend builders produce a single
 * surface item colored from the palette, falling back to black and white. The view is forced to
 * Real3D in the constructor and again in PreRender.
 */
using System;
using System.Drawing;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Data.DataSet;
using Valdezo.Elements.Legend;
using Valdezo.Glib.Axis;
using System.Windows.Forms;

namespace Valdezo.Charts.Surface
{
	public partial class SurfaceChart : Valdezo.Charts.BaseChart
	{	
		/// <summary>
		/// Heights indexed [column, row], filled by MapData.
		/// </summary>
		private float[,]		datapoint;
		
		private Object3D		surfaces = null;
		
		private Bitmap colorPalette;

		/// <summary>
		/// Data minimum and maximum from InitializeDataRange, shown in the primary legend when
		/// CurrentZDataRange has equal ends.
		/// </summary>
		private double min;
		private double max;
		private System.ComponentModel.Container components = null;
		#region CLASS CONSTRUCTOR
		
		/// <summary>
		/// Constructor
		/// </summary>
		public SurfaceChart(bool webmode) : base(webmode)
		{
			InitializeComponent();
			
			//Must initialize the default chart style.
			BaseChartStyle.View = ChartViews.Real3D;		
			BaseChartStyle.ChartPalette = Palette.Pastel;
			this.BindAllEvent();
			PostInitializeComponent();
		}		

		/// <summary>
		/// Constructor
		/// </summary>
		public SurfaceChart () : this(false)
		{
		}

		
		#endregion CLASS CONSTRUCTOR



		#region BASE CHART IMPLEMENTATION
		/// <summary>
		/// Surface demo
		/// </summary>
		/// <returns></returns>
		protected override ValdezoDataSet InitializeDemoData()
		{		
			// A 40 by 40 grid over -2 to 2 with step 0.1, where index 39 reaches 1.9, not 2. Each
			// cell gets x*y*(sqrt|x| - sqrt|y|)*100; for example x = 1, y = 1.8 gives 1.8 * (1 -
			// 1.342) * 100, about -61.5.
			int d = 40;
			double sx = -2;
			double ex = 2;
			double sy = -2;
			double ey = 2;
			double deltax = (ex-sx)/(d);
			double deltay = (ey-sy)/(d);
			double y = 0.0;
			double x = 0.0;
			double fy, fx, sum_fxy;
			
			double[,] heights = new double[d,d];

			for (int j=d-1; j >=0; --j)
			{
				y = sy+deltay*j;
				fy = Math.Sqrt(Math.Abs(y));
				for (int i=0; i<d; ++i)
				{	
					x = sx+deltax*i;
					fx = Math.Sqrt(Math.Abs(x));
					
					sum_fxy = fx+fy;
				
					// The root sum is 0 only at x = y = 0 (i = j = 20), where the cell is set to 0
					// directly.
					if(GraphicsUtil.Defuzz((float) sum_fxy)==0.0 || double.IsNaN(sum_fxy))
					{
						heights[i,j]=  0.0;
					}
					else
					{
						heights[i,j] = (x*y*(fx - fy))*100.0;						
					}
				}
			}
			
			Valdezo.Data.DataSet.AutoDataSet data = new  Valdezo.Data.DataSet.AutoDataSet(heights);

			return data.GetValdezoDataSet();
			
		}
		

		/// <summary>
		/// InitializeDataRange
		/// </summary>
		/// <param name="data"></param>
		/// <returns></returns>
		protected override RectangleF InitializeDataRange(Valdezo.Data.DataSet.IValdezoData data)
		{
			min = data.GetDataMin();
			max = data.GetDataMax();
			
			// MapData sets SeriesCount from the column count instead, so the value kept depends on
			// which of the two runs last.
			SeriesCount = data.GetRowCount() - 1;
			
			RectangleF rectF;
			
			// With a negative minimum the range starts there and spans max - min, e.g. min -50 and
			// max 80 give Y -50 and height 130; otherwise it starts at 0 with height max. Width is
			// the row count minus one.
			if(min < 0)
				rectF=   new RectangleF(0, (float) data.GetDataMin(), data.GetRowCount() - 1, 
					(float) data.GetDataMax() - (float) data.GetDataMin());
			else
				rectF =  new RectangleF(0, 0, data.GetRowCount()-1, (float) data.GetDataMax());

			return rectF;
		}
		
		/// <summary>
		/// InitializeAxisDataRange
		/// </summary>
		/// <param name="dataRange"></param>
		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange (dataRange);
			// Set after the base call so value labels win over any label type the base assigns.
			XAxis.LabelType		= AxisLabelTypes.ValueLabel;
			YAxis.LabelType		= AxisLabelTypes.ValueLabel;
			ZAxis.LabelType		= AxisLabelTypes.ValueLabel;
		}
		

		/// <summary>
		/// Pre_AxisProperties
		/// </summary>
		protected override void Pre_AxisProperties()
		{
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing && components!=null)
			{
				components.Dispose();
			}
			if(disposing && colorPalette!=null)
			{
				colorPalette.Dispose();
				colorPalette = null;
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}
		#endregion


		/// <summary>
		/// PreRender
		/// </summary>
		protected override void PreRender()
		{
			// Reapplied before each render so the chart stays Real3D even if the view was changed
			// after construction.
			BaseChartStyle.View = ChartViews.Real3D;
		

		}
		
		/// <summary>
		/// Render
		/// </summary>
		/// <param name="g"></param>
		/// <param name="plot"></param>
		protected override void Render(Graphics g, Plot plot)
		{
		}

		/// <summary>
		/// RenderView3D
		/// </summary>
		/// <param name="g"></param>
		/// <param name="plot"></param>
		protected override void RenderView3D(Graphics g, Plot plot)
		{			
		}
		

		/// <summary>
		/// MapData
		/// </summary>
		/// <param name="data"></param>
		protected override void MapData(IValdezoData data)
		{
			int columnCount = data.GetColumnCount();
			int rowCount 	= data.GetRowCount();
			datapoint 	= new float[columnCount,rowCount];

			for(int i=0; i< columnCount;++i)
			{
				for(int j=0; j< rowCount;++j)
				{
					// GetValue is read as (column, row), matching the [column, row] layout of
					// datapoint.
					datapoint[i,j]=  (float) data.GetValue(i,j);
					
				}
			}
			SeriesCount = columnCount -1;
			CategoryCount = rowCount;
		}
		
		/// <summary>
		/// Pre_Layout
		/// </summary>
		protected override void Pre_Layout()
		{
			// The previous bitmap is disposed before it is replaced, so repeated layout passes do
			// not keep old GDI+ bitmaps alive.
			if(colorPalette != null)
				colorPalette.Dispose();
			colorPalette = DrawingUtils.CreateColorPalette(BaseChartStyle.ColorPalette.Palettes);
		}

	
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs led = new LegendItemsEventArgs();
			LegendItem					legendItem;
			
			legendItem					= new LegendItem();
			legendItem.Symbol			= LegendSymbol.Surface;
			
			// With fewer than two palette colors, a black-to-white pair is shown instead.
			if(BaseChartStyle.ColorPalette.Palettes.Length < 2)
			{
				legendItem.SymbolColors = new Color[] {Color.Black, Color.White};
			}else
			{
				legendItem.SymbolColors	= BaseChartStyle.ColorPalette.Palettes;
			}
			
			// When the current Z range has equal ends, the min and max stored by
			// InitializeDataRange are shown instead.
			if(CurrentZDataRange.X != CurrentZDataRange.Y){
				legendItem.MinimumValue		= CurrentZDataRange.X;
				legendItem.MaximumValue		= CurrentZDataRange.Y;
			}else{
				legendItem.MinimumValue		= (float) min;
				legendItem.MaximumValue		= (float) max;
			}
			
			led.Items.Add(legendItem);

			return led;
		}	



		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs led = new LegendItemsEventArgs();
			LegendItem legendItem;
			
			legendItem				= new LegendItem();
			legendItem.Symbol		= LegendSymbol.Surface;
			
			if(BaseChartStyle.ColorPalette.Palettes.Length < 2)
			{
				legendItem.SymbolColors = new Color[] {Color.Black, Color.White};
			}else
			{
				legendItem.SymbolColors = BaseChartStyle.ColorPalette.Palettes;
			}
			led.Items.Add(legendItem);

			return led;
		}	

		/// <summary>
		/// GetValueColor
		/// </summary>
		/// <param name="value"></param>
		/// <returns></returns>
		Color GetValueColor(double value)
		{
			double max = CurrentZDataRange.Y;
			double min = CurrentZDataRange.X;
			// Maps the value to 0..100 over the current Z range, floors it, clamps it at 0, then
			// wraps it by the bitmap width. Example: a range of 0 to 200 and value 50 give index
			// 25, while a value above the maximum can wrap back to low indices. A range with max
			// not above min gives index 0. colorPalette must already have been built by
			// Pre_Layout.
			int ind = max > min ? Math.Max(0, (int) Math.Floor((value-min)/(max-min)*100)) : 0;
			ind %= colorPalette.Width;
			Color color = colorPalette.GetPixel(ind,0);
			int red = (int) color.R;
			int green = (int) color.G;
			int blue = (int) color.B;
			// Only RGB is taken from the bitmap; alpha comes from the palette setting.
			return Color.FromArgb((int) BaseChartStyle.ColorPalette.Alpha,red,green,blue);
		}

		#endregion BASE CHART IMPLEMENTATION
		
	}
}
