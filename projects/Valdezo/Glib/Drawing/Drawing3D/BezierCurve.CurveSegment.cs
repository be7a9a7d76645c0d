// The piece of BezierCurve that builds its Bezier mesh; its cardinal curves are sampled by Object3D's meshes.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public sealed partial class BezierCurve
	{
		protected override Point3DF[] CurveSegment(Point3DF pt0, Point3DF pt1, Point3DF pt2, Point3DF pt3, float tension, int resolution)
		{
			return CanonicalSegment(pt0, pt1, pt2, pt3, tension, resolution);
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
