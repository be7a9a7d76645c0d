/*
 * Draws box-shaped walls in an oblique perspective and shades their faces. A face set comes from a
 * front rectangle and a back rectangle shifted right by depth.Width and up by depth.Height, with
 * GetSideRectangle giving each face polygon. FillPerspectiveBox paints the requested faces in a
 * fixed order, filling each with a shaded solid color or the style's fill object and then drawing
 * its border. FillWall places thin boxes around a plot rectangle and paints them through
 * FillPerspectiveBox. The DrawWall3D overloads instead build three Cube slabs and draw them
 * through Graphics3D.
 */
namespace Valdezo.Elements.Background
{
	using System;
	using System.Drawing;
	using System.Drawing.Drawing2D;

	using Valdezo.Elements.Background;

	using Valdezo.Glib.Drawing.Drawing3D;
	using Valdezo.Glib.Styles;
	using Valdezo.Glib.Design;

	using Valdezo.Utils.Debug;

	public partial class Wall: BooleanCheckBoxs
	{
		/// <summary>
		/// Hides the base ValueChanged. Value_Changed below raises only this event, while the
		/// inherited OnValueChanged raises the base one.
		/// </summary>
		public new event EventHandler ValueChanged;

        #region Constructor
        /// <summary>
	    /// Constructor
	    /// </summary>
	    public Wall(): base()
	    {
        }
		#endregion

		#region Shared Method

		public static GraphicsPath GetPerspectiveBox(RectangleF front, SizeF depth)
		{
			// Rounds the front to whole pixels, then shifts it by (+depth.Width, -depth.Height) in
			// net. For example, front (10.4, 20.6, 100, 50) with depth (8, 6) gives back (18, 15,
			// 100, 50).
			RectangleF back = Rectangle.Round(front);
			back.X += depth.Width;
			back.Y += depth.Height;

			back.Y -= depth.Height*2;

			GraphicsPath path = new GraphicsPath();			
			
			// Only the right, front and top faces are added, each as its own polygon in one path.
			path.AddPolygon(GetSideRectangle(front, back, WallSide.Right ));
			path.AddPolygon(GetSideRectangle(front, back, WallSide.Front ));
			path.AddPolygon(GetSideRectangle(front, back, WallSide.Top ));

			return path;
		}

