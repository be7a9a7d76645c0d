/*
 * Draws a bar chart whose bars run horizontally. Each category (a data row) gets a band on the Y
 * axis, and each series (a data column) gets a bar in that band, optionally stacked end to end.
 * The IValdezoData overload of MapData copies values into datapoint[series, category]. Render and
 * RenderView3D turn those values into screen points, summing series 0..i when stacked, and pass
 * them to Draw2DHBarSeries or DrawView3DHBarSeries, which split each band with
 * CalculateHGroupSpacing and build every rectangle with MakeHBar. InitializeDataRange records the
 * stacked maximum, and Pre_Layout applies it to the X range while StackedDirty is set by the
 * constructor or by BarChart_Stacked.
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
using ScaleTypes = Valdezo.Glib.Axis.AxisScaleTypes;


namespace Valdezo.Charts.Bar
{
	/// <summary>
	/// Summary description for HorizontalGroupBarChart.
	/// </summary>
	public class HorizontalGroupBarChart : BarChart
	{
		/// <summary>
		/// Holds designer components; it is disposed together with the chart in Dispose.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		public HorizontalGroupBarChart(bool webmode) : base(webmode)
		{
			InitializeComponent();
			// Turns off focus tracking along X, the value axis of this chart.
			BaseChartStyle.Focus.X = false;
			
			// Starts dirty so that the first Pre_Layout fits the X range to the stacked or
			// unstacked layout.
			StackedDirty = true;
		}

		public HorizontalGroupBarChart() : this(false)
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

		/// <summary>
		/// Largest stacked total, taken from GetDataMaximum in InitializeDataRange; Pre_Layout uses
		/// it as the right edge of the stacked 2D range.
		/// </summary>
		private double stackedMax;
		/// <summary>
		/// Set when the stacked mode may have changed; Pre_Layout reads it once and then clears it.
		/// </summary>
		private bool StackedDirty;

		protected override  void Pre_Layout()
		{
			base.Pre_Layout();

			WriteLog(" (HorizontalBar) Pre_Layout Stacked "+Properties.Stacked.ToString());
					
			// Range adjustment runs only after a stacked change, so zooming or other range edits
			// made between changes are kept.
			if(StackedDirty)
			{
				
				if( XAxisStyle.ScaleType == ScaleTypes.Linear)
				{
					if(Properties.Stacked)
					{
						if(!IsReal3D())	//2D
						{
							// Stacked bars grow from zero, so the X range becomes 0..stackedMax
							// while the category extent (Top/Bottom) stays as it is.
							CurrentDataRange = RectangleF.FromLTRB(0,CurrentDataRange.Top,(float)stackedMax,CurrentDataRange.Bottom);
							XAxis.SetDataBound(CurrentDataRange);
						}
					}
					else
					{
						if(!IsReal3D())	//2D
						{
							// Leaving stacked mode puts back the unstacked value extent, but only
							// when the width was changed, such as by a stacked layout.
							if(CurrentDataRange.Width !=OriginalDataRange.Width)
								CurrentDataRange = RectangleF.FromLTRB(OriginalDataRange.Left,CurrentDataRange.Top,OriginalDataRange.Right,CurrentDataRange.Bottom);
							XAxis.SetDataBound(CurrentDataRange);
						}
						else
						{
							// In real 3D the range is rebuilt so that its height counts series
							// instead of keeping the category extent.
							CurrentDataRange = RectangleF.FromLTRB(0,0,OriginalDataRange.Right,SeriesCount);
						}						
					}
					
					DataRangeManager();
				}
				// Cleared even when the X scale is not linear, so a non-linear scale leaves the
				// range as it was.
				StackedDirty = false;
			}
		}
		#region Render Routine

		protected override  void Render(System.Drawing.Graphics g,Plot plot)
		{
			if (datapoint==null)
				MapData();

			if (datapoint!=null)
			{
				
				// The first dimension is the series index and the second is the category index, as
				// laid out by MapData.
				int xfactor = datapoint.GetLength(0);
				int yfactor = datapoint.GetLength(1); 
				PointF[,] pts = new PointF[xfactor,yfactor];
				float currentVal = 0;
				for (int i=0;i<xfactor;i++)
					for (int j=0;j<yfactor;j++)
					{
						currentVal = 0;
						// Stacked values are running totals over series 0..i within category j.
						// For example, values 3, 4 and 5 give bar ends at 3, 7 and 12.
						if(Properties.Stacked)
						{
							for(int index =0;index<=i;index ++)
								currentVal +=(float)datapoint[index,j];
						}
						else
							currentVal = (float)datapoint[i,j];
						// Applies the chart's empty-data-point handling to the accumulated value
						// before it is mapped.
						currentVal = (float)DetectedEmptyDataPoint(currentVal);
						// The X position comes from the value and the Y position from the category
						// index j, which makes the bars horizontal.
						pts[i,j] = (PointF)plot.World2Screen((float)XAxis.MapValue(currentVal),(float)YAxis.MapValue(j)); 				
					}

				// Labels are rebuilt on every render, so they follow the current stacked mode and
				// axis settings.
				UpdateBarDataPoint();
				Draw2DHBarSeries(g,Properties,pts);
			}
		}

		/// <summary>
		/// utility function which calculate the group spacing based on the group spacing setting
		/// </summary>
		/// <param name="start"> original starting point</param>
		/// <param name="groupUnitLength">original group spacing in point value space</param>
		/// <param name="prop">the object that holds the group spacing property</param>
		/// <returns> return a PointF which return detail spacing information </returns>

		protected internal PointF CalculateHGroupSpacing(PointF start,float groupUnitLength,BarProperties prop)
		{
			// The GroupSpacing percentage is split between the two sides of the band. For example,
			// GroupSpacing 10 with a 40-pixel band gives 2 pixels on each side.
			float initSpacing = prop.GroupSpacing/2.0f/100.0f * groupUnitLength;
			// X is the top of the usable part of the band around start.Y and Y is its height. With
			// the numbers above, X is start.Y - 18 and Y is 36.
			return new PointF(start.Y - groupUnitLength/2.0f + initSpacing,groupUnitLength-initSpacing*2);
		}

		/// <summary>
		/// process rendering in 2D space
		/// </summary>
		/// <param name="barFactor"></param>
		/// <param name="barDataPoint"></param>
		/// <param name="index"></param>
		/// <param name="barnum"></param>
		/// <param name="prop"></param>
		/// <returns></returns>

		private RectangleF MakeHBar(PointF barFactor, PointF[,] barDataPoint,int index,int barnum, BarProperties prop)
		{
			// Screen Coordinate
			PointF sOrigin = (PointF)Plot.World2Screen(new PointF((float)DetectXLog(0),CurrentDataRange.Left));
			
			// compute start point
			PointF start = new PointF();
			// first check wether the bar start from origin
			// if stacked start from origin

			SizeF size;

			// Stacked segments span from the previous series' running total to this one, so their
			// lengths add up to the total.
			if(prop.Stacked)
			{
				// The first stacked segment starts at the screen origin, so negative values extend
				// it leftward.
				if(index == 0)
				{
					start  = new PointF((float)Math.Min(sOrigin.X,barDataPoint[index,barnum].X),barFactor.X);
					size = new SizeF((float)Math.Abs(barDataPoint[index,barnum].X - sOrigin.X),barFactor.Y);
				}
				else
				{
					// Min and Abs keep the width positive when a negative value makes the running
					// total move left.
					start = new PointF((float)Math.Min(barDataPoint[index-1,barnum].X,barDataPoint[index,barnum].X),barFactor.X);
					size = new SizeF((float)Math.Abs(barDataPoint[index,barnum].X - barDataPoint[index-1,barnum].X),barFactor.Y);
				}
			}
			else
			{
				// Unstacked bars always touch the origin and extend toward their value on either
				// side of it.
				if(barDataPoint[index,barnum].X <sOrigin.X)
				{
					start = new PointF(barDataPoint[index,barnum].X,barFactor.X);
					size  = new SizeF(sOrigin.X - barDataPoint[index,barnum].X,barFactor.Y);
				}
				else
				{
					start = new PointF(sOrigin.X,barFactor.X);
					size = new SizeF(barDataPoint[index,barnum].X-sOrigin.X,barFactor.Y);
				}
			}

			// Height and top come from barFactor, which is the slot chosen for this series inside
			// the category band.
			return new RectangleF(start,size);
		}
		
		/// <summary>
		/// Draw the horizontal bar series in 2D space
		/// </summary>
		/// <param name="g"></param>
		/// <param name="barProperties"></param>
		/// <param name="pts"></param>
		protected internal void Draw2DHBarSeries(Graphics g, BarProperties barProperties, PointF[,] pts)
		{
			// [0..x-1,0..y-1];
			
			int num_x = pts.GetLength(0);
			// num_y is the number of categories, and each one is drawn as a band of bars.
			int num_y = pts.GetLength(1);
			
			PointF[] loc;						
			RectangleF rect;
			// The band height is the screen distance between category positions 0 and 1. For i
			// above 1 it is measured from the neighbouring pair, so uneven spacing is followed.
			float barh = Math.Abs(Plot.World2Screen(0,0).Y-Plot.World2Screen(0,1).Y);
			for (int i = 0; i < num_y;i++)
			{				
				if(i>1)
					barh = Math.Abs(Plot.World2Screen(0,i-1).Y-Plot.World2Screen(0,i).Y);

				// The slot array is filled for all series of this category from the trimmed band
				// that CalculateHGroupSpacing returns.
				loc = CalculateHBarSpacing(num_x,barProperties.Stacked,
					CalculateHGroupSpacing(pts[0,i],barh,barProperties),barProperties);

				for (int j=0;j<num_x;j++)
				{
					// The slots are read in reverse series order, so series 0 takes the last slot.
					rect = MakeHBar(loc[(num_x-j-1)],pts,j,i,barProperties);
					#region try to draw bar
					// Empty rectangles, such as a zero value or a zero stacked segment, get
					// neither a tooltip nor any drawing.
					if(rect.Width >0 && rect.Height >0) // do not draw the object if it has width or height that is smaller than 0
					{
						// useful for mouse moving focus.
						UpdateToolTip(rect,i,j);

						// Wireframe mode skips every fill and draws only the outline below.
						if(!Style.ColorPalette.Wireframe)
						{
							// draw background first	
							if(!barProperties.UnitBar)
							{
								// The series background style is used only when series styles are
								// enabled and that series is set to draw; otherwise a solid fill
								// in the palette color is used.
								if(barProperties.Series && barProperties.SeriesStyle[j].IsDraw)
									barProperties.SeriesStyle[j].ApplyBackgroundStyle(g,Rectangle.Round(rect));
								else
								{
									SolidBrush brush = new SolidBrush(GetStyleColor(j));									
									g.FillRectangle(brush,rect);
									brush.Dispose();
								}
							}
							
							// Unit bars are painted by the BarItem2D helpers instead of a plain
							// fill. Ordinary cylinder bars get a shadow over their fill.
							if(barProperties.UnitBar)
							{
								if(barProperties.Cylinder)
									Valdezo.Glib.Drawing.Drawing2D.BarItem2D.DrawValueCylinder2DHorizontal(g,Rectangle.Round(rect),GetStyleColor(j));
								else
									Valdezo.Glib.Drawing.Drawing2D.BarItem2D.DrawValueRoundBar2DHorizontal(g,Rectangle.Round(rect),
										barProperties.RoundCorner,GetStyleColor(j));
							}
							else
							{
								// draw the cylinder background shadow
								if(barProperties.Cylinder)
									Draw2DCylinderShadow(g,rect,false);
							}
						}
						// draw outside border						

						if(BaseChartStyle.ColorPalette.Wireframe || BaseChartStyle.OutLineSameColor)
						{							
							// The outline uses the fore color when in wireframe mode or when all
							// outlines share one color; otherwise only the series border style
							// draws it.
							Pen drawLine = new Pen(BaseChartStyle.ForeColor);
							g.DrawRectangle(drawLine, Rectangle.Round(rect));
							drawLine.Dispose();
						}
						else
						{
							if(barProperties.Series)
								barProperties.SeriesStyle[j].BorderObject.ApplyBorder(g,barProperties.SeriesStyle[j].Alpha,Rectangle.Round(rect));
						}
					}
					#endregion
				}
			}
		}

		protected override  void RenderView3D(Graphics g, Plot plot)
		{
			// Mirrors Render: the same running totals and mapping, but drawn with perspective
			// boxes or cylinders.
			if (datapoint==null)
				MapData();

			if (datapoint!=null)
			{
				
				int xfactor = datapoint.GetLength(0);
				int yfactor = datapoint.GetLength(1); 
				PointF[,] pts = new PointF[xfactor,yfactor];
				float currentVal = 0;
				for (int i=0;i<xfactor;i++)
					for (int j=0;j<yfactor;j++)
					{
						currentVal = 0;
						if(Properties.Stacked)
						{
							for(int index =0;index<=i;index ++)
								currentVal +=datapoint[index,j];
						}
						else
							currentVal = datapoint[i,j];
						currentVal = DetectedEmptyDataPoint(currentVal);
						pts[i,j] = (PointF)plot.World2Screen((float)XAxis.MapValue(currentVal),(float)YAxis.MapValue(j)); 
				
					}

				UpdateBarDataPoint();
				DrawView3DHBarSeries(g,Properties,pts);
			}
		}

		protected internal void DrawView3DHBarSeries(Graphics g, BarProperties barProperties, PointF[,] pts)
		{
			// The perspective drawing and hit-test helpers come from the plot seen as Graphics2D.
			Graphics2D p = Plot as Graphics2D;
			
			// [0..x-1,0..y-1];
			int num_x = pts.GetLength(0);
			int num_y = pts.GetLength(1);
			
			PointF[] loc;					
			int dataIndex = 0;
			// One pen is created on first use in wireframe mode, reused for every bar and disposed
			// after the loops.
			Pen drawLine = null;
			RectangleF rect;
			
			float barh = Math.Abs(Plot.World2Screen(0,0).Y-Plot.World2Screen(0,1).Y);
			for (int i = 0; i < num_y;i++)
			{
				if(i>1)
					barh = Math.Abs(Plot.World2Screen(0,i-1).Y-Plot.World2Screen(0,i).Y);
				
				loc = CalculateHBarSpacing(num_x,barProperties.Stacked,
					CalculateHGroupSpacing(pts[0,i],barh,barProperties),barProperties);

				for (int j=0;j<num_x;j++)
				{
					// With stacking on an inverted X axis, the series order is reversed so that
					// the segments are drawn in reverse order.
					if(barProperties.Stacked && XAxisStyle.Inverted)
						dataIndex = num_x-j-1;
					else
						dataIndex = j;

					// Slot and data both use dataIndex, so a bar keeps its slot whichever way the
					// order runs.
					rect = MakeHBar(loc[num_x-dataIndex-1],pts,dataIndex,i,barProperties);
					#region try to draw bar
					if(rect.Width >0 && rect.Height >0) // do not draw the object if it has width or height that is smaller than 0
					{
						// Tooltip regions follow the 3D outline, so hovering over the depth faces
						// also hits the bar.
						if(barProperties.Cylinder)
							UpdateToolTip(p.GetView3DHorizontalCylinderSegment(rect,BaseChartStyle.Depth,5,95),i,dataIndex);
						else
							UpdateToolTip(p.GetView3DBoxSegment(rect,BaseChartStyle.Depth,5,95),i,dataIndex);

						if(BaseChartStyle.ColorPalette.Wireframe)
						{													
							if(drawLine==null)
								drawLine = new Pen(BaseChartStyle.ForeColor);
							// Unless outlines share the fore color, the reused pen is recoloured
							// for each series.
							if(!BaseChartStyle.OutLineSameColor)
								drawLine.Color = GetStyleColor(dataIndex);
							if(barProperties.Cylinder)
								p.DrawHorizontalCylinder(g,drawLine,rect,0,95,BaseChartStyle.Depth);
							else
								p.DrawPerspectiveBox(g,drawLine,rect,0,95,BaseChartStyle.Depth);
						}
						else
						{
							// Series styles are used for the fill only when enabled and marked to
							// draw; otherwise the fill uses the palette color, with the fore color
							// for edges.
							if(barProperties.Series && barProperties.SeriesStyle[dataIndex].IsDraw)
							{
								if(barProperties.Cylinder)
								{									
									p.FillHorizontalCylinder(g,barProperties.SeriesStyle[dataIndex],rect,0,95,BaseChartStyle.Depth);
								}
								else
								{									
									p.FillPerspectiveBox(g,barProperties.SeriesStyle[(int)dataIndex],rect,0,95,BaseChartStyle.Depth);
								}
							}
							else
							{
								if(barProperties.Cylinder)
								{
									p.FillHorizontalCylinder(g,rect,0,95,BaseChartStyle.Depth,GetStyleColor(dataIndex),BaseChartStyle.ForeColor,BaseChartStyle.OutLineSameColor);
								}
								else
								{
									p.FillPerspectiveBox(g,rect,0,95,BaseChartStyle.Depth,GetStyleColor(dataIndex),BaseChartStyle.ForeColor,BaseChartStyle.OutLineSameColor);
								}
							}
						}
					}
					#endregion
				}
			}
			// Releases the shared wireframe pen if one was created.
			if(drawLine!=null)
				drawLine.Dispose();
		}

		/// <summary>
		/// draw bar in horizontal state
		/// </summary>
		/// <param name="g"></param>
		/// <param name="plot"></param>
		/// <param name="barProperties"></param>
		/// <param name="data"></param>

		protected internal void DrawReal3DHorizontalBarSeries(Graphics g, Graphics3D plot, BarProperties barProperties, Point3DF[,] data)
		{
			Point3DF startPt;
			
			// Bar width is the part of a unit band left after GroupSpacing. For example,
			// GroupSpacing 30 gives 0.7.
			float barWidth=(100-barProperties.GroupSpacing)*0.01f;
			// Bar depth is the part of a unit left after BarSpacing. For example, BarSpacing 20
			// gives 0.8.
			float barDepth=(100-barProperties.BarSpacing)*0.01f;

			Object3D cube;

			int num_x = data.GetLength(0);
			int num_y = data.GetLength(1);

			// Here j is the series index and i is the category index, the reverse of the 2D
			// routines.
			for (int j=0;j<num_x;j++)
			{
				for(int i=0;i<num_y;i++)
				{
					// skip the empty data point that has no exsistance
					if(data[j,i].X == 0)
						continue;

					// The else after the cylinder test belongs to that test, and the next else
					// belongs to j==0. So only series 0 starts at the Z range origin, and later
					// series start at the previous series' X.
					if(barProperties.Stacked)
					{
						if(j==0)
							if(barProperties.Cylinder)
							{
								// A cylinder is placed by its axis, so its Y is moved to the
								// middle of the bar. For example, with GroupSpacing 30 the shift
								// is 0.15 + 0.35 = 0.5.
								startPt = new Point3DF(CurrentZDataRange.X,(float)data[j,i].Y + (barProperties.GroupSpacing*0.005f+barWidth*0.5f),(float)data[j,i].Z);
								cube = new HCylinder(startPt,data[j,i].X,barDepth*0.5f,30);
							}
							else
							{
								// A box is placed by its corner: it starts GroupSpacing/200 into
								// the band and is centred in depth by moving back half of
								// barDepth.
								startPt = new Point3DF(CurrentZDataRange.X,(float)data[j,i].Y + barProperties.GroupSpacing *0.005f,(float)data[j,i].Z-barDepth*0.5f);
								cube = new Cube(new Box3D(startPt,data[j,i].X ,barWidth, barDepth));
							}
						else
							if(barProperties.Cylinder)
						{
							startPt = new Point3DF(data[j-1,i].X,(float)data[j,i].Y + (barProperties.GroupSpacing*0.005f+barWidth*0.5f),(float)data[j,i].Z);
							// The stacked segment length is the difference between running totals,
							// which can be negative if the total goes down.
							cube = new HCylinder(startPt,data[j,i].X-data[j-1,i].X,barDepth*0.5f,30);
						}
						else
						{
							startPt = new Point3DF(data[j-1,i].X,(float)data[j,i].Y + barProperties.GroupSpacing *0.005f,(float)data[j,i].Z-barDepth*0.5f);
							cube = new Cube(new Box3D(startPt,data[j,i].X-data[j-1,i].X ,barWidth, barDepth));
						}
					}
					else
					{
						if(barProperties.Cylinder)
						{
							// Unstacked bars start at the lesser of the range origin and the
							// value, so negative bars still extend from the origin.
							startPt = new Point3DF((float)Math.Min(CurrentZDataRange.X,data[j,i].X),(float)data[j,i].Y + (barProperties.GroupSpacing*0.005f+barWidth*0.5f),(float)data[j,i].Z);
							cube = new HCylinder(startPt,Math.Abs(data[j,i].X - 0) , barDepth*0.5f,30);
						}
						else
						{
							startPt = new Point3DF((float)Math.Min(CurrentZDataRange.X,data[j,i].X),(float)data[j,i].Y + barProperties.GroupSpacing *0.005f,(float)data[j,i].Z-barDepth*0.5f);						
							cube = new Cube(new Box3D(startPt,Math.Abs(data[j,i].X - 0) ,barWidth, barDepth));					
						}
					}

					// Marks the 3D plot as drawing composite objects before DrawObject3D is
					// called.
					plot.ComplexType = true;
					cube.EdgeColor = cube.FillColor = GetStyleColor(j);
					
					
					// With shared outlines, the edge color is replaced by the chart fore color
					// after the fill color is set.
					if(BaseChartStyle.OutLineSameColor)
						cube.EdgeColor = Style.ForeColor;
					
					plot.DrawObject3D(g,cube,BaseChartStyle.ColorPalette.Wireframe,BaseChartStyle.OutLineSameColor,true);
					// Tooltip regions come from the projected outline of the 3D object.
					UpdateToolTip(plot.GetObject3DPath(cube),i,j);
				}
			}
		}

		#endregion Render Routin

		#region Override Binding Routine
		/// <summary>
		/// bind data
		/// </summary>
		/// <param name="data"> a 2-dimension data input in the form of (col,row)</param>

		override protected  void MapData(IValdezoData data)
		{
			int col = data.GetColumnCount();
			int row = data.GetRowCount(); 

			// Each data column becomes one series.
			Properties.NumSeries = col;

			// The array is indexed [column, row], which is [series, category], the layout that
			// every render routine reads.
			datapoint = new float[col,row];
						
			for(int j=0;j<col;j++)
				for (int i=0; i<row; i++)
					datapoint[j,i]=(float)data.GetValue(j,i);
			
			SeriesCount = col;
			CategoryCount = row;
		}

		override protected  RectangleF InitializeDataRange(IValdezoData data)
		{
			RectangleF rectRet;
			double dmin = data.GetDataMin();
			double dmax = data.GetDataMax();

			// Kept for Pre_Layout, which uses it as the right edge of the X range when stacking.
			stackedMax = GetDataMaximum(data);

			// All-negative data, mixed data and all-positive data each get a range that includes
			// zero where the data allows. For example, min -5 and max 20 give left -5 and width
			// 25.
			if (dmax < 0)  // negative only 
				rectRet= RectangleF.FromLTRB(0,0,(float)dmin,data.GetRowCount() - 1);
			else if (dmin < 0) // mix
				rectRet  = new RectangleF((float)data.GetDataMin(), 0, (float)data.GetDataMax()-(float)data.GetDataMin(), data.GetRowCount() - 1);
			else // positve only
				rectRet = new RectangleF(0, 0, (float)data.GetDataMax(), data.GetRowCount() - 1);

			// The height is the row count minus one, so the Y extent spans category positions
			// 0..rows-1.
			return rectRet;
		}

		override protected  void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange(dataRange);

			//X axis is a value axis
			XAxis.LabelType = AxisLabelTypes.ValueLabel;
			// X shows values, while the category and series axes use numeric labels that are later
			// mapped to strings.
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
			ZAxis.LabelType = AxisLabelTypes.NumericLabel;
		}

		override protected  void Pre_AxisProperties()
		{
			// In 2D the Y axis is labelled with series names, has no fit-to-border padding and
			// draws no major grid lines.
			YAxis.StringLabelType = StringLabelTypes.Series;
			YAxisStyle.FitBorder = false;

			YAxisStyle.MajorGrid.Visible = false;
			XAxisStyle.Interlaced =true;
		}

		/// <summary>
		/// In 3D the Y axis is labelled with category names and fitted to the border.
		/// </summary>
		override protected  void PreYAxis3D()
		{
			// reset Y Axis tick mark
			YAxis.StringLabelType = StringLabelTypes.Category;
			YAxisStyle.FitBorder = true;
		}

		override protected  void PreZAxis3D()
		{			
			ZAxisStyle.FitBorder = false;
			ZAxis.LabelType = AxisLabelTypes.NumericLabel;
			// In 3D the series names move to the Z axis.
			ZAxis.StringLabelType = StringLabelTypes.Series;

			UpdateAxisLabel();
		}

		override protected  void PreAxis2D(RectangleF oldOrigin)
		{
			base.PreAxis2D(oldOrigin);

			// On return to 2D, the Y axis gets series labels without border fitting again.
			YAxis.StringLabelType = StringLabelTypes.Series;
			YAxisStyle.FitBorder = false;

			UpdateAxisLabel();
		}

		#endregion Override Binding Routine

		#region override event handling
		override protected internal void BarChart_Stacked(object sender, System.EventArgs e)
		{
			base.BarChart_Stacked(sender,e);
			// Marks the range as dirty so that the next Pre_Layout recomputes the X extent for the
			// new mode.
			StackedDirty = true;
		}
		#endregion override event handling

		/// <summary>
		/// rebuild the data point labels of the bars
		/// </summary>
		override protected internal void UpdateBarDataPoint()
		{
			DataPointLabel.VerticalOffSet = 0.5f;
			DataPointLabel.HorizontalOffSet = 1.0f;
			DataPointLabel.Clear();

			// Whether columns or rows supply each label depends on whether the data layout treats
			// rows as series.
			if(ChartDataLayout!= null && ChartDataLayout.DataSeriesInRows)
				AddHorizontalBarDataPoint(datapoint,ColumnsLabel,RowsLabel,Properties);
			else
				AddHorizontalBarDataPoint(datapoint,RowsLabel,ColumnsLabel,Properties);
		}

		virtual protected internal void AddHorizontalBarDataPoint(float[,] data,string[] columns, string[] rows, BarProperties properties)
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

			// Label positions are moved down by one unit unless the axis fits its border. The same
			// applies to Z.
			int yAdjust=1;
			int zAdjust =1;
			
			if(YAxisStyle.FitBorder)
				yAdjust = 0;

			if(ZAxisStyle.FitBorder)
				zAdjust = 0;
			
			for (int j=0;j<num_y;j++)
			{
				// Slots are computed in unit space, with a one-unit band centred on the category
				// position, so the labels line up with the drawn bars.
				groupPt = CalculateHBarSpacing(num_x,properties.Stacked,CalculateHGroupSpacing(new PointF(0,j+yAdjust),barWidth,properties),properties);
				// start is half the distance between two adjacent slots, which puts each label in
				// the middle of its bar.
				if(groupPt.Length>1)
					start = (groupPt[1].X - groupPt[0].X)/2;

				if(properties.Stacked)
				{
					// When stacked, start is half of the band left after the spacing. For example,
					// GroupSpacing 10 gives (1 - 0.05) / 2 = 0.475.
					start = barWidth - properties.GroupSpacing/2.0f/100.0f * barWidth;
					start /=2;
				}
				for (int i=0;i<num_x;i++)
				{				
					total = 0;					
					// total is the sum over all series of this category and is used for the
					// percentage. If the values sum to zero, float division gives a non-finite
					// percentage instead of an exception.
					for (int index =0;index<num_x;index ++)
						total +=data[index,j];
					
					cumulative = 0;
					if(properties.Stacked)
					{
						for(int index =0;index<=i;index ++)
							cumulative +=data[index,j];
					}
					else
						cumulative = data[i,j];

					// In real 3D the label sits by series along Y and by category along Z,
					// matching the 3D bar layout.
					if(IsReal3D())
						pt = new Point3DF(	(float)DetectXLog(cumulative),i+yAdjust+0.5f,j+zAdjust);	
					else
						pt = new Point3DF(	(float)DetectXLog(cumulative),groupPt[i].X + start,0);																						
					// add the tool tip
					DataPointLabel.Add(new DataPoint(pt,pt,columns[j],j,rows[i],i,(float)data[i,j],(float)data[i,j]/total*100.0f));
				}
			}
		}

	}
}
