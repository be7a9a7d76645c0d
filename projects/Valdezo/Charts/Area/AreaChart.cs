/*
 * Draws area charts in three modes: flat 2D (Render), a 2D drawing with a depth offset
 * (RenderView3D) and real 3D (Render3D). Each render maps the data into datapoint if that is still
 * null. It then turns each series and category into a point, summing series 0..j when stacked, and
 * rebuilds the data point labels before drawing the areas, drop lines and tooltip regions.
 * InitializeDataRange sets the world range from the stacked totals or from the raw data range, and
 * keeps the unstacked extremes. Pre_Layout uses those extremes to widen or shrink a fixed scale to
 * suit the stacking mode. Legend items come from the column or row labels, depending on
 * ChartDataLayout.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;
using System.Drawing.Design;
using System.Drawing.Drawing2D;
using Valdezo.Data.DataSet;
using Valdezo.Glib;
using Valdezo.Glib.Axis;
using Valdezo.Glib.Styles;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing2D;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Elements;
using Valdezo.Elements.Background;
using Valdezo.Elements.Legend;
using ScaleType = Valdezo.Glib.Axis.AxisScaleTypes;

namespace Valdezo.Charts.Area
{
	/// <summary>
	/// Área Chart Class
	/// </summary>
	public partial class AreaChart : BaseChart
	{
		/// <summary>
		/// Values indexed [series, category], filled by MapData; while it is null, every render
		/// calls MapData first and draws nothing if it stays null.
		/// </summary>
		protected internal float[,] datapoint;
		/// <summary>
		/// Each category's total across all series, set by MapData and handed with datapoint to
		/// AddDataPoint for the labels.
		/// </summary>
		private float[] maxpoint;	//becareful it is only availible for stacked mode
		/// <summary>
		/// Largest single data value, set by InitializeDataRange; Pre_Layout limits an unstacked
		/// fixed Y scale and the real-3D Z scale to it.
		/// </summary>
		private float maxWithoutStacked;
		/// <summary>
		/// Bottom of the unstacked range: 0, or the data minimum when any value is negative.
		/// </summary>
		private float minWithoutStacked;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		/// <summary>
		/// Setup order: components, event bindings, clipping to the chart area, the Stacked change
		/// hook, the area style defaults, then the base's post-initialization.
		/// </summary>
		public AreaChart(bool webmode) : base( webmode )
		{
			InitializeComponent();
			BindAllEvent();
			ClipChartArea = true;
			// Toggling Properties.Stacked reaches the virtual AreaChart_Stacked, which does
			// nothing here.
			Properties.StackedChanged += new EventHandler( AreaChart_Stacked );
			PreAreaChartStyle();
			BindAllEvent();
			PostInitializeComponent();
		}
		/// <summary>
		/// Parameterless form, not in web mode.
		/// </summary>
		public AreaChart() : this( false)
		{
        }
        /// <summary>
        /// Area defaults: no major grid lines on the X axis and no Y focus.
        /// </summary>
        private void PreAreaChartStyle()
        {
            this.XAxisStyle.MajorGrid.Visible = false;
            this.BaseChartStyle.Focus.Y = false;
        }
        /// <summary>
        /// Data shown when the chart has none of its own: AutoDataSet's normal demo set.
        /// </summary>
        protected override ValdezoDataSet InitializeDemoData()
        {
            AutoDataSet mydata = new AutoDataSet();
            return mydata.GetValdezoDemoDataSet(DemoDataType.Normal);
        }
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		/// <summary>
		/// Stacked, curved, tension, drop line and series style settings live on the chart's
		/// ChartStyle; the cast throws if Style is of another type.
		/// </summary>
		protected internal AreaProperties Properties
		{
			get{ return ((ChartStyle)Style).AreaProperties;}
		}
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

		/// <summary>
		/// Flat 2D: one screen point per series and category, then labels, area fills and drop
		/// lines.
		/// </summary>
		protected override void Render( Graphics g, Plot plot )
		{
			if ( datapoint == null )
                MapData();

			if( datapoint != null )
			{
				// Rows are series and columns are categories, so pts[j] is one series' top edge
				// from left to right.
				int row = datapoint.GetLength(0);	//row number
				int column = datapoint.GetLength(1);//column number

				PointF[][] pts = new PointF[row][];
				float Val = 0 ;
				for( int j=0; j<row; j++)
				{
					pts[j] = new PointF[column] ;
					for( int i=0; i<column; i++)
					{
						Val = 0;
						// Stacked tops are running totals. With datapoint {{1,2},{3,4}}, series 1
						// at category 0 is drawn at 1+3=4 stacked and at 3 unstacked.
						if( Properties.Stacked )
							for( int k=0; k<=j; k++ )
								Val += datapoint[k,i];
						else
							Val = datapoint[j,i];
						// X is the category index and Y the value, each mapped through its axis
						// before the world-to-screen transform.
						pts[j][i] = (PointF)plot.World2Screen( (float)XAxis.MapValue( i ),
							(float)YAxis.MapValue( Val ));
					}
				}
				// The labels are rebuilt on every render, so they follow changes to the stacking
				// and the layout.
				UpdateAreaDatapoint();
				// Areas are drawn before the drop lines, so the lines lie over the fills.
				Draw2DAreaSeries( g, Properties, pts );
				DrawDropLine( g, Properties , pts );
			}
		}

		/// <summary>
		/// Fills each series as one closed path and records one tooltip region per segment between
		/// adjacent categories, keyed (series, segment). Reads pts[0], so at least one series is
		/// needed.
		/// </summary>
		protected internal void Draw2DAreaSeries( Graphics g, AreaProperties properties 
			, PointF[][] pts)
		{
			Graphics2D g2d = this.Plot as Graphics2D;
			int length = pts.Length;
			int pt_length = pts[0].Length ;
			bool curved = properties.Curved ;
			// A curve through two points is drawn straight: with pt_length 2, curved is turned
			// off.
			if( pt_length <= 2 && properties.Curved )
				curved = false;
			int firstX = 0;		// We need this because if we don't fit the max border the first X is not 0
			if( !XAxisStyle.FitBorder )
				firstX = 1;
			// With FitBorder off and 3 categories, the baseline points lie at world X 1, 2 and 3.
			PointF[] b_pt = this.MakeZeroPoints( firstX , pt_length );	//Since This is 2D, only one ZeroPoint is enough
			GraphicsPath gp = null ;
			for( int i=0; i<length; i++  )
			{
				// A stacked series after the first fills the band between the previous series' top
				// and its own, so its bottom edge is curved exactly when its top is. The first
				// series and every unstacked series sit on the zero baseline, whose edge is
				// straight.
				if( properties.Stacked )
				{
					if( i == 0 )
					{
						gp = GetAreaSeries( b_pt , pts[i] , false , curved , properties.Tension/100f);
						// For pt_length categories there are pt_length-1 segments, each with its
						// own tooltip region.
						for(int j=0; j<pt_length-1;j++ )
						{
							if( curved )
								UpdateToolTip(  g2d.GetCurvedAreaSegment( pts[i] , b_pt  , properties.Tension/100f , j , true , false ) , i ,j );
							else
								UpdateToolTip( g2d.GetAreaSegment( pts[i] , b_pt , j) , i ,j);
						}
					}
					else
					{
						gp = GetAreaSeries( pts[i-1] , pts[i], curved , curved , properties.Tension/100f );
						for(int j=0; j<pt_length-1;j++ )
						{
							if( curved )
								UpdateToolTip( g2d.GetCurvedAreaSegment( pts[i] , pts[i-1] , properties.Tension/100f , j , true , true ) , i ,j );
							else
								UpdateToolTip( g2d.GetAreaSegment( pts[i]  , pts[i-1] , j ) , i ,j );
						}
					}
				}
				else
				{
					gp = GetAreaSeries( b_pt , pts[i] , false , curved , properties.Tension/100f);
					for(int j=0; j<pt_length-1;j++ )
					{
						if( curved )
							UpdateToolTip(  g2d.GetCurvedAreaSegment( pts[i] , b_pt  , properties.Tension/100f , j , true , false ) , i ,j );
						else
							UpdateToolTip( g2d.GetAreaSegment( pts[i] , b_pt , j) , i ,j);
					}
				}
				// The series index picks the color or series style used for the fill and the
				// outline.
				CheckSeries( g ,properties , gp , i);
			}
			gp.Dispose();
		}
		/// <summary>
		/// In wireframe mode only outlines are drawn; otherwise the area is filled and then
		/// outlined. Without series styles the outline pen is ForeColor, or the series color when
		/// OutLineSameColor is off.
		/// </summary>
		private void CheckSeries( Graphics g , AreaProperties properties , GraphicsPath gp , int numofSeries)
		{
			if( this.BaseChartStyle.ColorPalette.Wireframe )
			{
				if( properties.Series )
					properties.SeriesStyle[numofSeries].BorderObject.ApplyBorder( g , properties.SeriesStyle[numofSeries].Alpha , gp );
				else
				{
					Pen p = new Pen( this.BaseChartStyle.ForeColor );
					if( !BaseChartStyle.OutLineSameColor )
						p.Color = GetStyleColor( numofSeries );
					g.DrawPath( p , gp );
					p.Dispose();
				}
			}
			else
			{
				// The series style's background fills the path when Series is set; otherwise a
				// solid brush in the series color does.
				if( properties.Series )
					properties.SeriesStyle[numofSeries].ApplyBackgroundStyle( g , gp );
				else
				{
					SolidBrush bs = new SolidBrush( GetStyleColor( numofSeries ));
					g.FillPath( bs , gp );
					bs.Dispose();
				}
				// Draw Outliness after the fill
				if( this.BaseChartStyle.OutLineSameColor )
				{
					Pen p = new Pen( this.BaseChartStyle.ForeColor );
					g.DrawPath( p , gp );
					p.Dispose();
				}
				else
				{
					// Without OutLineSameColor and without series styles, a filled area gets no
					// outline.
					if( properties.Series )
						properties.SeriesStyle[numofSeries].BorderObject.ApplyBorder( g , properties.SeriesStyle[numofSeries].Alpha , gp );
				}
			}
		}
		/// <summary>
		/// Screen points of the zero line at consecutive world X values from Xindex, with world Y
		/// 0. Xindex 1 and length 3 give X 1, 2 and 3.
		/// </summary>
		private PointF[] MakeZeroPoints( int Xindex , int length )
		{
			PointF[] b_pt = new PointF[length];
			for(int j=0;j < length; j++,Xindex++)
				b_pt[j] = (PointF)Plot.World2Screen( Xindex , 0 );
			return b_pt;
		}
		/// <summary>
		/// Closed outline: the bottom from left to right, then the top reversed from right to left,
		/// so the path goes round the area once without crossing itself. A copy is reversed so that
		/// the caller's top array keeps its order for the next series and for the tooltips.
		/// </summary>
		private GraphicsPath GetAreaSeries( PointF[] bottom , PointF[] top , bool bottomCurve , 
			bool topCurve , float tension )
		{
			GraphicsPath gp = new GraphicsPath();
			PointF[]  bt = new PointF[top.Length];
			top.CopyTo( bt , 0);
			if( bottomCurve )
				gp.AddCurve( bottom , tension );
			else
				gp.AddLines( bottom );
			Array.Reverse( bt );
			if( topCurve )
				gp.AddCurve( bt , tension );
			else
				gp.AddLines( bt );
			gp.CloseFigure();
			return gp;
		}

		/// <summary>
		/// Vertical lines from each category's top down to the zero line, drawn only with DropLine
		/// set; the pen is created and disposed either way.
		/// </summary>
		protected internal void DrawDropLine( Graphics g , AreaProperties properties 
			, PointF[][] pts)
		{
			int length = pts.Length;
			int pt_length = pts[0].Length;
			Pen p = new Pen( properties.DropLineColor , properties.DropLineWidth );
			// The zero line's screen Y, from world value 0 run through DetectYLog; only its Y is
			// used below.
			PointF b_pt = (PointF)Plot.World2Screen( new PointF(CurrentDataRange.Left
				, (float)DetectYLog((double)0)) );
			PointF m_pt = (PointF)Plot.World2Screen( new PointF(this.CurrentDataRange.Right
				, (float)DetectYLog((double)0)) );
			p.DashStyle = properties.DropLineDashStyle;
			if( properties.DropLine )
			{
				if( properties.Stacked )
				{
					int i = length-1;	//we need to grab the last point , it has the highest point
					for(int j=0; j<pt_length; j++)
					{
						// The X comes from pts[0][j]. Every series shares its category's X, so the
						// line drops straight down.
						g.DrawLine(p , pts[i][j].X , pts[i][j].Y , pts[0][j].X , b_pt.Y );
						// With depth and a translucent palette, the line is repeated at the back
						// and joined to the front at the base; opaque fills are drawn without
						// these lines.
						if( !this.BaseChartStyle.Depth.IsEmpty )
						{
							if( this.BaseChartStyle.ColorPalette.Alpha < 255 )
							{
								PointF lastpt =DetectDepth( pts[i][j] );
								p.Width = (float)properties.DropLineWidth;
								g.DrawLine( p , lastpt.X , lastpt.Y , DetectDepth(pts[0][j]).X , DetectDepth( b_pt ).Y);
								g.DrawLine( p , pts[0][j].X , b_pt.Y , DetectDepth(pts[0][j]).X , DetectDepth( b_pt ).Y);	//b_pt is a ZeroPoint
							}
						}
					}
				}
				else
				{
					// Unstacked series overlap, so each series gets a drop line per category. With
					// depth it also gets its back copy, the base join and the top join, whatever
					// the alpha.
					for(int i=0; i<length; i++)
						for(int j=0; j<pt_length; j++)
						{
							g.DrawLine(p , pts[i][j].X , pts[i][j].Y , pts[0][j].X , b_pt.Y );
							if( !this.BaseChartStyle.Depth.IsEmpty )
							{
								PointF lastpt =DetectDepth( pts[i][j] );
								g.DrawLine( p , lastpt.X , lastpt.Y , DetectDepth(pts[0][j]).X , DetectDepth( b_pt ).Y);
								g.DrawLine( p , pts[0][j].X , b_pt.Y , DetectDepth(pts[0][j]).X , DetectDepth( b_pt ).Y);	//b_pt is a ZeroPoint
								g.DrawLine( p , pts[i][j].X , pts[i][j].Y , lastpt.X , lastpt.Y );
							}
						}
				}
			}
			p.Dispose();
		}
		/// <summary>
		/// Depth drawing on the 2D plot: the same points as Render, then labels, extruded areas,
		/// drop lines and tooltip regions, in that order.
		/// </summary>
		protected override void RenderView3D( Graphics g , Plot plot )
		{
			if ( this.datapoint == null )
                MapData();
			if( this.datapoint != null )
			{
				bool curved = true;
				int row = datapoint.GetLength(0);	//row number
				int column = datapoint.GetLength(1);//column number
				PointF tmppt;
				PointF[][] pts = new PointF[row][];
				float Val = 0 ;
				for( int j=0; j <row; j++)
				{
					pts[j] = new PointF[column] ;
					for( int i=0; i<column; i++)
					{
						Val =0;
						if( Properties.Stacked )
							for( int k=0; k<=j; k++ )
								Val += datapoint[k,i];
						else
							Val = datapoint[j,i];
						tmppt = (PointF)plot.World2Screen( (float)XAxis.MapValue( i ),
							(float)YAxis.MapValue( Val ));
						pts[j][i] = tmppt;
					}
				}
				UpdateAreaDatapoint();
				// Draw the Series
				DrawView3DAreaSeries( g , Properties  ,pts);
				// Last ,Draw a dropLines
				DrawDropLine( g , Properties ,pts );
				// The tooltip regions come last and are built from the same front points.
				UpdateView3DAreaToolTip( pts , Properties );
			}
		}

		/// <summary>
		/// Extrudes each series backwards by the style's depth into a top face, a front face and a
		/// right end face. Outlines are drawn only in wireframe mode or with a translucent palette.
		/// </summary>
		protected internal void DrawView3DAreaSeries( Graphics g , AreaProperties properties 
			,PointF[][] pts)
		{
			int length = pts.Length;
			int pt_length = pts[0].Length;
			bool curved = properties.Curved ;
			if( pt_length <= 2 && properties.Curved )
				curved = false;
			PointF[] pt  = new PointF[pt_length];
			PointF[] tmppt = new PointF[pt_length];
			float tension = properties.Tension/100f;
			// Baseline ends at world Y 0 (through DetectYLog), at the left and right of the
			// current range; both move one unit inward when FitBorder is off.
			PointF firstpt = (PointF)Plot.World2Screen( new PointF(CurrentDataRange.Left , (float)DetectYLog((double)0)) );
			PointF lastpt = (PointF)Plot.World2Screen( new PointF(CurrentDataRange.Right, (float)DetectYLog((double)0)) );
			if( !this.XAxisStyle.FitBorder )
			{
				firstpt = (PointF)Plot.World2Screen( new PointF( (float)1, (float)DetectYLog( (double)0 )) );
				lastpt = (PointF)Plot.World2Screen( new PointF( this.CurrentDataRange.Right-(float)1, (float)DetectYLog((double)0)) );
			}
			SolidBrush sb = new SolidBrush( Style.ForeColor );
			Pen p = new Pen( Style.ForeColor );
			GraphicsPath gp =  new GraphicsPath();
			GraphicsPath slidePath = new GraphicsPath();
			for(int i=0; i<length; i++)
			{
				Color c = GetStyleColor(i);
				sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Top  );
				// pt is the series' top edge, reversed and moved back by DetectDepth, so
				// pt[pt_length-1-j] lies behind pts[i][j]; with 3 points, pt[0] is behind the last
				// front point.
				Array.Copy( pts[i] , pt , pt_length);
				Array.Reverse( pt );
				for(int j=0;j<pt_length;j++)
					pt[j] = DetectDepth( pt[j] );
				// Top face: the front edge from left to right, across to the back edge at the
				// right end, then the back edge from right to left, closed.
				if( curved )
				{
					gp.AddCurve( pts[i] , tension );
					gp.AddLine( pts[i][pt_length-1] , pt[0] );
					gp.AddCurve( pt , tension );
					gp.CloseFigure();
					if( !this.Style.ColorPalette.Wireframe )
						if( properties.Series )
							properties.SeriesStyle[i].ApplyBackgroundStyle( g , gp );
						else
							g.FillPath( sb , gp );
				}
				else
				{
					// Straight tops are filled as one quad per segment. For j=0 with 3 points, the
					// quad is pts[i][0], pts[i][1], pt[1] and pt[2]: a front segment and the
					// points behind it. gp still gets the whole outline for the border.
					if( !this.Style.ColorPalette.Wireframe )
						if( properties.Series )
							for( int j=0; j<pt_length-1; j++ )
								properties.SeriesStyle[i].ApplyBackgroundStyle( g , new PointF[]{
											pts[i][j] , pts[i][j+1] , pt[pt_length-2-j] , pt[pt_length-1-j] });
						else
							for( int j=0; j<pt_length-1; j++ )
								g.FillPolygon( sb , new PointF[]{
											pts[i][j] , pts[i][j+1] , pt[pt_length-2-j] , pt[pt_length-1-j] });
					gp.AddLines( pts[i] );
					gp.AddLine( pts[i][pt_length-1] , pt[0] );
					gp.AddLines( pt );
					gp.CloseFigure();
				}
				if( !this.Style.ColorPalette.Wireframe )
				{
					sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Front );
					// Unstacked: the front face runs from the left baseline up to the series,
					// along it and down to the right baseline. The right end face is the quad from
					// the right baseline back to the depth copy of the last point.
					if( !properties.Stacked )
					{
						slidePath.AddLine( firstpt , pts[i][0] );
						if( curved )
							slidePath.AddCurve( pts[i] , tension);
						else
							slidePath.AddLines( pts[i]);
						slidePath.AddLine( pts[i][pt_length-1] , lastpt );
						slidePath.CloseFigure();
						if( properties.Series )
							properties.SeriesStyle[i].ApplyBackgroundStyle( g , slidePath );
						else
							g.FillPath( sb , slidePath );
						sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Right );
						g.FillPolygon( sb , new PointF[]{ lastpt , DetectDepth(lastpt) , pt[0] , 
															pts[i][pt_length-1]});
					}
					else
					{
						if( i == 0 )	//the first one is the same as a normal 3DArea
						{
							sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Front );
							slidePath.AddLine( firstpt , pts[i][0] );
							if( curved )
								slidePath.AddCurve( pts[i] , tension);
							else
								slidePath.AddLines( pts[i]);
							slidePath.AddLine( pts[i][pt_length-1] , lastpt );
							slidePath.CloseFigure();
							if( properties.Series ) 
								properties.SeriesStyle[i].ApplyBackgroundStyle( g , slidePath );
							else
								g.FillPath( sb , slidePath );
							// tmppt keeps this series' front edge in reverse order, so the next
							// series can close its band along it.
							Array.Copy( pts[i] ,tmppt ,pt_length );
							Array.Reverse( tmppt );
							sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Right );
							if( properties.Series ) 
								properties.SeriesStyle[i].ApplyBackgroundStyle( g , new PointF[]{
																			lastpt , DetectDepth( lastpt ) , pt[0] , pts[i][pt_length-1] } );
							else
								g.FillPolygon( sb , new PointF[]{
												lastpt , DetectDepth( lastpt ) , pt[0] , pts[i][pt_length-1] } );
						}
						else
						{
							// A later stacked series fills the band that runs from the previous
							// series' first point, along its own edge, down to the previous
							// series' last point and back along tmppt.
							sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Front );
							slidePath.AddLine( pts[i-1][0] , pts[i][0] );
							if( curved )
								slidePath.AddCurve( pts[i] , tension);
							else
								slidePath.AddLines( pts[i]);
							slidePath.AddLine( pts[i][pt_length-1] , pts[i-1][pt_length-1] );
							if( curved )
								slidePath.AddCurve( tmppt , tension);
							else
								slidePath.AddLines( tmppt);
							if( properties.Series )
								properties.SeriesStyle[i].ApplyBackgroundStyle( g , slidePath );
							else
								g.FillPath( sb , slidePath );
							// The right end face spans the two series' last points and the depth
							// copies of both.
							sb.Color = Valdezo.Elements.Background.Wall.GetSideColor( c , WallSide.Right );
							if( properties.Series )
								properties.SeriesStyle[i].ApplyBackgroundStyle( g , new PointF[]{
																			pts[i][pt_length-1] , pt[0] , DetectDepth(tmppt[0]) ,
																			pts[i-1][pt_length-1] });
							else
								g.FillPolygon( sb , new PointF[]{
											pts[i][pt_length-1] , pt[0] , DetectDepth(tmppt[0]) ,
											pts[i-1][pt_length-1] });
							// tmppt moves on to this series for the band after it.
							Array.Copy( pts[i] ,tmppt ,pt_length );
							Array.Reverse( tmppt );
						}
					}
				}
				// gp continues from its last point round the floor: back left, back right, front
				// right, front left, then the first point. Its border therefore outlines the base
				// as well.
				gp.AddLines( new PointF[]{ gp.GetLastPoint() , DetectDepth(firstpt) 
												  , DetectDepth(lastpt) , lastpt ,firstpt , pts[i][0]	});
				// Opaque fills get no outlines; outlines are drawn only in wireframe mode or when
				// alpha is below 255.
				if( Style.ColorPalette.Wireframe || this.BaseChartStyle.ColorPalette.Alpha != 255 )
				{
					if( !BaseChartStyle.OutLineSameColor )
						p.Color = GetStyleColor(i);
					if( properties.Series )
					{
						if( properties.SeriesStyle[i].BorderObject.Visible )
							properties.SeriesStyle[i].BorderObject.ApplyBorder( g , properties.SeriesStyle[i].Alpha , gp );
					}
					else
						g.DrawPath( p , gp );
					// Depth edges: one at the left baseline, and one from each front point after
					// the first to the point behind it.
					g.DrawLine( p , firstpt , DetectDepth(firstpt) );
					for(int j=1; j < pt_length; j++)
					{
						if( properties.Series )
						{
							if( properties.SeriesStyle[i].BorderObject.Visible )
								properties.SeriesStyle[i].BorderObject.ApplyBorder( g , 
									properties.SeriesStyle[i].Alpha , new PointF[]{ pts[i][j] , pt[pt_length-1-j]});
						}
						else
							g.DrawLine( p , pts[i][j] , pt[pt_length-1-j] );
					}
					// The first series outlines its right end face from the baseline; later series
					// outline the band between their last point and the previous series' last
					// point at the back.
					if( i == 0 )
						if( properties.Series )
						{
							if( properties.SeriesStyle[i].BorderObject.Visible )
								properties.SeriesStyle[i].BorderObject.ApplyBorder( g , properties.SeriesStyle[i].Alpha,
									new PointF[]{ lastpt , DetectDepth(lastpt) , pt[0] , pts[i][pt_length-1] , lastpt } );
						}
						else
							g.DrawPolygon( p , new PointF[]{
											lastpt , DetectDepth(lastpt) , pt[0] , pts[i][pt_length-1] , lastpt } );
					else
						if( properties.Series )
						{
							if( properties.SeriesStyle[i].BorderObject.Visible )
								properties.SeriesStyle[i].BorderObject.ApplyBorder( g , properties.SeriesStyle[i].Alpha,
									new PointF[]{pts[i][pt_length-1] , pts[i-1][pt_length-1] , 
										DetectDepth(pts[i-1][pt_length-1]) , DetectDepth(pts[i][pt_length-1])});
						}
						else
							g.DrawPolygon( p , new PointF[]{pts[i][pt_length-1] , pts[i-1][pt_length-1] 
								, DetectDepth(pts[i-1][pt_length-1]) , DetectDepth(pts[i][pt_length-1])} );
				}
				// Both paths are reused: reset before the next series and disposed after the loop.
				gp.Reset();
				slidePath.Reset();
			} // end of the for loop
			gp.Dispose();
			p.Dispose();
			sb.Dispose();
			slidePath.Dispose();
		}

		/// <summary>
		/// Real 3D: the category goes on X, the series index on Y and the value on Z; the 0.9f
		/// factor goes to Draw3DAreaSeries.
		/// </summary>
		protected override void Render3D( Graphics g, Plot plot )
		{
            if (this.datapoint == null)
                MapData();

			if( this.datapoint != null )
			{
				Point3DF tmppt ;
				int row = datapoint.GetLength(0);	//row number
				int column = datapoint.GetLength(1);//column number
				Point3DF[][] pts = new Point3DF[row][];
				float Val = 0 ;
				for( int j=0; j<row; j++)
				{
					pts[j] = new Point3DF[column] ;
					for( int i=0; i<column; i++)
					{
						Val =0;
						if( Properties.Stacked )
							for( int k=0; k<=j; k++ )
								Val += datapoint[k,i];
						else
							Val = datapoint[j,i];
						tmppt = new Point3DF( (float)XAxis.MapValue(i),
							(float)YAxis.MapValue(j),
							(float)ZAxis.MapValue( Val ));
						pts[j][i] = tmppt;
					}
				}
				UpdateAreaDatapoint();
				Draw3DAreaSeries( g , (Graphics3D)plot , Properties , pts ,row,column , 0.9f );
			}
		}

		/// <summary>
		/// Fits the fixed scales to the stacking mode before layout.
		/// </summary>
		protected override void Pre_Layout()
        {
            // Stacking is switched off in real 3D.
            if( IsReal3D() )
                Properties.Stacked = false;
            if (!IsReal3D())
            {
                if ((int)this.YAxisStyle.ScaleType == (int)ScaleType.Fixed)
                {
                    // Stacked totals need the full range built by InitializeDataRange, so a
                    // current height smaller than the original is widened back.
                    if (Properties.Stacked)
                    {
                        // Check the Height Are have reached the OriginalDataRange.Height
                        if (this.CurrentDataRange.Height < this.OriginalDataRange.Height)
                        {
                            this.CurrentDataRange = this.OriginalDataRange;
                            YAxis.SetDataBound(this.CurrentDataRange);
                        }
                    }
                    else
                    {
                        // Unstacked values peak at maxWithoutStacked, so a range whose top is more
                        // than 20% above it is shrunk. For a maximum of 50 the threshold is 60,
                        // and a top of 100 left by stacked totals becomes the range from the
                        // minimum to 50.
                        if (this.CurrentDataRange.Bottom > this.maxWithoutStacked * (float)1.2)
                        {
                            CurrentDataRange = RectangleF.FromLTRB(this.CurrentDataRange.Left, this.minWithoutStacked, this.CurrentDataRange.Right, this.maxWithoutStacked);
                            YAxis.SetDataBound(this.CurrentDataRange);
                        }
                    }
                    //***Side Effect : If Scale is AlwayVisible and the data is stacked 
                    //*** then go to NormalScale , The Y Value is not draw correctlly
                    //*** However , 3D is not affected because it does not need to be back to normal 
                    Plot.WorldBound = CurrentDataRange;
                }
            }
            else if ((int)this.ZAxisStyle.ScaleType == (int)ScaleType.Fixed)
            {
                // The Z bounds come from the unstacked extremes, passed maximum first;
                // CurrentZDataRange holds them as (minimum, maximum).
                ZAxis.SetDataBound(maxWithoutStacked, minWithoutStacked);
                this.CurrentZDataRange = new PointF(this.minWithoutStacked , this.maxWithoutStacked);
                DataRangeManager();
            }
		}

		/// <summary>
		/// Largest per-category total over all series, starting from 0. Rows are categories and
		/// columns are series, read as GetValue(column, row). Values 2, 3 and -1 in one category
		/// sum to 4; data that is all negative gives 0.
		/// </summary>
		private float GetDataMaximum( IValdezoData data )
		{
			int col = data.GetColumnCount();
			int row = data.GetRowCount();
			float tmp =0 ;
			float max = 0 ;
			for( int i=0; i< row; i++ )
			{
				tmp = 0;
				for( int j=0; j<col; j++ )
					tmp += (float)data.GetValue( j , i );
				max = (float)Math.Max( max , tmp );
			}
			return max;
		}
		/// <summary>
		/// Most negative per-category sum, counting only the negative values and never above 0:
		/// values -2, 5 and -3 give -5.
		/// </summary>
		private float GetDataMinimum( IValdezoData data )
		{
			int col = data.GetColumnCount();
			int row = data.GetRowCount();
			float tmp =0 ;
			float min = 0 ;
			for( int i=0; i< row; i++ )
			{
				tmp = 0;
				for( int j=0; j<col; j++ )
					if( data.GetValue( j , i ) < 0 )
						tmp += (float)data.GetValue( j , i );
				min = (float)Math.Min( min , tmp );
			}
			if( min > 0 )
				min = 0;
			return min;
		}
		/// <summary>
		/// World range: X runs from 0 to the last category index, so 5 categories give a width of
		/// 4. Y runs from 0 to the largest total when no value is negative, and otherwise from the
		/// data minimum to the data maximum; a minimum of -3 and a maximum of 10 give top -3 and
		/// height 13.
		/// </summary>
		protected override RectangleF InitializeDataRange( IValdezoData data )
		{
			RectangleF result;
			double min = data.GetDataMin();
			float max = this.GetDataMaximum( data );
			this.maxWithoutStacked = (float)data.GetDataMax();
			if( min < 0 )
				result = new RectangleF( 0 , (float)data.GetDataMin() , data.GetRowCount()-1 , (float)data.GetDataMax() - (float)data.GetDataMin() );
			else
				result = new RectangleF( 0 , 0 , data.GetRowCount()-1 , (float)max );
			// Kept for Pre_Layout, together with maxWithoutStacked.
			minWithoutStacked = (float)result.Top;
			return result;
		}
		/// <summary>
		/// Label types for 2D: numeric labels on X, value labels on Y and Z.
		/// </summary>
		protected override void InitializeAxisDataRange(RectangleF dataRange)
		{
			base.InitializeAxisDataRange( dataRange );
			this.WriteLog( " ( LineChart ) InitializeAxisDataRange ");
			XAxis.LabelType = AxisLabelTypes.NumericLabel;
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			ZAxis.LabelType = AxisLabelTypes.ValueLabel;
		}
		/// <summary>
		/// X shows the series string labels; Y gets interlaced bands.
		/// </summary>
		protected override void Pre_AxisProperties()
		{
			//**********This fix bug for we did not set the StringLabel in 2D************//
			XAxis.StringLabelType	= StringLabelTypes.Series; 
			YAxisStyle.Interlaced	= true;
		}
		/// <summary>
		/// In real 3D the Y axis carries the series index, so it gets numeric labels.
		/// </summary>
		protected override void PreYAxis3D()
		{			
			YAxis.LabelType = AxisLabelTypes.NumericLabel;
		}
		protected override void PreZAxis3D()
		{
			this.WriteLog( " (LineChart) PreZAxis3D");
		}
		/// <summary>
		/// Y switches back to value labels before the base 2D axis setup.
		/// </summary>
		protected override void PreAxis2D(RectangleF oldOrigin)
		{
			YAxis.LabelType = AxisLabelTypes.ValueLabel;
			base.PreAxis2D(oldOrigin);
		}
		/// <summary>
		/// One square legend item per series label: from the column labels when there is no layout
		/// or series are in columns, otherwise from the row labels. A series style's fill is used
		/// only where a style exists at that index; the other items keep the plain color.
		/// </summary>
		protected override LegendItemsEventArgs GetPrimaryLegendItems()
		{
			LegendItemsEventArgs e = new LegendItemsEventArgs();
			if( ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns )
			{
				LegendItem item;
				for(int j=0;j< ColumnsLabel.Length;j++)
				{
					item = new LegendItem( LegendSymbol.Square , GetStyleColor(j) ,
						ColumnsLabel[j]);
					if( this.Properties.Series && j<this.Properties.SeriesStyle.Count )
						item.BackgroundFillObject = Properties.SeriesStyle[j].FillObject;
					e.Items.Add( item );
				}
			}
			else
			{
				LegendItem item;
				for(int j=0; j<RowsLabel.Length;j++)
				{
					item = new LegendItem( LegendSymbol.Square , GetStyleColor(j) ,
						RowsLabel[j]);
					if( this.Properties.Series && j<this.Properties.SeriesStyle.Count )
						item.BackgroundFillObject = Properties.SeriesStyle[j].FillObject;
					e.Items.Add( item );
				}
			}
			return e;
		}
		/// <summary>
		/// Items for the other dimension's labels, all in ForeColor.
		/// </summary>
		protected override LegendItemsEventArgs GetSecondaryLegendItems()
		{
			LegendItemsEventArgs e = new LegendItemsEventArgs();
			Color c = this.BaseChartStyle.ForeColor;
			if( ChartDataLayout == null || ChartDataLayout.DataSeriesInColumns )
				for(int j=0;j < RowsLabel.Length;j++)
				{
					LegendItem item = new LegendItem( LegendSymbol.Square , c , RowsLabel[j]);
					e.Items.Add( item );
				}
			else
				for ( int k=0; k < ColumnsLabel.Length; k++ )
				{
					LegendItem item = new LegendItem( LegendSymbol.Square , c , ColumnsLabel[k]);
					e.Items.Add( item );
				}
			return e;
		}

		#region Draw Tooltips
		/// <summary>
		/// Real-3D tooltip regions: one Shape per segment between the data and zero points, with
		/// depth SeriesDepth/100, keyed (column, segment). ComplexType is set before each path is
		/// read.
		/// </summary>
		protected internal void UpdateAreaToolTip( AreaProperties prop ,Point3DF[] data , 
			Point3DF[] zeroPoint, int column)
		{
			Object3D obj;
			Graphics3D g3d = this.Plot as Graphics3D ;
			for( int i=0;i<data.Length-1; i++ )
			{
				obj = new Shape( data , zeroPoint , 
					1*prop.SeriesDepth/100f, prop.Tension/100f , prop.Curved , false , i );
				g3d.ComplexType = true;
				this.UpdateToolTip( g3d.GetObject3DPath( obj ) , column , i  );
			}
		}
		/// <summary>
		/// Records the same regions as Draw2DAreaSeries, extended by the style's Depth.
		/// </summary>
		protected internal void UpdateView3DAreaToolTip( PointF[][] pts , AreaProperties properties)
		{
			Graphics2D g2d = this.Plot as Graphics2D;
			int length = pts.Length;
			int pt_length = pts[0].Length;
			int firstX = 0;
			if( !this.XAxisStyle.FitBorder )
				firstX = 1;
			PointF[] b_pt = this.MakeZeroPoints( firstX , pt_length );
			for( int i=0; i< length; i++)
				if( properties.Stacked )
				{
					if( i == 0 )
					{
						for(int j=0; j<pt_length-1;j++ )
							if( properties.Curved )
								UpdateToolTip( g2d.GetView3DCurvedAreaSegment( pts[i] , b_pt , 
									this.BaseChartStyle.Depth , 0 , 100 ,
									properties.Tension/100f , j , true , false ) , i ,j );
							else
								UpdateToolTip( 
									g2d.GetView3DAreaSegment( pts[i] , b_pt , this.BaseChartStyle.Depth , 0 , 100 , j)
									, i , j);
					}
					else
						for(int j=0; j<pt_length-1;j++ )
						{
							if( properties.Curved )
								UpdateToolTip( g2d.GetView3DCurvedAreaSegment( pts[i] , pts[i-1] , 
									this.BaseChartStyle.Depth , 0 , 100 , 
									properties.Tension/100f , j , true , true ) , i ,j );
							else
								UpdateToolTip( g2d.GetView3DAreaSegment( pts[i] , pts[i-1] , this.BaseChartStyle.Depth , 0 , 100 , j)
									, i , j);
						}
				}
				else
					for(int j=0; j<pt_length-1;j++ )
					{
						if( properties.Curved )
							UpdateToolTip( g2d.GetView3DCurvedAreaSegment( pts[i] , b_pt , 
								this.BaseChartStyle.Depth , 0 , 100 ,
								properties.Tension/100f , j , true , false ) , i ,j );
						else
							UpdateToolTip( 
								g2d.GetView3DAreaSegment( pts[i] , b_pt , this.BaseChartStyle.Depth , 0 , 100 , j)
								, i , j);
					}
		}

		/// This GetAreaPolygon will return a PointF array
		/// [0]pt given series . [column]
		/// [1]pt given series . [column+1] or ZeroPoint
		/// [2]pt given series-1 . [column+1] or ZeroPoint
		/// [3]pt given series-1 . [column]	  or ZeroPoint
		private PointF[] GetAreaPolygon( PointF[][] pts , bool stacked , int series , int column)
		{
			PointF[] result = new PointF[4];
			int firstX = 0;
			if( !this.XAxisStyle.FitBorder )
				firstX = 1;
			// For the first series, or when unstacked, the bottom edge is the zero line at column
			// and column+1; otherwise it is the previous series. result[2] and result[3] are the
			// top at column+1 and at column, closing the quad round the segment.
			if( series == 0 || !stacked )
			{
				PointF[] b_pt = this.MakeZeroPoints( column + firstX ,2);
				result[0] = b_pt[0];
				result[1] = b_pt[1];
			}
			else
			{
				result[0] = pts[series-1][column];
				result[1] = pts[series-1][column+1];
			}
			result[2] = pts[series][column+1];
			result[3] = pts[series][column];
			return result;
		}
		#endregion
		/// <summary>
		/// Hook for changes to Stacked; it is empty here and can be overridden.
		/// </summary>
		protected internal virtual void AreaChart_Stacked( object sender , EventArgs e )	
		{		}
		/// <summary>
		/// for Stacked is True , max is store in maxpoint
		/// </summary>
		private void UpdateAreaDatapoint()
		{
			WriteLog( " ( AreaChart ) UpdateAreaDataPoint ");
			if( datapoint != null )
			{	//Update Datapoint Label
				// Labels sit one unit up and half a unit across from their points.
				this.DataPointLabel.VerticalOffSet = 1;
				this.DataPointLabel.HorizontalOffSet = 0.5f;
				this.DataPointLabel.Clear();
				// The label arrays are swapped so that the labels follow the series: row labels
				// when series are in rows, column labels otherwise.
				if( ChartDataLayout != null && ChartDataLayout.DataSeriesInRows )
				{
					AddDataPoint( datapoint , maxpoint ,
						RowsLabel , ColumnsLabel , Properties.Stacked );
				}
				else
				{
					AddDataPoint( datapoint , maxpoint ,
						ColumnsLabel , RowsLabel , Properties.Stacked );
				}
			}
		}
	}
}
