// The legend's tool tip: shows the tip of the legend item under the mouse.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Windows.Forms;

namespace Valdezo.Elements.Legend
{
	public class LegendToolTip
	{
		/// <summary>
		/// Hit-test entries, which HitTest searches in the order they were added.
		/// </summary>
		private LegendHitTest items = new LegendHitTest();
		private System.Windows.Forms.ToolTip tip = new System.Windows.Forms.ToolTip();
		private Control control;
		private bool active = true;

		/// <summary>
		/// Also switches the Windows Forms ToolTip on or off, so false hides tips while the entries
		/// stay.
		/// </summary>
		public bool Active { get { return active; } set { active = value; tip.Active = value; } }
		public Control Control { get { return control; } set { control = value; } }
		public void Add(LegendHitTestInfo info) { items.Add(info); }
		public void Clear() { items.Clear(); }

		/// <summary>The item whose region holds the point, or null.</summary>
		public LegendHitTestInfo HitTest(Point point)
		{
			// Where regions overlap, the first entry added wins.
			for (int i = 0; i < items.Count; i++)
				if (items[i].HitTest(point)) return items[i];
			return null;
		}

		public void MouseAction(object sender, MouseEventArgs e)
		{
			LegendHitTestInfo info = HitTest(new Point(e.X, e.Y));
			string text = info == null ? string.Empty : info.ToolTip;
			// Uses an empty string when nothing is hit and resets the tip only when its text
			// changes, so moving within one item leaves the shown tip alone; nothing happens until
			// Control is set.
			if (control != null && tip.GetToolTip(control) != text) tip.SetToolTip(control, text);
		}
	}
}
