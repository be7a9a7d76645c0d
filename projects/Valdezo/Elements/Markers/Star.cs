// A five-pointed star marker.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Markers
{
	public class Star : Marker
	{
		public override void DrawMarker(Graphics g, Rectangle rect)
		{
			// Draws in black.
			DrawMarker(g, rect, Color.Black);
		}
		public override void DrawMarker(Graphics g, Rectangle rect, Color color)
		{
			PointF[] pts = new PointF[10];
			float cx = rect.X + rect.Width / 2f, cy = rect.Y + rect.Height / 2f;
			// Ten points alternate between an outer radius of half the rectangle and an inner
			// radius of 0.2 of it. They step 36 degrees apart starting at -90 degrees, so point 0
			// is the top tip.
			for (int i = 0; i < 10; i++)
			{
				double a = -Math.PI / 2 + i * Math.PI / 5;
				float r = (i % 2 == 0 ? 0.5f : 0.2f);
				pts[i] = new PointF(cx + (float)(Math.Cos(a) * rect.Width * r), cy + (float)(Math.Sin(a) * rect.Height * r));
			}
			using (SolidBrush b = new SolidBrush(color)) g.FillPolygon(b, pts);
		}
	}
}
