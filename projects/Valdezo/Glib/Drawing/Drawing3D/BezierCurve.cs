// The piece of BezierCurve that builds its mesh.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public sealed partial class BezierCurve
	{
		/// <summary>
		/// Builds the mesh of a band that follows the points and reaches width up along Y: one quad
		/// between each pair of neighbouring points.
		/// </summary>
		private void MakeRibbon(Point3DF[] pts, float width)
		{
			vertices = new Vector3D[pts.Length * 2];
			for (int i = 0; i < pts.Length; i++)
			{
				vertices[i * 2] = new Vector3D(pts[i].X, pts[i].Y, pts[i].Z);
				vertices[i * 2 + 1] = new Vector3D(pts[i].X, pts[i].Y + width, pts[i].Z);
			}
			faces = new Face[Math.Max(pts.Length - 1, 0)];
			for (int i = 0; i < faces.Length; i++)
				faces[i] = new Face(fillcolor, i * 2, i * 2 + 2, i * 2 + 3, i * 2 + 1);
		}

		/// <summary>The cardinal spline through the points, freq samples a segment, as a band.</summary>
		private void MakeCanoncal(Point3DF[] pts, int freq, float width, float tension)
		{
			MakeRibbon(CanonicalCurve(pts, freq, tension, -1), width);
		}

		/// <summary>The spline through pts; only segment number segment when it is 0 or more.</summary>
		private Point3DF[] CanonicalCurve(Point3DF[] pts, int freq, float tension, int segment)
		{
			ArrayList curve = new ArrayList();
			for (int i = 0; i < pts.Length - 1; i++)
			{
				if (segment >= 0 && i != segment) continue;
				Point3DF p0 = pts[Math.Max(i - 1, 0)], p3 = pts[Math.Min(i + 2, pts.Length - 1)];
				Point3DF[] seg = CanonicalSegment(p0, pts[i], pts[i + 1], p3, tension, Math.Max(freq, 2));
				for (int k = (curve.Count == 0 ? 0 : 1); k < seg.Length; k++) curve.Add(seg[k]);
			}
			return (Point3DF[])curve.ToArray(typeof(Point3DF));
		}

		/// <summary>Segment number segmentNumber of the cardinal spline, as a band.</summary>
		private void MakeSegmentCurved(Point3DF[] pts, int freq, float width, float tension, int segmentNumber)
		{
			MakeRibbon(CanonicalCurve(pts, freq, tension, segmentNumber), width);
		}

		/// <summary>The Bezier curve of the control points, sampled freq times, as a band.</summary>
		private void MakeBezier(Point3DF[] controls, int freq, float width)
		{
			MakeRibbon(Bezier(controls, controls.Length, freq), width);
		}

		/// <summary>The binomial coefficients of degree n: 3 gives 1, 3, 3, 1.</summary>
		private int[] ComputeCoefficients(int n)
		{
			int[] c = new int[n + 1];
			for (int k = 0; k <= n; k++)
			{
				c[k] = 1;
				for (int j = n; j >= k + 1; j--) c[k] *= j;
				for (int j = n - k; j >= 2; j--) c[k] /= j;
			}
			return c;
		}
	}
}
