// The piece of GuideLine that starts a drag.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Elements.GuideLine
{
	public partial class GuideLine
	{
		/// <summary>
		/// A left press inside the bound starts dragging the guide line; returns false, meaning
		/// unhandled, in compare mode, when hidden, for other buttons or outside the bound.
		/// </summary>
		public bool MouseDown(object sender, MouseEventArgs e)
		{
			if (compare == true) return false;
			if (e.Button != MouseButtons.Left) return false;
			if (visible == false || !HitTest(new PointF(e.X, e.Y))) return false;
			Dragging = true;
			currentMousePosition = new Point(e.X, e.Y);
			this.GuideLineState = GuideLineState.Track;
			return true;
		}
	}
}
