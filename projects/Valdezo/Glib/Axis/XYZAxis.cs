	/*
	 * Draws and holds an axis for a 3D plot: an instance keeps one axis style and rebinds it
	 * whenever the style is replaced. The static routines draw tick marks, grid lines and labels
	 * for the X, Y and Z axes. They project world coordinates taken from the plot's World3DBound
	 * box to screen points and draw lines and strings on a Graphics surface. For each visible
	 * axis, labels are generated fresh, their locations give the positions of every tick, grid
	 * line and label, and they are disposed before the next axis. The Z axis stores its positions
	 * in each label's Location.X.
	 */
	#region " Using Directives "

using System;
using System.Drawing;
using System.Drawing.Drawing2D;

using Valdezo.Utils.Debug;

using Valdezo.Glib;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Glib.Axis.Label;
using TickMarks = Valdezo.Glib.Axis.TickMark;

#endregion

namespace Valdezo.Glib.Axis
{
	// 座標軸
	public class XYZAxis : XYAxis
	{

		#region " Private Field "

		/// <summary>
		/// Backing field for Style; the public constructor fills it with an XYZAxisStyle, and
		/// XYZStyle relies on it still being one.
		/// </summary>
		private AxisStyle style;
		/// <summary>
		/// Chained by the public constructor, so LabelType is already ValueLabel before the style
		/// is created and bound.
		/// </summary>
		protected XYZAxis() {
			LabelType  = AxisLabelTypes.ValueLabel;
		}
		#endregion

		#region " Constructor "

		/// <summary>
		/// Assigns the field directly rather than through the Style setter, so no OnStyleChanged
		/// event is raised during construction.
		/// </summary>
		public XYZAxis( string axisName ) : this(){
		 
		 	MDebug.Log(" (XYZAxis) Constructor ");
		
			style = new XYZAxisStyle( axisName );
			BindAxisStyle();
		}

		#endregion

		#region " Public Properties "

		public override AxisStyle Style{
			get { return style; }
			// A repeated assignment of the same reference does nothing; otherwise the old style is
			// unbound first (skipped when there is none), then the new one is stored, bound and
			// the change event raised.
			set {
				if( style != value ){
					if( style != null )
						UnbindAxisStyle( style );
					style = value;
					BindAxisStyle();
					OnStyleChanged( EventArgs.Empty );
				}
			}
		}

		#endregion

		#region " Internal Properties "

		/// <summary>
		/// A direct cast: it throws InvalidCastException if Style was set to some other AxisStyle
		/// type.
		/// </summary>
		internal XYZAxisStyle XYZStyle{
			get { return (XYZAxisStyle)style; }
		}
	
		#endregion
	
	#region "  Public Methods "
		/// <summary>
		/// The square rectangle sets both the X and Y range to min..max; for max=10 and min=2 it
		/// starts at (2,2) with width and height 8.
		/// </summary>
		public void SetDataBound( float max,float min){
			// 最小値、最大値で範囲を設定する
			this.SetDataBound( RectangleF.FromLTRB(min,min,max,max) );
		}

		#endregion
	
	
#region "  Static Methods "

