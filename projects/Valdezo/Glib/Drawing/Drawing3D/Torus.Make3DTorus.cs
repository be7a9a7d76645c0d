// The piece of Torus that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class Torus
	{
		/// <summary>
		/// A ring of quads swept from start through sweep degrees around the axis, with a tube of
		/// radius2; closed adds the two end circles.
		/// </summary>
		private void Make3DTorus(float radius, float radius2, float start, float sweep, bool closed)
		{
			int nu = Math.Max(1, (int)Math.Ceiling(Math.Abs(sweep) / 20f)), nv = 12;
			vertices = new Vector3D[(nu + 1) * nv];
			for (int i = 0; i <= nu; i++)
				for (int j = 0; j < nv; j++)
					vertices[i * nv + j] = MakeTorus(start + sweep * i / nu, j * 360f / nv, radius, radius2);
			ArrayList list = new ArrayList();
			for (int i = 0; i < nu; i++)
				for (int j = 0; j < nv; j++)
					list.Add(new Face(fillcolor, i * nv + j, (i + 1) * nv + j, (i + 1) * nv + (j + 1) % nv, i * nv + (j + 1) % nv));
			if (closed)
			{
				int[] first = new int[nv], last = new int[nv];
				for (int j = 0; j < nv; j++) { first[j] = j; last[j] = nu * nv + j; }
				list.Add(new Face(fillcolor, first));
				list.Add(new Face(fillcolor, last));
			}
			faces = (Face[])list.ToArray(typeof(Face));
		}
	}
}
