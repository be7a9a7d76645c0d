// The hit regions of the data points drawn in the last paint.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Utils.HitTest
{
	public class HitTest
	{
		private ArrayList al = new ArrayList();
		public HitTestInfo this[int index] { get { return (HitTestInfo)al[index]; } }
		public int Count { get { return al.Count; } }
		public void Add(HitTestInfo item) { al.Add(item); }
		public void Clear() { al.Clear(); }
		public object[] ToArray() { return al.ToArray(); }
	}
}
