// The piece of Graphics2D that sets up its world window and device rectangle.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing2D
{
	public partial class Graphics2D
	{
		/// <summary>
		/// Maps the world window xmin..xmax, ymin..ymax onto the device rectangle from the origin to
		/// lastPixel, the last pixel column and row inside it.
		/// </summary>
		private void Viewport(double xmin, double xmax, double ymin, double ymax, PointF lastPixel)
		{
			worldBound = new RectangleF((float)xmin, (float)ymin, (float)(xmax - xmin), (float)(ymax - ymin));
			viewportBound = Rectangle.FromLTRB(0, 0, (int)lastPixel.X + 1, (int)lastPixel.Y + 1);
			nPixel = new SizeF(viewportBound.Width / worldBound.Width, viewportBound.Height / worldBound.Height);
		}
	}
}
