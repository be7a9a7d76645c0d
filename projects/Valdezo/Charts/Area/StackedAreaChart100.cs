/*
 * Draws an area chart in 2D, view-3D and real-3D forms, stacking each column's series so that the
 * top series always reaches the fixed maximum of 100. Each render path calls MapData when
 * datapoint is null and draws nothing if it stays null. It then builds running sums for each
 * series and column, pins the last series to max, and converts the results to screen points (2D
 * and view-3D) or keeps them as world points (real 3D). Next it rebuilds the data-point labels and
 * passes the points to the AreaChart drawing helpers. The axis hooks fix the value range at 0 to
 * max and give the labels a percent format, and Pre_Layout forces stacking on.
 */
using System;
using System.Drawing;
using System.ComponentModel;

using Valdezo.Glib;
using Valdezo.Data;
using Valdezo.Glib.Axis;
using Valdezo.Data.DataSet;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using System.Windows.Forms;
using Valdezo.Glib.Drawing.Drawing3D;
using Label = Valdezo.Glib.Axis.Label;

namespace Valdezo.Charts.Area{
	/// <summary>
	/// Area chart that stacks the series as percentages of each column total.
	/// </summary>
	public sealed partial class StackedAreaChart100 : AreaChart{
		/// <summary>
		/// Indexed [series, column]: the first dimension gives the series count and the second
		/// gives the points per series.
		/// </summary>
		float[,] datapoint;
		float[] total;
		private System.ComponentModel.Container components = null;
		
		/// <summary>
		/// Fixed top of the value axis: the last series is always drawn at this height and the data
		/// range ends here.
		/// </summary>
		float max = 100;
		public StackedAreaChart100(bool webmode) : base(webmode){
			InitializeComponent();			
		}

		public StackedAreaChart100() : this(false){
		}

		protected override void Dispose( bool disposing ){
			if(disposing && components != null) {
				components.Dispose();
			}		
			base.Dispose( disposing );
		}

		private void InitializeComponent(){
			this.components = new System.ComponentModel.Container();
		}

		#region Overrided Functions
		/// <summary>
		/// For series i at column j the height is the sum of datapoint[0..i, j], so each series
		/// sits on top of the ones before it; values 20, 30 and 50 give heights 20, 50 and 100.
		/// </summary>
		protected override void Render(Graphics g,Plot plot){
			if(datapoint == null) MapData();			
			if(datapoint != null){
				PointF worldPt;
				int SeriesNum = datapoint.GetLength(0);
				int DataNum = datapoint.GetLength(1);
				Boolean visible = true;
				
				//Maximum Data value point
				PointF [][]DataPt = new PointF[SeriesNum][];
				float sum = 0f;
				int separate = 0;
				// Without FitBorder, x positions start at 1 instead of 0; the labels use the same
				// offset so they line up with the points.
				if(!this.XAxisStyle.FitBorder) separate = 1;
				for(int i = 0; i < SeriesNum;i++){
					DataPt[i] = new PointF[DataNum];
					for(int j=0;j < DataNum;j++){
						sum = 0f;
						for(int k = 0; k <= i ;k++)
							sum += datapoint[k,j];
						// The top series is pinned to max instead of its running sum, so the top
						// edge is flat; for example, 33.3, 33.3 and 33.3 put the top at 100 rather
						// than 99.9.
						if(i == SeriesNum - 1)  //last array
							sum = this.max;
						// DetectYLog is applied to the running sum before the world-to-screen
						// mapping; the visible flag passed by ref is not read afterwards.
						worldPt = new PointF(j + separate,(float)DetectYLog(sum));
						worldPt =(PointF)((Graphics2D)plot).World2Screen(worldPt,ref visible);
						
						DataPt[i][j] = (PointF)worldPt;
					}						
				}	
				// Rebuilds the data-point labels from datapoint on every render.
				this.UpdateStackedArea100DataPoint();
				this.Draw2DAreaSeries(g,Properties,DataPt);
				this.DrawDropLine(g,Properties,DataPt);
			}
		}

