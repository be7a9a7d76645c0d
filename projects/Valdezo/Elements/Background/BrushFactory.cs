/*
 * Wraps the System.Drawing gradient brush constructors in static MakeBrush overloads that return
 * them typed as Brush. Path-gradient overloads build the brush from points or a GraphicsPath, then
 * set the centre colour, the centre point from brabeRen and the surround colours. Linear-gradient
 * overloads build the brush from two points or a rectangle, and some of them set WrapMode. The
 * caller owns each returned brush and must dispose it.
 */
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Background
{
	public class BrushFactory
	{
		/// <summary>
		/// Holds no state; each MakeBrush overload is static, so no instance is needed to call
		/// them.
		/// </summary>
		public BrushFactory()
		{
		}
		///<summary>
		/// creates a PathGradintBrush
		///</summary>
		public static Brush MakeBrush(Point[] path,Color centerColor,Point brabeRen, Color[] surroundColors)
		{
			PathGradientBrush brush=new PathGradientBrush(path);
			brush.CenterColor = centerColor;
			// brabeRen converts implicitly from Point to PointF, so the centre is set in whole
			// units even for the PointF path overloads.
			brush.CenterPoint = brabeRen;
			// Surround colours pair with the path points in order. Supplying more colours than
			// points makes this setter throw ArgumentException.
			brush.SurroundColors = surroundColors;
			return brush;	
		}
		///<summary>
		/// creates a PathGradintBrush
		///</summary>
		public static Brush MakeBrush(PointF[] path,Color centerColor,Point brabeRen, Color[] surroundColors)
		{
			PathGradientBrush brush=new PathGradientBrush(path);
			brush.CenterColor = centerColor;
			brush.CenterPoint = brabeRen;
			brush.SurroundColors = surroundColors;
			return brush;	
		}
		///<summary>
		/// creates a PathGradintBrush
		///</summary>
		public static Brush MakeBrush(Point[] path,Color centerColor,Point brabeRen, Color[] surroundColors, WrapMode wrapmode)
		{
			// Here the wrap mode goes to the constructor, whereas the linear overloads set it
			// after construction.
			PathGradientBrush brush=new PathGradientBrush(path,wrapmode);
			brush.CenterColor = centerColor;
			brush.CenterPoint = brabeRen;
			brush.SurroundColors = surroundColors;
			return brush;	
		}
		///<summary>
		/// creates a PathGradintBrush
		///</summary>
		public static Brush MakeBrush(PointF[] path,Color centerColor,Point brabeRen, Color[] surroundColors, WrapMode wrapmode)
		{
			PathGradientBrush brush=new PathGradientBrush(path,wrapmode);
			brush.CenterColor = centerColor;
			brush.CenterPoint = brabeRen;
			brush.SurroundColors = surroundColors;
			return brush;	
		}
		///<summary>
		/// creates a PathGradintBrush
		///</summary>
		public static Brush MakeBrush(GraphicsPath path,Color centerColor,Point brabeRen, Color[] surroundColors)
		{
			// The path's points form the outline, so the surround colours pair with those points.
			PathGradientBrush brush=new PathGradientBrush(path);
			brush.CenterColor = centerColor;
			brush.CenterPoint = brabeRen;
			brush.SurroundColors = surroundColors;
			return brush;	
		}

		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(Point p1,Point p2,Color startColor, Color endColor)
		{
			// Colours run from p1 to p2 and repeat beyond them under the default tiled wrap.
			LinearGradientBrush brush=new LinearGradientBrush(p1,p2, startColor, endColor);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(PointF p1,PointF p2,Color startColor, Color endColor)
		{
			LinearGradientBrush brush=new LinearGradientBrush(p1,p2, startColor, endColor);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(Point p1,Point p2,Color startColor, Color endColor, WrapMode wrapmode)
		{
			LinearGradientBrush brush=new LinearGradientBrush(p1,p2, startColor, endColor);
			// Applied after construction. LinearGradientBrush rejects WrapMode.Clamp with an
			// ArgumentException.
			brush.WrapMode=wrapmode;
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(PointF p1,PointF p2,Color startColor, Color endColor, WrapMode wrapmode)
		{
			LinearGradientBrush brush=new LinearGradientBrush(p1,p2, startColor, endColor);
			brush.WrapMode=wrapmode;
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(Rectangle r, Color startColor, Color endColor, LinearGradientMode linearGradientMode)
		{
			// The mode sets the gradient direction across the rectangle; ForwardDiagonal, for
			// example, runs from top-left to bottom-right.
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, linearGradientMode);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(RectangleF r, Color startColor, Color endColor, LinearGradientMode linearGradientMode)
		{
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, linearGradientMode);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(Rectangle r, Color startColor, Color endColor, float angle)
		{
			// angle is in degrees, measured clockwise from the x-axis.
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, angle);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(RectangleF r, Color startColor, Color endColor, float angle)
		{
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, angle);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(Rectangle r, Color startColor, Color endColor, float angle, bool scale)
		{
			// When scale is true, the angle is affected by the brush's transform.
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, angle, scale);
			return brush;	
		}
		///<summary>
		/// creates a LinearGradientBrush
		///</summary>
		public static Brush MakeBrush(RectangleF r, Color startColor, Color endColor, float angle, bool scale)
		{
			LinearGradientBrush brush=new LinearGradientBrush(r, startColor, endColor, angle, scale);
			return brush;	
		}
	}
}
