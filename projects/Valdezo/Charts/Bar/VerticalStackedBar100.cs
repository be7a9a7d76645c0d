using System;
using System.Drawing;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;

namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// 세로 축 StackedBar 100%에 대한 클래스입니다.
	/// </summary>
	public sealed partial class VerticalStackedBar100 : VerticalGroupBarChart 
	{
		//ChartData를 100%로 조정해주기 위한 값들
		private float[]	total; //Data의 Column에 대한 합계
		private float   max = 100; 

		System.ComponentModel.Container components = null;
	
		bool firstTime3D = true;
		bool firstTime2D = true;

		public VerticalStackedBar100(bool webmode):base(webmode)
		{
			// A 100% chart is always stacked, and Pre_Layout sets this again before every layout.
			Properties.Stacked				= true;				// set stacked bars
			BaseChartStyle.Focus.Y			= false;
            BaseChartStyle.Focus.X          = false;

			BaseChartStyle.DataPointLabel.Format.Label = false;
			BaseChartStyle.DataPointLabel.Format.Percent = true;

			BaseChartStyle.DataPointLabel.Alignment = ValdezoContentAlignment.BottomCenter;
		}

		public VerticalStackedBar100()
			:this(false)
		{
		}

		/// <summary>
		/// 사용하는 모든 자원을 정리합니다.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();

			base.Dispose( disposing );
		}

		/// <summary>
		/// 디자이너 기반 차트 컴포넌트
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}

		#region Chart Method

        /// <summary>
        /// Bar Chart를 Render
        /// </summary>
        /// <param name="g"></param>
        /// <param name="plot"></param>
		protected override void Render(Graphics g, Plot plot)
        {
			if(datapoint == null) MapData();

			if (datapoint != null)
            {
				int rowCount = datapoint.GetLength(0);   // number of series
				int columnCount = datapoint.GetLength(1);

				PointF[,] pts = new PointF[rowCount, columnCount];
				
				float val;

				for (int i=0; i<rowCount; i++)			
					for (int j=0; j<columnCount; j++)			
                    {
						val = 0;						

						for (int k=0;k<=i;k++)
							val+=datapoint[k,j];
										
                        // The top segment is pinned to max (100), so every column ends exactly at
                        // the top of the axis whatever the running sum comes to.
                        if (i == rowCount - 1) val = max;

                        // Category positions start at 1 here, hence j + 1.
                        pts[i,j] = (PointF)plot.World2Screen(j + 1, (float)DetectYLog(val) );
					}

				UpdateBarDataPoint();
				Draw2DVBarSeries(g , Properties , pts);
            }
        }

        /// <summary>
        /// Bar Chart를 Render
        /// </summary>
        /// <param name="g"></param>
        /// <param name="plot"></param>
		protected override void RenderView3D(Graphics g, Plot plot)
		{
			if (datapoint == null) MapData();

			if (datapoint != null)
			{
                int rowCount = datapoint.GetLength(0);   // number of series
				int columnCount = datapoint.GetLength(1);

				PointF[,] pts = new PointF[rowCount, columnCount];

				float val;

				for (int i=0; i<rowCount; i++)			
					for (int j=0; j<columnCount; j++)
					{
						val = 0;

						// if stacked, sum up all the points before and at this one
						for (int k=0;k<=i;k++)
							val+=datapoint[k,j];

                        if (i == rowCount - 1) val = max;

						pts[i,j] = (PointF)plot.World2Screen(j + 1, (float)DetectYLog(val) );
					}

				UpdateBarDataPoint();
				DrawView3DVBarSeries(g , Properties , pts);
			}
		}

		private float Data2Percent(float input , float total)
		{
			// For example, an input of 25 with a total of 200 gives 12.5.
			return input / total * max;
		}

        /// <summary>
        /// Layout 되기 전에 일어나는 처리 
        /// </summary>
		protected override void Pre_Layout()
		{
			Properties.Stacked = true;

			if (IsReal3D() && firstTime3D)
			{
				// The 3D spacing defaults are applied only while the 2D defaults (0 and 10) are
				// unchanged, so values set by the user are kept. Each branch re-arms the other, so
				// this runs once per switch between modes.
				if (Properties.BarSpacing == 0 && Properties.GroupSpacing == 10)
				{
					Properties.GroupSpacing = 30;
					Properties.BarSpacing  = 20;
					BaseChartStyle.ColorPalette.Alpha	=	180;
				}

				firstTime3D		= false;
				firstTime2D		= true;
			}

			if (!IsReal3D() && firstTime2D) //2D Bar
			{
				// This is the reverse swap back to 2D defaults, done only if the 3D defaults are
				// still in place.
				if(Properties.BarSpacing == 20 && Properties.GroupSpacing==30)
				{
					Properties.GroupSpacing = 10;
					Properties.BarSpacing  = 0;
					BaseChartStyle.ColorPalette.Alpha	=	255;
				}

				firstTime2D		= false;
				firstTime3D		= true;
			}
		}

		#endregion

		#region Chart Layout

        /// <summary>
        /// X Y Z 축의 범위를 정함
        /// </summary>
		protected  override RectangleF InitializeDataRange(IValdezoData data)		
		{
			SeriesCount = 1;
			// The Y range is fixed from 0 to max (100) whatever the data holds.
			RectangleF user = new RectangleF(0, 0, data.GetRowCount()-1, max);
			return user;
		}

        /// <summary>
        /// Axis Properties가 Axis에 Applying되기 전의 추가적인 처리
        /// </summary>
		protected override void Pre_AxisProperties()
		{
			XAxis.StringLabelType = StringLabelTypes.Series;

			XAxisStyle.FitBorder = false;

			XAxisStyle.MajorGrid.Visible = false;
			YAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;
			// Axis values 0..100 are scaled by 0.01 before percent formatting.
			YAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
		}

        /// <summary>
        /// Y축이 3D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreYAxis3D()
		{
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxisStyle.LabelStyle.Visible = false;
		}

        /// <summary>
        /// Z축이 3D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreZAxis3D()
		{
			ZAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;
			// The Z axis gets the same 0.01 scaling in true 3D, where values lie on Z.
			ZAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
		}

        /// <summary>
        /// 축이 2D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			YAxisStyle.LabelFormat.Format = Valdezo.Glib.Axis.Label.FormatType.Percent;
			YAxisStyle.LabelFormat.MultiNumber = (decimal)0.01;
			YAxisStyle.LabelStyle.Visible = true;
		}

		#endregion

		#region Event Process
        /// <summary>
        /// 스택형인지 Y/N을 결정 
        /// </summary>
		protected internal override void BarChart_Stacked(object sender, EventArgs e)
		{
			base.BarChart_Stacked(sender, e);
		}

        /// <summary>
        /// Vertical Bar에 대한 DataPoint(ToolTip) 정보를 입력
        /// </summary>
        /// <param name="data"></param>
        /// <param name="columns"></param>
        /// <param name="rows"></param>
        /// <param name="properties"></param>
		protected internal override void AddVerticalBarDataPoint(float[,] data, string[] columns, string[] rows, BarProperties properties)
		{
			if (data==null) return;

			int rowCount = data.GetLength(0);   // number of series
			int columnCount = data.GetLength(1);    // number in each series

			PointF[] pts;
			
			float groupWidth = 1;
			float barGroupWidth = 0;
			float value=0, rangetotal=0 , total = 0;
			int  constant = 1; //X Axis가 1 스케일 차이가 존재하므로 1을 추가해줌
			
			if (XAxisStyle.FitBorder) constant = 0;

			for( int j=0; j<columnCount; j++)
			{
				pts = CalculateVBarSpacing(properties.BarSpacing, rowCount, properties.Stacked,
					CalculateVGroupSpacing( properties.GroupSpacing, new PointF( j + constant , 0), groupWidth));

				if (pts.Length > 1)
					barGroupWidth = (pts[1].X - pts[0].X) / 2;

				if (properties.Stacked) // For stacked bars, fit in one bar for each entire column
				{
					barGroupWidth = groupWidth - ((properties.GroupSpacing / 2 / 100) * groupWidth);
					barGroupWidth/= 2;
				}
				
				for( int i=0; i<rowCount; i++)
				{
					rangetotal =0;
					for( int sumlocal=0; sumlocal<rowCount; sumlocal++)
						rangetotal+=data[sumlocal,j];

					total = 0;
					for( int sumlocal=0; sumlocal<i+1; sumlocal++)
						total+=data[sumlocal,j];

					value = total;

					// The last segment's label is placed at the column total.
					if (i == rowCount -1) value = rangetotal;

					Point3DF graphPos;
					// In true 3D every series label in a column shares Y 0 and differs only in Z.
					if (IsReal3D()) graphPos = new Point3DF(j + constant, 0, (float)DetectZLog(value) ); //값은 Inverted Log
					else			graphPos = new Point3DF(pts[i].X + barGroupWidth, (float)DetectYLog(value), 0);

					DataPointLabel.Add(new DataPoint(graphPos, graphPos, 
						columns[j], j, rows[i], i, 
						data[i,j], data[i,j] / rangetotal * 100 ));
				}
			}
		}
		#endregion
	}
}