		/// <summary>
		/// Builds the points exactly as Render does, then also refreshes the tooltips from the
		/// screen points.
		/// </summary>
		protected override void RenderView3D(Graphics g,Plot plot){
			if(datapoint == null) MapData();			
			if(datapoint != null){
				PointF worldPt;
				int SeriesNum = datapoint.GetLength(0);
				int DataNum = datapoint.GetLength(1);
				Boolean visible = true;
				
				//Maximum Data value point
				PointF [][]DataPt = new PointF[SeriesNum][];
				float sum = 0f;
				int separate = 0;
				if(!this.XAxisStyle.FitBorder) separate = 1;
				for(int i = 0; i < SeriesNum;i++){
					DataPt[i] = new PointF[DataNum];
					for(int j=0;j < DataNum;j++){
						sum = 0f;
						for(int k = 0; k <= i ;k++)
							sum += datapoint[k,j];
						if(i == SeriesNum - 1)  //last array
							sum = this.max;
						worldPt = new PointF(j + separate,(float)DetectYLog(sum));
						worldPt =(PointF)((Graphics2D)plot).World2Screen(worldPt,ref visible);
						
						DataPt[i][j] = (PointF)worldPt;
					}						
				}	
				this.UpdateStackedArea100DataPoint();
				this.DrawView3DAreaSeries(g,Properties,DataPt);
				this.DrawDropLine(g,Properties,DataPt);
				this.UpdateView3DAreaToolTip(DataPt,Properties);
			}
		}

		/// <summary>
		/// Real-3D form: heights go on the z axis through DetectZLog with y at 0, and the points
		/// stay in world coordinates because Draw3DAreaSeries takes the 3D plot.
		/// </summary>
		protected override void Render3D(Graphics g, Plot plot){
			if(datapoint == null) MapData();			
			if(datapoint != null){
				Point3DF worldPt;
				int SeriesNum = datapoint.GetLength(0);
				int DataNum	  = datapoint.GetLength(1);
				
				//Maximum Data value point
				Point3DF [][]DataPt= new Point3DF[SeriesNum][];
				float sum = 0f;
				int separate = 0;
				if(!this.XAxisStyle.FitBorder) separate = 1;
				for(int i = 0; i < SeriesNum;i++){
					DataPt[i] = new Point3DF[DataNum];
					for(int j=0;j < DataNum;j++){
						sum = 0f;
						for(int k = 0; k <= i ;k++)
							sum += datapoint[k,j];
						if(i == SeriesNum - 1)  //last array
							sum = this.max;
						worldPt = new Point3DF(j + separate,0,(float)DetectZLog(sum));
						DataPt[i][j] = worldPt;
					}						
				}	
				this.UpdateStackedArea100DataPoint();
				this.Draw3DAreaSeries(g,(Graphics3D)plot,Properties,DataPt,
										SeriesNum,DataNum,0.9f);
			}
		}
		#endregion

		#region Private Functions
		private float Data2Percent(float input,float total){			
			return (input/total)*100;
		}

		/// <summary>
		/// Stacking is forced on before each layout, so this chart is always drawn stacked.
		/// </summary>
		protected override void Pre_Layout(){//layout
			Properties.Stacked = true;
		}

		/// <summary>
		/// The range runs along x from 0 to the last row index and along y from 0 to max, whatever
		/// the data; for example, 5 rows give width 4 and height 100.
		/// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data) {
			this.SeriesCount = 1;
			RectangleF dataRange = new RectangleF(0f,0f,data.GetRowCount() - 1 ,max);
			return dataRange;
 		}

		protected override void Pre_AxisProperties(){
			this.XAxis.StringLabelType = StringLabelTypes.Series;
			this.XAxisStyle.MajorGrid.Visible = false;
			// Axis values run from 0 to 100, and a MultiNumber of 0.01 scales them for the percent
			// format; the same pair is set for the 2D y axis and the 3D z axis.
			this.YAxisStyle.LabelFormat.Format = Label.FormatType.Percent;
			this.YAxisStyle.LabelFormat.MultiNumber =  .01m;
		}

		/// <summary>
		/// In real 3D the heights lie on z, so the y axis gets numeric labels that are kept hidden.
		/// </summary>
		protected override void PreYAxis3D(){
			this.YAxis.LabelType = AxisLabelTypes.NumericLabel;
			this.YAxisStyle.LabelStyle.Visible = false;
		}