		/// <summary>
		/// The axis flag gates ticks and labels, and grid gates grid lines. The tickness value is
		/// in world units: it is the tick length, and twice it is the label offset. Every axis
		/// style is cast to XYAxisStyle to reach MajorGrid.
		/// </summary>
		internal static void DrawXYZAllElement( Graphics3D plot, Graphics g, XYAxis axisX, XYAxis axisY, XYZAxis axisZ, float tickness, bool axis , bool grid ){
			
			Point p1,p2,p3;

			Pen axisPen= new Pen( Color.Black );
			Pen gridPen= new Pen( Color.Black );
			
			SolidBrush  labelBrush= new SolidBrush( Color.Black);
			
			StringFormat sFormat= new StringFormat();

			// The box is read once, so all three axes are drawn against the same bounds.
			Box3D world3DBound = plot.World3DBound;
			float ltv;
			AxisLabels xLabels,yLabels,zLabels;
			int i;
			// X Axis
			if( axisX.Style.Visible ){
				// X軸にそったLabelを作成
				
				xLabels = axisX.GenerateLabel();
				if( xLabels != null ){
					// Tick X
					if( axisX.Style.MajorTickMark != TickMarks.None ){
						if( axis ){
							axisPen.Color = axisX.Style.Color;
							for( i = 0 ; i < xLabels.Count ; i ++){
								ltv = xLabels[i].Location.X;
								// Each X label gets two ticks: one at the Bottom and Location.Z
								// edge pointing toward negative Z, and one at the Location.Y and
								// Behind edge pointing toward negative Y.
								p1 = plot.World2Screen( ltv, world3DBound.Bottom, world3DBound.Location.Z );		// Xの位置、Behind
								p2 = plot.World2Screen( ltv, world3DBound.Bottom, world3DBound.Location.Z - tickness );
								g.DrawLine( axisPen, p1, p2 );
								p1 = plot.World2Screen( ltv, world3DBound.Location.Y, world3DBound.Behind);		// Xの位置、Behind
								p2 = plot.World2Screen( ltv, world3DBound.Location.Y - tickness, world3DBound.Behind );
								g.DrawLine( axisPen, p1, p2 );
							}
						}
					}
					// Grid X
					if( ((XYAxisStyle)axisX.Style).MajorGrid.Visible ){
						if( grid ){
							// Color.FromArgb throws ArgumentException if the grid Alpha, cast to
							// int, falls outside 0 to 255.
							gridPen.Color	= Color.FromArgb((int)((XYAxisStyle)axisX.Style).MajorGrid.Alpha , ((XYAxisStyle)axisX.Style).MajorGrid.Color);
							gridPen.DashStyle= ((XYAxisStyle)axisX.Style).MajorGrid.DashStyle;
							gridPen.Width	= (float)((XYAxisStyle)axisX.Style).MajorGrid.Thickness;
							for( i = 0 ; i < xLabels.Count ; i ++){
								ltv = xLabels[i].Location.X;
								// The two lines share p1 at Top and Location.Z and form an L: one
								// down to Bottom at the same Z, one back to Behind at Top.
								p1 = plot.World2Screen( ltv, world3DBound.Top, world3DBound.Location.Z );	// X軸のX座標にしてZ座標はBehindの線
								p2 = plot.World2Screen( ltv, world3DBound.Bottom, world3DBound.Location.Z );	// X軸のX座標にしてZ座標はBehindの線
								p3 = plot.World2Screen( ltv, world3DBound.Top, world3DBound.Behind );	// X軸のX座標にしてZ座標はBehindの線
								g.DrawLine( gridPen, p1, p2 );
								g.DrawLine( gridPen, p1, p3 );
	
							}
						}
					}

					// Label	
					if( axisX.Style.LabelStyle.LabelColor != Color.Transparent ){
						// Labels need both a non-transparent color (checked above) and the axis
						// flag with label visibility.
						if( axis && axisX.Style.LabelStyle.Visible ){
							labelBrush.Color = axisX.Style.LabelStyle.LabelColor;
							Font    drawFont    = axisX.Style.LabelStyle.LabelFont;
							LabelFormat lFormat = axisX.Style.LabelFormat;
							

							// One StringFormat is shared by all three axes and mutated in turn.
							// FormatFlags is replaced each time, but X never sets Alignment, so X
							// text uses the format's initial alignment.
							sFormat.FormatFlags = StringFormatFlags.DirectionVertical;
							sFormat.LineAlignment  = StringAlignment.Center;
							
							for( i = 0 ; i < xLabels.Count ; i ++){
								ltv = xLabels[i].Location.X;
								// Placed at twice the tick length past Location.Z, so the text
								// starts beyond the tick ends.
								p1 = plot.World2Screen( ltv , world3DBound.Bottom, world3DBound.Location.Z - tickness*2);			
								// A disabled label still has its tick and grid line; only its text
								// is skipped.
								if( xLabels[i]. Enable )g.DrawString( xLabels[i].ToString( lFormat ), drawFont, labelBrush, p1 ,sFormat );
							}
						}
					}
					// Disposed only after ticks, grid and labels have all used it.
					xLabels.Dispose();
				}
			}
			// Y Axis
			if( axisY.Style.Visible ){
				// Y軸にそったLabelを作成
				yLabels = axisY.GenerateLabel();
				if( yLabels != null ){
					// Tick Y
					if( axisY.Style.MajorTickMark != TickMarks.None ){
						if( axis ){
							axisPen.Color = axisY.Style.Color;
							for( i = 0 ; i < yLabels.Count ; i ++){
								ltv = yLabels[i].Location.Y;
								// Each Y label gets one tick at Left and Behind pointing toward
								// negative X and one at Right and Front pointing toward negative
								// Z.
								p1 = plot.World2Screen( world3DBound.Left, ltv, world3DBound.Behind );		
								p2 = plot.World2Screen( world3DBound.Left-tickness, ltv, world3DBound.Behind );
								g.DrawLine( axisPen, p1, p2 );
								p1 = plot.World2Screen( world3DBound.Right, ltv, world3DBound.Front );		
								p2 = plot.World2Screen( world3DBound.Right, ltv, world3DBound.Front-tickness );
								g.DrawLine( axisPen, p1, p2 );

							}
						}
					}
					// Grid Y
					if( ((XYAxisStyle)axisY.Style).MajorGrid.Visible ){
						if( grid ){
							gridPen.Color	= Color.FromArgb((int)((XYAxisStyle)axisY.Style).MajorGrid.Alpha , ((XYAxisStyle)axisY.Style).MajorGrid.Color);
							gridPen.DashStyle= ((XYAxisStyle)axisY.Style).MajorGrid.DashStyle;
							gridPen.Width	= (float)((XYAxisStyle)axisY.Style).MajorGrid.Thickness;
							for( i = 0 ; i < yLabels.Count ; i ++){
								ltv = yLabels[i].Location.Y;
								// L-shaped like the X grid: from Left and Front across to Right
								// and back to Behind.
								p1 = plot.World2Screen( world3DBound.Left, ltv, world3DBound.Front );		// Y座標、Front
								p2 = plot.World2Screen( world3DBound.Right, ltv, world3DBound.Front );
								p3 = plot.World2Screen( world3DBound.Left, ltv, world3DBound.Behind );
								g.DrawLine( gridPen, p1, p2 );
								g.DrawLine( gridPen, p1, p3 );
							}
						}
					}
					
					// Label	
					if( axisY.Style.LabelStyle.LabelColor != Color.Transparent ){
						if( axis && axisY.Style.LabelStyle.Visible  ){
							labelBrush.Color = axisY.Style.LabelStyle.LabelColor;
							Font    drawFont    = axisY.Style.LabelStyle.LabelFont;
							LabelFormat lFormat = axisY.Style.LabelFormat;

							sFormat.FormatFlags = StringFormatFlags.DirectionVertical;
							sFormat.LineAlignment  = StringAlignment.Center;
							sFormat.Alignment	= StringAlignment.Near;
							
							float add = 0;
							// For category labels the text is shifted by the first gap divided by
							// 2.2. With labels at Y=0 and Y=11, add is 5, so each string sits near
							// the middle of its band. Value labels, or fewer than two labels, keep
							// add at 0.
							if( yLabels.Count > 1 && axisY.LabelType != AxisLabelTypes.ValueLabel ) add = (float)(Math.Abs(yLabels[1].Location.Y - yLabels[0].Location.Y))/2.2f;
							// For category labels the loop stops one short of the count, so the
							// last Y label is not drawn; its tick and grid line above are still
							// drawn.
							for( i = 0 ; i < ( axisY.LabelType != AxisLabelTypes.ValueLabel ? yLabels.Count-1 : yLabels.Count ) ; i ++){
								ltv = yLabels[i].Location.Y;
								// Drawn at the Right and Front edge, twice the tick length toward
								// negative Z.
								p1 = plot.World2Screen( world3DBound.Right, ltv + add, world3DBound.Front - tickness * 2 );			
								if( yLabels[i]. Enable )g.DrawString( yLabels[i].ToString( lFormat ), drawFont, labelBrush, p1 ,sFormat );
							}
						}
					}
					yLabels.Dispose();
				}
			}
			// Z Axis
			if( axisZ.Style.Visible ){
				// Z 軸にそったラベルを作成
				zLabels = axisZ.GenerateLabel();
				if( zLabels != null ){
					if( axisZ.Style.MajorTickMark != TickMarks.None ){
						if( axis ){
							axisPen.Color = axisZ.Style.Color;
							for( i = 0 ; i < zLabels.Count ; i ++){
								// Z positions come from Location.X, as GenerateLabel stores them
								// there for this axis.
								ltv = zLabels[i].Location.X;
								// Each Z label gets one tick at Left and Bottom pointing toward
								// negative X and one at Right and Top pointing toward negative Y.
								p1 = plot.World2Screen( world3DBound.Left, world3DBound.Bottom, ltv  );		
								p2 = plot.World2Screen( world3DBound.Left-tickness, world3DBound.Bottom, ltv );
								g.DrawLine( axisPen, p1, p2 );
								p1 = plot.World2Screen( world3DBound.Right, world3DBound.Top, ltv );		
								p2 = plot.World2Screen( world3DBound.Right, world3DBound.Top-tickness, ltv );
								g.DrawLine( axisPen, p1, p2 );
							}
						}
					}

					// Grid Z
					if( ((XYAxisStyle)axisZ.Style).MajorGrid.Visible ){
						if( grid ){
							gridPen.Color	= Color.FromArgb((int)((XYAxisStyle)axisZ.Style).MajorGrid.Alpha , ((XYAxisStyle)axisZ.Style).MajorGrid.Color);
							gridPen.DashStyle= ((XYAxisStyle)axisZ.Style).MajorGrid.DashStyle;
							gridPen.Width	= (float)((XYAxisStyle)axisZ.Style).MajorGrid.Thickness;
						
							for( i = 0 ; i < zLabels.Count ; i ++){
								ltv = zLabels[i].Location.X;
								// From Left and Top, one line runs across to Right and one down to
								// Bottom, all at depth ltv.
								p1 = plot.World2Screen( world3DBound.Left, world3DBound.Top, ltv );		
								p2 = plot.World2Screen( world3DBound.Right, world3DBound.Top, ltv );
								p3 = plot.World2Screen( world3DBound.Left, world3DBound.Bottom, ltv );
								g.DrawLine( gridPen, p1, p2 );
								g.DrawLine( gridPen, p1, p3 );
							}
						}
					}
					
					// Label	
					if( axisZ.Style.LabelStyle.LabelColor != Color.Transparent ){
						if( axis && axisZ.Style.LabelStyle.Visible ){
							labelBrush.Color = axisZ.Style.LabelStyle.LabelColor;
							Font    drawFont    = axisZ.Style.LabelStyle.LabelFont;
							LabelFormat lFormat = axisZ.Style.LabelFormat;
							
							// NoWrap replaces the vertical flag left by the X and Y passes. Far
							// alignment makes each string end at its anchor point, left of the
							// Left edge.
							sFormat.FormatFlags = StringFormatFlags.NoWrap;
							sFormat.LineAlignment  = StringAlignment.Center;
							sFormat.Alignment	= StringAlignment.Far;

							for( i = 0 ; i < zLabels.Count ; i ++){
								ltv = zLabels[i].Location.X;
								p1 = plot.World2Screen( world3DBound.Left - tickness*2, world3DBound.Bottom, ltv );			
								if( zLabels[i]. Enable )g.DrawString( zLabels[i].ToString( lFormat ), drawFont, labelBrush, p1 ,sFormat );
							}
						}
					}
					zLabels.Dispose();
				}
			}
			// The pens, brush and format are created once per call and shared by all axes, so they
			// are released only here.
			axisPen.Dispose();
			gridPen.Dispose();
			labelBrush.Dispose();
			sFormat.Dispose();
		}

