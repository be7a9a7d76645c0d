// A point in the chart's 3D world space.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public struct Point3DF
	{
		public static readonly Point3DF Empty = new Point3DF();
		private float x, y, z;
		public Point3DF(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }
		public float X { get { return x; } set { x = value; } }
		public float Y { get { return y; } set { y = value; } }
		public float Z { get { return z; } set { z = value; } }
		public bool IsEmpty { get { return x == 0 && y == 0 && z == 0; } }
		/// <summary>Drops Z: the point as it lies on the 2D plot.</summary>
		public PointF ToPoint2D() { return new PointF(x, y); }
		public override string ToString() { return "{X=" + x + ",Y=" + y + ",Z=" + z + "}"; }
	}
}