		protected override void PreZAxis3D(){
			this.ZAxisStyle.LabelFormat.Format = Label.FormatType.Percent;
			this.ZAxisStyle.LabelFormat.MultiNumber = .01m;
		}

		/// <summary>
		/// Runs the base 2D setup first, then restores the value labels, percent format and
		/// visibility that PreYAxis3D may have changed.
		/// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin){
			base.PreAxis2D(oldOrigin);
			this.YAxis.LabelType = AxisLabelTypes.ValueLabel;
			this.YAxisStyle.LabelFormat.Format = Label.FormatType.Percent;
			this.YAxisStyle.LabelFormat.MultiNumber =  .01m;
			this.YAxisStyle.LabelStyle.Visible = true;
		}

		private float GetDataMaximum(IValdezoData data){
			int dataColumn = data.GetColumnCount();
			int dataArraySize = data.GetRowCount();
			float sum = 0,max = 0;
			for(int i =0 ; i < dataArraySize ; i++){
				sum = 0;
				for(int j = 0; j < dataColumn ; j++)
					sum += (float)data.GetValue(j,i);
				max = Math.Max(max,sum);
			}
			return max;
		}

		/// <summary>
		/// Puts one label per series and column at the middle of that series' band, which is the
		/// sum of the earlier series plus half of its own value. With values 20, 30 and 50 the
		/// label heights are 10, 35 and 100 − 25 = 75.
		/// </summary>
		private void UpdateStackedArea100DataPoint(){
			if(datapoint == null) MapData();
			if(datapoint != null){		
				this.DataPointLabel.VerticalOffSet = .5f;
				this.DataPointLabel.HorizontalOffSet = .5f;
				this.DataPointLabel.Clear();

				int SeriesNum = datapoint.GetLength(0);
				int DataNum = datapoint.GetLength(1);
				int separate = 0;
				if(!this.XAxisStyle.FitBorder) separate = 1;
				string[] RowsString;
				string[] ColumnsString;
				// With series in rows, the row labels name the series and the column labels name
				// the points; otherwise the two sets swap. The series set needs at least SeriesNum
				// entries and the point set at least DataNum.
				if(this.ChartDataLayout != null && this.ChartDataLayout.DataSeriesInRows){
					RowsString = RowsLabel;
					ColumnsString = ColumnsLabel;
				} else {
					RowsString = ColumnsLabel;
					ColumnsString = RowsLabel;
				}

				double sum = 0;
				for(int i=0;i < SeriesNum;i++){
					for(int j=0;j < DataNum;j++){
						sum = 0;
						for(int k = 0; k <= i ;k++)
							if(k == i)
								sum += datapoint[k,j] / 2.0f;
							else sum += datapoint[k,j];
						// The top band's middle is measured down from max, to match the pinned top
						// edge used when rendering.
						if(i == SeriesNum - 1) //last Array
							sum = this.max - datapoint[SeriesNum -1,j] / 2.0f;
						// The label text is the value with two decimals and a "%" suffix, and the
						// same point is passed for both positions.
						this.DataPointLabel.Add(new DataPoint(
														new PointF(j + separate,(float)sum),
														new PointF(j + separate,(float)sum),
														datapoint[i,j].ToString("F2") + " %",
														RowsString[i],i,
														ColumnsString[j],j,
														(float)datapoint[i,j],
														(float)datapoint[i,j]));
					}						
				}
			}
		}
		#endregion

		#region Event
		private void DataPointVisibleChanged(object sender, EventArgs e){
			this.UpdateStackedArea100DataPoint();
		}

		/// <summary>
		/// With stacking on, fixes the value range at 0 to max, using the y bounds in 2D and the z
		/// bounds in real 3D, then calls DataRangeManager.
		/// </summary>
		protected internal override void AreaChart_Stacked(object sender, EventArgs e) {
			if(Properties.Stacked){
				if(!this.IsReal3D()){
					CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left ,0,CurrentDataRange.Right , max);
					YAxis.SetDataBound(CurrentDataRange);
				} else {
					CurrentZDataRange = new PointF(0f,max);
                    ZAxis.SetDataBound(max,0f);
				}
				DataRangeManager();
			}
		}
		#endregion
	}
}
