// The piece of Pie3D that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class Pie3D
	{
		/// <summary>
		/// A slice of a cylinder of the given radius and height, from start sweeping sweep degrees:
		/// its bottom and top, its rim and its two cut sides.
		/// </summary>
		private void MakePie3D(Point3DF center, float height, float radius, float start, float sweep)
		{
			this.center = center;
			int steps = Math.Max(2, (int)Math.Ceiling(Math.Abs(sweep) / 10f) + 1);
			vertices = new Vector3D[2 + steps * 2];
			vertices[0] = new Vector3D(center.X, center.Y, center.Z);
			vertices[1] = new Vector3D(center.X, center.Y, center.Z + height);
			for (int i = 0; i < steps; i++)
			{
				float u = start + sweep * i / (steps - 1);
				vertices[2 + i] = MakeUVCylinder(center, u, 0, radius, 0);
				vertices[2 + steps + i] = MakeUVCylinder(center, u, height, radius, 0);
			}
			ArrayList list = new ArrayList();
			int[] bottom = new int[steps + 1], top = new int[steps + 1];
			bottom[0] = 0; top[0] = 1;
			for (int i = 0; i < steps; i++) { bottom[i + 1] = 2 + i; top[i + 1] = 2 + steps + i; }
			list.Add(new Face(fillcolor, bottom));
			for (int i = 0; i < steps - 1; i++)
				list.Add(new Face(fillcolor, 2 + i, 3 + i, 3 + steps + i, 2 + steps + i));
			list.Add(new Face(fillcolor, 0, 2, 2 + steps, 1));
			list.Add(new Face(fillcolor, 0, 1 + steps, 1 + steps * 2, 1));
			list.Add(new Face(fillcolor, top));
			faces = (Face[])list.ToArray(typeof(Face));
		}
	}
}
