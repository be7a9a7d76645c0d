// The piece of Cube that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class Cube
	{
		/// <summary>The eight corners of the box and its six faces.</summary>
		private void MakeCube(Box3D b)
		{
			// Corners 0 to 3 lie on the z = l.Z plane and corners 4 to 7 on the z2 plane, each set
			// in the order (x, y), (x2, y), (x2, y2), (x, y2).
			Point3DF l = b.Location;
			float x2 = l.X + b.Width, y2 = l.Y + b.Height, z2 = l.Z + b.Deep;
			vertices = new Vector3D[] {
				new Vector3D(l.X, l.Y, l.Z), new Vector3D(x2, l.Y, l.Z), new Vector3D(x2, y2, l.Z), new Vector3D(l.X, y2, l.Z),
				new Vector3D(l.X, l.Y, z2), new Vector3D(x2, l.Y, z2), new Vector3D(x2, y2, z2), new Vector3D(l.X, y2, z2) };
			// Each face lists its four corners in order around its rectangle, so neighbouring
			// indices share an edge, as 0-1-5-4 for the y = l.Y face.
			faces = new Face[] {
				new Face(fillcolor, 0, 1, 2, 3), new Face(fillcolor, 4, 5, 6, 7), new Face(fillcolor, 0, 1, 5, 4),
				new Face(fillcolor, 3, 2, 6, 7), new Face(fillcolor, 0, 3, 7, 4), new Face(fillcolor, 1, 2, 6, 5) };
			// The centre is the midpoint of the box on each axis.
			center = new Point3DF(l.X + b.Width / 2, l.Y + b.Height / 2, l.Z + b.Deep / 2);
		}
	}
}
