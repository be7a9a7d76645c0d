/*
 * Draws a vertical bar chart whose bars are grouped side by side per category, or stacked, in flat
 * 2D, a perspective 3D view or true 3D. InitializeDataRange sets the value range and stores
 * stackedMax. Pre_Layout then uses stackedMax once per stacked toggle, tracked by StackedDirty, to
 * reset the Y or Z axis bounds. Render and RenderView3D turn the datapoint matrix, where rows are
 * series and columns are categories, into screen points, summing earlier rows when stacked. They
 * rebuild the tooltip labels through UpdateBarDataPoint and then pass the points to the matching
 * draw method. Each draw method uses CalculateVGroupSpacing and CalculateVBarSpacing to place a
 * slot for every bar, and the 2D and view-3D methods use MakeVBar to turn each slot into a
 * rectangle.
 */
using System;
using System.Drawing;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Axis;
using Valdezo.Elements.Background;

namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// 세로 축 Bar Chart에 대한 클래스입니다.
	/// </summary>
	public class VerticalGroupBarChart : BarChart
	{		
		//이 값은 추후에 차트 데이터의 합계를 구해서 넣어줌
		double	stackedMax; // 합계중 최대값 (=Y축에서는 최대값)
		/// <summary>
		/// Set in the constructor and by BarChart_Stacked, and cleared by Pre_Layout, so the axis
		/// range from stackedMax or the original range is applied only once after each change.
		/// </summary>
		bool	StackedDirty;

		/// <summary>
		/// Created in InitializeComponent and released in Dispose only when disposing is true.
		/// </summary>
		System.ComponentModel.Container components = null;

        /// <summary>
        /// 차트 호스팅(웹/Winform)에 대한 정보를 전달자로 입력받는 생성자 
        /// </summary>
		public VerticalGroupBarChart(bool webmode):base(webmode)
		{
            WriteLog(" ( Vertical Bar ) Constructor With WebMode ");
            InitializeComponent();
            
			BaseChartStyle.Focus.Y = false;

			// Starts dirty so the first Pre_Layout sets the axis bounds for the initial stacked
			// state.
			StackedDirty  =  true;
		}
        /// <summary>
        /// VerticalGroupBarChart의 생성자  
        /// </summary>
		public VerticalGroupBarChart():this(false)
		{
            WriteLog(" ( Vertical Bar ) Constructor ");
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

		//차트관련 메쏘드 및 Property

        /// <summary>
        /// Layout 되기 전에 일어나는 처리 
        /// </summary>
        protected override void Pre_Layout()
        {
            // The base layout runs first, and the range changes below are applied after it.
            base.Pre_Layout();
            
			if(StackedDirty)	//Chart를 제대로 그림
			{
				// This branch covers every mode except true 3D, where the value axis is Y. True 3D
				// uses the Z axis instead.
				if(!IsReal3D())	//2D Bar
				{
					// SuspendLayout and ResumeLayout(true) bracket the axis changes, so layout
					// runs once after all of them.
					base.SuspendLayout();
						
					// Only a Normal scale has its range changed. With other scale types, neither
					// the range nor Plot.WorldBound is touched here.
					if(YAxisStyle.ScaleType == AxisScaleTypes.Normal)	//일반 축의 경우
					{
						if(Properties.Stacked)	
						{
							// Stacked bars run from 0 up to stackedMax, and the X extent is kept.
							CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, 0, CurrentDataRange.Right, (float)stackedMax);	//범위를 바꿔줌						
							YAxis.SetDataBound(CurrentDataRange);
						}
						else
						{	
							// Leaving stacked mode restores the original vertical extent if the
							// stacked range replaced it.
							if(CurrentDataRange.Height != OriginalDataRange.Height)	//예전의 값으로 초기화
								CurrentDataRange = RectangleF.FromLTRB(CurrentDataRange.Left, OriginalDataRange.Top, CurrentDataRange.Right, OriginalDataRange.Bottom);
							
							YAxis.SetDataBound(CurrentDataRange);
						}
						Plot.WorldBound = CurrentDataRange;
					}
					base.ResumeLayout(true);
				}
				else	//3D Bar
				{
					// In true 3D, SetDataBound takes the maximum first. CurrentZDataRange holds
					// the minimum in X and the maximum in Y.
					if(Properties.Stacked)	
					{
						ZAxis.SetDataBound((float)stackedMax, 0);	//범위를 바꿔줌
						CurrentZDataRange = new PointF(0, (float)stackedMax);
					}
					else
					{
						ZAxis.SetDataBound(OriginalZDataRange.Y, OriginalZDataRange.X);
						CurrentZDataRange = OriginalZDataRange;					
					}
					DataRangeManager();
				}
				// Cleared only after the bounds are applied, so later layouts keep the range.
				StackedDirty = false;

			}
		}

        /// <summary>
        /// Bar Chart를 Render
        /// </summary>
        /// <param name="g"></param>
        /// <param name="plot"></param>
        protected override void Render(Graphics g, Plot plot)
		{
			// Data is mapped lazily. If mapping still leaves datapoint null, nothing is drawn.
			if (datapoint == null) MapData();

			if (datapoint != null)
			{
                int rowCount = datapoint.GetLength(0);   // number of series
				int columnCount = datapoint.GetLength(1);

				PointF[,] pts = new PointF[rowCount, columnCount];

				float val = 0;

				plot.Clipping = false;

				for (int i=0; i<rowCount; i++)			
					for (int j=0; j<columnCount; j++)
					{
						val = 0;

						// Stacked values add up the column. For example, column [3,5,2] at row 1
						// gives 8, and MakeVBar then draws that segment from the top at 3 up to 8.
						if (Properties.Stacked) // if stacked, sum up all the points before and at this one
							{ for (int k=0;k<=i;k++) val+=datapoint[k,j]; }
						else val = datapoint[i,j];

                        // The empty-point check runs on the summed value, not on each row.
                        val = DetectedEmptyDataPoint(val);

						// X comes from the category index j and Y from the value, both mapped
						// through their axes before World2Screen.
						pts[i,j] = (PointF)plot.World2Screen((float)XAxis.MapValue(j), (float)YAxis.MapValue(val));						
					}

				// Labels are rebuilt on every render before the bars are drawn.
				UpdateBarDataPoint();
				Draw2DVBarSeries(g , Properties , pts);
			}
		}

		//Vertical Bar의 Group Spacing을 계산
        /// <summary>
        /// Vertical Bar의 Group Spacing을 계산
        /// </summary>
		protected internal PointF CalculateVGroupSpacing(float	groupspacing,  PointF start, float groupUnitLength)
		{	
			// The return value is a left edge and a width, not a point. Example: groupspacing 20
			// and unit 50 give FixWeight 5, and with start.X 100 the result is X 80 and width 40.
			float	FixWeight = groupspacing /2 /100 * groupUnitLength;

			return new PointF(start.X - groupUnitLength/2 + FixWeight , groupUnitLength - FixWeight*2);
		}
		
        /// <summary>
        /// Vertical Bar를 화면상에 레이아웃을 잡기 위해 PointF[] 에 넣은후 그 값으로  Bar Chart를 그림
        /// </summary>
		private RectangleF MakeVBar(bool stacked , PointF barFactor, PointF[,] barDataPoint, int index, int barnum)
		{
			// This is the screen position of value 0, through DetectYLog. Only its Y is used, as
			// the bar baseline.
			PointF	start = (PointF)Plot.World2Screen(new PointF(CurrentDataRange.Left , (float)DetectYLog(0)));
			
			PointF	pos;
			SizeF	siz;

			// Stacked row 0 spans from the baseline, and each later row spans from the previous
			// row's top. Min and Abs keep the rectangle correct whichever way screen Y runs.
			if(stacked)
				if(index == 0)		
				{
					pos = new PointF(barFactor.X , (float)Math.Min(barDataPoint[index, barnum].Y , start.Y));
					siz = new SizeF (barFactor.Y , (float)Math.Abs(start.Y -barDataPoint[index, barnum].Y));
				}
				else
				{
					pos = new PointF(barFactor.X , (float)Math.Min(barDataPoint[index, barnum].Y , barDataPoint[index -1, barnum].Y));
					siz = new SizeF (barFactor.Y , (float)Math.Abs(barDataPoint[index-1, barnum].Y - barDataPoint[index, barnum].Y));
				}
			else
			{
				// A point above the baseline on screen grows the bar upward, and anything else
				// hangs below the baseline.
				if(barDataPoint[index, barnum].Y < start.Y)
				{
					pos = new PointF(barFactor.X , barDataPoint[index, barnum].Y);
					siz = new SizeF (barFactor.Y, start.Y - barDataPoint[index, barnum].Y);
				}
				else
				{
					pos = new PointF(barFactor.X , start.Y);
					siz = new SizeF (barFactor.Y, barDataPoint[index, barnum].Y - start.Y);
				}
			}

			// A negative width is flipped so the returned rectangle always has a positive width.
			if (pos.X > pos.X+siz.Width) return new RectangleF(pos.X+siz.Width, pos.Y, -siz.Width, siz.Height);
			return new RectangleF(pos, siz);
		}

        /// <summary>
        /// 2D Vertical bar seroes를 그림
        /// </summary>
		protected internal void Draw2DVBarSeries(Graphics g , BarProperties barProperties, PointF[,] pts)		
		{
			Graphics2D  plot = Plot as Graphics2D;

			int rowCount = pts.GetLength(0);   // number of series
			int columnCount = pts.GetLength(1);    // number in each series

			plot.Clipping = false;

			PointF[] bar;
			// The starting slot width is the screen distance between world X 0 and 1.
			float	unitLength = Math.Abs( plot.World2Screen(1,0).X - plot.World2Screen(0,0).X);
			RectangleF	bardata;
			
			// currentSeries indexes columns (categories), and seriesCount below indexes rows
			// (series).
			for(int currentSeries = 0; currentSeries < columnCount; currentSeries++)
			{
				// From column 2 onward, the width is measured between this column and the previous
				// one. Columns 0 and 1 keep the initial width.
				if (currentSeries > 1)
					unitLength = Math.Abs(plot.World2Screen( currentSeries , 0 ).X - plot.World2Screen( currentSeries-1 , 0 ).X);

				// bar[n] holds the left X and width of row n's slot inside this category's group.
				bar = CalculateVBarSpacing( barProperties.BarSpacing, rowCount, barProperties.Stacked,
					CalculateVGroupSpacing( barProperties.GroupSpacing, pts[0, currentSeries],  unitLength));
		
				for (int seriesCount = 0; seriesCount < rowCount; seriesCount++)
				{
					bardata = MakeVBar(barProperties.Stacked , bar[seriesCount] , pts , seriesCount, currentSeries);
					
					// Zero-size bars, such as zero values, are not drawn and get no tooltip.
					if (bardata.Height > 0 && bardata.Width >0)					
					{
						UpdateToolTip(bardata, currentSeries, seriesCount);

						if(!Style.ColorPalette.Wireframe)
						{
							// The else belongs to the inner if. So a non-UnitBar gets a plain
							// color fill when series styles are off or the style's IsDraw is
							// false.
							if (!barProperties.UnitBar)		//UnitBar가 아닐때
								if (barProperties.Series && barProperties.SeriesStyle[seriesCount].IsDraw)
									barProperties.SeriesStyle[seriesCount].ApplyBackgroundStyle(g, Rectangle.Round(bardata));
								else
								{
									SolidBrush tmp = new SolidBrush(GetStyleColor(seriesCount));
									g.FillRectangle(tmp, bardata);
									tmp.Dispose();
								}
						
							// UnitBar draws its own cylinder or rounded shape. A plain bar with
							// Cylinder set gets a shadow over its fill.
							if (barProperties.UnitBar)
								if(barProperties.Cylinder)
									BarItem2D.DrawValueCylinder2DVertical(g, Rectangle.Round(bardata), GetStyleColor(seriesCount) );
								else
									BarItem2D.DrawValueRoundBar2DVertical(g, Rectangle.Round(bardata), barProperties.RoundCorner, GetStyleColor(seriesCount));
							else if (barProperties.Cylinder)
								Draw2DCylinderShadow(g, bardata, true);
						}

						// Wireframe or OutLineSameColor outlines the bar in ForeColor. Otherwise,
						// only enabled series styles apply their own border.
						if (BaseChartStyle.ColorPalette.Wireframe || BaseChartStyle.OutLineSameColor)
						{
                            Pen tmp = new Pen(BaseChartStyle.ForeColor);
							g.DrawRectangle(tmp, Rectangle.Round(bardata));
							tmp.Dispose();
						}
						else if (barProperties.Series) barProperties.SeriesStyle[seriesCount].BorderObject.ApplyBorder(g, barProperties.SeriesStyle[seriesCount].Alpha, Rectangle.Round(bardata));
					}
				}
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

				float val = 0;

				plot.Clipping = false;

				for (int i=0; i<rowCount; i++)			
					for (int j=0; j<columnCount; j++)
					{
						val = 0;

						if (Properties.Stacked) // if stacked, sum up all the points before and at this one
							{ for (int k=0;k<=i;k++) val+=datapoint[k,j]; }
						else val = datapoint[i,j];

						val = DetectedEmptyDataPoint(val);

						pts[i,j] = (PointF)plot.World2Screen((float)XAxis.MapValue(j), (float)YAxis.MapValue(val));						
					}

				UpdateBarDataPoint();
 				// Same point mapping as Render, handed to the perspective-3D drawer.
 				DrawView3DVBarSeries(g , Properties , pts);
			}
		}

        /// <summary>
        /// 3D Vertical Bar Seroes를 그림
        /// </summary>
        /// <param name="g"></param>
        /// <param name="barProperties"></param>
        /// <param name="pts"></param>
		protected internal void DrawView3DVBarSeries(Graphics g, BarProperties barProperties, PointF[,] pts)		
		{
			Graphics2D  graphic = Plot as Graphics2D;

			int rowCount = pts.GetLength(0);   // number of series
			int columnCount = pts.GetLength(1);    // number in each series
			int index = 0;
			PointF[] bar;
			float	unitLength = Math.Abs(Plot.World2Screen(1,0).X - Plot.World2Screen(0,0).X);
			RectangleF	bardata;
			// The pen is created on the first wireframe bar, reused for the rest and disposed once
			// at the end.
			Pen		p = null;

			for(int currentSeries = 0; currentSeries < columnCount; currentSeries++)
			{
				if (currentSeries > 1)
					unitLength = Math.Abs(Plot.World2Screen( currentSeries , 0 ).X - Plot.World2Screen( currentSeries-1 , 0 ).X);

				bar = CalculateVBarSpacing( barProperties.BarSpacing, rowCount, barProperties.Stacked,
					CalculateVGroupSpacing( barProperties.GroupSpacing, pts[0, currentSeries],  unitLength));
		
				for (int seriesCount = 0; seriesCount < rowCount; seriesCount++)
				{
                    // A stacked chart on an inverted Y axis is drawn from the last series to the
                    // first. Each bar's geometry is unchanged, and only the drawing order flips.
                    if (barProperties.Stacked && YAxisStyle.Inverted) index = rowCount - seriesCount - 1;
                    else index = seriesCount;

                    bardata = MakeVBar(barProperties.Stacked, bar[index], pts, index, currentSeries);
					
					if (bardata.Height > 0 && bardata.Width >0)					
					{
						// The tooltip area is the outline of the 3D segment, not the flat
						// rectangle.
						if (barProperties.Cylinder)
							UpdateToolTip(graphic.GetView3DCylinderSegment(bardata, BaseChartStyle.Depth, 5, 95), currentSeries, index);
						else
							UpdateToolTip(graphic.GetView3DBoxSegment(bardata, BaseChartStyle.Depth, 5, 95), currentSeries, index);

						if (BaseChartStyle.ColorPalette.Wireframe)
						{		
							if(p == null) 
                                p = new Pen(BaseChartStyle.ForeColor);                            
							
                            // Each series gets its own pen color unless OutLineSameColor keeps the
                            // ForeColor.
                            if (!BaseChartStyle.OutLineSameColor) p.Color = GetStyleColor(index);
							
							if (barProperties.Cylinder)
								graphic.DrawCylinder(g, p, bardata, 0, 95, BaseChartStyle.Depth);
							else
								graphic.DrawPerspectiveBox(g, p, bardata, 0, 95, BaseChartStyle.Depth);
						}
						else if (barProperties.Series && barProperties.SeriesStyle[index].IsDraw)
						{
							if (barProperties.Cylinder)
								graphic.FillCylinder(g, barProperties.SeriesStyle[index], bardata, 0, 95, BaseChartStyle.Depth);
							else
								graphic.FillPerspectiveBox(g, barProperties.SeriesStyle[index], bardata, 0, 95, BaseChartStyle.Depth);
						}
						else
						{
							if (barProperties.Cylinder)						
								graphic.FillCylinder(g, bardata, 0, 95, BaseChartStyle.Depth, GetStyleColor(index), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
							else
								graphic.FillPerspectiveBox(g, bardata, 0, 95, BaseChartStyle.Depth, GetStyleColor(index), BaseChartStyle.ForeColor, BaseChartStyle.OutLineSameColor);
						}
					}
				}
			}

			if (p != null) p.Dispose();
		}

        /// <summary>
        /// 3D Real Vertical Bar Seroes를 그림
        /// </summary>
		protected internal void DrawReal3DVerticalBarSeries(Graphics g, Graphics3D plot, BarProperties barProperties, Point3DF[,] data)
		{
			Point3DF position;
			// Spacing percentages become fractions of one world unit. For example, GroupSpacing 30
			// gives a breadth of 0.7, and BarSpacing 20 gives a depth of 0.8.
			float sizeX = (100 - barProperties.GroupSpacing) * 0.01f; //breadth
			float sizeY = (100 - barProperties.BarSpacing) * 0.01f; //depth			
			Object3D bar;

			int rowCount = data.GetLength(0);
			int columnCount = data.GetLength(1);

			for (int i=0; i<rowCount; i++)				
				for (int j=0; j<columnCount; j++)					
				{
					// Zero Z values produce no object. In stacked mode Z is read as a running
					// total, so segment i starts at row i-1's Z and rises by the difference.
					if (data[i,j].Z==0) continue;

					if(barProperties.Stacked)						
						if (i==0)
							if (barProperties.Cylinder)
							{
								// GroupSpacing*0.005 is half the gap. With GroupSpacing 30, a
								// cylinder's center lands at Y+0.15+0.35=Y+0.5, and a cube spans
								// from Y+0.15 to Y+0.85.
								position = new Point3DF((float)data[i,j].X, (float)data[i,j].Y + (barProperties.GroupSpacing * 0.005f + sizeX *0.5f),0);
								bar = new VCylinder(position, data[i,j].Z, sizeY * 0.5f, 30);
							}
							else
							{
								position = new Point3DF((float)data[i,j].X - sizeY * 0.5f , (float)data[i,j].Y + barProperties.GroupSpacing * 0.005f , 0);
								bar = new Cube( new Box3D(position, sizeY, sizeX, data[i,j].Z) );
							}
						else
							if (barProperties.Cylinder)
							{
								position = new Point3DF((float)data[i,j].X, (float)data[i,j].Y + (barProperties.GroupSpacing * 0.005f + sizeX *0.5f),data[i-1,j].Z);
								bar = new VCylinder(position, data[i,j].Z - data[i-1,j].Z, sizeY * 0.5f, 30);
							}
							else
							{
								position = new Point3DF((float)data[i,j].X - sizeY * 0.5f , (float)data[i,j].Y + barProperties.GroupSpacing * 0.005f , data[i-1,j].Z);
								bar = new Cube( new Box3D(position, sizeY, sizeX, data[i,j].Z - data[i-1,j].Z) );
							}
					else
						if (barProperties.Cylinder)
						{
							// Unstacked bars start at min(0,Z) with height |Z|, so Z -4 gives a
							// base of -4 and a height of 4.
							position = new Point3DF((float)data[i,j].X, (float)data[i,j].Y + (barProperties.GroupSpacing * 0.005f + sizeX *0.5f),Math.Min(0,data[i,j].Z));
							bar = new VCylinder(position, Math.Abs(data[i, j].Z-0), sizeY * 0.5f, 30);
						}
						else
						{
							position = new Point3DF((float)data[i,j].X - sizeY * 0.5f , (float)data[i,j].Y + barProperties.GroupSpacing * 0.005f , Math.Min(0, data[i,j].Z));
							bar = new Cube( new Box3D(position, sizeY, sizeX, Math.Abs(data[i,j].Z - 0)) );
						}

					plot.ComplexType = true;
					// Edge and fill share the series color, and OutLineSameColor replaces the edge
					// color with ForeColor.
					bar.EdgeColor = bar.FillColor = GetStyleColor(i);
					if (BaseChartStyle.OutLineSameColor) bar.EdgeColor = Style.ForeColor;
					plot.DrawObject3D(g, bar, 
						BaseChartStyle.ColorPalette.Wireframe, 
						BaseChartStyle.OutLineSameColor, true);
					plot.ComplexType = true;
						
					// The tooltip gets the column first and then the row, matching the argument
					// order in the 2D path.
					UpdateToolTip(plot.GetObject3DPath(bar), j, i);					
				}
		}

		#endregion

		#region Chart Layout

        /// <summary>
        /// X Y Z 축의 범위를 정함
        /// </summary>
		protected override RectangleF InitializeDataRange(IValdezoData data)
		{
			RectangleF user;

			double dmin = data.GetDataMin();
			double dmax = data.GetDataMax();

			// stackedMax is stored here and used later by Pre_Layout for stacked axis bounds.
			stackedMax = GetDataMaximum(data);

			// All negative: 0 down to dmin, e.g. -8. Mixed: dmin up to dmax, so -3 and 7 give Y -3
			// and height 10. Otherwise: 0 up to dmax. The X extent is row count minus one.
			if (dmax < 0)
				user = RectangleF.FromLTRB(0, 0 , data.GetRowCount()-1 , (float)dmin);
			else if (dmin < 0)
				user = new RectangleF(0, (float)data.GetDataMin(), data.GetRowCount()-1 , (float)data.GetDataMax() - (float)data.GetDataMin());
			else
				user = new RectangleF(0,0, data.GetRowCount()-1 , (float)data.GetDataMax());

			return user;
		}

        /// <summary>
        /// 시작지점과 끝지점을 정함
        /// </summary>
		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			// Label types are set after the base call so they override its settings.
			base.InitializeAxisDataRange(dataRange);
            WriteLog(" ( LineChart ) InitializeAxisDataRange ");
            
			XAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
            ZAxis.LabelType = AxisLabelTypes.ValueLabel;
		}

        /// <summary>
        /// Axis Properties가 Axis에 Applying되기 전의 추가적인 처리
        /// </summary>
		protected override void Pre_AxisProperties()
		{
			// Category labels come from the series. FitBorder is false, which is why
			// AddVerticalBarDataPoint shifts positions by one.
			XAxis.StringLabelType = StringLabelTypes.Series;

			XAxisStyle.FitBorder = false;

			XAxisStyle.MajorGrid.Visible = false;
		}

        /// <summary>
        /// Y축이 3D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreYAxis3D()
		{
			// The true-3D Y axis shows category labels. PreAxis2D sets value labels back for 2D.
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.StringLabelType = StringLabelTypes.Category;
		}

        /// <summary>
        /// Z축이 3D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreZAxis3D()
		{

		}

        /// <summary>
        /// 축이 2D에서 그려지기 전의 세팅
        /// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);

			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			YAxis.StringLabelType = StringLabelTypes.Default;
		}

		#endregion

		#region Event Process
        /// <summary>
        /// 스택형인지 Y/N을 결정 
        /// </summary>
		protected internal override void BarChart_Stacked(object sender, EventArgs e)
		{
			base.BarChart_Stacked(sender, e);

			// Marks the range for Pre_Layout to recompute on the next layout.
			StackedDirty = true;
		}

        /// <summary>
        /// Vertical Bar에 대한 DataPoint(ToolTip) 정보를 입력
        /// </summary>
		protected internal override void UpdateBarDataPoint()
		{
			DataPointLabel.VerticalOffSet = 1;
			DataPointLabel.HorizontalOffSet = 0.5f;
			// Clearing first keeps labels from piling up across repeated renders.
			DataPointLabel.Clear();

			// DataSeriesInRows swaps which label array names the columns and which names the rows.
			if (ChartDataLayout != null && ChartDataLayout.DataSeriesInRows)
				AddVerticalBarDataPoint(datapoint, ColumnsLabel, RowsLabel, Properties);
			else
				AddVerticalBarDataPoint(datapoint, RowsLabel, ColumnsLabel, Properties);

		}

        /// <summary>
        /// Vertical Bar에 대한 DataPoint(ToolTip) 정보를 입력
        /// </summary>
        /// <param name="data"></param>
        /// <param name="columns"></param>
        /// <param name="rows"></param>
        /// <param name="properties"></param>
		protected internal virtual void AddVerticalBarDataPoint(float[,] data, string[] columns, string[] rows, BarProperties properties)
		{
			if (data==null) return;

			int rowCount = data.GetLength(0);   // number of series
			int columnCount = data.GetLength(1);    // number in each series

			PointF[] pts;
			
			float groupWidth = 1;
			float barGroupWidth = 0;
			float value=0, total=0;

			// Labels work in world units, with each group one unit wide.
			int constant = 1; //X Axis가 1 스케일 차이가 존재하므로 1을 추가해줌
			int constant3D = 0;

			if (XAxisStyle.FitBorder) constant = 0;
			// True 3D shifts rows by one unit when the Y axis doesn't fit its border.
			if (IsReal3D() && !YAxisStyle.FitBorder) constant3D = 1;

			for( int j=0; j<columnCount; j++)
			{
				pts = CalculateVBarSpacing(properties.BarSpacing, rowCount, properties.Stacked,
					CalculateVGroupSpacing( properties.GroupSpacing, new PointF( j + constant , 0), groupWidth));

				// Half of one bar slot, used to center each label over its bar. With a single
				// series it stays 0.
				if (pts.Length > 1)
					barGroupWidth = (pts[1].X - pts[0].X) / 2;

				if (properties.Stacked) 				// For stacked bars, fit in one bar for each entire column
				{
					// For example, GroupSpacing 10 gives 1-0.05=0.95, halved to 0.475.
					barGroupWidth = groupWidth - ((properties.GroupSpacing / 2 / 100) * groupWidth);
					barGroupWidth/= 2;
				}
				
				for( int i=0; i<rowCount; i++)
				{
					total = 0;
					// The column total is only used for the percent passed to DataPoint.
					for( int sumlocal=0; sumlocal<rowCount; sumlocal++)
						total+=data[sumlocal,j];

					value = 0;
					if (properties.Stacked) // if stacked, sum up all the points before and at this one
						{ for (int k=0; k<=i; k++) value+=data[k,j]; }
					else value = data[i,j];

					Point3DF graphPos;
					// True 3D places labels by column, row plus 0.5 and the raw value. 2D uses the
					// bar slot and the cumulative value.
					if (IsReal3D()) graphPos = new Point3DF(j + constant, i + constant3D + 0.5f, (float)DetectZLog((float)data[i, j])); //Z값은 Inverted Log
					else			graphPos = new Point3DF(pts[i].X + barGroupWidth, (float)DetectYLog(value), 0);

					DataPointLabel.Add(new DataPoint(graphPos, graphPos, 
						columns[j], j, rows[i], i, 
						data[i,j], data[i,j] / total * 100 ));
				}
			}
		}
		#endregion
	}
}
