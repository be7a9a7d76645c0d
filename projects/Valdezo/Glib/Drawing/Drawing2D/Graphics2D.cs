/*
 * Maps points between a world rectangle and a pixel viewport, and draws pseudo-3D chart shapes
 * with GDI+: boxes, cylinders, ribbons, stepped and curved areas, and doughnut rings. Each shape
 * gets its back by copying its front, moved right by depth.Width and up by depth.Height.
 * World2Screen and Screen2World combine the viewport, world and clip rectangles and an optional
 * Matrix with the base type's clipping and inversion flags. Many Fill and Draw methods come in
 * three forms: solid colours with an optional outline, zOrder percentages that place a slab within
 * the full depth, and a BackgroundStyle that paints each face before a gray tint and a border.
 * Faces are painted in a fixed order per shape, so later faces cover earlier ones. The GetView3D
 * and Get*Segment methods return matching GraphicsPath outlines of single shapes or segments,
 * which the caller then owns.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Text;
using Valdezo.Glib.Drawing.Drawing3D;
using Valdezo.Elements.Background;
using Valdezo.Advanced;

namespace Valdezo.Glib.Drawing.Drawing2D
{
	/// <summary>
	/// Drawing tool class that provides a 2D plane
	/// that can perform drawing functions
	/// </summary>
	public partial class Graphics2D : Plot, IDisposable
	{

		/// <summary>
		/// Pixel rectangle that World2Screen maps into and Screen2World maps out of. The inversion
		/// flags decide whether a pixel is measured from its Left or Right edge and from its Top or
		/// Bottom edge.
		/// </summary>
		Rectangle viewportBound; //The screen coordinates
		/// <summary>
		/// World rectangle matched to the whole viewport when clipping is off. InitView sets it to
		/// the unit square (0,0,1,1).
		/// </summary>
		RectangleF worldBound; //The world coordinates
		/// <summary>
		/// Takes the place of worldBound when the base type's clipping flag is on: world points are
		/// clamped into it, and it supplies the origin and scale of the mapping.
		/// </summary>
		RectangleF clipBound; //Clipping bound
		/// <summary>
		/// Optional Matrix applied to a world point after any clamping and before scaling to
		/// pixels. Dispose releases it.
		/// </summary>
		Matrix transform; // Optional point transform
		SizeF nPixel;     // Pixel Conversion

		//####################################################
		//# Constructor
		//####################################################
		public Graphics2D() 
		{
		}

		/// <summary>
		/// Sets up the mapper for a pixel rectangle through InitView. The parameterless constructor
		/// leaves every bound empty, so conversions divide by zero-sized bounds until ViewportBound
		/// and WorldBound are assigned.
		/// </summary>
		public Graphics2D(Rectangle bound)
		{
			InitView(bound);
		}

		/// <summary>
		/// The Viewport Bound which contains device coodinate information
		/// </summary>
		public override Rectangle ViewportBound
		{
			// Assigning only stores the rectangle. Nothing is cached or recomputed, because each
			// conversion reads the bounds again on every call.
			get{ return viewportBound; }
			set{ viewportBound = value; }

		}

		/// <summary>
		/// World window bound which contians device independent coordinates
		/// </summary>
		public override RectangleF WorldBound
		{
			// Plain storage, like ViewportBound. Changing the world window takes effect on the
			// next World2Screen or Screen2World call.
			get{ return worldBound; }
			set{ worldBound = value; }
		}

		/// <summary>
		/// Set the area where the plot will be in within the bound limit
		/// </summary>
		public override RectangleF ClipBound
		{
			// Consulted only when clipping is on. Its width and height become divisors in
			// World2Screen, so a zero-sized clip bound gives infinite scales rather than an
			// exception.
			get { return clipBound; }
			set { clipBound = value; }
		}

		public Matrix Transform
		{
			// Both World2Screen point overloads apply this Matrix when it is non-null, but
			// Screen2World does not. Dispose disposes whatever Matrix is held here, so ownership
			// of an assigned matrix passes to this object.
			get{ return transform; }
			set{ transform = value; }
		}

		//Actual Disposing
		public void Dispose()
		{
			// Releases only the transform Matrix. Graphics objects, pens and styles passed into
			// the drawing methods stay with their callers.
			if( transform != null)
				transform.Dispose();
			
		}

		//Initiate the ViewPort.
		private void InitView(Rectangle bound)
		{
			// Resets the world window to the unit square and hands viewport setup to the base
			// type's Viewport, with world ranges 0 to 1 on both axes and the rectangle's last
			// pixel, (Right - 1, Bottom - 1), as the far corner. For example, a 200 by 100 bound
			// at the origin passes (199, 99).
			WorldBound = new RectangleF(0, 0, 1, 1);
			Viewport(0.0, 1.0, 0.0, 1.0, new PointF(bound.Right - 1, bound.Bottom - 1));

		}

		
		/// <summary>
		/// Clamps pt into clip one axis at a time, treating Left/Top as minimums and Right/Bottom
		/// as maximums. Returns false when any coordinate had to move and true when the point was
		/// already inside; points on an edge count as inside. Example: clip (0,0,10,10) and pt
		/// (12,-3) become (10,0), and the method returns false.
		/// </summary>
		private bool Clip2D(RectangleF clip, ref PointF pt)
		{
			bool visible = true;
			if (pt.X < clip.Left)
			{
				pt.X = clip.Left;
				visible = false;
			}
			if (pt.Y < clip.Top)
			{
				pt.Y = clip.Top;
				visible = false;
			}
			if (pt.X > clip.Right)
			{
				pt.X = clip.Right;
				visible = false;
			}
			if (pt.Y > clip.Bottom)
			{
				pt.Y = clip.Bottom;
				visible = false;
			}
			return visible;
		}


		//####################################################
		//# Transform Functions
		//####################################################

		// Transform from World to Screen Coordinates.
		public override Point World2Screen(PointF pt)
		{
			// Maps a world point to pixels in these steps: pick the origin and per-axis scale from
			// worldBound (or from clipBound after clamping the point, when clipping is on), apply
			// the optional Matrix, subtract the origin, scale and round. The result is then
			// measured from the viewport edge chosen by the inversion flags. Example: world
			// (0,0,1,1), viewport (0,0,200,100) and point (0.5,0.25) give scale (200,100), vx 100
			// and vy 25, and with no inversion the result is (100,75).
			PointF[] localPT = new PointF[1];
			localPT[0] = pt;
		
			// Scale is pixels per world unit. ViewportBound.Width is an int divided by a float, so
			// the division is floating point, and a zero world width yields infinity rather than
			// throwing.
			SizeF scale = new SizeF(0, 0);
			PointF offset;

			if (!clipping)
			{
				offset = new PointF(worldBound.Left, worldBound.Top);
				scale = new SizeF(ViewportBound.Width / WorldBound.Width,
					ViewportBound.Height / WorldBound.Height);
			}
		   else
			{
				// The clamp's visibility result is discarded here. The overload with a ref flag
				// reports it. The clamp acts on the untransformed point.
				Clip2D(clipBound, ref localPT[0]);
				offset = new PointF(clipBound.Left, clipBound.Top);
				scale = new SizeF(ViewportBound.Width / clipBound.Width,
					ViewportBound.Height / clipBound.Height);
			}
			// The Matrix transforms the point after clamping, and its output is not clamped again.
			// The origin and scale above are not transformed.
			if (transform != null)
				Transform.TransformPoints(localPT);

			int vx, vy;
			// Convert.ToInt32 rounds to the nearest integer, with halves going to even, and throws
			// OverflowException when the scaled value is NaN or outside the int range. The catch
			// then falls back to a cast, which truncates toward zero instead of rounding.
			try
			{
				vx = Convert.ToInt32(scale.Width * (localPT[0].X - offset.X));
				vy = Convert.ToInt32(scale.Height * (localPT[0].Y - offset.Y));
			}
			catch
			{
				vx = (int)(scale.Width * (localPT[0].X - offset.X));
				vy = (int)(scale.Height * (localPT[0].Y - offset.Y));
			}

			// Horizontal inversion measures vx leftward from Right; otherwise vx runs rightward
			// from Left. Vertical inversion measures vy downward from Top; otherwise vy runs
			// upward from Bottom, so by default larger world Y appears higher on screen. Example
			// with viewport (0,0,200,100), vx 100 and vy 25: no flags give (100,75), both flags
			// give (100,25).
			if (this.HorizontalInvert == true && this.VerticalInvert == true)
				return new Point(ViewportBound.Right - vx, ViewportBound.Top + vy);
			else if (this.HorizontalInvert == true && this.VerticalInvert == false)
				return new Point(ViewportBound.Right - vx, ViewportBound.Bottom - vy);
			else if (this.HorizontalInvert == false && this.VerticalInvert == true)
				return new Point(ViewportBound.Left + vx, ViewportBound.Top + vy);
			else return new Point(ViewportBound.Left + vx, ViewportBound.Bottom - vy);
		}

		// Transform from World to Screen Coordinates.
		public Point World2Screen(PointF pt, ref bool visible)
		{
			// Same mapping as World2Screen(PointF), but also reports through visible whether the
			// point fitted. With clipping off, visible is always set to true. With clipping on, it
			// is false when Clip2D had to clamp, and the returned pixel then lies on the clip
			// edge.
			PointF[] localPT = new PointF[1];
			SizeF scale = new SizeF(0, 0);
			PointF offset;

			if (!clipping)
			{
				localPT[0] = pt;
				visible = true;
				offset = new PointF(worldBound.Left, worldBound.Top);
				scale = new SizeF(ViewportBound.Width / WorldBound.Width,
					ViewportBound.Height / WorldBound.Height);
			}
			else
			{
				localPT[0] = pt;
				// Example: clipBound (0,0,1,1) and point (1.5,0.5) clamp to (1,0.5), so visible
				// becomes false.
				visible = Clip2D(clipBound, ref localPT[0]);
				offset = new PointF(clipBound.Left, clipBound.Top);
				scale = new SizeF(ViewportBound.Width / clipBound.Width,
					ViewportBound.Height / clipBound.Height);

			}
			if (transform != null)
				Transform.TransformPoints(localPT);

			int vx, vy;
			try
			{
				vx = Convert.ToInt32(scale.Width * (localPT[0].X - offset.X));
				vy = Convert.ToInt32(scale.Height * (localPT[0].Y - offset.Y));

			}
			catch
			{
				vx = (int)(scale.Width * (localPT[0].X - offset.X));
				vy = (int)(scale.Height * (localPT[0].Y - offset.Y));
			}

			if (this.HorizontalInvert == true && this.VerticalInvert == true)
				return new Point(ViewportBound.Right - vx, ViewportBound.Top + vy);
			else if (this.HorizontalInvert == true && this.VerticalInvert == false)
				return new Point(ViewportBound.Right - vx, ViewportBound.Bottom - vy);
			else if (this.HorizontalInvert == false && this.VerticalInvert == true)
				return new Point(ViewportBound.Left + vx, ViewportBound.Top + vy);
			else return new Point(ViewportBound.Left + vx, ViewportBound.Bottom - vy);
		}


		/// <summary>
		/// Transform from World to Screen Coordinates.
		/// </summary>
		/// <param name="x">The x-coordinate</param>
		/// <param name="y">The  y-coordinate</param>
		/// <returns>Coordinate in the device</returns>
		public override Point World2Screen(float x, float y)
		{
			// Wraps the coordinates in a PointF so clipping, the Matrix and inversion are handled
			// by World2Screen(PointF). No visibility flag is reported.
			PointF pt = new PointF(x, y);
			return World2Screen(pt);
		}


		//again, refer to World2Screen
		public PointF Screen2World(PointF pt)
		{
			// Inverse of World2Screen: the pixel's offset from the viewport's Left/Top, times
			// world units per pixel, measured from the world edge chosen by the inversion flags.
			// The Matrix is not applied. Example: world (0,0,1,1), viewport (0,0,200,100) and
			// pixel (100,75) give scale (0.005,0.01), x = 0 + 0.5 = 0.5 and y = 1 - 0.75 = 0.25,
			// undoing the World2Screen example.
			PointF[] localPT = new PointF[1];
			SizeF scale = new SizeF(0, 0);
			PointF offset;

			if (!clipping)
			{
				localPT[0] = pt;
				offset = new PointF(viewportBound.Left, viewportBound.Top);
				scale = new SizeF(WorldBound.Width / ViewportBound.Width,
					WorldBound.Height / ViewportBound.Height);
			}
			else
			{
				localPT[0] = pt;
				// With clipping on, the pixel point is clamped against the viewport bound, which
				// is in pixels.
				Clip2D(viewportBound, ref localPT[0]);

				offset = new PointF(viewportBound.Left, viewportBound.Top);
				// With clipping on, world units per pixel come from clipBound's size, while the
				// returned point is still measured from WorldBound's edges below.
				scale = new SizeF(clipBound.Width / ViewportBound.Width,
					clipBound.Height / ViewportBound.Height);
			}

			// These are the same four inversion cases as World2Screen, mirrored. Horizontal
			// inversion subtracts from WorldBound.Right, and the default vertical case subtracts
			// from WorldBound.Bottom, so pixel rows further down give smaller world Y.
			if (this.HorizontalInvert == true && this.VerticalInvert == true)
				return new PointF(WorldBound.Right - scale.Width * (localPT[0].X - offset.X),
					WorldBound.Top + scale.Height * (localPT[0].Y - offset.Y));
			else if (this.HorizontalInvert == true && this.VerticalInvert == false)
				return new PointF(WorldBound.Right - scale.Width * (localPT[0].X - offset.X),
					WorldBound.Bottom - scale.Height * (localPT[0].Y - offset.Y));
			else if (this.HorizontalInvert == false && this.VerticalInvert == true)
				return new PointF(WorldBound.Left + scale.Width * (localPT[0].X - offset.X),
					WorldBound.Top + scale.Height * (localPT[0].Y - offset.Y));
			else return new PointF(WorldBound.Left + scale.Width * (localPT[0].X - offset.X),
					 WorldBound.Bottom - scale.Height * (localPT[0].Y - offset.Y));
		}


		/// <summary>
		/// Draws both world axes as black one-pixel lines with arrowheads at each end: X along
		/// world y = 0 from WorldBound.Left to Right, and Y along world x = 0 from Top to Bottom.
		/// Endpoints go through World2Screen, so clipping, the Matrix and inversion apply.
		/// Anti-aliasing is switched on for g and left on after the call.
		/// </summary>
		public void DrawAxis(Graphics g)
		{
			Point p1 = new Point(0, 0);
			Point p2 = new Point(0, 0);
			PointF[] vertex = new PointF[5];

			// This pen is disposed once both axes are drawn.
			Pen pen = new Pen(Color.Black, 1);
			pen.StartCap = LineCap.ArrowAnchor;
			pen.EndCap = LineCap.ArrowAnchor;
			g.SmoothingMode = SmoothingMode.AntiAlias;

			// With clipping on and y = 0 outside clipBound, World2Screen clamps both endpoints, so
			// the axis is drawn along the clip edge instead.
			p1 = World2Screen(new PointF(WorldBound.Left,0));
			p2 = World2Screen(new PointF(WorldBound.Right,0));
			g.DrawLine(pen,p1,p2);

			p1 = World2Screen(new PointF(0,WorldBound.Top));
			p2 = World2Screen(new PointF(0,WorldBound.Bottom));
			g.DrawLine(pen,p1,p2);
			pen.Dispose();
		
		}	
		
		//---------------------------------------------------------
		//Fill Perspective Box
		/// <summary>
		/// Drawing a Perspective Box.
		/// </summary>
		/// <param name="g">Device context where you gonna draw</param>
		/// <param name="front">and front bound, meaning the default bound of the</param>
		/// <param name="depth">The width and height - size among the front and back box</param>
		/// <param name="fillColor">The box filling color</param>
		/// <param name="borderColor">The box border color</param>
		/// <param name="outLine">` the border should be outline the shape or not</param>
		public void FillPerspectiveBox(Graphics g,RectangleF front,SizeF depth, Color fillColor,Color borderColor,bool outLine)
		{
			//make back rectangle sychronosly
			RectangleF back = front;
			// The back face is the front rectangle moved right by depth.Width and up by
			// depth.Height, since screen Y decreases upward. Example: front (0,50,40,30) with
			// depth (10,6) gives back (10,44,40,30).
			back.X += depth.Width;
			back.Y -= depth.Height;
			
			// One brush is recoloured for each face from Wall.GetSideColor. Faces are painted
			// bottom, back, left, right, front, top, so a later face covers earlier ones where
			// they overlap; reordering changes which faces show through.
			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Bottom));
			// Each outline is drawn right after its own fill, so later fills can cover parts of
			// earlier outlines, just as they cover earlier faces.
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Bottom));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Back));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Back));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Left));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Left));

			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Right));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Right));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Front);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Front));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Front));

			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Top));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Top));

			pen.Dispose();
			brush.Dispose();

		}

		/// <summary>
		/// fromZOrder and toZOrder are percentages of depth. Each must be within 0 to 100, and
		/// fromZOrder must be strictly below toZOrder; otherwise ArgumentException is thrown. The
		/// slab begins at from% of the depth and reaches to% of it.
		/// </summary>
		public void FillPerspectiveBox(Graphics g, RectangleF frontBound, float fromZOrder, float toZOrder, 
			SizeF depth, Color fillColor, Color borderColor, bool outLine)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");


			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				// Example: depth (20,10), from 25 and to 75. The front moves by (5,-2.5), and the
				// back moves a further (10,-5), so it sits at 75% of the full depth. The guard
				// only skips a zero shift.
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			// The face order and per-face shading match the full-depth overload above, now applied
			// to the slab's front and back.
			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Bottom));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Bottom));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Back));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Back));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Left));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Left));

			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Right));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Right));
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Front);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Front));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Front));

			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			g.FillPolygon(brush,Wall.GetSideRectangle(front,back,WallSide.Top));
			if(outLine)g.DrawPolygon(pen,Wall.GetSideRectangle(front,back,WallSide.Top));

			pen.Dispose();
			brush.Dispose();
		}



		/// <summary>
		/// Slab geometry matches the colour overload. Each face is painted by
		/// fillStyle.ApplyBackgroundStyle, then tinted with a translucent gray shaded by
		/// Wall.GetSideColor, then edged by fillStyle.BorderObject using fillStyle.Alpha.
		/// </summary>
		public void FillPerspectiveBox(Graphics g, BackgroundStyle fillStyle, RectangleF frontBound, float fromZOrder,
			float toZOrder,SizeF depth)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");


			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);
           
			// This four-point array is replaced by each Wall.GetSideRectangle result below, so its
			// initial contents are never drawn.
			PointF[] vertexs = new PointF[4];	

			// The tint base is gray at alpha 80 regardless of fillStyle, so the side shading looks
			// the same whatever style paints the faces.
			Color fill = Color.FromArgb(80,Color.Gray);

			SolidBrush brush = new SolidBrush(fill);
			brush.Color = Wall.GetSideColor(fill,WallSide.Bottom);
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Bottom);
			
            // Order per face: the style fill, then the tint over it, then the border over both.
            // Moving the border earlier would let the tint cover it.
            fillStyle.ApplyBackgroundStyle(g,vertexs);
            
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			brush.Color = Wall.GetSideColor(fill,WallSide.Back);
			vertexs= Wall.GetSideRectangle(front,back,WallSide.Back);
			
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			
			brush.Color = Wall.GetSideColor(fill,WallSide.Left);
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Left);
			
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			brush.Color = Wall.GetSideColor(fill,WallSide.Right);
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Right);
			
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			
			// The front face receives the style and border but no gray tint, unlike the other five
			// faces, so it shows the style's own colours.
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Front);
			
            fillStyle.ApplyBackgroundStyle(g,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			
			brush.Color = Wall.GetSideColor(fill,WallSide.Top);
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Top);
			
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			brush.Dispose();

		}

		/// <summary>
		/// Same geometry and face order as the BackgroundStyle box above, except that the front
		/// face is tinted too, so all six faces get the gray side shade between the style fill and
		/// the border.
		/// </summary>
		public void FillPerspectiveBoxSingleShadow(Graphics g, BackgroundStyle fillStyle, RectangleF frontBound, float fromZOrder,
			float toZOrder,SizeF depth)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");


			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);
           
			PointF[] vertexs;

			Color fill = Color.FromArgb(80,Color.Gray);

			SolidBrush brush = new SolidBrush(fill);
			// Each face repeats the same four steps: fetch its polygon, set the shaded tint, apply
			// the style, fill the tint, then draw the border.
			vertexs = Wall.GetSideRectangle(front,back,WallSide.Bottom);
			brush.Color = Wall.GetSideColor(fill,WallSide.Bottom);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			
			vertexs= Wall.GetSideRectangle(front,back,WallSide.Back);
			brush.Color = Wall.GetSideColor(fill,WallSide.Back);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			vertexs = Wall.GetSideRectangle(front,back,WallSide.Left);
			brush.Color = Wall.GetSideColor(fill,WallSide.Left);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			vertexs = Wall.GetSideRectangle(front,back,WallSide.Right);
			brush.Color = Wall.GetSideColor(fill,WallSide.Right);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			vertexs = Wall.GetSideRectangle(front,back,WallSide.Front);
			brush.Color = Wall.GetSideColor(fill,WallSide.Front);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			vertexs = Wall.GetSideRectangle(front,back,WallSide.Top);
			brush.Color = Wall.GetSideColor(fill,WallSide.Top);
            fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
		
			brush.Dispose();

		}



		//-------------------------------------------------------------
		//Fill Perspective -- Cylinder

		public void FillCylinder(Graphics g,RectangleF front,SizeF depth, Color fillColor,Color borderColor,bool outLine)
		{
			//make back rectangle sychronosly
			if(front.Width <= 0 || front.Height <= 0)return;

			// Returns without drawing when the front rectangle's width or height is zero or
			// negative. The back is the front moved by the full depth, as for boxes.
			RectangleF back = front;
			back.X += depth.Width;
			back.Y -= depth.Height;
			RectangleF smallFront;
			RectangleF smallBack;
			GraphicsPath path = new GraphicsPath();
			
			// The end ellipses are as wide as the front and as tall as depth.Height, centred
			// horizontally halfway between front and back. Example: front (0,50,40,30) and depth
			// (10,6) give back (10,44,...). smallBack is then (5,44,40,6), spanning y 44 to 50,
			// and smallFront is (5,74,40,6), ending at the front's bottom, 80.
			smallBack = new RectangleF((front.X + back.X)/2f,back.Location.Y,front.Width,front.Y - back.Y);
			smallFront = new RectangleF(new PointF((front.X + back.X) /2f,back.Bottom),new SizeF(front.Width,front.Y - back.Y));

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

			// The bottom ellipse comes first, with the Bottom side shade, so the body painted next
			// covers its upper half.
			path.AddEllipse(smallFront);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			// Body outline: the lower half of the top ellipse (GDI+ angles run clockwise, so 0 to
			// 180 passes its bottom point), a line down the left side, then the lower half of the
			// bottom ellipse traced back rightward with a negative sweep. CloseFigure supplies the
			// right side.
			path.AddArc(smallBack,0,180);
			// The line ends at the left point of smallFront, halfway between the front and back
			// bottoms; in the example that is (5,77).
			path.AddLine(path.GetLastPoint(),new PointF((front.X + back.X)/2f,(front.Bottom + back.Bottom)/2f));
			path.AddArc(smallFront,180,-180);			
			path.CloseFigure();

			brush.Color = fillColor;           
			g.FillPath(brush,path);
			// The gradient shadow is laid over the plain body fill before the outline, so the
			// outline stays on top.
			FillCylinderShadow(g,front,path);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			path.AddEllipse(smallBack);
			// The top ellipse is painted last, with the Top shade, so it covers the body's upper
			// edge.
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen, path);

			path.Dispose();
			brush.Dispose();
			pen.Dispose();
		}

		/// <summary>
		/// Percentages are validated first and throw. An empty front rectangle then returns
		/// silently. Geometry matches the full-depth cylinder, with the slab placed by zOrder.
		/// </summary>
		public void FillCylinder(Graphics g,RectangleF frontBound, float fromZOrder, float toZOrder,SizeF depth, Color fillColor,Color borderColor,bool outLine)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			RectangleF smallFront;
			RectangleF smallBack;
			GraphicsPath path = new GraphicsPath();
			
			// The ellipse height front.Y - back.Y equals depth.Height * (to - from) / 100. For
			// example, depth height 10 with from 25 and to 75 gives 5.
			smallBack = new RectangleF((front.X + back.X)/2f,back.Location.Y,front.Width,front.Y - back.Y);
			smallFront = new RectangleF(new PointF((front.X + back.X) /2f,back.Bottom),new SizeF(front.Width,front.Y - back.Y));

			SolidBrush brush = new SolidBrush(fillColor);

			Pen pen = new Pen(borderColor);

			path.AddEllipse(smallFront);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			path.AddArc(smallBack,0,180);
			path.AddLine(path.GetLastPoint(),new PointF((front.X + back.X)/2f,(front.Bottom + back.Bottom)/2f));
			path.AddArc(smallFront,180,-180);			
			path.CloseFigure();

			brush.Color = fillColor;           
			g.FillPath(brush,path);
			FillCylinderShadow(g,front,path);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			path.AddEllipse(smallBack);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen, path);

			path.Dispose();
			brush.Dispose();
			pen.Dispose();
		}




		/// <summary>
		/// The bottom ellipse, body and top ellipse are each painted by the style and edged by
		/// BorderObject. The body also gets the gradient shadow, and only the top ellipse gets the
		/// alpha 80 gray tint.
		/// </summary>
		public void FillCylinder(Graphics g, BackgroundStyle fillStyle, RectangleF frontBound, float fromZOrder,
			float toZOrder,SizeF depth)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			RectangleF smallFront;
			RectangleF smallBack;
			GraphicsPath path = new GraphicsPath();
			
			smallBack = new RectangleF((front.X + back.X)/2f,back.Location.Y,front.Width,front.Y - back.Y);
			smallFront = new RectangleF(new PointF((front.X + back.X) /2f,back.Bottom),new SizeF(front.Width,front.Y - back.Y));

			path.AddEllipse(smallFront);
			// For each part the style fill comes first and the border last, so tints and shadows
			// drawn between them stay under the edge.
			fillStyle.ApplyBackgroundStyle(g,path);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);
			
			path.Reset();
			path.AddArc(smallBack,0,180);
			path.AddLine(path.GetLastPoint(),new PointF((front.X + back.X)/2f,(front.Bottom + back.Bottom)/2f));
			path.AddArc(smallFront,180,-180);			
			path.CloseFigure();

			fillStyle.ApplyBackgroundStyle(g,path);
			FillCylinderShadow(g,front,path);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);
			
			path.Reset();
			path.AddEllipse(smallBack);
			fillStyle.ApplyBackgroundStyle(g,path);
			// The top ellipse's gray tint uses its own brush, which is disposed immediately after
			// the fill.
			Color fill = Color.FromArgb(80,Color.Gray);
			SolidBrush smallBrush = new SolidBrush(fill);
			g.FillPath(smallBrush,path);
			smallBrush.Dispose();
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);

			path.Dispose();
		}

		//---Shadow---
		void FillCylinderShadow(Graphics g, RectangleF bound, GraphicsPath gp, bool horizontal)
		{
			// Overlays a translucent gradient from gray to white, both at alpha 100, across bound,
			// limited to gp's shape. Angle -180 runs the gradient across the width for upright
			// cylinders, and -90 runs it across the height for horizontal ones.
			// SetSigmaBellShape(0.7f) makes the blend reach white 70% of the way along and ease
			// back on both sides.
			float ang = -180;
			if(horizontal)ang = -90;

			LinearGradientBrush lgBrush = new LinearGradientBrush(bound,Color.FromArgb(100,Color.Gray),
				Color.FromArgb(100,Color.White),ang);
			lgBrush.SetSigmaBellShape(0.7f);
			g.FillPath(lgBrush,gp);
			lgBrush.Dispose();
		}

		void FillCylinderShadow(Graphics g, RectangleF bound, GraphicsPath gp)
		{
			// Uses the upright direction. Horizontal cylinders call the four-argument form with
			// true.
			FillCylinderShadow(g, bound, gp, false);
		}
		//---Horizontal CYlinder.
		public void FillHorizontalCylinder(Graphics g,RectangleF frontBound, float fromZOrder, float toZOrder,SizeF depth, Color fillColor,Color borderColor,bool outLine)
		{
			// A lying cylinder. Its end ellipses are as tall as the front rectangle and as wide as
			// the slab depth (back.Left - front.Left), with their top at the midpoint of front.Y
			// and back.Y. The left ellipse starts at front.X and the right one at front.Right.
			// Example: front (0,50,40,30), depth (10,6), zOrder 0 to 100 give smallBound
			// (0,47,10,30) and bigBound (40,47,10,30).
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			
			RectangleF bigBound;
			RectangleF smallBound;
			GraphicsPath path = new GraphicsPath();
			
			bigBound = new RectangleF(new PointF(front.Right,(front.Y+back.Y)/2f),new SizeF(back.Left - front.Left,front.Height));
			smallBound = new RectangleF(new PointF(front.X,(front.Y+back.Y)/2f),new SizeF(back.Left -  front.Left,front.Height));


			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

			// The left end comes first, with the Left shade, so the body covers its right half.
			path.AddEllipse(smallBound);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			// Body: the left half of the left ellipse from its bottom (90 degrees) round to its
			// top, a line along the top to (front.Right, midY), then the right half of the right
			// ellipse from its top (-90) to its bottom. CloseFigure joins the bottoms.
			path.AddArc(smallBound,90,180);
			path.AddLine(path.GetLastPoint(),new PointF(front.Right,(front.Y+ back.Y)/2f));

			path.AddArc(bigBound,-90,180);		
			path.CloseFigure();

			brush.Color = fillColor;           
			g.FillPath(brush,path);
			// Passing true runs the shadow gradient across the height, matching the lying
			// orientation.
			FillCylinderShadow(g,front,path,true);
			if(outLine)g.DrawPath(pen,path);
			
			path.Reset();
			path.AddEllipse(bigBound);
			
			// The right end is painted last, with the Right shade, covering the body's right edge.
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			g.FillPath(brush,path);
			if(outLine)g.DrawPath(pen, path);

			path.Dispose();
			brush.Dispose();
			pen.Dispose();
		}


		/// <summary>
		/// Each of the left end, body and right end is painted by the style and edged by
		/// BorderObject. The body also gets the horizontal gradient shadow, and only the right end
		/// gets the alpha 80 gray tint.
		/// </summary>
		public void FillHorizontalCylinder(Graphics g, BackgroundStyle fillStyle, RectangleF frontBound, float fromZOrder, 
			float toZOrder,SizeF depth)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			
			RectangleF bigBound;
			RectangleF smallBound;
			GraphicsPath path = new GraphicsPath();
			
			bigBound = new RectangleF(new PointF(front.Right,(front.Y+back.Y)/2f),new SizeF(back.Left - front.Left,front.Height));
			smallBound = new RectangleF(new PointF(front.X,(front.Y+back.Y)/2f),new SizeF(back.Left -  front.Left,front.Height));


			
			path.AddEllipse(smallBound);
			
            fillStyle.ApplyBackgroundStyle(g,path);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);
			
			path.Reset();
			path.AddArc(smallBound,90,180);
			path.AddLine(path.GetLastPoint(),new PointF(front.Right,(front.Y+ back.Y)/2f));

			path.AddArc(bigBound,-90,180);		
			path.CloseFigure();

			fillStyle.ApplyBackgroundStyle(g,path);
			FillCylinderShadow(g,front,path,true);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);
			
			path.Reset();
			path.AddEllipse(bigBound);
			
            fillStyle.ApplyBackgroundStyle(g,path);
			Color fill = Color.FromArgb(80,Color.Gray);
			SolidBrush smallBrush = new SolidBrush(fill);
			g.FillPath(smallBrush,path);
			smallBrush.Dispose();
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, path);

			path.Dispose();
		}


		//-----------------------------------------------------------
		public void FillPerspectiveLines(Graphics g, PointF[] points, Size depth,Color fillColor, 
			Color borderColor, bool outLine)
		{
			// Needs at least two points, otherwise ArgumentException. Builds a ribbon. backPoints
			// is the polyline reversed and moved by the full depth, so backPoints[ptLength - 1 -
			// k] is the back copy of points[k].
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			// Working on a copy leaves the caller's array untouched. This overload only reads
			// points.
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			// DetectDepth returns a new moved point. The PointF is passed by value, so the
			// assignments inside it never alter an array element.
			for(int i = 0; i < ptLength; i++)
				backPoints[i] = DetectDepth(backPoints[i],depth);

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

			// Segment i's face joins points[i] and points[i+1] to their back copies,
			// backPoints[ptLength-2-i] and backPoints[ptLength-1-i], as a closed quad. Example
			// with three points: segment 0 uses back indices 1 and 0's counterpart 2, i.e. the
			// copies of points[1] and points[0].
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				g.FillPolygon(brush,new PointF[4]{
                             points[i],
                             points[i+1],
                             backPoints[ptLength - 2 - i],
                             backPoints[ptLength - 1- i],
                         });
				if(outLine)g.DrawPolygon(pen,new PointF[4]{
                                 points[i],
                                 points[i+1],
                                 backPoints[ptLength - 2 - i],
                                 backPoints[ptLength - 1- i],
                             });
			}
			pen.Dispose();
			brush.Dispose();

		}
		
		/// <summary>
		/// The front row is moved by from% of depth and the reversed back row by to%. Each segment
		/// then gets a colour from fillColors and an optional outline.
		/// </summary>
		public void FillPerspectiveLines(Graphics g, PointF[] points, Size depth, float fromZOrder, 
			float toZOrder, Color borderColor, bool outLine, params Color[] fillColors)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

            //Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				// Example: depth (20,10), from 0 and to 50. The front row stays put and every back
				// point moves by (10,-5).
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}

			// fillColors needs at least one entry because fillColors[0] is read here. An empty
			// params array throws IndexOutOfRangeException.
			SolidBrush brush = new SolidBrush(fillColors[0]);
			Pen pen = new Pen(borderColor);

			for(int i = 0 ; i < ptLength - 1; i++)
			{
                
                
				// Segment 0 uses fillColors[0]. Segment i uses fillColors[i] while i is inside the
				// array, and later segments keep the last colour set. Example: two colours over
				// four segments give c0, c1, c1, c1.
				if(i>0 && i < fillColors.Length)
					brush.Color = fillColors[i];

				g.FillPolygon(brush,new PointF[4]{
                             fromPoints[i],
                             fromPoints[i+1],
                             toPoints[ptLength - 2 - i],
                             toPoints[ptLength - 1- i],
                         });
				if(outLine)g.DrawPolygon(pen,new PointF[4]{
                                 fromPoints[i],
                                 fromPoints[i+1],
                                 toPoints[ptLength - 2 - i],
                                 toPoints[ptLength - 1- i],
                             });
			}
			pen.Dispose();
			brush.Dispose();

		}


		/// <summary>
		/// Same slab rows as the colour overload. Each quad is painted by the style and edged by
		/// BorderObject, with no gray tint or side shading.
		/// </summary>
		public void FillPerspectiveLines(Graphics g, PointF[] points, Size depth, float fromZOrder, 
			float toZOrder, BackgroundStyle fillStyle)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

			//Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}
            
			for(int i = 0 ; i < ptLength - 1; i++)
			{
                
				PointF[] folding;
				folding = new PointF[4]{
										   fromPoints[i],
										   fromPoints[i+1],
										   toPoints[ptLength - 2 - i],
										   toPoints[ptLength - 1- i],
									   };

				fillStyle.ApplyBackgroundStyle(g,folding);
				fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, folding);
			}

		}
		//This is utilized for the inverted polygon.
		//to make very 3D like.
		PointF DetectDepth(PointF point, SizeF depth)
		{
			// Returns the point moved right by depth.Width and up by depth.Height, the offset that
			// turns a front point into its back copy. The assignments inside the constructor only
			// change the by-value parameter. Example: (10,20) with depth (8,4) gives (18,16).
			return new PointF(point.X = point.X + depth.Width,point.Y = point.Y - depth.Height);
		}

		internal static PointF MakeDepth(PointF point, SizeF depth)
		{
			// Static counterpart of DetectDepth with the same result, usable without an instance
			// from elsewhere in the assembly.
			return new PointF(point.X = point.X + depth.Width,point.Y = point.Y - depth.Height);
		}

		internal static PointF MakeDepth(PointF point, SizeF depth, float zOrder)
		{
			// Scales the depth by zOrder/100 before moving the point. Example: (10,20), depth
			// (8,4), zOrder 50 gives (14,18).
			return new PointF(point.X = point.X + depth.Width * (zOrder/100f),point.Y = point.Y - depth.Height * (zOrder/100f));
		}

		PointF DetectDepth(PointF point, SizeF depth, float zOrder)
		{
			// Instance counterpart of the zOrder MakeDepth. GenerateInvertedPoint and the
			// GetView3D methods use it to place points at a given percentage of depth.
			return new PointF(point.X = point.X + depth.Width * (zOrder/100f),point.Y = point.Y - depth.Height * (zOrder/100f));
		}

		public void FillPerspectiveStepLines(Graphics g, PointF[] points, Size depth,
			Color fillColor, Color borderColor, bool outLine)
		{
			// Needs at least two points. Each segment becomes a horizontal run at points[i]'s
			// height and a vertical rise at points[i+1]'s X, each extruded by the full depth.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			//[0] => front
			//[1] => back
			
            
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
				backPoints[i] = DetectDepth(backPoints[i],depth);

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
		
			PointF dummyPT1 = new PointF(0,0);
			PointF dummyPT2 = new PointF(0,0);
            
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				// dummyPT1 is the step corner on the front row: the next point's X with the
				// current point's Y. Example: points (0,10) and (5,20) give corner (5,10), a run
				// (0,10)-(5,10) and a rise (5,10)-(5,20).
				dummyPT1.X = points[i+1].X;
				dummyPT1.Y = points[i].Y;
                
				// dummyPT2 is the same corner on the back row, built from the back copies of
				// points[i+1] (for X) and points[i] (for Y).
				dummyPT2.X = backPoints[ptLength - 2 -i].X;
				dummyPT2.Y = backPoints[ptLength - 1 -i].Y;
				//---Top Primitive
				brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
				g.FillPolygon(brush,new PointF[4]{
                             points[i],
                             dummyPT1,
                             dummyPT2,
                             backPoints[ptLength - 1- i],
                         });                
				if(outLine)g.DrawPolygon(pen,new PointF[4]{
                                 points[i],
                                 dummyPT1,
                                 dummyPT2,
                                 backPoints[ptLength - 1 -i],
                             });
                
				//---Right Primitive
				brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
				g.FillPolygon(brush,new PointF[4]{
                             dummyPT1,
                             points[i+1],
                             backPoints[ptLength - 2 - i],
                             dummyPT2,
                         });
				if(outLine)g.DrawPolygon(pen,new PointF[4]{
                                 dummyPT1,
                                 points[i+1],
                                 backPoints[ptLength - 2 - i],
                                 dummyPT2,
                             });
			}
			pen.Dispose();
			brush.Dispose();

		}
		
		/// <summary>
		/// Rows are placed by zOrder as in FillPerspectiveLines. The colour for each segment is
		/// picked by the same rule, then shaded separately for the run and the rise through
		/// Wall.GetSideColor.
		/// </summary>
		public void FillPerspectiveStepLines(Graphics g, PointF[] points, Size depth,
			float fromZOrder, float toZOrder, Color borderColor, bool outLine, params Color[] fillColors)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");
			//[0] => front
			//[1] => back

			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

			//Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}

			SolidBrush brush = new SolidBrush(fillColors[0]);
			Pen pen = new Pen(borderColor);
			// fillColor holds the unshaded base colour, so both shades of a segment are derived
			// from it and not from the previous shade.
			Color fillColor = fillColors[0];

			PointF dummyPT1 = new PointF(0,0);
			PointF dummyPT2 = new PointF(0,0);
            
			for(int i = 0 ; i < ptLength - 1; i++)
			{
                
                // Same picking rule as FillPerspectiveLines: fillColors[0] for segment 0,
                // fillColors[i] while in range, otherwise the last colour picked.
                if(i>0 && i < fillColors.Length)
					fillColor = fillColors[i];

					dummyPT1.X = fromPoints[i+1].X;
					dummyPT1.Y = fromPoints[i].Y;
                
                dummyPT2.X = toPoints[ptLength - 2 -i].X;
                dummyPT2.Y = toPoints[ptLength - 1 -i].Y;
			    //---Top Primitive
			    brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			    g.FillPolygon(brush,new PointF[4]{
			                 fromPoints[i],
			                 dummyPT1,
			                 dummyPT2,
			                 toPoints[ptLength - 1- i],
			             });                
			    if(outLine)g.DrawPolygon(pen,new PointF[4]{
			                     fromPoints[i],
			                     dummyPT1,
			                     dummyPT2,
			                     toPoints[ptLength - 1 -i],
			                 });
                
			    //---Right Primitive
			    brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			    g.FillPolygon(brush,new PointF[4]{
			                 dummyPT1,
			                 fromPoints[i+1],
			                 toPoints[ptLength - 2 - i],
			                 dummyPT2,
			             });
			    if(outLine)g.DrawPolygon(pen,new PointF[4]{
			                     dummyPT1,
			                     fromPoints[i+1],
			                     toPoints[ptLength - 2 - i],
			                     dummyPT2,
			                 });
			}
			pen.Dispose();
			brush.Dispose();

		}



		/// <summary>
		/// Runs get the style and border. Rises get the style, then the alpha 80 gray tint, then
		/// the border, so rises and runs differ in tone.
		/// </summary>
		public void FillPerspectiveStepLines(Graphics g, PointF[] points, Size depth,
			float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");
			//[0] => front
			//[1] => back

			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

			//Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}
			PointF[] folding;
			PointF dummyPT1 = new PointF(0,0);
			PointF dummyPT2 = new PointF(0,0);
			Color fill = Color.FromArgb(80,Color.Gray);
			SolidBrush brush = new SolidBrush(fill);

			for(int i = 0 ; i < ptLength - 1; i++)
			{

				dummyPT1.X = fromPoints[i+1].X;
				dummyPT1.Y = fromPoints[i].Y;
                
				dummyPT2.X = toPoints[ptLength - 2 -i].X;
				dummyPT2.Y = toPoints[ptLength - 1 -i].Y;
				//---Top Primitive
				folding = new PointF[4]{
										   fromPoints[i],
										   dummyPT1,
										   dummyPT2,
										   toPoints[ptLength - 1- i],
									   };
                
                fillStyle.ApplyBackgroundStyle(g,folding);
                fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, folding);

				//---Right Primitive
				folding = new PointF[4]{
										   dummyPT1,
										   fromPoints[i+1],
										   toPoints[ptLength - 2 - i],
										   dummyPT2,
									   };
                
                fillStyle.ApplyBackgroundStyle(g,folding);
				g.FillPolygon(brush,folding);
                
                fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, folding);
			}

			brush.Dispose();

		}

		
		public void FillPerspectiveCurves(Graphics g, PointF[] points, float tension, Size depth,
			Color fillColor, Color borderColor, bool outLine)
		{
			// Curved ribbon. Each segment between points[i] and points[i+1] is sampled at 10
			// positions by GetCanonicalSegment on the front and back rows, and the two samplings
			// are joined into one closed strip per segment.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");
            
			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
				backPoints[i] = DetectDepth(backPoints[i],depth);

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

			GraphicsPath gp = new GraphicsPath();
			//Tension
			int resolution = 10;
			// pt1 to pt4 are the previous, start, end and next indices. They start at (0,0,1,2),
			// so the first segment uses its own start as the previous point. After each segment
			// the window slides by one, with the next index clamped to the last point. Example
			// with four points: (0,0,1,2), (0,1,2,3), (1,2,3,3).
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(points[pt1],points[pt2],points[pt3],points[pt4],tension,resolution));
				// Reverse makes the front samples run from end to start. The back samples then run
				// from start to end, and AddLines joins them. Without the reversal the strip would
				// cross itself.
				gp.Reverse();
				// backPoints[ptLength-1-k] is the back copy of points[k], so indexing through
				// ptLength-1 applies the same window to the back row.
				gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
					backPoints[ptLength-1 - pt2],
					backPoints[ptLength-1 - pt3],
					backPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				g.FillPath(brush,gp);
				if(outLine)g.DrawPath(pen,gp);
				// Reset empties the path after each strip, so every segment is filled and outlined
				// on its own.
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}
			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}
		
		/// <summary>
		/// Same strips as the solid overload, but with the front row moved by from% and the back
		/// row by to%. Each strip's colour is picked from fillColors.
		/// </summary>
		public void FillPerspectiveCurves(Graphics g, PointF[] points, float tension, Size depth,
			float fromZOrder, float toZOrder, Color borderColor, bool outLine, params Color[] fillColors)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

            //Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}

			SolidBrush brush = new SolidBrush(fillColors[0]);
			Pen pen = new Pen(borderColor);

			GraphicsPath gp = new GraphicsPath();
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(fromPoints[pt1],fromPoints[pt2],fromPoints[pt3],fromPoints[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(toPoints[ptLength-1 - pt1],
					toPoints[ptLength-1 - pt2],
					toPoints[ptLength-1 - pt3],
					toPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();

				// Segment 0 keeps fillColors[0]. Segment i switches to fillColors[i] while in
				// range, otherwise the previous colour stays.
				if(i < fillColors.Length && i!=0)
				   brush.Color = fillColors[i];

				g.FillPath(brush,gp);
				if(outLine)g.DrawPath(pen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}
			gp.Dispose();
			pen.Dispose();
			brush.Dispose();

		}


		/// <summary>
		/// Same strips and zOrder rows as the colour overload. Each strip is painted by the style
		/// and edged by BorderObject, with no tint.
		/// </summary>
		public void FillPerspectiveCurves(Graphics g, PointF[] points, float tension, Size depth,
			float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] fromPoints = new PointF[ptLength];
			PointF[] toPoints = new PointF[ptLength];
			
			Array.Copy(points,fromPoints,ptLength);
			Array.Copy(points,toPoints,ptLength);

			//Calculate Inverted Points.
			Array.Reverse(toPoints);
			for(int i = 0; i < ptLength; i++)
			{
                
				fromPoints[i].X += depth.Width * (fromZOrder / 100f);
				fromPoints[i].Y -= depth.Height * (fromZOrder / 100f);

				toPoints[i].X += depth.Width * (toZOrder / 100f);
				toPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}

			GraphicsPath gp = new GraphicsPath();
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

            
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(fromPoints[pt1],fromPoints[pt2],fromPoints[pt3],fromPoints[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(toPoints[ptLength-1 - pt1],
					toPoints[ptLength-1 - pt2],
					toPoints[ptLength-1 - pt3],
					toPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				fillStyle.ApplyBackgroundStyle(g,gp);
                fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}
			gp.Dispose();

		}
		
		//---------------

		PointF[] GetCurvePoints(PointF[] points, float tension, int resolution)
		{
			// Concatenates the samples of every segment into one array of (n - 1) * resolution
			// points, using the same sliding window as the fill methods. Each segment's last
			// sample equals the next segment's first, so every joint appears twice.
			int ptLength = points.Length;
			PointF[] currPoints = new PointF[(ptLength-1)*resolution];

			int p1 =0;
			int p2 = 0;
			int p3 = 1;
			int p4 = 2;

			for(int i = 0 ; i < ptLength - 1; i++)
			{
				// Segment i's samples fill slots i*resolution to i*resolution + resolution - 1 of
				// the result.
				Array.Copy(GetCanonicalSegment(points[p1],points[p2],points[p3],points[p4],tension,resolution),0,
					currPoints,i*resolution,resolution);

				p1 = p2;
				p2 = p3;
				p3 = p4;
				p4++;

				if(p4 >= ptLength)
					p4 = ptLength - 1;
			}
			return currPoints;
		}


		//---Gets array of points to walk to all Curves Together.		
		PointF[] GetCanonicalSegment(PointF pt0, PointF pt1, PointF pt2, PointF pt3, float tension, int resolution)
		{
			// Samples a cubic Hermite curve from pt1 to pt2 at resolution evenly spaced t values
			// from 0 to 1 inclusive. The start tangent is tension*(pt2 - pt0) and the end tangent
			// is tension*(pt3 - pt1), so pt0 and pt3 only shape the tangents. The first sample is
			// pt1 and the last is pt2.
			PointF[] localCurves = new PointF[resolution];
			float dx0 = (float) (tension * (pt2.X - pt0.X));
			float dy0 = (float) (tension * (pt2.Y - pt0.Y));
			float dx1 = (float) (tension * (pt3.X - pt1.X));
			float dy1 = (float) (tension * (pt3.Y - pt1.Y));


			// Coefficients of a*t^3 + b*t^2 + c*t + d: d is pt1, c is the start tangent, and a and
			// b make the value at t = 1 equal pt2 with the end tangent as slope. Example: pt0 =
			// pt1 = (0,0), pt2 = pt3 = (10,0), tension 0.5 give tangents 5 and 5, so ax = -10, bx
			// = 15, cx = 5, and t = 0.5 gives x = -1.25 + 3.75 + 2.5 = 5.
			float ax = dx0 + dx1 + 2*pt1.X - 2*pt2.X;
			float ay = dy0 + dy1 + 2*pt1.Y - 2*pt2.Y;
			float bx = -2 * dx0 - dx1 - 3*pt1.X + 3*pt2.X;
			float by = -2 * dy0 - dy1 - 3*pt1.Y + 3*pt2.Y;
			float cx = dx0;
			float cy = dy0;
			float dx = pt1.X;
			float dy = pt1.Y;

			float t;
			for (int i=0; i<resolution; i++)
			{
				// Dividing by resolution - 1 puts the last sample exactly at t = 1. With
				// resolution 10, t runs 0, 1/9, ..., 1.
				t = (float) i / (float) (resolution-1);
				localCurves[i].X = (float) (ax*t*t*t + bx*t*t + cx*t + dx);
				localCurves[i].Y = (float) (ay*t*t*t + by*t*t + cy*t + dy);
			}
			return localCurves;
		}
		//---Draw one segment.
		void DrawCanonicalSegment(Graphics g, Brush brush, Pen pen, PointF pt0, PointF pt1, PointF pt2,
			PointF pt3, SizeF depth, float tension, int resolution)
		{
			// Evaluates the same curve as GetCanonicalSegment, keeps a copy of every sample moved
			// by the full depth, and draws the front and back polylines with pen. No face is
			// filled.
			PointF[] localCurvesTopPlane = new PointF[resolution];
			PointF[] localCurvesBottomPlane = new PointF[resolution];
			
			float dx0 = (float) (tension * (pt2.X - pt0.X));
			float dy0 = (float) (tension * (pt2.Y - pt0.Y));
			float dx1 = (float) (tension * (pt3.X - pt1.X));
			float dy1 = (float) (tension * (pt3.Y - pt1.Y));


			float ax = dx0 + dx1 + 2*pt1.X - 2*pt2.X;
			float ay = dy0 + dy1 + 2*pt1.Y - 2*pt2.Y;
			float bx = -2 * dx0 - dx1 - 3*pt1.X + 3*pt2.X;
			float by = -2 * dy0 - dy1 - 3*pt1.Y + 3*pt2.Y;
			float cx = dx0;
			float cy = dy0;
			float dx = pt1.X;
			float dy = pt1.Y;

			for (int i=0; i<resolution; i++)
			{

				float t = (float) i / (float) (resolution-1);
				localCurvesTopPlane[i].X = (float) (ax*t*t*t + bx*t*t + cx*t + dx);
				localCurvesTopPlane[i].Y = (float) (ay*t*t*t + by*t*t + cy*t + dy);

				localCurvesBottomPlane[i] = DetectDepth(localCurvesTopPlane[i],depth);
	
			}

			g.DrawLines(pen,localCurvesTopPlane);
			g.DrawLines(pen,localCurvesBottomPlane);
		}




		//---------------------------------------------------------------
		//Fill Perspective Area.
		public void FillPerspectiveArea(Graphics g, PointF[] points, PointF startPoint, PointF stopPoint, SizeF depth, Color fillColor, Color borderColor, bool outLine)
		{
			// Solid area prism. points is the top edge from left to right, and startPoint and
			// stopPoint are the baseline ends under points[0] and the last point. Faces are
			// painted bottom, back, left, right, top strips, then front last.
			int ptLength = points.Length;

			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
				backPoints[i] = DetectDepth(backPoints[i],depth);


			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

           
			GraphicsPath gp = new GraphicsPath();
          

			//Bottom
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			PointF[] vertexs ;
			// The bottom face is the baseline and its back copy, listed so the quad's perimeter
			// does not cross.
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depth),
									   DetectDepth(startPoint,depth),
								   };

			g.FillPolygon(brush,vertexs);
			if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			// Back face path: from the back copy of stopPoint to backPoints[0] (the back copy of
			// the last top point), along the reversed back row, then to the back copy of
			// startPoint. CloseFigure returns along the back baseline.
			gp.AddLine( DetectDepth(stopPoint,depth),backPoints[0]);
			gp.AddLines(backPoints);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depth));
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			// The left face joins startPoint and the first top point to their back copies.
			vertexs = new PointF[]{
									  startPoint,
									  points[0],
									  DetectDepth(points[0],depth),
									  DetectDepth(startPoint,depth),
								  };

			g.FillPolygon(brush,vertexs);
			if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			// The right face joins stopPoint and the last top point to their back copies.
			vertexs = new PointF[4]{
									   stopPoint,
									   points[ptLength - 1],
									   DetectDepth(points[ptLength - 1],depth),
									   DetectDepth(stopPoint,depth)
								   };

			g.FillPolygon(brush,vertexs);
            if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Top		
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			// Top strips per segment use the same index mapping as FillPerspectiveLines, all with
			// the Top shade.
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				vertexs = new PointF[] {
										   points[i],
										   points[i+1],
										   backPoints[ptLength-2 -i],
										   backPoints[ptLength-1-i]
									   };
				g.FillPolygon(brush,vertexs);
				if(outLine)g.DrawPolygon(pen,vertexs);
			}
			
			//Front
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			gp.Reset();
			// The front face runs from startPoint up to the first top point, along the whole top
			// edge, then to stopPoint. Closing the figure returns along the baseline. It is
			// painted last so it covers the faces behind it.
			gp.AddLine(startPoint,points[0]);
			gp.AddLines(points);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

									
			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}


		public void FillPerspectiveArea(Graphics g, PointF[] points, PointF startPoint, PointF stopPoint, 
			Size depth, float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// The baseline and top edge are moved by from% and a slab of (to - from)% depth is
			// drawn. With exactly one colour the whole shape goes through the solid overload;
			// otherwise each segment becomes its own prism through DrawAreaSegment.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..

			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);
			
			// depthDiff is the slab thickness. Example: depth (20,10), from 25 and to 75 give
			// (10,5).
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			//Front Top Position
			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);
			
			//Front Top points
			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);
				
			}
			
			// Color.FromArgb(alpha, colour) replaces the colour's own alpha with the alpha
			// argument.
			if(fillColors.Length == 1)
				FillPerspectiveArea(g,frontPoints,startPoint,stopPoint,
					depthDiff,Color.FromArgb((int)alpha,fillColors[0]),borderColor,outLine);

			else
			{
				Color fillColor = fillColors[0];
				for(int i = 0; i < ptLength -1; i++)
				{

					// Colours cycle with the modulo. Three colours over five segments give c0, c1,
					// c2, c0, c1, unlike the Lines and Curves methods, which keep the last colour.
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);

					// Each segment's base corners drop straight down to startPoint.Y under its two
					// top points, so on this path the baseline is horizontal at the moved
					// startPoint's height and stopPoint is not read.
					DrawAreaSegment(g,fillColor,borderColor, depthDiff,
						outLine,new PointF(frontPoints[i].X,startPoint.Y),frontPoints[i],frontPoints[i+1],
						new PointF(frontPoints[i+1].X,startPoint.Y));
					
				}
			}
		}



		//-------------------------------------------------------
		//Cover
		public void FillHorizontalPerspectiveArea(Graphics g, PointF[] points, PointF startPoint, PointF stopPoint, Size depth,
			float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// Same slab placement and colour handling as FillPerspectiveArea, but the multi-colour
			// base is vertical at startPoint.X: each segment's base corners are at startPoint.X,
			// level with its two top points.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..

			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);
			
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			//Front Top Position
			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);
			
			//Front Top points
			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);
				
			}
			
			if(fillColors.Length == 1)
				FillPerspectiveArea(g,frontPoints,startPoint,stopPoint,
					depthDiff,Color.FromArgb((int)alpha,fillColors[0]),borderColor,outLine);

			else
			{
				Color fillColor = fillColors[0];
				for(int i = 0; i < ptLength -1; i++)
				{
					
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);
					
					// The corners passed are bottomLeft = (startPoint.X, y of points[i+1]),
					// topLeft = points[i], topRight = points[i+1] and bottomRight = (startPoint.X,
					// y of points[i]).
					DrawAreaSegment(g,fillColor,borderColor, depthDiff,
						outLine,new PointF(startPoint.X,frontPoints[i+1].Y),frontPoints[i],frontPoints[i+1],
						new PointF(startPoint.X,frontPoints[i].Y));
					
				}
			}
		}

		public void FillPerspectiveArea(Graphics g, PointF[] points, PointF startPoint, PointF stopPoint, 
			Size depth, float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			// The front row is moved by from% and the reversed back row by to%. Moving a from%
			// point by depthDiff lands on the same to% position: from 20 and to 60 give 0.2 + 0.4
			// = 0.6 of depth, so the side faces meet the back row.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			PointF[] backPoints = new PointF[ptLength];			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.
			
			Array.Reverse(backPoints);

			//Front Top Position
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);

				backPoints[i].X += depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}
			
			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);


			GraphicsPath gp = new GraphicsPath();
			// Every face except the front gets this alpha 80 gray, shaded per side, between the
			// style fill and the border.
			Color fill = Color.FromArgb(80,Color.Gray);
			SolidBrush brush = new SolidBrush(fill);
			//Bottom
			brush.Color = Wall.GetSideColor(fill,WallSide.Bottom);
			PointF[] vertexs ;
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depthDiff),
									   DetectDepth(startPoint,depthDiff),
								   };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			//Back
			brush.Color = Wall.GetSideColor(fill,WallSide.Back);
			gp.AddLine( DetectDepth(stopPoint,depthDiff),backPoints[0]);
			gp.AddLines(backPoints);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depthDiff));
			gp.CloseFigure();
			fillStyle.ApplyBackgroundStyle(g,gp);
			// Here the tint fills the back-face path.
			g.FillPath(brush,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
            
			//Left
			brush.Color = Wall.GetSideColor(fill,WallSide.Left);
			vertexs = new PointF[]{
									  startPoint,
									  frontPoints[0],
									  DetectDepth(frontPoints[0],depthDiff),
									  DetectDepth(startPoint,depthDiff),
								  };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			
			//Right
			brush.Color = Wall.GetSideColor(fill,WallSide.Right);
			vertexs = new PointF[4]{
									   stopPoint,
									   frontPoints[ptLength - 1],
									   DetectDepth(frontPoints[ptLength - 1],depthDiff),
									   DetectDepth(stopPoint,depthDiff)
								   };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			
			//Top		
			brush.Color = Wall.GetSideColor(fill,WallSide.Top);
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				vertexs = new PointF[] {
										   frontPoints[i],
										   frontPoints[i+1],
										   backPoints[ptLength-2 -i],
										   backPoints[ptLength-1-i]
									   };

                fillStyle.ApplyBackgroundStyle(g,vertexs);
				g.FillPolygon(brush,vertexs);
                fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			}
			
			//Front
			gp.Reset();
			gp.AddLine(startPoint,frontPoints[0]);
			gp.AddLines(frontPoints);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
            
			// The front face gets the style and border only, with no tint, and is painted last.
			fillStyle.ApplyBackgroundStyle(g,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			
			gp.Dispose();
			brush.Dispose();
		}

		//-------------------------------------------
		void DrawAreaSegment(Graphics g, BackgroundStyle fillStyle, SizeF depth,
			PointF bottomLeft, PointF topLeft, PointF topRight, PointF bottomRight)
		{
            // Prism for one area segment from four corners and their copies moved by depth. Each
            // face is painted by the style, then a gray tint (alpha 100, shaded per side), then
            // the border. The order is bottom, back, left, right, top, front, and the front gets
            // no tint.
            Color fillColor = Color.FromArgb(100, Color.Gray);
			SolidBrush brush = new SolidBrush(fillColor);
			//Bottom
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			PointF[] quadPoints ;
			quadPoints = new PointF[] {
										  bottomLeft,
										  bottomRight,
										  DetectDepth(bottomRight,depth),
										  DetectDepth(bottomLeft,depth),
									  };

			fillStyle.ApplyBackgroundStyle(g,quadPoints);
			g.FillPolygon(brush,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
            
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			// The back face uses all four corners moved by depth, in the same order as the front.
			quadPoints = new PointF[4]{
										  DetectDepth(bottomLeft,depth),
										  DetectDepth(bottomRight,depth),
										  DetectDepth(topRight,depth),
										  DetectDepth(topLeft,depth),
									  };

			fillStyle.ApplyBackgroundStyle(g,quadPoints);
			g.FillPolygon(brush,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			quadPoints = new PointF[]{
										 bottomLeft,
										 topLeft,
										 DetectDepth(topLeft,depth),
										 DetectDepth(bottomLeft,depth),
									 };

			fillStyle.ApplyBackgroundStyle(g,quadPoints);
			g.FillPolygon(brush,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			quadPoints = new PointF[4]{
										  bottomRight,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(bottomRight,depth),
									  };

			fillStyle.ApplyBackgroundStyle(g,quadPoints);
			g.FillPolygon(brush,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			quadPoints = new PointF[] {
										  topLeft,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(topLeft,depth),
									  };

			fillStyle.ApplyBackgroundStyle(g,quadPoints);
			g.FillPolygon(brush,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
			
			//Front
			
			quadPoints = new PointF[4]{
										  bottomLeft,
										  bottomRight,
										  topRight,
										  topLeft
									  };
			fillStyle.ApplyBackgroundStyle(g,quadPoints);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, quadPoints);
			brush.Dispose();
		}

		void DrawAreaSegment(Graphics g, Color fillColor, Color borderColor, SizeF depth, bool outLine, 
			PointF bottomLeft, PointF topLeft, PointF topRight, PointF bottomRight)
		{

			// Same six faces and order as the BackgroundStyle version, each filled with fillColor
			// shaded for its side and outlined when outLine is set. The front is painted last,
			// unshaded by tint.
			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

			//Bottom
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			PointF[] quadPoints ;
			quadPoints = new PointF[] {
									bottomLeft,
									bottomRight,
									DetectDepth(bottomRight,depth),
									DetectDepth(bottomLeft,depth),
								};

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			quadPoints = new PointF[4]{
										  DetectDepth(bottomLeft,depth),
										  DetectDepth(bottomRight,depth),
										  DetectDepth(topRight,depth),
										  DetectDepth(topLeft,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			quadPoints = new PointF[]{
									  bottomLeft,
									  topLeft,
									  DetectDepth(topLeft,depth),
									  DetectDepth(bottomLeft,depth),
								  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			quadPoints = new PointF[4]{
										  bottomRight,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(bottomRight,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			quadPoints = new PointF[] {
										  topLeft,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(topLeft,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			//Front
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			quadPoints = new PointF[4]{
										  bottomLeft,
										  bottomRight,
										  topRight,
										  topLeft
									  };
			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);

			pen.Dispose();
			brush.Dispose();
		}

		PointF[] GenerateInvertedPoint(PointF[] input, SizeF depth, float zOrder)
		{
			// Returns a new array with every point moved by zOrder% of depth, in the same order.
			// Unlike backPoints elsewhere it is not reversed, so index k still matches input index
			// k.
			PointF[] output = new PointF[input.Length];
			for(int i = 0; i < input.Length ; i++)
				output[i] = DetectDepth(input[i],depth,zOrder);
			return output;
		}

		PointF[] GenerateInvertedPoint(PointF[] input, SizeF depth)
		{
			// Same as above but moved by the full depth, keeping input order.
			PointF[] output = new PointF[input.Length];
			for(int i = 0; i < input.Length ; i++)
				output[i] = DetectDepth(input[i],depth);
			return output;
		}
		//---2 Sides
		public void Fill2SidePerspectiveArea(Graphics g, PointF[] bottomPoints, PointF[] topPoints, SizeF depth, 
			Color fillColor, Color borderColor, bool outLine)
		{

			// Area between two polylines, bottomPoints and topPoints. The back rows are full-depth
			// copies in the same order. Faces are painted bottom, left, right, top strips, then
			// front.
			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			
			// Winding fill mode makes regions where a figure crosses itself fill instead of being
			// left as holes, as they would be under the alternate rule.
			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			// Back rows: copies of the rows shifted by the full depth.
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth);

			//Fill Bottom Polygon
			gp.AddLines(bottomPoints);
			Array.Reverse(invertedBottomPoints);
			gp.AddLines(invertedBottomPoints);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			Array.Reverse(invertedBottomPoints);
			
			//Fill Left Polygon
			gp.Reset();
			// Left face from two lines. AddLine joins the end of the first line to the start of
			// the second, and FillPath closes the open figure implicitly.
			gp.AddLine(bottomPoints[0],topPoints[0]);
			gp.AddLine(invertedTopPoints[0],invertedBottomPoints[0]);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);

			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Fill Right Polygon
			gp.Reset();
			gp.AddLine(bottomPoints[bottomNumber - 1],topPoints[topNumber - 1]);
			gp.AddLine(invertedTopPoints[topNumber - 1],invertedBottomPoints[bottomNumber - 1]);
            brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);

			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			gp.Reset();

			brush.Color = Wall.GetSideColor(fillColor, WallSide.Top);
			//Fill Top Maximum;
			for(int i = 0 ; i < topNumber - 1; i++)
			{
				// Top strip quad: topPoints[i], topPoints[i+1], then their back copies in reverse,
				// giving a non-crossing perimeter.
				PointF[] trap = new PointF[4]
				{
					topPoints[i],
					topPoints[i+1],
					invertedTopPoints[i+1],
					invertedTopPoints[i]
				};


				g.FillPolygon(brush,trap);

				// Per strip, the outline only adds the depth edge at the strip's left point. The
				// whole back top edge is drawn once after the loop with DrawLines.
				if(outLine)
					g.DrawLine(pen, topPoints[i],invertedTopPoints[i]);
			}

			if(outLine)
				g.DrawLines(pen,invertedTopPoints);
			
			//---------------------------
			//Project Front Half Segment
			gp.AddLines(topPoints);
			Array.Reverse(bottomPoints);
			gp.AddLines(bottomPoints);

			
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

			Array.Reverse(bottomPoints);

			gp.Dispose();
			pen.Dispose();
			brush.Dispose();

		}



		public void Fill2SidePerspectiveArea(Graphics g, PointF[] bottomPoints, PointF[] topPoints, Size depth,
			float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// topPoints needs at least two points, otherwise ArgumentException. Both rows are
			// moved by from% before drawing. With one colour the call goes to the solid overload
			// with depthDiff; otherwise each segment becomes a prism through DrawAreaSegment, with
			// colours cycled by modulo.
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//Calculate Inverted Points.

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);


			if(fillColors.Length == 1)
				Fill2SidePerspectiveArea(g, invertedBottomPoints, invertedTopPoints, depthDiff,
					Color.FromArgb((int)alpha,fillColors[0]),borderColor, outLine);
			else
			{
				Color fillColor = Color.FromArgb((int)alpha,fillColors[0]);
				for(int i = 0; i < topNumber - 1 ; i++)
				{
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);
					// Each prism takes matching indices from both rows, so bottomPoints must hold
					// at least as many points as topPoints.
					DrawAreaSegment(g, fillColor, borderColor, depthDiff, outLine,
						invertedBottomPoints[i],invertedTopPoints[i],
						invertedTopPoints[i+1],invertedBottomPoints[i+1]);
						
				}
			}
		}

		public void Fill2SidePerspectiveArea(Graphics g, PointF[] bottomPoints, PointF[] topPoints, 
			Size depth, float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			// Front rows are at from% and back rows are derived from them by depthDiff. Faces:
			// bottom, left and right (style, tint, border), the top surface (style and tint), and
			// the front (style and border, painted last).
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//Calculate Inverted Points.

            SolidBrush brush = new SolidBrush(Color.FromArgb(80, Color.Gray));
            Color fillColor = Color.FromArgb(80, Color.Gray);

			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);

			// Back rows come from the moved front rows plus depthDiff, keeping index order, so
			// index k in each row refers to the same input point.
			PointF[] backTopPoints = GenerateInvertedPoint(invertedTopPoints,depthDiff);
			PointF[] backBottomPoints = GenerateInvertedPoint(invertedBottomPoints,depthDiff);

			//Fill Bottom Polygon
			gp.AddLines(invertedBottomPoints);
			Array.Reverse(backBottomPoints);
			gp.AddLines(backBottomPoints);
            fillStyle.ApplyBackgroundStyle(g, gp);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			g.FillPath(brush,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			Array.Reverse(backBottomPoints);
			
			//Fill Left Polygon
			gp.Reset();
			gp.AddLine(invertedBottomPoints[0],invertedTopPoints[0]);
			gp.AddLine(backTopPoints[0],backBottomPoints[0]);
            fillStyle.ApplyBackgroundStyle(g, gp);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);

			g.FillPath(brush,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			
			//Fill Right Polygon
			gp.Reset();
			gp.AddLine(invertedBottomPoints[bottomNumber - 1],invertedTopPoints[topNumber - 1]);
			gp.AddLine(backTopPoints[topNumber - 1],backBottomPoints[bottomNumber - 1]);
            fillStyle.ApplyBackgroundStyle(g, gp);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);

			g.FillPath(brush,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			
			gp.Reset();
			//Fill Top Maximum;
			gp.AddLines(invertedTopPoints);

			Array.Reverse(backTopPoints);
			gp.AddLines(backTopPoints);
            fillStyle.ApplyBackgroundStyle(g, gp);
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Top);

			g.FillPath(brush,gp);
            
			Array.Reverse(backTopPoints);
			
			//---------------------
			//Project Front Half Segment
			gp.Reset();
			gp.AddLines(invertedTopPoints);
			// invertedBottomPoints is a local copy, so reversing it here for the front outline
			// leaves the caller's array alone.
			Array.Reverse(invertedBottomPoints);
			gp.AddLines(invertedBottomPoints);
            fillStyle.ApplyBackgroundStyle(g, gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);

			gp.Dispose();
			brush.Dispose();
		}


		//------------
		public void FillPerspectiveCurvedArea(Graphics g, PointF[] points, float tension, PointF startPoint, 
			PointF stopPoint, SizeF depth, Color fillColor, Color borderColor, bool outLine)
		{
			// Like FillPerspectiveArea, but the back and front edges follow a GDI+ cardinal spline
			// through the points with tension (AddCurve), and the top surface is built from
			// GetCanonicalSegment strips at resolution 10.
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
				backPoints[i] = DetectDepth(backPoints[i],depth);


			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);

          
			GraphicsPath gp = new GraphicsPath();
          

			//Bottom
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			PointF[] vertexs ;
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depth),
									   DetectDepth(startPoint,depth),
								   };

			g.FillPolygon(brush,vertexs);
			if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			gp.AddLine( DetectDepth(stopPoint,depth),backPoints[0]);
			// The back edge is the spline through the reversed back row, so the path runs from the
			// right end to the left end before closing.
			gp.AddCurve(backPoints,tension);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depth));
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			vertexs = new PointF[]{
									  startPoint,
									  points[0],
									  DetectDepth(points[0],depth),
									  DetectDepth(startPoint,depth),
								  };

			g.FillPolygon(brush,vertexs);
			if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			vertexs = new PointF[4]{
									   stopPoint,
									   points[ptLength - 1],
									   DetectDepth(points[ptLength - 1],depth),
									   DetectDepth(stopPoint,depth)
								   };

			g.FillPolygon(brush,vertexs);
			if(outLine)g.DrawPolygon(pen,vertexs);
			
			//Top		
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);

			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			gp.Reset();
			// Top strips use the same sliding window and reversal as FillPerspectiveCurves, all
			// with the Top shade.
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(points[pt1],points[pt2],points[pt3],points[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
					backPoints[ptLength-1 - pt2],
					backPoints[ptLength-1 - pt3],
					backPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				g.FillPath(brush,gp);
				if(outLine)g.DrawPath(pen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
                
			}
	
			//Front
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			gp.Reset();
			gp.AddLine(startPoint,points[0]);
			// The front edge is the spline through the front row. The straight lines before and
			// after it tie the spline to the baseline ends.
			gp.AddCurve(points,tension);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

									
			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}


		public void FillPerspectiveCurvedArea(Graphics g, PointF[] points, float tension, PointF startPoint, 
			PointF stopPoint, Size depth,float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// Rows are moved by from% as in FillPerspectiveArea. With one colour the call goes to
			// the solid curved overload; otherwise DrawCurvedAreaSegment draws each segment with
			// the four-point window of control points.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			//Front Top Position
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);
			
			//Front Top points
			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);
				
			}
			
			if(fillColors.Length == 1)
				FillPerspectiveCurvedArea(g,frontPoints, tension, startPoint, stopPoint,
					depthDiff,Color.FromArgb((int)alpha,fillColors[0]),borderColor,outLine);
			else
			{
				Color fillColor = fillColors[0];
				
				int resolution = 10;
				int pt1 =0;
				int pt2 = 0;
				int pt3 = 1;
				int pt4 = 2;
				
				for(int i = 0 ; i < ptLength - 1; i++)
				{
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);
					// The call passes the segment's four corners, with the base at startPoint.Y,
					// then the window of four front points that shapes the curved top edge.
					DrawCurvedAreaSegment(g,fillColor,borderColor, depthDiff, tension, resolution, outLine,
						new PointF(frontPoints[i].X,startPoint.Y),frontPoints[i],frontPoints[i+1],
						new PointF(frontPoints[i+1].X,startPoint.Y),
						new PointF[]{
										frontPoints[pt1],frontPoints[pt2], frontPoints[pt3], 
										frontPoints[pt4]});
					

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
				}
			}
		}

		//-------------------------------------------------------------------------
		//Cover
		public void FillHorizontalPerspectiveCurvedArea(Graphics g, PointF[] points, float tension, PointF startPoint, 
			PointF stopPoint, Size depth,float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// Horizontal counterpart of the curved multi-colour area: the base is vertical at
			// startPoint.X. The window slides as in the other curve methods.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			//Front Top Position
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);
			
			//Front Top points
			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);
				
			}
			
			if(fillColors.Length == 1)
				FillPerspectiveCurvedArea(g,frontPoints, tension, startPoint, stopPoint,
					depthDiff,Color.FromArgb((int)alpha,fillColors[0]),borderColor,outLine);
			else
			{
				Color fillColor = fillColors[0];
				
				int resolution = 10;
				int pt1 =0;
				int pt2 = 0;
				int pt3 = 1;
				int pt4 = 2;
				
				for(int i = 0 ; i < ptLength - 1; i++)
				{
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);
					DrawCurvedAreaSegment(g,fillColor,borderColor, depthDiff, tension, resolution, outLine,
						new PointF(startPoint.X,frontPoints[i].Y),frontPoints[i],frontPoints[i+1],
						new PointF(startPoint.X,frontPoints[i+1].Y),
						new PointF[]{
										frontPoints[pt1],frontPoints[pt2], frontPoints[pt3], 
										frontPoints[pt4]});

					pt1 = pt2;
					pt2 = pt3;
					pt3 = pt4;
					pt4++;
					if(pt4 >= ptLength)
						pt4 = ptLength - 1;
				}
			}
		}

		/// <summary>
		/// Like the BackgroundStyle FillPerspectiveArea, with spline back and front edges and
		/// GetCanonicalSegment top strips. Every face except the front gets the alpha 80
		/// side-shaded tint.
		/// </summary>
		public void FillPerspectiveCurvedArea(Graphics g, PointF[] points, float tension, PointF startPoint, 
			PointF stopPoint, Size depth,float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			PointF[] backPoints = new PointF[ptLength];			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.
			
			Array.Reverse(backPoints);

			//Front Top Position
			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);

				backPoints[i].X += depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
                
			}
			
			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);


			GraphicsPath gp = new GraphicsPath();
			Color fill = Color.FromArgb(80,Color.Gray);
			SolidBrush brush = new SolidBrush(fill);
			//Bottom
			brush.Color = Wall.GetSideColor(fill,WallSide.Bottom);
			PointF[] vertexs ;
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depthDiff),
									   DetectDepth(startPoint,depthDiff),
								   };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);
			
			//Back
			brush.Color = Wall.GetSideColor(fill,WallSide.Back);
			gp.AddLine( DetectDepth(stopPoint,depthDiff),backPoints[0]);
			gp.AddCurve(backPoints,tension);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depthDiff));
			gp.CloseFigure();
			fillStyle.ApplyBackgroundStyle(g,gp);
			g.FillPath(brush,gp);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
            
			//Left
			brush.Color = Wall.GetSideColor(fill,WallSide.Left);
			vertexs = new PointF[]{
									  startPoint,
									  frontPoints[0],
									  DetectDepth(frontPoints[0],depthDiff),
									  DetectDepth(startPoint,depthDiff),
								  };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			
			//Right
			brush.Color = Wall.GetSideColor(fill,WallSide.Right);
			vertexs = new PointF[4]{
									   stopPoint,
									   frontPoints[ptLength - 1],
									   DetectDepth(frontPoints[ptLength - 1],depthDiff),
									   DetectDepth(stopPoint,depthDiff)
								   };

			fillStyle.ApplyBackgroundStyle(g,vertexs);
			g.FillPolygon(brush,vertexs);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, vertexs);

			
			//Top		
			brush.Color = Wall.GetSideColor(fill,WallSide.Top);
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			gp.Reset();
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(frontPoints[pt1],frontPoints[pt2],frontPoints[pt3],frontPoints[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
					backPoints[ptLength-1 - pt2],
					backPoints[ptLength-1 - pt3],
					backPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				fillStyle.ApplyBackgroundStyle(g,gp);
				g.FillPath(brush,gp);
				fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
                
			}
			//Front
			gp.Reset();
			gp.AddLine(startPoint,frontPoints[0]);
			gp.AddCurve(frontPoints,tension);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
            
			fillStyle.ApplyBackgroundStyle(g,gp);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			
			
			gp.Dispose();
			brush.Dispose();
		}


		/// <summary>
		/// One curved area prism. tensePlane is the top-edge curve from curves[1] to curves[2], and
		/// tensePlane2 is its back copy. Faces: flat bottom, back, left, right, the top ribbon,
		/// then the front.
		/// </summary>
		void DrawCurvedAreaSegment(Graphics g, Color fillColor, Color borderColor, SizeF depth, float tension, int resolution, bool outLine, 
			PointF bottomLeft, PointF topLeft, PointF topRight, PointF bottomRight, PointF[] curves)
		{

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			GraphicsPath gp = new GraphicsPath();
			//Bottom
			PointF[] tensePlane = GetCanonicalSegment(curves[0],curves[1],curves[2],curves[3],tension,resolution);
			// Moving all four control points by the same offset moves the whole curve by it,
			// because the Hermite formula is linear in its points.
			PointF[] tensePlane2 = GetCanonicalSegment(DetectDepth(curves[0],depth),DetectDepth(curves[1],depth),DetectDepth(curves[2],depth),DetectDepth(curves[3],depth),tension,resolution);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			PointF[] quadPoints ;
			quadPoints = new PointF[] {
										  bottomLeft,
										  bottomRight,
										  DetectDepth(bottomRight,depth),
										  DetectDepth(bottomLeft,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			// Back face: the back curve, then a line along the back baseline from right to left.
			// AddLine first connects from the curve's end.
			gp.AddLines(tensePlane2);
			gp.AddLine(DetectDepth(bottomRight,depth),DetectDepth(bottomLeft,depth));
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			quadPoints = new PointF[]{
										 bottomLeft,
										 topLeft,
										 DetectDepth(topLeft,depth),
										 DetectDepth(bottomLeft,depth),
									 };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			quadPoints = new PointF[4]{
										  bottomRight,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(bottomRight,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			gp.Reset();
			gp.AddLines(tensePlane);
			gp.Reverse();
			gp.AddLines(tensePlane2);
			gp.CloseFigure();	
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Front
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			gp.Reset();
			// Front face: the top curve, then down to bottomRight, across to bottomLeft, and
			// closed back up to the curve's start.
			gp.AddLines(tensePlane);
			gp.AddLine(gp.GetLastPoint(),bottomRight);
			gp.AddLine(bottomRight,bottomLeft);
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}

		/// <summary>
		/// Variant whose bottom edge is curved too, shaped by bottomCurves. The bottom face is a
		/// ribbon between the bottom curve and its back copy, filled without an outline.
		/// </summary>
		void DrawCurvedAreaSegment(Graphics g, Color fillColor, Color borderColor, SizeF depth, float tension, int resolution, bool outLine, 
			PointF bottomLeft, PointF topLeft, PointF topRight, PointF bottomRight, PointF[] curves, PointF[] bottomCurves)
		{

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			GraphicsPath gp = new GraphicsPath();
			//Bottom
			PointF[] tensePlane = GetCanonicalSegment(curves[0],curves[1],curves[2],curves[3],tension,resolution);
			PointF[] tensePlane2 = GetCanonicalSegment(DetectDepth(curves[0],depth),DetectDepth(curves[1],depth),DetectDepth(curves[2],depth),DetectDepth(curves[3],depth),tension,resolution);
			PointF[] bottomTensePlane = GetCanonicalSegment(bottomCurves[0],bottomCurves[1],bottomCurves[2],bottomCurves[3],tension,resolution);
			PointF[] bottomTensePlane2 = GetCanonicalSegment(DetectDepth(bottomCurves[0],depth),DetectDepth(bottomCurves[1],depth),DetectDepth(bottomCurves[2],depth),DetectDepth(bottomCurves[3],depth),tension,resolution);
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Bottom);
			gp.AddLines(bottomTensePlane);
			gp.Reverse();
			gp.AddLines(bottomTensePlane2);
			gp.CloseFigure();
			g.FillPath(brush,gp);
			//Back
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Back);
			gp.Reset();
			gp.AddLines(tensePlane2);
			gp.AddLine(DetectDepth(bottomRight,depth),DetectDepth(bottomLeft,depth));
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Left
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);
			PointF[] quadPoints ;
			quadPoints = new PointF[]{
										 bottomLeft,
										 topLeft,
										 DetectDepth(topLeft,depth),
										 DetectDepth(bottomLeft,depth),
									 };


			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			//Right
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);
			quadPoints = new PointF[4]{
										  bottomRight,
										  topRight,
										  DetectDepth(topRight,depth),
										  DetectDepth(bottomRight,depth),
									  };

			g.FillPolygon(brush,quadPoints);
			if(outLine)g.DrawPolygon(pen,quadPoints);
			
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Top);
			gp.Reset();
			gp.AddLines(tensePlane);
			gp.Reverse();
			gp.AddLines(tensePlane2);
			gp.CloseFigure();	
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Front
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			// Front: the top curve reversed (right to left), then the bottom curve left to right.
			// Closing joins the bottom's right end to the top's right end.
			gp.Reset();
			gp.AddLines(tensePlane);
			gp.Reverse();
			gp.AddLines(bottomTensePlane);
			gp.CloseFigure();
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}
		//-------
		public void Fill2SidePerspectiveCurvedArea(Graphics g,float tension, PointF[] bottomPoints, PointF[] topPoints, 
			SizeF depth, Color fillColor, Color borderColor, bool outLine)
		{

			// Curved area between two rows, with back rows at full depth in the same order. Faces:
			// bottom strips, left, right, top strips, front.
			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(borderColor);
			
			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth);

			//Bottom Side

			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;
			// Bottom strips use the sliding window over the bottom row and its back copy; index
			// order matches because GenerateInvertedPoint does not reverse.
			for(int i = 0 ; i < bottomNumber - 1; i++)
			{
				gp.AddLines(GetCanonicalSegment(bottomPoints[pt1],bottomPoints[pt2],
					bottomPoints[pt3],bottomPoints[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(invertedBottomPoints[pt1],
					invertedBottomPoints[pt2],
					invertedBottomPoints[pt3],
					invertedBottomPoints[pt4],
					tension,resolution));
				gp.CloseFigure();
				g.FillPath(brush,gp);
				if(outLine)g.DrawPath(pen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= topNumber)
					pt4 = topNumber - 1;
                
			}
			gp.Reset();
			
			//Fill Left Polygon
			
			gp.AddLine(bottomPoints[0],topPoints[0]);
			// Left face: bottom-left to top-left, then the back copies. FillPath closes the figure
			// implicitly.
			gp.AddLine(invertedTopPoints[0],invertedBottomPoints[0]);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);

			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			//Fill Right Polygon
			gp.Reset();
			gp.AddLine(bottomPoints[bottomNumber - 1],topPoints[topNumber - 1]);
			gp.AddLine(invertedTopPoints[topNumber - 1],invertedBottomPoints[bottomNumber - 1]);
			brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);

			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);
			
			gp.Reset();
			//Top
			pt1 =0;
			pt2 = 0;
			pt3 = 1;
			pt4 = 2;
			gp.Reset();
			for(int i = 0 ; i < topNumber - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(topPoints[pt1],
					topPoints[pt2],
					topPoints[pt3],
					topPoints[pt4],
					tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(invertedTopPoints[pt1],invertedTopPoints[pt2],
					invertedTopPoints[pt3],invertedTopPoints[pt4],tension,resolution));
				gp.CloseFigure();
				g.FillPath(brush,gp);
				if(outLine)g.DrawPath(pen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= topNumber)
					pt4 = topNumber - 1;
                
			}

			
			
			
			//---------------------------
			//Project Front Half Segment
			gp.Reset();
			gp.AddCurve(topPoints,0.5f);
			Array.Reverse(bottomPoints);
			gp.AddCurve(bottomPoints,0.5f);
			
			brush.Color = Wall.GetSideColor(fillColor, WallSide.Front);
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

			Array.Reverse(bottomPoints);

			gp.Dispose();
			pen.Dispose();
			brush.Dispose();

		}


		public void Fill2SidePerspectiveCurvedArea(Graphics g, float tension, PointF[] bottomPoints, PointF[] topPoints, 
			Size depth,float fromZOrder, float toZOrder, Color borderColor, bool outLine,
			byte alpha, params Color[] fillColors)
		{
			// Both rows are moved by from%. With one colour the call goes to the solid overload
			// with depthDiff; otherwise each segment goes to the two-curve DrawCurvedAreaSegment,
			// with colours cycled by modulo.
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//Calculate Inverted Points.

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);

            if (fillColors.Length == 1)
                Fill2SidePerspectiveCurvedArea(g
                    , tension
                    , invertedBottomPoints
                    , invertedTopPoints
                    , depthDiff
                    , Color.FromArgb((int)alpha, fillColors[0])
                    , borderColor
                    , outLine
                );
			else
			{
				Color fillColor = Color.FromArgb((int)alpha,fillColors[0]);
				int resolution = 10;
				int pt1 =0;
				int pt2 = 0;
				int pt3 = 1;
				int pt4 = 2;
				for(int i = 0 ; i < topNumber - 1; i++)
				{
					fillColor = Color.FromArgb((int)alpha,fillColors[i % fillColors.Length]);
                    // Passes the segment's four corners, then the windows over the top row and the
                    // bottom row, so both edges of the prism are curved.
                    DrawCurvedAreaSegment(g, fillColor, borderColor, depthDiff, tension, resolution, outLine,
                                          invertedBottomPoints[i], invertedTopPoints[i], invertedTopPoints[i + 1], invertedBottomPoints[i + 1],
                                          new PointF[] {
                                                            invertedTopPoints[pt1], invertedTopPoints[pt2],
                                                            invertedTopPoints[pt3], invertedTopPoints[pt4]
                                          },
                                          new PointF[] {
                                                           invertedBottomPoints[pt1], invertedBottomPoints[pt2], 
                                                           invertedBottomPoints[pt3], invertedBottomPoints[pt4]
                                          });

					pt1 = pt2;
					pt2 = pt3;
					pt3 = pt4;
					pt4++;
					if(pt4 >= topNumber)
						pt4 = topNumber - 1;
				}

			}
		}

		public void Fill2SidePerspectiveCurvedArea(Graphics g,  float tension, PointF[] bottomPoints, PointF[] topPoints, 
			Size depth, float fromZOrder, float toZOrder, BackgroundStyle fillStyle)
		{
			// Front rows at from% and back rows via depthDiff. Left and right faces get the style,
			// the alpha 80 tint and the border. Top strips get the style and border. The curved
			// front face is painted last.
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			SolidBrush brush = new SolidBrush(Color.FromArgb(80,Color.Gray));
			Color fillColor = Color.FromArgb(80,Color.Gray);

            int resolution = 10;
            int pt1 = 0;
            int pt2 = 0;
            int pt3 = 1;
            int pt4 = 2;
            
            GraphicsPath gp = new GraphicsPath(FillMode.Winding);

            SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
                depth.Height * ((toZOrder - fromZOrder)/100f));

            int topNumber = topPoints.Length;
            int bottomNumber = bottomPoints.Length;

            PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
            PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);

            PointF[] backTopPoints = GenerateInvertedPoint(invertedTopPoints,depthDiff);
            PointF[] backBottomPoints = GenerateInvertedPoint(invertedBottomPoints,depthDiff);

            gp.AddLine(invertedBottomPoints[0],invertedTopPoints[0]);
            gp.AddLine(backTopPoints[0],backBottomPoints[0]);
            fillStyle.ApplyBackgroundStyle (g, gp);
            brush.Color = Wall.GetSideColor(fillColor,WallSide.Left);

            g.FillPath(brush,gp);
            fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
            
            //Fill Right Polygon
            
            gp.Reset();
            gp.AddLine(invertedBottomPoints[bottomNumber - 1],invertedTopPoints[topNumber - 1]);
            gp.AddLine(backTopPoints[topNumber - 1],backBottomPoints[bottomNumber - 1]);
            fillStyle.ApplyBackgroundStyle (g, gp);
            brush.Color = Wall.GetSideColor(fillColor,WallSide.Right);

            g.FillPath(brush,gp);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);

            gp.Reset();
			pt1 =0;
			pt2 = 0;
			pt3 = 1;
			pt4 = 2;
			gp.Reset();
			for(int i = 0 ; i < topNumber - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(invertedTopPoints[pt1],
					invertedTopPoints[pt2],
					invertedTopPoints[pt3],
					invertedTopPoints[pt4],
					tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(backTopPoints[pt1],backTopPoints[pt2],
					backTopPoints[pt3],backTopPoints[pt4],tension,resolution));
				gp.CloseFigure();
				fillStyle.ApplyBackgroundStyle (g, gp);
				fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= topNumber)
					pt4 = topNumber - 1;
			}
			//Fill Top Maximum;
			gp.Reset();
			// Front outline: the spline along the top row, then along the reversed bottom row (a
			// local copy). The path's fill mode closes the figure when it is painted.
			gp.AddCurve(invertedTopPoints,tension);

			Array.Reverse(invertedBottomPoints);
			gp.AddCurve(invertedBottomPoints,tension);
			
			fillStyle.ApplyBackgroundStyle (g, gp);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);

			gp.Dispose();
			brush.Dispose();
		}



		//-------------------------------------------------------
		public void FillDoughnut(Graphics g, PointF center, float near, float far, float
			start, float sweep, Color edgecolor, Color fillColor, bool outLine)
		{

			// Fills the ring sector from GetDoughnutPath with fillColor and outlines it with
			// edgecolor when outLine is set.
			GraphicsPath gp = GetDoughnutPath(center, near, far, start, sweep);

			SolidBrush brush = new SolidBrush(fillColor);
			Pen pen = new Pen(edgecolor);
			g.FillPath(brush,gp);
			if(outLine)g.DrawPath(pen,gp);

			gp.Dispose();
			pen.Dispose();
			brush.Dispose();
		}


		public void FillDoughnut(Graphics g, BackgroundStyle fillStyle, PointF center, float near, float far, float
			start, float sweep)
		{

			// Paints the ring sector from GetDoughnutPath with the style and edges it with
			// BorderObject.
			GraphicsPath gp = GetDoughnutPath(center, near, far, start, sweep);
            fillStyle.ApplyBackgroundStyle(g, gp);
			fillStyle.BorderObject.ApplyBorder(g, fillStyle.Alpha, gp);
			gp.Dispose();
		}
		
		public GraphicsPath GetDoughnutPath(PointF center, float near, float far, float start, float sweep)
		{
			// Ring sector: the arc of radius near from start through sweep degrees, then the arc
			// of radius far traced backwards from start + sweep to start. AddArc joins the arcs
			// with a straight line, and CloseAllFigures closes back to the inner start. Example:
			// centre (50,50), near 20, far 40, start 0, sweep 90 trace inner (70,50) to (50,70), a
			// line to (50,90), the outer arc to (90,50), and the close to (70,50).
			GraphicsPath gp = new GraphicsPath();


			PointF aa = center;
			aa.X -= near;
			aa.Y -= near;
			// The arc's bounding square is the centre minus the radius, with side 2 * radius.
			SizeF ss = new SizeF(near * 2f, near * 2f);
			RectangleF one = new RectangleF(aa,ss);
			
			gp.AddArc(one,start,sweep);
			
			//Decrementing Dough.
			PointF bottomStart = PointinArc(center, near, start);
			PointF bottomEnd   = PointinArc(center, far,  start);

			PointF aa1 = center;
			aa1.X -= far;
			aa1.Y -= far;
			SizeF ss1 = new SizeF(far * 2f, far * 2f);
			RectangleF one1 = new RectangleF(aa1,ss1);

			// The negative sweep traces the outer arc in the opposite direction to the inner one,
			// so the outline does not cross itself.
			gp.AddArc(one1,start + sweep,-sweep);

			gp.CloseAllFigures();

			return gp;
		}

		/// <summary>
		/// Point in a Specified Location.
		/// </summary>
		/// <param name="center"></param>
		/// <param name="radius"></param>
		/// <param name="angle"></param>
		/// <returns></returns>
		public static PointF PointinArc(PointF center, float radius, float angle)
		{
			// Point on the circle at the given angle in degrees. Math.Cos and Math.Sin take
			// radians, hence the conversion. Y adds the sine, so on a Y-down screen positive
			// angles turn clockwise. Example: centre (0,0), radius 10, angle 90 gives about
			// (0,10).
			PointF point = new PointF(0,0);
			point.X = (float)(center.X + radius * Math.Cos(GraphicsUtil.ToRadians(angle)));
			point.Y = (float)(center.Y + radius * Math.Sin(GraphicsUtil.ToRadians(angle)));
			return point;
		}
		//--------------------------------------------------------------
	

		//----------------
		//3D Stuffs
        
		public void DrawStepLine(Graphics g, Pen pen, PointF pt1, PointF pt2)
		{
			
			// Draws a horizontal line then a vertical one through the corner (pt2.X, pt1.Y).
			// Example: (0,10) to (5,20) draws (0,10)-(5,10) and then (5,10)-(5,20).
			PointF mid = new PointF(pt2.X, pt1.Y);
			g.DrawLine(pen, pt1, mid);
			g.DrawLine(pen, mid, pt2);
			

		}
        
		public void DrawStepLines(Graphics g, Pen pen, PointF[] pts)
		{
			
			// Chains a step between each pair of neighbours. Arrays with fewer than two points
			// draw nothing.
			for(int i = 0 ; i < pts.Length - 1; i++)
				DrawStepLine(g,pen,pts[i],pts[i+1]);
			
		}

		public void DrawLines(Graphics g,Pen pen, PointF[] pts)
		{
			g.DrawLines(pen, pts);
		}

		public void DrawLines(Graphics g, Pen pen, PointF[] pts, InternalConnectedStyle[] connectedStyles)
		{
			// connectedStyles runs parallel to pts and must be at least as long. A ZeroValue point
			// is replaced by one at the same X on the screen row of world y = 0, and a Skipped
			// point is dropped. Either case marks the line as partial.
			ArrayList list = new ArrayList(pts.Length);
			bool isPartial = false;

			for (int i = 0; i < pts.Length; i++)
			{
				if (connectedStyles[i] == InternalConnectedStyle.ZeroValue)
				{
					// World2Screen(0,0).Y is the pixel row of world y = 0 under the current
					// mapping, including clipping and inversion.
					list.Add(new PointF(pts[i].X, World2Screen(0,0).Y));
					isPartial = true;
				}
				else if (connectedStyles[i] == InternalConnectedStyle.Skipped)
				{
					isPartial = true;
					continue;
				}
				else
					list.Add(pts[i]);
			}

			PointF[] realPts = new PointF[list.Count];
			list.CopyTo(realPts);

			// When any point was replaced or dropped, the remaining points are drawn as one
			// polyline, so the neighbours of a skipped point are joined directly.
			if (isPartial)
				g.DrawLines(pen, realPts);
			else
			{
				// No point was replaced or dropped on this branch, so realPts[i] matches pts[i]
				// and connectedStyles[i]. Only pairs in which both ends are Connected are drawn.
				for (int i = 0; i < realPts.Length - 1; i++)
				{
					if (connectedStyles[i] == InternalConnectedStyle.Connected &&
						connectedStyles[i + 1] == InternalConnectedStyle.Connected)
						g.DrawLine(pen, realPts[i], realPts[i + 1]);
				}
			}
		}


		public void DrawCurve(Graphics g, Pen pen, PointF[] pts, float tension)
		{
			// Passes straight to Graphics.DrawCurve, a cardinal spline through pts with the given
			// tension.
			g.DrawCurve(pen, pts, tension);
		}
		//----------------
		//Draw Perspective Box
		//....Border Only...
		/// <summary>
		/// Draw Perspective Box Style. but it only outlines the border.
		/// </summary>
		/// <param name="g">Device context where to draw</param>
		/// <param name="borderPen">The Pen Object that will carry the border of the primitive</param>
		/// <param name="frontBound">The border to be highlighter</param>
		/// <param name="fromZOrder">Z-Order from where to start how </param>
		/// <param name="toZOrder">Z-Order form from where to stop</param>
		/// <param name="depth">Size where the length of </param>
		public void DrawPerspectiveBox(Graphics g,Pen borderPen,RectangleF frontBound, float fromZOrder, float toZOrder,SizeF depth)
		{
			// Outlines the six faces of the zOrder slab box with the caller's pen, which is not
			// disposed here. Geometry and face order match FillPerspectiveBox.
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");


			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Bottom));
			
			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Back));
			
			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Left));

			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Right));
			
			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Front));

			g.DrawPolygon(borderPen,Wall.GetSideRectangle(front,back,WallSide.Top));
		}


		//....Border Only...
		public void DrawHorizontalCylinder(Graphics g,Pen borderPen,RectangleF frontBound, float fromZOrder, float toZOrder,SizeF depth)
		{
			// Outline of the horizontal cylinder: left end ellipse, body, right end ellipse, each
			// drawn with borderPen. Geometry matches FillHorizontalCylinder; empty rectangles
			// return after validation.
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);
			
			RectangleF bigBound;
			RectangleF smallBound;
			GraphicsPath path = new GraphicsPath();
			
			bigBound = new RectangleF(new PointF(front.Right,(front.Y+back.Y)/2f),new SizeF(back.Left - front.Left,front.Height));
			smallBound = new RectangleF(new PointF(front.X,(front.Y+back.Y)/2f),new SizeF(back.Left -  front.Left,front.Height));

			path.AddEllipse(smallBound);
			g.DrawPath(borderPen,path);
			
			path.Reset();
			path.AddArc(smallBound,90,180);
			path.AddLine(path.GetLastPoint(),new PointF(front.Right,(front.Y+ back.Y)/2f));

			path.AddArc(bigBound,-90,180);		
			path.CloseFigure();

			
			g.DrawPath(borderPen,path);
			
			path.Reset();
			path.AddEllipse(bigBound);
			g.DrawPath(borderPen, path);

			path.Dispose();
		}

		//....Border Only...
		public void DrawCylinder(Graphics g,Pen borderPen,RectangleF frontBound, float fromZOrder, float toZOrder,SizeF depth)
		{
			// Outline of the upright cylinder: bottom ellipse, body, top ellipse. Geometry matches
			// FillCylinder; empty rectangles return after validation.
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			RectangleF smallFront;
			RectangleF smallBack;
			GraphicsPath path = new GraphicsPath();
			
			smallBack = new RectangleF((front.X + back.X)/2f,back.Location.Y,front.Width,front.Y - back.Y);
			smallFront = new RectangleF(new PointF((front.X + back.X) /2f,back.Bottom),new SizeF(front.Width,front.Y - back.Y));

			path.AddEllipse(smallFront);
			
			g.DrawPath(borderPen,path);
			
			path.Reset();
			path.AddArc(smallBack,0,180);
			path.AddLine(path.GetLastPoint(),new PointF((front.X + back.X)/2f,(front.Bottom + back.Bottom)/2f));
			path.AddArc(smallFront,180,-180);			
			path.CloseFigure();

			g.DrawPath(borderPen,path);
			
			path.Reset();
			path.AddEllipse(smallBack);
			
			g.DrawPath(borderPen, path);

			path.Dispose();
		}
		
		//..border Only
		public void DrawPerspectiveLines(Graphics g, Pen borderPen, PointF[] points, Size depth, 
			float fromZOrder, float toZOrder)
		{
			// Unlike the Fill overloads, this moves the points of the caller's array in place by
			// from%. The back row is copied before the move, so it starts from the original
			// positions and is moved by to%.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			
			//Calculate Inverted Points.
			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
			{
				// Writes through to the caller's array: after the call, points holds the from%
				// positions.
				points[i].X     += depth.Width  * (fromZOrder / 100f);
				points[i].Y     -= depth.Height * (fromZOrder / 100f);
				backPoints[i].X += depth.Width  * (toZOrder   / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder   / 100f);
			}
			
           
			// Outlines each segment's quad with the same index mapping as FillPerspectiveLines.
			for(int i = 0 ; i < ptLength - 1; i++)
				g.DrawPolygon(borderPen,new PointF[4]{
                             points[i],
                             points[i+1],
                             backPoints[ptLength - 2 - i],
                             backPoints[ptLength - 1- i],
                         });
		}
		
		public void DrawPerspectiveStepLines(Graphics g,Pen borderPen, PointF[] points, Size depth, float fromZOrder, 
			float toZOrder)
		{
			// Outlines the run and rise of every step. As in DrawPerspectiveLines, the caller's
			// points array is moved in place by from%, while the reversed copy is moved by to%.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.
			
			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
			{
				points[i].X +=  depth.Width * (fromZOrder / 100f);
				points[i].Y -= depth.Height * (fromZOrder / 100f);
				
				backPoints[i].X +=  depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
			}

			PointF dummyPT1 = new PointF(0,0);
			PointF dummyPT2 = new PointF(0,0);
            
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				dummyPT1.X = points[i+1].X;
				dummyPT1.Y = points[i].Y;
                
				dummyPT2.X = backPoints[ptLength - 2 -i].X;
				dummyPT2.Y = backPoints[ptLength - 1 -i].Y;
				//---Top Primitive
				
				g.DrawPolygon(borderPen,new PointF[4]{
                             points[i],
                             dummyPT1,
                             dummyPT2,
                             backPoints[ptLength - 1- i],
                         });
				
				//---Right Primitive
				
				g.DrawPolygon(borderPen,new PointF[4]{
                             dummyPT1,
                             points[i+1],
                             backPoints[ptLength - 2 - i],
                             dummyPT2,
                         });
			}

		}
		
		public void DrawPerspectiveCurves(Graphics g, Pen borderPen, PointF[] points, float tension, Size depth,
			float fromZOrder, float toZOrder)
		{
			// Outlines each curved strip built as in FillPerspectiveCurves. The caller's points
			// array is moved in place by from%.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");
            
			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			for(int i = 0; i < ptLength; i++)
			{
				points[i].X += depth.Width * (fromZOrder / 100f);
				points[i].Y -= depth.Height * (fromZOrder / 100f);
				backPoints[i].X += depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
			}

			GraphicsPath gp = new GraphicsPath();
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(points[pt1],points[pt2],points[pt3],points[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
					backPoints[ptLength-1 - pt2],
					backPoints[ptLength-1 - pt3],
					backPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				g.DrawPath(borderPen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}
			gp.Dispose();
		}

		//-------------------------------------------------------------
		public void Draw2SidePerspectiveCurvedArea(Graphics g, Pen borderPen, float tension, PointF[] bottomPoints, PointF[] topPoints, 
			Size depth, float fromZOrder, float toZOrder)
		{
			// Wireframe of the two-row curved area: a depth edge at every point, the back outline
			// (two ends and two splines), then the front outline. Rows are placed at from% and to%
			// as in the BackgroundStyle fill.
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//Calculate Inverted Points.

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);
			PointF[] backTopPoints = GenerateInvertedPoint(invertedTopPoints,depthDiff);
			PointF[] backBottomPoints = GenerateInvertedPoint(invertedBottomPoints,depthDiff);

			// Draws one depth edge per bottom point; the loop after the back outline does the same
			// for the top row.
			for(int i = 0; i < bottomNumber; i++)
				g.DrawLine(borderPen, invertedBottomPoints[i] , backBottomPoints[i]);
			
			g.DrawLine(borderPen,backBottomPoints[0],backTopPoints[0]);
			g.DrawCurve(borderPen,backBottomPoints,tension);
			g.DrawCurve(borderPen,backTopPoints,tension);
			g.DrawLine(borderPen,backBottomPoints[bottomNumber - 1],backTopPoints[topNumber - 1]);

			for(int i = 0; i < topNumber; i++)
				g.DrawLine(borderPen, invertedTopPoints[i] , backTopPoints[i]);
			
			g.DrawLine(borderPen,invertedBottomPoints[0], invertedTopPoints[0]);
			g.DrawCurve(borderPen,invertedBottomPoints,tension);
			g.DrawCurve(borderPen,invertedTopPoints,tension);
			g.DrawLine(borderPen,invertedBottomPoints[bottomNumber- 1 ],invertedTopPoints[topNumber - 1]);


		}


		//-------------------------------------------------------------
		public void Draw2SidePerspectiveArea(Graphics g, Pen borderPen, PointF[] bottomPoints, PointF[] topPoints, 
			Size depth, float fromZOrder, float toZOrder)
		{
			// Same wireframe as Draw2SidePerspectiveCurvedArea, with straight polylines in place
			// of splines.
			if(topPoints.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			//Calculate Inverted Points.

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			int topNumber = topPoints.Length;
			int bottomNumber = bottomPoints.Length;
	
			PointF[] invertedTopPoints = GenerateInvertedPoint(topPoints,depth,fromZOrder);
			PointF[] invertedBottomPoints = GenerateInvertedPoint(bottomPoints,depth,fromZOrder);
			PointF[] backTopPoints = GenerateInvertedPoint(invertedTopPoints,depthDiff);
			PointF[] backBottomPoints = GenerateInvertedPoint(invertedBottomPoints,depthDiff);

			for(int i = 0; i < bottomNumber; i++)
				g.DrawLine(borderPen,invertedBottomPoints[i] , backBottomPoints[i]);
			
			g.DrawLine(borderPen,backBottomPoints[0],backTopPoints[0]);
			g.DrawLines(borderPen,backBottomPoints);
			g.DrawLines(borderPen,backTopPoints);
			g.DrawLine(borderPen,backBottomPoints[bottomNumber - 1],backTopPoints[topNumber - 1]);

			for(int i = 0; i < topNumber; i++)
				g.DrawLine(borderPen,invertedTopPoints[i], backTopPoints[i]);
			
			g.DrawLine(borderPen,invertedBottomPoints[0], invertedTopPoints[0]);
			g.DrawLines(borderPen,invertedBottomPoints);
			g.DrawLines(borderPen,invertedTopPoints);
			g.DrawLine(borderPen,invertedBottomPoints[bottomNumber- 1 ],invertedTopPoints[topNumber - 1]);


		}


		//-------------------------------------------------------------
		public void DrawPerspectiveArea(Graphics g, Pen borderPen, PointF[] points, PointF startPoint, PointF stopPoint, Size depth,
			float fromZOrder, float toZOrder)
		{
			// Wireframe of the zOrder area prism: bottom, back, left and right faces, top strips,
			// then front, with the same geometry as the BackgroundStyle FillPerspectiveArea. Only
			// copies of points are moved.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			PointF[] backPoints = new PointF[ptLength];
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);

				backPoints[i].X += depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
			}

			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);

           
			GraphicsPath gp = new GraphicsPath();


			//Bottom
			
			PointF[] vertexs ;
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depthDiff),
									   DetectDepth(startPoint,depthDiff),
								   };

			
			g.DrawPolygon(borderPen,vertexs);
			
			//Back
			gp.AddLine( DetectDepth(stopPoint,depthDiff),backPoints[0]);
			gp.AddLines(backPoints);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depthDiff));
			gp.CloseFigure();

			g.DrawPath(borderPen,gp);
			
			//Left
			vertexs = new PointF[]{
									  startPoint,
									  frontPoints[0],
									  DetectDepth(frontPoints[0],depthDiff),
									  DetectDepth(startPoint,depthDiff),
								  };

			
			g.DrawPolygon(borderPen,vertexs);
			
			//Right
			vertexs = new PointF[4]{
									   stopPoint,
									   frontPoints[ptLength - 1],
									   DetectDepth(frontPoints[ptLength - 1],depthDiff),
									   DetectDepth(stopPoint,depthDiff)
								   };

			
			g.DrawPolygon(borderPen,vertexs);
			
			
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				vertexs = new PointF[] {
										   frontPoints[i],
										   frontPoints[i+1],
										   backPoints[ptLength-2 -i],
										   backPoints[ptLength-1-i]
									   };
				
				g.DrawPolygon(borderPen,vertexs);
			}
			
			//Front
			
			gp.Reset();
			gp.AddLine(startPoint,frontPoints[0]);
			gp.AddLines(frontPoints);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
			g.DrawPath(borderPen,gp);

									
			gp.Dispose();
		}



		//-------------------------------------------------------------
		public void DrawPerspectiveCurvedArea(Graphics g, Pen borderPen, PointF[] points, float tension, PointF startPoint, PointF stopPoint, Size depth,
			float fromZOrder, float toZOrder)
		{
			// Wireframe of the curved area prism: spline back and front edges, and top strips from
			// GetCanonicalSegment, as in the BackgroundStyle FillPerspectiveCurvedArea.
			if(points.Length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			Array.Copy(points,frontPoints,ptLength);

			PointF[] backPoints = new PointF[ptLength];
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);

			SizeF depthDiff = new SizeF(depth.Width * ((toZOrder - fromZOrder)/100f),
				depth.Height * ((toZOrder - fromZOrder)/100f));

			for(int i = 0; i < ptLength; i++)
			{
				frontPoints[i].X   += depth.Width  * (fromZOrder / 100f);
				frontPoints[i].Y   -= depth.Height * (fromZOrder / 100f);

				backPoints[i].X += depth.Width * (toZOrder / 100f);
				backPoints[i].Y -= depth.Height * (toZOrder / 100f);
			}

			startPoint.X   += depth.Width  * (fromZOrder / 100f);
			startPoint.Y   -= depth.Height * (fromZOrder / 100f);
			stopPoint.X    += depth.Width  * (fromZOrder / 100f);
			stopPoint.Y    -= depth.Height * (fromZOrder / 100f);

          
			GraphicsPath gp = new GraphicsPath();


			//Bottom
			
			PointF[] vertexs ;
			vertexs = new PointF[] {
									   startPoint,
									   stopPoint,
									   DetectDepth(stopPoint,depthDiff),
									   DetectDepth(startPoint,depthDiff),
								   };

			
			g.DrawPolygon(borderPen,vertexs);
			
			//Back
			gp.AddLine( DetectDepth(stopPoint,depthDiff),backPoints[0]);
			gp.AddCurve(backPoints,tension);
			gp.AddLine(gp.GetLastPoint(),DetectDepth(startPoint,depthDiff));
			gp.CloseFigure();

			g.DrawPath(borderPen,gp);
			
			//Left
			vertexs = new PointF[]{
									  startPoint,
									  frontPoints[0],
									  DetectDepth(frontPoints[0],depthDiff),
									  DetectDepth(startPoint,depthDiff),
								  };

			
			g.DrawPolygon(borderPen,vertexs);
			
			//Right
			vertexs = new PointF[4]{
									   stopPoint,
									   frontPoints[ptLength - 1],
									   DetectDepth(frontPoints[ptLength - 1],depthDiff),
									   DetectDepth(stopPoint,depthDiff)
								   };

			
			g.DrawPolygon(borderPen,vertexs);
			
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;
			
			gp.Reset();
			for(int i = 0 ; i < ptLength - 1; i++)
			{
				//TopPlane
				gp.AddLines(GetCanonicalSegment(frontPoints[pt1],frontPoints[pt2],frontPoints[pt3],frontPoints[pt4],tension,resolution));
				gp.Reverse();
				gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
					backPoints[ptLength-1 - pt2],
					backPoints[ptLength-1 - pt3],
					backPoints[ptLength-1 - pt4],
					tension,resolution));
				gp.CloseFigure();
				g.DrawPath(borderPen,gp);
				gp.Reset();

				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
                
			}
			
			//Front
			
			gp.Reset();
			gp.AddLine(startPoint,frontPoints[0]);
			gp.AddCurve(frontPoints,tension);
			gp.AddLine(gp.GetLastPoint(),stopPoint);
			gp.CloseFigure();
			g.DrawPath(borderPen,gp);

									
			gp.Dispose();
		}


		//--------------------------
		public void DrawDoughnut(Graphics g, PointF center, float near, float far, float start, float sweep, 
			Color borderColor, int thickness)
		{
			// Outlines the ring sector from GetDoughnutPath with a pen of width thickness,
			// disposed afterwards.
			GraphicsPath gp = GetDoughnutPath(center, near, far, start, sweep);

			Pen pen = new Pen(borderColor,thickness);
			g.DrawPath(pen,gp);
			

			gp.Dispose();
			pen.Dispose();
		}

		//CheckGetView3D

		void CheckGetView3DArgument(int length, int segmentNumber, float fromZOrder, float toZOrder)
		{
			// Shared validation for the GetView3D methods: at least two points, segmentNumber
			// below the array length, and both zOrders within 0 to 100 with from strictly below
			// to. Each failure throws ArgumentException.
			if(length < 2)
				throw new ArgumentException("The array of PointF much be grater than or equel two point.","points");

			if(segmentNumber >= length)
				throw new ArgumentException("Cannot get the segment outside the array length.","segmentNumber");

			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");
		}
		
		/// <summary>
		/// Returns one segment's face as a closed quad: the segment's two points at from% depth,
		/// then the same two at to%. The order f1, f2, f4, f3 walks the perimeter without crossing.
		/// </summary>
		public GraphicsPath GetView3DLineSegment(PointF[] points, Size depth, float fromZOrder, float toZOrder, int segmentNumber)
		{
			CheckGetView3DArgument(points.Length,segmentNumber,fromZOrder,toZOrder);
			
			//[0] => front
			//[1] => back
			
			int ptLength = points.Length;

			PointF f1 = DetectDepth(points[segmentNumber],depth,fromZOrder);
			PointF f2 = DetectDepth(points[segmentNumber + 1],depth,fromZOrder);
			
			PointF f3 = DetectDepth(points[segmentNumber],depth,toZOrder);
			PointF f4 = DetectDepth(points[segmentNumber + 1],depth,toZOrder);

			GraphicsPath gp = new GraphicsPath();

			gp.AddPolygon(new PointF[4]{
                             f1,
                             f2,
                             f4,
                             f3,
                         });
			
			return gp;
		}
		
		/// <summary>
		/// Builds the closed strip for one curved segment. Only that segment's window points are
		/// moved, in copies; the caller's array is not changed.
		/// </summary>
		public GraphicsPath GetView3DCurvedSegment(PointF[] points, float tension, Size depth, float fromZOrder, float toZOrder, int segmentNumber)
		{
			CheckGetView3DArgument(points.Length,segmentNumber,fromZOrder,toZOrder);
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,frontPoints,ptLength);
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);

			GraphicsPath gp = new GraphicsPath();
			//Tension
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;


			// Advancing the window segmentNumber times gives the same control points the fill
			// loops use for this segment.
			for(int i = 0; i < segmentNumber; i++)
			{
				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}

			
			for(int i = 0 ; i < 4; i++)
			{
				int currValue;
				if(i == 0)
					currValue = pt1;
				else if(i == 1)
					currValue = pt2;
				else if(i == 2)
					currValue = pt3;
				else
					currValue = pt4;

				frontPoints[currValue].X += depth.Width * (fromZOrder / 100f);
				frontPoints[currValue].Y -= depth.Height * (fromZOrder / 100f);
				
				// On the first segment pt1 and pt2 are both index 0, and on the last segment pt3
				// and pt4 are both the last index. Skipping the repeated index keeps that back
				// point from being moved twice.
				if(segmentNumber == 0 && i == 1)
					continue;
				
				if(segmentNumber == ptLength - 2 && i == 3)
					continue;
				
				// The back row is reversed, so point k of the input sits at ptLength - 1 - k.
				backPoints[ptLength - 1 - currValue].X += depth.Width * (toZOrder / 100f);
				backPoints[ptLength - 1 - currValue].Y -= depth.Height * (toZOrder / 100f);
			}
			
			
			
			
			//TopPlane
			gp.AddLines(GetCanonicalSegment(frontPoints[pt1],frontPoints[pt2],frontPoints[pt3],frontPoints[pt4],tension,resolution));
			gp.Reverse();
			gp.AddLines(GetCanonicalSegment(backPoints[ptLength-1 - pt1],
				backPoints[ptLength-1 - pt2],
				backPoints[ptLength-1 - pt3],
				backPoints[ptLength-1 - pt4],
				tension,resolution));
			gp.CloseFigure();
			
                

			return gp;
		}
		
		
		/// <summary>
		/// Moves only the segment's two points in each row, then adds the run and rise polygons as
		/// two figures in one path, matching FillPerspectiveStepLines.
		/// </summary>
		public GraphicsPath GetView3DStepLineSegment(PointF[] points, Size depth, float fromZOrder, 
			float toZOrder, int segmentNumber)
		{
			CheckGetView3DArgument(points.Length,segmentNumber,fromZOrder,toZOrder);
			
			int ptLength = points.Length;
			//Copy the array..
			PointF[] frontPoints = new PointF[ptLength];
			PointF[] backPoints = new PointF[ptLength];
			
			Array.Copy(points,frontPoints,ptLength);
			Array.Copy(points,backPoints,ptLength);
			//Calculate Inverted Points.

			Array.Reverse(backPoints);
			
			frontPoints[segmentNumber].X +=  depth.Width * (fromZOrder / 100f);
			frontPoints[segmentNumber].Y -= depth.Height * (fromZOrder / 100f);
				
			frontPoints[segmentNumber+1].X +=  depth.Width * (fromZOrder / 100f);
			frontPoints[segmentNumber+1].Y -= depth.Height * (fromZOrder / 100f);
	
			backPoints[ptLength - 2 - segmentNumber].X +=  depth.Width * (toZOrder / 100f);
			backPoints[ptLength - 2 - segmentNumber].Y -= depth.Height * (toZOrder / 100f);

			backPoints[ptLength - 1 - segmentNumber].X +=  depth.Width * (toZOrder / 100f);
			backPoints[ptLength - 1 - segmentNumber].Y -= depth.Height * (toZOrder / 100f);



			GraphicsPath gp = new GraphicsPath();

			PointF dummyPT1 = PointF.Empty;
			PointF dummyPT2 = PointF.Empty;
            
			dummyPT1.X = frontPoints[segmentNumber+1].X;
			dummyPT1.Y = frontPoints[segmentNumber].Y;
                
			dummyPT2.X = backPoints[ptLength - 2 -segmentNumber].X;
			dummyPT2.Y = backPoints[ptLength - 1 -segmentNumber].Y;
			//---Top Primitive
			
			gp.AddPolygon(new PointF[4]{
                              frontPoints[segmentNumber],
                              dummyPT1,
                              dummyPT2,
                              backPoints[ptLength - 1- segmentNumber],
                          });
			
			//---Right Primitive
			
			gp.AddPolygon(new PointF[4]{
                              dummyPT1,
                              frontPoints[segmentNumber+1],
                              backPoints[ptLength - 2 - segmentNumber],
                              dummyPT2,
                          });
			return gp;
		}

		//------box

		public GraphicsPath GetView3DBoxSegment(RectangleF frontBound, SizeF depth, float fromZOrder, float toZOrder)
		{
			// Adds the box's six faces as separate figures. Winding fill mode makes the
			// overlapping faces fill as one solid region.
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");


			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Bottom));

			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Back));
			
			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Left));

			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Right));
			
			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Front));

			gp.AddPolygon(Wall.GetSideRectangle(front,back,WallSide.Top));

			return gp;
		}



		/// <summary>
		/// Returns null when the front rectangle is empty. Otherwise the path holds the body
		/// outline and the top ellipse, built as in FillCylinder.
		/// </summary>
		public GraphicsPath GetView3DCylinderSegment(RectangleF frontBound, SizeF depth, float fromZOrder, float toZOrder)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return null;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			RectangleF smallFront;
			RectangleF smallBack;
			GraphicsPath path = new GraphicsPath(FillMode.Winding);
			
			smallBack = new RectangleF((front.X + back.X)/2f,back.Location.Y,front.Width,front.Y - back.Y);
			smallFront = new RectangleF(new PointF((front.X + back.X) /2f,back.Bottom),new SizeF(front.Width,front.Y - back.Y));

			path.AddArc(smallBack,0,180);
			path.AddLine(path.GetLastPoint(),new PointF((front.X + back.X)/2f,(front.Bottom + back.Bottom)/2f));
			path.AddArc(smallFront,180,-180);			
			path.CloseFigure();
			
			path.AddEllipse(smallBack);

			return path;
		}

		/// <summary>
		/// Returns null when the front rectangle is empty. Otherwise the path holds the right end
		/// ellipse and the body outline, built as in FillHorizontalCylinder.
		/// </summary>
		public GraphicsPath GetView3DHorizontalCylinderSegment(RectangleF frontBound, SizeF depth, float fromZOrder, float toZOrder)
		{
			if(fromZOrder < 0 || fromZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","fromZOrder");

			if(toZOrder < 0 || toZOrder > 100)
				throw new ArgumentException("this value should be between 0-100","toZOrder");

			if(fromZOrder >= toZOrder)
				throw new ArgumentException("The formZOrder Argument should be grater than toZOrder","fromZOrder, toZOrder");

			if(frontBound.Width <= 0 || frontBound.Height <= 0)return null;

			//make back rectangle sychronosly
			RectangleF front = new RectangleF(frontBound.Location, frontBound.Size);
			if( fromZOrder > 0)
			{
				front.X += depth.Width  * (fromZOrder / 100f);
				front.Y -= depth.Height * (fromZOrder / 100f);
			}

			RectangleF back = front;
			back.X += depth.Width  * ((toZOrder - fromZOrder) / 100f);
			back.Y -= depth.Height * ((toZOrder - fromZOrder) / 100f);

			RectangleF bigBound;
			RectangleF smallBound;
			GraphicsPath path = new GraphicsPath(FillMode.Winding);
			
			bigBound = new RectangleF(new PointF(front.Right,(front.Y+back.Y)/2f),new SizeF(back.Left - front.Left,front.Height));
			smallBound = new RectangleF(new PointF(front.X,(front.Y+back.Y)/2f),new SizeF(back.Left -  front.Left,front.Height));

			path.AddEllipse(bigBound);
			path.AddArc(smallBound,90,180);
			path.AddLine(path.GetLastPoint(),new PointF(front.Right,(front.Y+ back.Y)/2f));

			path.AddArc(bigBound,-90,180);		
			path.CloseFigure();


			
			
			return path;
		}


		//-----------------------------------------------
		//Area

		public GraphicsPath GetAreaSegment(PointF[] topPoints, PointF[] bottomPoints, int segmentNumber)
		{
			// Flat quad between the rows for one segment: the bottom pair left to right, then the
			// top pair right to left, giving a non-crossing perimeter.
			if(segmentNumber >= topPoints.Length || segmentNumber >= bottomPoints.Length)
				throw new ArgumentException("The array of PointF much be grater than or equel the segment number.","segmentNumber");

			int ptLength = topPoints.Length;
			int ptLength2 = bottomPoints.Length;
			GraphicsPath gp = new GraphicsPath();
            
			
			gp.AddPolygon(new PointF[]{
                             bottomPoints[segmentNumber],
                             bottomPoints[segmentNumber+1],
                             topPoints[segmentNumber+1],
                             topPoints[segmentNumber],
                         });
			return gp;
			
		}

		/// <summary>
		/// Path with three faces of one area segment. The f1 points are top points at from%, the f2
		/// points bottom points at from%, and the f3 points copies at to%. The faces are the right
		/// side (f21, f11, f34, f31), the front at from% (f20, f21, f11, f10) and the top (f10,
		/// f11, f34, f33).
		/// </summary>
		public GraphicsPath GetView3DAreaSegment(PointF[] topPoints, PointF[] bottomPoints,
			Size depth, float fromZOrder, float toZOrder, int segmentNumber)
		{
			if(segmentNumber >= topPoints.Length || segmentNumber >= bottomPoints.Length)
				throw new ArgumentException("The array of PointF much be grater than or equel the segment number.","segmentNumber");

			CheckGetView3DArgument(topPoints.Length,segmentNumber,fromZOrder,toZOrder);
			
			int ptLength = topPoints.Length;
			int ptLength2 = bottomPoints.Length;
			
			PointF[] frontTopPoints    = new PointF[topPoints.Length];
			PointF[] frontBottomPoints = new PointF[topPoints.Length];

			Array.Copy(topPoints,frontTopPoints,ptLength);
			Array.Copy(bottomPoints,frontBottomPoints,ptLength2);
			
			GraphicsPath gp = new GraphicsPath(FillMode.Winding);

			// The to% points come from copies of the rows. DetectDepth does not alter its input,
			// so the from% points below still start from the originals.
			PointF f30 = DetectDepth(frontBottomPoints[segmentNumber],depth,toZOrder);
			PointF f31 = DetectDepth(frontBottomPoints[segmentNumber + 1],depth,toZOrder);
			
			PointF f33 = DetectDepth(frontTopPoints[segmentNumber],depth,toZOrder);
			PointF f34 = DetectDepth(frontTopPoints[segmentNumber + 1],depth,toZOrder);
			
			PointF f20 = DetectDepth(bottomPoints[segmentNumber],depth,fromZOrder);
			PointF f21 = DetectDepth(bottomPoints[segmentNumber + 1],depth,fromZOrder);

			PointF f10 = DetectDepth(topPoints[segmentNumber],depth,fromZOrder);
			PointF f11 = DetectDepth(topPoints[segmentNumber + 1],depth,fromZOrder);

			gp.AddPolygon(new PointF[4]{
                              f21,f11,f34,f31
                          });

			gp.AddPolygon(new PointF[4]{
                          f20,f21,f11,f10
                          });
            
			gp.AddPolygon(new PointF[4]{
                          f10,f11,f34,f33
                          });
			return gp;
		}
		//-----------------------------------------------
		//Curved Area

		public PointF[] GetCurvedSegment(PointF[] points, float tension, int resolution, int segmentNumber)
		{
			// Returns this segment's samples from GetCanonicalSegment. The window is advanced
			// segmentNumber times, exactly as in the fill loops.
			if(segmentNumber >= points.Length)
				throw new ArgumentException("The array of PointF much be grater than or equel the segment number.","segmentNumber");

			int pt1 = 0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;

			int ptLength= points.Length;

			for(int i = 0; i < segmentNumber; i++)
			{
				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}
			return GetCanonicalSegment(points[pt1],points[pt2],points[pt3],points[pt4],tension,resolution);
		}
		
		/// <summary>
		/// Flat outline between the rows. The bottom edge is added and then reversed so it runs
		/// right to left, the top edge is added left to right, and CloseFigure returns to the
		/// start. Each edge is either curve samples at resolution 10 or a straight line.
		/// </summary>
		public GraphicsPath GetCurvedAreaSegment(PointF[] topPoints, PointF[] bottomPoints, float tension,
			int segmentNumber, bool topCurved, bool bottomCurved)
		{
			if(segmentNumber >= topPoints.Length || segmentNumber >= bottomPoints.Length)
				throw new ArgumentException("The array of PointF much be grater than or equel the segment number.","segmentNumber");

			int ptLength = topPoints.Length;
			int ptLength2 = bottomPoints.Length;
			GraphicsPath gp = new GraphicsPath();
			int resolution = 10;

			if(bottomCurved) 
				gp.AddLines(GetCurvedSegment(bottomPoints,tension,resolution,segmentNumber));
			else
				gp.AddLine(bottomPoints[segmentNumber],bottomPoints[segmentNumber + 1]);
            
			gp.Reverse();

			if(topCurved) 
				gp.AddLines(GetCurvedSegment(topPoints,tension,resolution,segmentNumber));
			else
				gp.AddLine(topPoints[segmentNumber],topPoints[segmentNumber + 1]);
           
			gp.CloseFigure();
			return gp;
		}
		//--------------------------
		// GetView3D
		public GraphicsPath GetView3DCurvedAreaSegment(PointF[] topPoints, PointF[] bottomPoints, Size depth,
			float fromZOrder, float toZOrder, float tension, int segmentNumber, bool topCurved, bool bottomCurved)
		{
			// Path of one segment's front face, right side face and top face between from% and
			// to%. The window points are moved in copies of both rows, following the same rules as
			// GetView3DCurvedSegment.
			if(segmentNumber >= topPoints.Length || segmentNumber >= bottomPoints.Length)
				throw new ArgumentException("The array of PointF much be grater than or equel the segment number.","segmentNumber");

			CheckGetView3DArgument(topPoints.Length,segmentNumber,fromZOrder,toZOrder);

			int ptLength = topPoints.Length;
			int ptLength2 = bottomPoints.Length;

			PointF[] frontTopPoints    = new PointF[topPoints.Length];
			PointF[] frontBottomPoints = new PointF[topPoints.Length];

			Array.Copy(topPoints,frontTopPoints,ptLength);
			Array.Copy(bottomPoints,frontBottomPoints,ptLength2);
			
			PointF[] backTopPoints        = new PointF[ptLength];
			PointF[] backBottomPoints     = new PointF[ptLength2];
			
			Array.Copy(topPoints,backTopPoints,ptLength);
			Array.Reverse(backTopPoints);
			Array.Copy(bottomPoints,backBottomPoints,ptLength);
			Array.Reverse(backBottomPoints);
			
			
			int resolution = 10;
			int pt1 =0;
			int pt2 = 0;
			int pt3 = 1;
			int pt4 = 2;


			for(int i = 0; i < segmentNumber; i++)
			{
				pt1 = pt2;
				pt2 = pt3;
				pt3 = pt4;
				pt4++;
				if(pt4 >= ptLength)
					pt4 = ptLength - 1;
			}

			
			for(int i = 0 ; i < 4; i++)
			{
				int currValue;
				if(i == 0)
					currValue = pt1;
				else if(i == 1)
					currValue = pt2;
				else if(i == 2)
					currValue = pt3;
				else
					currValue = pt4;

				frontTopPoints[currValue].X    +=  depth.Width * (fromZOrder / 100f);
				frontTopPoints[currValue].Y    -= depth.Height * (fromZOrder / 100f);
				
				frontBottomPoints[currValue].X +=  depth.Width * (fromZOrder / 100f);
				frontBottomPoints[currValue].Y -= depth.Height * (fromZOrder / 100f);
				
				if(segmentNumber == 0 && i == 1)
					continue;
				
				if(segmentNumber == ptLength - 2 && i == 3)
					continue;
				
				backTopPoints[ptLength - 1 - currValue].X    +=  depth.Width * (toZOrder / 100f);
				backTopPoints[ptLength - 1 - currValue].Y    -= depth.Height * (toZOrder / 100f);
				
				backBottomPoints[ptLength - 1 - currValue].X +=  depth.Width * (toZOrder / 100f);
				backBottomPoints[ptLength - 1 - currValue].Y -= depth.Height * (toZOrder / 100f);
			}
			
			
			GraphicsPath gp = new GraphicsPath(FillMode.Winding);
			if(bottomCurved)
			{
				// Reversing the bottom samples makes the front outline run right to left along the
				// bottom, then left to right along the top.
				PointF[] curve2 = GetCurvedSegment(frontBottomPoints,tension,resolution,segmentNumber);
				Array.Reverse(curve2);
				gp.AddLines(curve2);
			}
			else
				gp.AddLine(frontBottomPoints[segmentNumber+1],frontBottomPoints[segmentNumber]);
				
			if(topCurved)
				gp.AddLines(GetCurvedSegment(frontTopPoints,tension,resolution,segmentNumber));
			else
				gp.AddLine(frontTopPoints[segmentNumber],frontTopPoints[segmentNumber+1]);
				
			// Right side face at the segment's right end, joining the front corners at from% to
			// the back corners at to%.
			gp.AddPolygon(new PointF[4]{
                              frontBottomPoints[segmentNumber+1],backBottomPoints[ptLength - 2 - segmentNumber],
                              backTopPoints[ptLength - 2 - segmentNumber],frontTopPoints[segmentNumber+1]
                          });
			
			
			if(topCurved)
			{
				PointF[] curve = GetCurvedSegment(frontTopPoints,tension,resolution,segmentNumber);
				gp.AddLines(curve);
				// backTopPoints is reversed, so this segment is index ptLength - 2 - segmentNumber
				// there. Its samples run right to left along the back, and CloseFigure returns to
				// the front's start.
				gp.AddLines(GetCurvedSegment(backTopPoints,tension,resolution,ptLength-2-segmentNumber));
				gp.CloseFigure();
			}
			else
				gp.AddPolygon(new PointF[4]{
                                  frontTopPoints[segmentNumber],frontTopPoints[segmentNumber + 1],
                                  backTopPoints[ptLength - 2 - segmentNumber],
                                  backTopPoints[ptLength - 1 - segmentNumber],
                              });

			

			gp.CloseFigure();
			return gp;
		}
		
		//--------------
		//Static Utility.

		//MeasureText Line
		public static RectangleF GetCircleStringBound(Graphics g, PointF position, string text, Font font, float angle)
		{
			// Bounding box of the line of length equal to the text's measured width, drawn from
			// position at the given angle. The text's height is not included. Example: angle 0,
			// width 40 at (10,10) gives (10,10,40,0).
			float width  = g.MeasureString(text,font).Width;

			PointF targetPt = PointinArc(position,width,angle);

			return RectangleF.FromLTRB(
				Math.Min(position.X,targetPt.X),
				Math.Min(position.Y,targetPt.Y),
				Math.Max(position.X,targetPt.X),
				Math.Max(position.Y,targetPt.Y)
				);

		}

		public static SizeF GetCircleStringSize(Graphics g, string text, Font font, float angle)
		{
			// At 0 or 180 degrees the full MeasureString size, with width and height, is returned.
			// Other angles return the box of the rotated baseline from the origin; for example,
			// angle 90 and width 40 give about (0,40).
			if(angle != 0 && angle != 180)
				return GetCircleStringBound(g,System.Drawing.Point.Empty,text,font,angle).Size;
            
			else
				return g.MeasureString(text,font);

		}

		//Draw String with specified size and alignment.
		public static void DrawCircleString(Graphics g, PointF position, SizeF size, string text, Font font, Color color, 
			float angle, bool flip, StringAlignment alignment, StringAlignment lineAlignment)
		{
			// Draws text rotated by angle about position inside a graphics container, so
			// EndContainer undoes the translation and rotation for later drawing on g.
			SolidBrush brush = new SolidBrush(color);
			StringFormat format = new StringFormat();
			format.LineAlignment = lineAlignment;
			format.Alignment = alignment;

			// The caller's smoothing and text hint are captured and reassigned inside the
			// container, so text drawn there uses the caller's settings.
			SmoothingMode mode = g.SmoothingMode;
			TextRenderingHint hint = g.TextRenderingHint;

			GraphicsContainer container = g.BeginContainer();
			g.SmoothingMode = mode;
			g.TextRenderingHint = hint;
			g.TranslateTransform(position.X,position.Y);
			
			
			// Flip adds a half turn. Near and Far alignment are then swapped so the text keeps the
			// same end against the anchor after the rotation.
			if(flip)
			{
				g.RotateTransform(180 + angle);
				
				if(alignment == StringAlignment.Near)
					format.Alignment = StringAlignment.Far;
				
				else if(alignment == StringAlignment.Far)
					format.Alignment = StringAlignment.Near;
			}
			else
				g.RotateTransform(angle);
			
			// With an empty size the text is drawn at the anchor, now the origin, and aligned
			// relative to that point.
			if(size.IsEmpty)
				g.DrawString(text,font,brush,new PointF(0,0),format);
			else
			{
				format.Trimming = StringTrimming.Character;
				
				// Otherwise the layout box is centred horizontally on the anchor and extends
				// downward in the rotated frame, trimmed by character. Width and height are
				// swapped only at exactly 90 degrees; 270 and all other angles keep them.
				if(angle != 90)
					g.DrawString(text,font,brush,new RectangleF(
						             -size.Width/2f,0,size.Width,size.Height),format);
				else
					g.DrawString(text,font,brush,new RectangleF(
						             -size.Height/2f,0,size.Height,size.Width),format);

			}
			
			g.EndContainer(container);
			brush.Dispose();
			format.Dispose();
		}

		//Draw one aligned line;
		public static void DrawCircleString(Graphics g, PointF position, string text, Font font, Color color, 
			float angle, bool flip, StringAlignment alignment, StringAlignment lineAlignment)
		{
			// Single-line form: passes Size.Empty, so the text is placed at the anchor point
			// without a layout box.
			DrawCircleString(g,position,Size.Empty,text,font,color,angle,flip,alignment,lineAlignment);
		}

		//-------------------------------

		public override string ToString()
		{
			// Reports the world bound and viewport bound on separate lines, using each rectangle's
			// own ToString.
			return "World Bound : " + this.WorldBound.ToString() + "\n ViewportBound : " + ViewportBound.ToString();
		}


		

	}
}
