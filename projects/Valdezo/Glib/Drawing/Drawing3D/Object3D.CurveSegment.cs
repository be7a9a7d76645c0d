// The piece of Object3D that builds the band and outline meshes of Shape, HShape and BezierCurve.
using System;
using System.Collections;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public abstract partial class Object3D
	{
		/// <summary>
		/// The piece of curve from pt1 to pt2 that the curved meshes are sampled from: Shape, HShape
		/// and BezierCurve give their cardinal CanonicalSegment; without one the two points are
		/// joined straight.
		/// </summary>
		protected virtual Point3DF[] CurveSegment(Point3DF pt0, Point3DF pt1, Point3DF pt2, Point3DF pt3, float tension, int resolution)
		{
			return new Point3DF[] { pt1, pt2 };
		}

		/// <summary>
		/// Builds the mesh of a band that follows the points and reaches width up along Y: one quad
		/// between each pair of neighbouring points.
		/// </summary>
		protected void MakeRibbon(Point3DF[] pts, float width)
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
		protected void MakeCanoncal(Point3DF[] pts, int freq, float width, float tension)
		{
			MakeRibbon(CanonicalCurve(pts, freq, tension, -1), width);
		}

		/// <summary>Segment number segmentNumber of the cardinal spline, as a band.</summary>
		protected void MakeSegmentCurved(Point3DF[] pts, int freq, float width, float tension, int segmentNumber)
		{
			MakeRibbon(CanonicalCurve(pts, freq, tension, segmentNumber), width);
		}

		/// <summary>The spline through pts; only segment number segment when it is 0 or more.</summary>
		private Point3DF[] CanonicalCurve(Point3DF[] pts, int freq, float tension, int segment)
		{
			ArrayList curve = new ArrayList();
			for (int i = 0; i < pts.Length - 1; i++)
			{
				if (segment >= 0 && i != segment) continue;
				Point3DF p0 = pts[Math.Max(i - 1, 0)], p3 = pts[Math.Min(i + 2, pts.Length - 1)];
				Point3DF[] seg = CurveSegment(p0, pts[i], pts[i + 1], p3, tension, Math.Max(freq, 2));
				for (int k = (curve.Count == 0 ? 0 : 1); k < seg.Length; k++) curve.Add(seg[k]);
			}
			return (Point3DF[])curve.ToArray(typeof(Point3DF));
		}

		/// <summary>
		/// The area between the top and bottom polylines, as a front face, a back face width further
		/// along Y, and the band along the top.
		/// </summary>
		protected void MakeLineShape(Point3DF[] topPts, Point3DF[] bottomPts, float width)
		{
			int n = topPts.Length + bottomPts.Length;
			vertices = new Vector3D[n * 2];
			int[] front = new int[n], back = new int[n];
			for (int i = 0; i < n; i++)
			{
				Point3DF p = i < topPts.Length ? topPts[i] : bottomPts[bottomPts.Length - 1 - (i - topPts.Length)];
				vertices[i] = new Vector3D(p.X, p.Y, p.Z);
				vertices[n + i] = new Vector3D(p.X, p.Y + width, p.Z);
				front[i] = i;
				back[i] = n + i;
			}
			faces = new Face[2 + Math.Max(topPts.Length - 1, 0)];
			faces[0] = new Face(fillcolor, front);
			faces[1] = new Face(fillcolor, back);
			for (int i = 0; i < topPts.Length - 1; i++)
				faces[2 + i] = new Face(fillcolor, i, i + 1, n + i + 1, n + i);
		}

		/// <summary>Segment number segmentNumber of the shape, with its top curved when topCurve is set.</summary>
		protected void MakeSegmentShape(Point3DF[] topPts, Point3DF[] bottomPts, float width, float tension, bool topCurve, bool bottomCurve, int segmentNumber)
		{
			Point3DF[] top = topCurve ? CanonicalCurve(topPts, 10, tension, segmentNumber)
				: new Point3DF[] { topPts[segmentNumber], topPts[segmentNumber + 1] };
			Point3DF[] bottom = bottomCurve ? CanonicalCurve(bottomPts, 10, tension, segmentNumber)
				: new Point3DF[] { bottomPts[segmentNumber], bottomPts[segmentNumber + 1] };
			MakeLineShape(top, bottom, width);
		}
	}
}
