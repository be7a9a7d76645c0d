// The piece of Line3D that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class Line3D
	{
		/// <summary>A band width wide along Y from start to finish.</summary>
		private void MakeLine3D(Point3DF start, Point3DF finish, float width)
		{
			vertices = new Vector3D[] {
				new Vector3D(start.X, start.Y, start.Z), new Vector3D(finish.X, finish.Y, finish.Z),
				new Vector3D(finish.X, finish.Y + width, finish.Z), new Vector3D(start.X, start.Y + width, start.Z) };
			faces = new Face[] { new Face(fillcolor, 0, 1, 2, 3) };
			center = new Point3DF((start.X + finish.X) / 2, (start.Y + finish.Y) / 2, (start.Z + finish.Z) / 2);
		}
	}
}