		internal static void FillPerspectiveBox(Graphics g,  Color wallColor, Color foreColor, RectangleF front, SizeF depth, 
			bool wireframe, bool outline, bool sback, bool sfront, bool sleft, bool sright, bool stop, bool sbottom, BackgroundStyle backObj)
		{
            RectangleF back = Rectangle.Round(front);
			back.X += depth.Width;
			back.Y += depth.Height;

			back.Y -= depth.Height*2;

			// One brush is recolored for every solid-color face and disposed after the last face.
			SolidBrush brush = new SolidBrush(wallColor);
			
			// Faces are painted in the order bottom, back, left, right, front, top, so each later
			// face covers earlier ones where they overlap.
			if(sbottom) 
			{
				if(backObj.FillStyle == FillStyle.Color)
				{
					// Solid faces use the style's alpha, and Color.FromArgb throws
					// ArgumentException outside 0..255. The face color is darkened by GetSideColor
					// for that side.
					brush.Color = Color.FromArgb((int)backObj.Alpha, GetSideColor(wallColor, WallSide.Bottom));
					g.FillPolygon(brush, GetSideRectangle(front, back, WallSide.Bottom));
				}
				else
				{
					// The cast needs backObj to implement ISupportWebMode, or it throws
					// InvalidCastException. Web mode selects FillObjectWeb over FillObject.
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Bottom));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Bottom));
				}

                // The border is drawn after the fill, so the outline stays on top of the face.
                if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Bottom));
			}

			if(sback) 
			{				
				if(backObj.FillStyle == FillStyle.Color)
				{
				}
				else
				{
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Back));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Back));
				}

				if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Back));
			}
            
			if(sleft) 
			{
				if(backObj.FillStyle == FillStyle.Color)
				{
					brush.Color = Color.FromArgb((int)backObj.Alpha, Wall.GetSideColor(wallColor, WallSide.Left));
					g.FillPolygon(brush, GetSideRectangle(front, back, WallSide.Left));
				}
				else
				{
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Left));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Left));
				}

                if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Left));
			}

			if(sright) 
			{
				if(backObj.FillStyle == FillStyle.Color)
				{
					brush.Color = Color.FromArgb((int)backObj.Alpha, Wall.GetSideColor(wallColor, WallSide.Right));
					g.FillPolygon(brush, GetSideRectangle(front, back, WallSide.Right));
				}
				else
				{
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Right));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Right));
				}

				if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Right));
			}

            

			if(sfront) 
			{
				if(backObj.FillStyle == FillStyle.Color)
				{
					brush.Color = Color.FromArgb((int)backObj.Alpha, GetSideColor(wallColor, WallSide.Front));
					g.FillPolygon(brush, GetSideRectangle(front, back, WallSide.Front));
				}
				else
				{
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Front));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Front));
				}

                if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Front));
			}

			if(stop) 
			{
				if(backObj.FillStyle == FillStyle.Color)
				{
					brush.Color = Color.FromArgb((int)backObj.Alpha, Wall.GetSideColor(wallColor, WallSide.Top));
					g.FillPolygon(brush, GetSideRectangle(front, back, WallSide.Top));
				}
				else
				{
					if(((ISupportWebMode)backObj).WebMode)
						backObj.FillObjectWeb.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Top));
					else 
						backObj.FillObject.ApplyBackground(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Top));
				}

				if(backObj.BorderObject.Visible)
					backObj.BorderObject.ApplyBorder(g, backObj.Alpha, GetSideRectangle(front, back, WallSide.Top));
			}

			brush.Dispose();
		}

		#region 옛날..
		internal static void FillWall(Graphics g, WallStyle wallStyle, BackgroundStyle backgroundObject,
			RectangleF front, Size depth, float wallWidth, bool invertX, bool invertY)
		{
			// A wall narrower than one pixel draws nothing.
			if(wallWidth < 1) return;

			Rectangle back = Rectangle.Round(front);
			back.Offset(depth.Width, depth.Height);

			// Same net back offset as in FillPerspectiveBox, with integer coordinates. The back
			// wall is then a box of depth wallWidth/2 on both axes, and the positional flags
			// select only its front, right and top faces.
			back.Y -= depth.Height*2;

			//Back
			if(wallStyle.Back)
				FillPerspectiveBox(g, backgroundObject.FillObject.BackColor, backgroundObject.FillObject.ForeColor,back, 
					new SizeF(wallWidth / 2, wallWidth/ 2), false, false, false, true, false, true, true, false, 
					backgroundObject);

			//Left
			RectangleF frontBack = new RectangleF(front.X - wallWidth, front.Y, wallWidth, front.Height);
			// The left slab sits wallWidth to the left of front, spanning its height, and invertX
			// moves it to the right edge. For example, front (100, 50, 200, 150) with wallWidth 10
			// gives (90, 50, 10, 150), or (300, 50, 10, 150) when inverted.
			if(invertX)
				frontBack = new RectangleF(front.Right, front.Y, wallWidth, front.Height);

			if(wallStyle.Left)
				FillPerspectiveBox(g, backgroundObject.FillObject.BackColor, backgroundObject.FillObject.ForeColor, frontBack,
					depth, false, false, false, true, false, true, true, false, backgroundObject);

			RectangleF frontFront = new RectangleF(front.Right, front.Y, wallWidth, front.Height);
			// The right slab mirrors the left one, and both side slabs show their front, right and
			// top faces.
			if(invertX)
				frontFront = new RectangleF(front.X - wallWidth, front.Y, wallWidth, front.Height);

			if(wallStyle.Right)
				FillPerspectiveBox(g, backgroundObject.FillObject.BackColor, backgroundObject.FillObject.ForeColor, frontFront,
					depth, false, false, false, true, false, true, true, false, backgroundObject);

			//Top
			RectangleF frontTop = new RectangleF(front.X, front.Top-wallWidth, front.Width, wallWidth);
			// The top slab lies above front at Top - wallWidth, or below it when invertY is set.
			// The top and bottom slabs pass true for all six face flags.
			if(invertY)
				frontTop = new RectangleF(front.X, front.Bottom, front.Width, wallWidth);

			if(wallStyle.Top)
				FillPerspectiveBox(g, backgroundObject.FillObject.BackColor, backgroundObject.FillObject.ForeColor, frontTop,
					depth, false, false, true, true, true, true, true, true, backgroundObject);

			//Bottom
			RectangleF frontBottom = new RectangleF(front.X, front.Bottom, front.Width, wallWidth);
			if(invertY)
				frontBottom = new RectangleF(front.X, front.Top-wallWidth, front.Width, wallWidth);

			if(wallStyle.Bottom)
				FillPerspectiveBox(g, backgroundObject.FillObject.BackColor, backgroundObject.FillObject.ForeColor, frontBottom,
					depth, false, false, true, true, true, true, true, true, backgroundObject);
		}
	
		#endregion

		/// <summary>
		/// Each channel becomes c/2 + c*gap/2, so gap 1 keeps the color and smaller gaps move it
		/// toward half; alpha is unchanged. Right (0.5) turns red 200 into 100 + 50 = 150. The
		/// integer half and the truncating byte cast can lose one: 255 with gap 1 gives 127 + 127.5
		/// = 254.5, stored as 254.
		/// </summary>
		public static Color GetSideColor(Color color, WallSide side)
		{
			float gap = 1;
			byte angle = color.A;
			byte red = color.R;
			byte green = color.G;
			byte blue = color.B;

			switch(side)
			{
				case WallSide.Back:		gap = 1;	break;
				case WallSide.Front:	gap = 1;	break;

				case WallSide.Left:		gap = 0.7f;	break;
				case WallSide.Right:	gap = 0.5f;	break;
				
				case WallSide.Top:		gap = 0.8f;	break;
				case WallSide.Bottom:	gap = 0.4f;	break;
			}

			red = (byte)(red/2 + (red * gap)/2);
			green = (byte)(green/2 + (green * gap)/2);
			blue = (byte)(blue/2 + (blue * gap)/2);

			return Color.FromArgb(angle, red, green, blue);
		}

		/// <summary>
		/// Same formula as GetSideColor with other factors (Left 0.4, Bottom 0.6), as an instance
		/// method.
		/// </summary>
		public Color GetWallColor(Color color, WallSide side)
		{
			float gap = 1;
			byte angle = color.A;
			byte red = color.R;
			byte green = color.G;
			byte blue = color.B;

			switch(side)
			{
				case WallSide.Back:		gap = 1;	break;
				case WallSide.Front:	gap = 1;	break;

				case WallSide.Left:		gap = 0.4f;	break;
				case WallSide.Right:	gap = 0.5f;	break;
				
				case WallSide.Top:		gap = 0.8f;	break;
				case WallSide.Bottom:	gap = 0.6f;	break;
			}

			red = (byte)(red/2 + (red * gap)/2);
			green = (byte)(green/2 + (green * gap)/2);
			blue = (byte)(blue/2 + (blue * gap)/2);

			return Color.FromArgb(angle, red, green, blue);
		}
		#endregion

		#region 옛날 코드

		/// <summary>
		/// Builds three slabs at the plot's world origin, each with one extent replaced by
		/// -tickness. It assigns ComplexType and MoveToCenter on the passed plot before drawing.
		/// </summary>
		public static void DrawWall3D(Graphics g, Graphics3D plot, int alpha, Color wallColors, float tickness)
		{
			Point3DF location = plot.World3DBound.Location;
			float deep = plot.World3DBound.Deep;
			float height = plot.World3DBound.Height;
			float width = plot.World3DBound.Width;

			plot.ComplexType = false;
			plot.MoveToCenter = true;
			Object3D c2 = new Cube(new Box3D(location, -tickness, height, deep));
			Object3D c1 = new Cube(new Box3D(location, width, -tickness, deep));
			Object3D c0 = new Cube(new Box3D(location, width, height, -tickness));

			// Color.FromArgb throws ArgumentException when alpha is outside 0..255.
			c2.EdgeColor = c2.FillColor = Color.FromArgb(alpha, wallColors);
			c1.EdgeColor = c1.FillColor = Color.FromArgb(alpha, wallColors);
			c0.EdgeColor = c0.FillColor = Color.FromArgb(alpha, wallColors);

			plot.DrawObject3D(g, c1);
			plot.DrawObject3D(g, c0);			

			plot.DrawObject3D(g, c2);	//맨앞에 그린다.
		}

		public static void DrawWall3D( Point3DF center, float width, float deep, float height, 
			float tickness, Color[] wallColors, Graphics3D g3D, Graphics g)
		{
			Object3D c2 = new Cube(new Box3D(center, tickness, deep, height ));
			Object3D c1 = new Cube(new Box3D(center, width, tickness, height ));
			Object3D c0 = new Cube(new Box3D(center, width, deep, -tickness ));

			// With fewer than three colors, the cubes keep the colors Cube gives them, and a null
			// array throws at Length.
			if(wallColors.Length >= 3)
			{
				c2.EdgeColor = c2.FillColor = wallColors[0];
				c1.EdgeColor = c1.FillColor = wallColors[1];
				c0.EdgeColor = c0.FillColor = wallColors[2];
			}

			g3D.DrawObject3D(g, c1);
			g3D.DrawObject3D(g, c0);			
			g3D.DrawObject3D(g, c2);	//맨앞에 그린다.
		}

		#endregion

		/// <summary>
		/// Raises only the Wall-level event declared above.
		/// </summary>
		private void Value_Changed(EventArgs e)
		{
			if(ValueChanged != null) ValueChanged(this, e);
		}
	}
}
