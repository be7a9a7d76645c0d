// A 3D vertex or direction; Matrix3D transforms it.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// A mutable value type: each copy holds its own x, y and z, so setting X on a copy leaves the
	/// original unchanged.
	/// </summary>
	public struct Vector3D
	{
		private float x, y, z;
		public Vector3D(float x, float y, float z) { this.x = x; this.y = y; this.z = z; }
		public float X { get { return x; } set { x = value; } }
		public float Y { get { return y; } set { y = value; } }
		public float Z { get { return z; } set { z = value; } }
	}
}
