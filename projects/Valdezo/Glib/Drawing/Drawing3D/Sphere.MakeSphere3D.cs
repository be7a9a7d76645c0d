// The piece of Sphere that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public partial class Sphere
	{
		/// <summary>A sphere of quads, 30 degrees of longitude and latitude each.</summary>
		private void MakeSphere3D(Point3DF center, float radius)
		{
			this.center = center;
			const int nu = 12, nv = 6;
			vertices = new Vector3D[(nu + 1) * (nv + 1)];
			for (int i = 0; i <= nu; i++)
				for (int j = 0; j <= nv; j++)
					vertices[i * (nv + 1) + j] = MakeSphere(center, i * 360f / nu, -90f + j * 180f / nv, radius);
			faces = new Face[nu * nv];
			for (int i = 0; i < nu; i++)
				for (int j = 0; j < nv; j++)
					faces[i * nv + j] = new Face(fillcolor, i * (nv + 1) + j, (i + 1) * (nv + 1) + j, (i + 1) * (nv + 1) + j + 1, i * (nv + 1) + j + 1);
		}
	}
}
