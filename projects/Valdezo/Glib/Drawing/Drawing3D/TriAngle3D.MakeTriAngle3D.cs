// The piece of TriAngle3D that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class TriAngle3D
	{
		/// <summary>The four-point face p1..p4 made deep along Y: its two faces and four sides.</summary>
		private void MakeTriAngle3D(Point3DF p1, Point3DF p2, Point3DF p3, Point3DF p4, float deep)
		{
			Point3DF[] p = new Point3DF[] { p1, p2, p3, p4 };
			vertices = new Vector3D[8];
			for (int i = 0; i < 4; i++)
			{
				vertices[i] = new Vector3D(p[i].X, p[i].Y, p[i].Z);
				vertices[i + 4] = new Vector3D(p[i].X, p[i].Y - deep, p[i].Z);
			}
			faces = new Face[] {
				new Face(fillcolor, 0, 1, 2, 3), new Face(fillcolor, 4, 5, 6, 7),
				new Face(fillcolor, 0, 1, 5, 4), new Face(fillcolor, 1, 2, 6, 5),
				new Face(fillcolor, 2, 3, 7, 6), new Face(fillcolor, 3, 0, 4, 7) };
		}
	}
}
