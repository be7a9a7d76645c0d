// A pie slice seen from above at an angle: its rim is drawn as a darker band below the top face.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Charts.Pie
{
	public class PiePieceV3D : PiePiece
	{
		public PiePieceV3D(PointF location, float radius, float start, float sweep) : base(location, radius, start, sweep)
		{
		}

		public override void Draw(Graphics g)
		{
			using (GraphicsPath path = GetPath())
			{
				float thickness = Math.Max(2f, Math.Abs(path.GetBounds().Height) * 0.1f);
				Color side = ControlPaint.Dark(FillColor);
				using (SolidBrush brush = new SolidBrush(side))
				{
					for (float dy = thickness; dy > 0; dy -= 1f)
					{
						using (Matrix m = new Matrix())
						using (GraphicsPath band = (GraphicsPath)path.Clone())
						{
							m.Translate(0, dy);
							band.Transform(m);
							g.FillPath(brush, band);
						}
					}
				}
			}
			base.Draw(g);
		}
	}
}
