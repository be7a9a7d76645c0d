// The piece of Wall that gives the corners of one side of a box drawn from its front and back faces.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Background
{
	public partial class Wall
	{
		/// <summary>
		/// The four corners of the given side of the box whose front face is front and back face is back.
		/// </summary>
		public static PointF[] GetSideRectangle(RectangleF front, RectangleF back, WallSide side)
		{
			switch (side)
			{
				case WallSide.Front:
					return new PointF[] { new PointF(front.Left, front.Top), new PointF(front.Right, front.Top), new PointF(front.Right, front.Bottom), new PointF(front.Left, front.Bottom) };
				case WallSide.Back:
					return new PointF[] { new PointF(back.Left, back.Top), new PointF(back.Right, back.Top), new PointF(back.Right, back.Bottom), new PointF(back.Left, back.Bottom) };
				case WallSide.Left:
					return new PointF[] { new PointF(front.Left, front.Top), new PointF(back.Left, back.Top), new PointF(back.Left, back.Bottom), new PointF(front.Left, front.Bottom) };
				case WallSide.Right:
					return new PointF[] { new PointF(front.Right, front.Top), new PointF(back.Right, back.Top), new PointF(back.Right, back.Bottom), new PointF(front.Right, front.Bottom) };
				case WallSide.Top:
					return new PointF[] { new PointF(front.Left, front.Top), new PointF(front.Right, front.Top), new PointF(back.Right, back.Top), new PointF(back.Left, back.Top) };
				default:
					return new PointF[] { new PointF(front.Left, front.Bottom), new PointF(front.Right, front.Bottom), new PointF(back.Right, back.Bottom), new PointF(back.Left, back.Bottom) };
			}
		}
	}
}