		/// <summary>
		/// Draws only the tick marks, with the same geometry as the tick pass of DrawXYZAllElement
		/// but without an axis flag. Labels are generated only for visible axes whose MajorTickMark
		/// is not None, and a single pen is recolored per axis.
		/// </summary>
		internal static void DrawXYZTickMark( Graphics3D plot, Graphics g, XYAxis axisX, XYAxis axisY, XYZAxis axisZ, float tickness ){
			
			Point p1,p2;

			Pen threeDPen= new Pen( Color.Black );
			Box3D world3DBound = plot.World3DBound;
			float ltv;
			AxisLabels xLabels,yLabels,zLabels;
			int i ;
			// X Axis
			if( axisX.Style.Visible ){
				if( axisX.Style.MajorTickMark != TickMarks.None ){
					// X軸にそったLabelを作成
					threeDPen.Color = axisX.Style.Color;
					// Generated after the pen color is set and disposed right after the loop, so
					// each axis holds its labels only while its ticks are drawn.
					xLabels = axisX.GenerateLabel();
					if( xLabels != null ){
						// Tick X
						for( i = 0 ; i < xLabels.Count ; i ++){
							ltv = xLabels[i].Location.X;
							p1 = plot.World2Screen( ltv, world3DBound.Bottom, world3DBound.Location.Z );		// Xの位置、Behind
							p2 = plot.World2Screen( ltv, world3DBound.Bottom, world3DBound.Location.Z - tickness );
							g.DrawLine( threeDPen, p1, p2 );

							p1 = plot.World2Screen( ltv, world3DBound.Location.Y, world3DBound.Behind);		// Xの位置、Behind
							p2 = plot.World2Screen( ltv, world3DBound.Location.Y - tickness, world3DBound.Behind );
							g.DrawLine( threeDPen, p1, p2 );
						}
						xLabels.Dispose();
					}
				}
			}
			// Y Axis
			if( axisY.Style.Visible ){
				if( axisY.Style.MajorTickMark != TickMarks.None ){
					// Y軸にそったLabelを作成
					threeDPen.Color = axisY.Style.Color;
					yLabels = axisY.GenerateLabel();
					if( yLabels != null ){
						// Tick Y
						for( i = 0 ; i < yLabels.Count ; i ++){
							ltv = yLabels[i].Location.Y;
							p1 = plot.World2Screen( world3DBound.Left, ltv, world3DBound.Behind );		
							p2 = plot.World2Screen( world3DBound.Left-tickness, ltv, world3DBound.Behind );
							g.DrawLine( threeDPen, p1, p2 );

							p1 = plot.World2Screen( world3DBound.Right, ltv, world3DBound.Front );		
							p2 = plot.World2Screen( world3DBound.Right, ltv, world3DBound.Front-tickness );
							g.DrawLine( threeDPen, p1, p2 );
						}
						yLabels.Dispose();
					}
				}
			}
			// Z Axis
			if( axisZ.Style.Visible ){
				if( axisZ.Style.MajorTickMark != TickMarks.None ){
					// Z 軸にそったラベルを作成
					threeDPen.Color = axisZ.Style.Color;
					zLabels = axisZ.GenerateLabel();
					if( zLabels != null ){
						// Tick Z
						for( i = 0 ; i < zLabels.Count ; i ++){
							// As in the full drawing routine, Location.X holds the Z position for
							// Z labels.
							ltv = zLabels[i].Location.X;
							p1 = plot.World2Screen( world3DBound.Left, world3DBound.Bottom, ltv  );		
							p2 = plot.World2Screen( world3DBound.Left-tickness, world3DBound.Bottom, ltv );
							g.DrawLine( threeDPen, p1, p2 );

							p1 = plot.World2Screen( world3DBound.Right, world3DBound.Top, ltv );		
							p2 = plot.World2Screen( world3DBound.Right, world3DBound.Top-tickness, ltv );
							g.DrawLine( threeDPen, p1, p2 );
						}
						zLabels.Dispose();
					}
				}
			}
			// The single pen shared by all three axes is released after the last one.
			threeDPen.Dispose();
		}
		
		#endregion
	}
}
