/*
 * Event data carrying one HitTestInfo, set when constructed and exposed read-only.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Utils.HitTest
{
	public class HitTestEventArgs : EventArgs
	{
		private HitTestInfo info;
		public HitTestEventArgs(HitTestInfo info) { this.info = info; }
		public HitTestInfo HitTestInfo { get { return info; } }
	}
}
