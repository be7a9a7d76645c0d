/*
 * Turns the horizontal bar chart into a 100% stacked chart: each category's bar fills the X range
 * 0 to 100 and every series takes a share of it. The constructor and Pre_Layout force stacking on,
 * InitializeDataRange fixes the range at 0..100 whatever the values, and the axis hooks set a
 * percent label format. Render and RenderView3D add up series 0..i per category as the base does,
 * but pin the last series to max so that each full bar ends at exactly 100. Data point labels show
 * percentages, and this override of AddHorizontalBarDataPoint skips entries whose running total is
 * zero.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

using Valdezo.Data.DataSet;

using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Axis;


namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// Summary description for HorizontalStackedBar100.
	/// </summary>
	public partial class HorizontalStackedBar100 : HorizontalGroupBarChart
	{
		/// <summary>
		/// Declared for per-category totals but not read or written by the code in this file.
		/// </summary>
		private float[] total;
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// The value that a complete bar reaches and the scale used by Data2Percent.
		/// </summary>
		private float max = 100f;
		/// <summary>
		/// These two flags make each spacing default change in Pre_Layout happen only once per
		/// instance, the first time the chart lays out in 3D or in 2D.
		/// </summary>
		private bool firstTime3D = true;
		private bool firstTime2D = true;
		
		public HorizontalStackedBar100(bool webmode) : base(webmode)
		{
			InitializeComponent();
			Properties.Stacked = true;			

			BaseChartStyle.Focus.X = false;
			BaseChartStyle.Focus.Y = false;
			// stacked 100 always show percentage
			BaseChartStyle.DataPointLabel.Format.Label = false;
			// Labels show the percentage instead of the value label, placed at the middle left.
			BaseChartStyle.DataPointLabel.Format.Percent = true;
			BaseChartStyle.DataPointLabel.Alignment = Valdezo.Glib.Styles.ValdezoContentAlignment.MiddleLeft;
		}

		public HorizontalStackedBar100() : this(false)
		{
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		#endregion

		#region Render Routine
		protected override void Render(Graphics g, Plot plot)
		{
			if (datapoint==null)
				MapData();

			if (datapoint!=null)
			{
				
				int xfactor = datapoint.GetLength(0);
				int yfactor = datapoint.GetLength(1); 
				PointF[,] pts = new PointF[xfactor,yfactor];
				float currentVal = 0;

				int yAdjust=1;
				// The Y position is the category index, moved down by one unless the Y axis fits
				// its border, the same offset the label routine uses.
				if(YAxisStyle.FitBorder)
					yAdjust = 0;

				for (int i=0;i<xfactor;i++)
					for (int j=0;j<yfactor;j++)
					{
						currentVal = 0;
						
						// The percents (MapData) are accumulated; the last series is pinned to max.
						for(int index =0;index<=i;index ++)
							currentVal +=(float)datapoint[index,j];

						// Pinning the last series to max closes each bar at 100 even if the
						// percentages sum to slightly less or more.
						if(i == xfactor - 1)
							currentVal = max;
						
						// Unlike the base class, the Y position is the raw category position with
						// no YAxis.MapValue, and no empty-point handling is applied.
						pts[i,j] = (PointF)plot.World2Screen((float)DetectXLog(currentVal),(float)(j+yAdjust)); 				
					}

				UpdateBarDataPoint();
				Draw2DHBarSeries(g,Properties,pts);
			}
		}

		protected override  void RenderView3D(Graphics g, Plot plot)
		{
			if (datapoint==null)
				MapData();

			if (datapoint!=null)
			{
				
				int xfactor = datapoint.GetLength(0);
				int yfactor = datapoint.GetLength(1); 
				PointF[,] pts = new PointF[xfactor,yfactor];
				float currentVal = 0;

				int yAdjust=1;
				if(YAxisStyle.FitBorder)
					yAdjust = 0;

				for (int i=0;i<xfactor;i++)
					for (int j=0;j<yfactor;j++)
					{
						currentVal = 0;
						
						for(int index =0;index<=i;index ++)
							currentVal +=(float)datapoint[index,j];

						if(i == xfactor - 1)
							currentVal = max;
						
						// Same point building as Render; only the drawing call differs.
						pts[i,j] = (PointF)plot.World2Screen((float)DetectXLog(currentVal),(float)(j+yAdjust)); 				
					}

				UpdateBarDataPoint();
				DrawView3DHBarSeries(g,Properties,pts);
			}
		}	

		private float Data2Percent(float input,float total)
		{
			// Scales a value to its share of max. For example, 25 out of a total of 200 gives
			// 12.5.
			return input/total*max;
		}
	
		#endregion Render Routin

		#region Override Binding Routine

		/// <summary>
		/// The base Pre_Layout is not called, so the StackedDirty range adjustment does not run
		/// here. The range comes only from InitializeDataRange.
		/// </summary>
		protected override void Pre_Layout()
		{
			Properties.Stacked = true;	// always stacked
			
			if(IsReal3D() && firstTime3D)
			{
				// The 3D spacing of 30/20 replaces the values only if they are still 10/0, which
				// are the values the 2D branch sets, so spacing chosen by the user is left alone.
				if(Properties.BarSpacing == 0 && Properties.GroupSpacing == 10)
				{
					Properties.GroupSpacing = 30;
					Properties.BarSpacing = 20;
				}
				firstTime3D = false;

				// set the default alpha of this chart
				BaseChartStyle.ColorPalette.Alpha =180;
			}

			if(!IsReal3D() && firstTime2D)
			{
				// The reverse swap for 2D, applied only if the spacing is still at the 3D values.
				if(Properties.BarSpacing == 20 && Properties.GroupSpacing == 30)
				{
					Properties.GroupSpacing = 10;
					Properties.BarSpacing = 0;
				}
				firstTime2D = false;
			}
		}		

		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
			// The series count is reported as 1 whatever the data holds.
			SeriesCount = 1;
			// The value extent is always 0..100 and the categories span rows-1, whatever the data
			// values are.
			RectangleF rectRet = new RectangleF(0,0,100,data.GetRowCount() - 1);
				
			return rectRet;
		}

		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);

			//X axis is a value axis
			XAxis.LabelType = AxisLabelTypes.ValueLabel;
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			ZAxis.LabelType = AxisLabelTypes.NumericLabel;
		}

		protected override void Pre_AxisProperties()
		{
			YAxis.StringLabelType = StringLabelTypes.Series;
			YAxisStyle.FitBorder = false;

			YAxisStyle.MajorGrid.Visible = false;
			XAxisStyle.Interlaced =true;

			// Axis values already run from 0 to 100, so they are scaled by 0.01 before the percent
			// format is applied.
			XAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;		
			XAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
		}

		
		protected override void PreXAxis3D()
		{			
			// percent
			XAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;		
			XAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
		}

		protected override void PreYAxis3D()
		{
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxisStyle.FitBorder = true;
			// Hides the Y labels in 3D; PreAxis2D shows them again on return to 2D.
			YAxisStyle.LabelStyle.Visible = false;
		}

		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);

			YAxisStyle.LabelStyle.Visible = true;
			// percent
			XAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;		
			XAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
		}
		#endregion Override Binding Routine

		#region override event handling
		protected internal override void BarChart_Stacked(object sender, System.EventArgs e)
		{
			// Only passes on to the base handler. Its dirty flag is not read here because
			// Pre_Layout is overridden without calling the base.
			base.BarChart_Stacked(sender,e);
		}
		#endregion override event handling

		#region some help function
		override protected internal void AddHorizontalBarDataPoint(float[,] data,string[] columns, string[] rows, BarProperties properties)
		{
			if(data==null)
				return;

			int num_x = data.GetLength(0);
			int num_y = data.GetLength(1);

			PointF[] groupPt;
			float barWidth=1f;

			float start = 0;
			float cumulative;

			float total =0;
			Point3DF pt;

			int yAdjust=1;
			int zAdjust =1;
			
			if(YAxisStyle.FitBorder)
				yAdjust = 0;

			if(ZAxisStyle.FitBorder)
				zAdjust = 0;
			
			for (int j=0;j<num_y;j++)
			{
				groupPt = CalculateHBarSpacing(num_x,properties.Stacked,CalculateHGroupSpacing(new PointF(0,j+yAdjust),barWidth,properties),properties);
				if(groupPt.Length>1)
					start = (groupPt[1].X - groupPt[0].X)/2;

				if(properties.Stacked)
				{
					start = barWidth - properties.GroupSpacing/2.0f/100.0f * barWidth;
					start /=2;
				}
				for (int i=0;i<num_x;i++)
				{				
					total = 0;					
					for (int index =0;index<num_x;index ++)
						total +=data[index,j];
					
					cumulative = 0;
				
					for(int index =0;index<=i;index ++)
						cumulative +=data[index,j];
					
					// The last series always reports the full category total, matching the bar end
					// pinned to max in Render.
					if(i == num_x - 1)
						cumulative = total;

					// Zero running totals give no label, so series that add nothing at the start
					// of a category have no label at the origin.
					if(cumulative == 0)
						continue;

					// In real 3D the label's Y is fixed at 0 and only its Z follows the category.
					if(IsReal3D())
						pt = new Point3DF(	(float)DetectXLog(cumulative),0,j+zAdjust);											
					else
						pt = new Point3DF(	(float)DetectXLog(cumulative),groupPt[i].X + start,0);															
					// add the tool tip
					DataPointLabel.Add(new DataPoint(pt,pt,columns[j],j,rows[i],i,(float)data[i,j],(float)data[i,j]/total*100.0f));
				}
			}
		}
		#endregion
	}
}
