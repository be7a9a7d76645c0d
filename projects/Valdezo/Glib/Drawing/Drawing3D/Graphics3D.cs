// The real-3D plot: maps world points through the view transform onto the viewport and draws
// Object3D meshes face by face.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	public class Graphics3D : Valdezo.Glib.Drawing.Plot
	{
		private Rectangle viewportBound;
		/// <summary>
		/// The default box spans -1..1 on each axis, so FixBound scaling divides by 1 until a bound
		/// is set.
		/// </summary>
		private Box3D world3DBound = new Box3D(new Point3DF(-1, -1, -1), 2, 2, 2);
		private Matrix3D transform = new Matrix3D();
		private bool fixBound = true;
		private bool moveToCenter;
		private bool complexType;

		public Graphics3D() { }
		public Graphics3D(Rectangle bound) { viewportBound = bound; }

		/// <summary>
		/// Null becomes a new Matrix3D, so ToView always has a transform to call.
		/// </summary>
		public Matrix3D Transform { get { return transform; } set { transform = value ?? new Matrix3D(); } }
		/// <summary>When set, world points are first scaled from World3DBound into the unit cube -1..1.</summary>
		public bool FixBound { get { return fixBound; } set { fixBound = value; } }
		/// <summary>When set, objects are shifted so the centre of World3DBound lies at the origin.</summary>
		public bool MoveToCenter { get { return moveToCenter; } set { moveToCenter = value; } }
		/// <summary>When set, faces are drawn back to front.</summary>
		public bool ComplexType { get { return complexType; } set { complexType = value; } }
		public Box3D World3DBound { get { return world3DBound; } set { world3DBound = value; } }

		public void SetWorld3DBound(float xmin, float xmax, float ymin, float ymax, float zmin, float zmax)
		{
			// Sizes are max minus min, so reversed bounds give negative sizes; ToView scales by
			// their absolute value.
			world3DBound = new Box3D(new Point3DF(xmin, ymin, zmin), xmax - xmin, ymax - ymin, zmax - zmin);
		}

		public override Rectangle ViewportBound { get { return viewportBound; } set { viewportBound = value; } }
		public override RectangleF WorldBound
		{
			// Only the x and y extent of the box is exposed as a 2D rectangle.
			get { return new RectangleF(world3DBound.Location.X, world3DBound.Location.Y, world3DBound.Width, world3DBound.Height); }
			// The z range is kept as it was, since a RectangleF carries only x and y.
			set { SetWorld3DBound(value.Left, value.Right, value.Top, value.Bottom, world3DBound.Location.Z, world3DBound.Location.Z + world3DBound.Deep); }
		}
		/// <summary>
		/// Clipping uses the same rectangle as the world bound.
		/// </summary>
		public override RectangleF ClipBound { get { return WorldBound; } set { WorldBound = value; } }

		private Vector3D ToView(float x, float y, float z)
		{
			// MoveToCenter alone only shifts the point. For example, with x bounds 0..10 and
			// FixBound set, x = 7.5 becomes 2.5 after the shift and 0.5 after scaling.
			if (fixBound || moveToCenter)
			{
				Point3DF l = world3DBound.Location;
				float cx = l.X + world3DBound.Width / 2, cy = l.Y + world3DBound.Height / 2, cz = l.Z + world3DBound.Deep / 2;
				x -= cx; y -= cy; z -= cz;
				// An axis of zero size keeps its shifted value unscaled rather than dividing by
				// zero.
				if (fixBound)
				{
					if (world3DBound.Width != 0) x /= Math.Abs(world3DBound.Width) / 2;
					if (world3DBound.Height != 0) y /= Math.Abs(world3DBound.Height) / 2;
					if (world3DBound.Deep != 0) z /= Math.Abs(world3DBound.Deep) / 2;
				}
			}
			return transform.Transform(new Vector3D(x, y, z));
		}

		private PointF Project(Vector3D v)
		{
			float px = v.X, py = v.Y;
			// Points whose view Z is within 1e-6 of zero skip the divide and are placed by their
			// raw X and Y.
			if (Math.Abs(v.Z) > 1e-6f) { px /= v.Z; py /= v.Z; }
			float hw = viewportBound.Width / 2f, hh = viewportBound.Height / 2f;
			// Maps -1..1 across the viewport with y flipped. For a 200 by 100 viewport at the
			// origin, (0.5, 0.5) lands at (150, 25).
			return new PointF(viewportBound.X + hw + px * hw, viewportBound.Y + hh - py * hh);
		}

		public PointF World2ScreenF(float x, float y, float z) { return Project(ToView(x, y, z)); }
		public Point World2Screen(float x, float y, float z) { return Point.Round(World2ScreenF(x, y, z)); }
		public Point World2Screen(Point3DF pt) { return World2Screen(pt.X, pt.Y, pt.Z); }
		/// <summary>
		/// The 2D overloads place the point on the z = 0 plane.
		/// </summary>
		public override Point World2Screen(PointF pt) { return World2Screen(pt.X, pt.Y, 0); }
		public override Point World2Screen(float x, float y) { return World2Screen(x, y, 0); }

		private PointF[][] FacePolygons(Object3D obj, out float[] depth)
		{
			// A null face or vertex array is treated as empty.
			Face[] faces = obj.Faces ?? new Face[0];
			Vector3D[] view = new Vector3D[obj.Vertices == null ? 0 : obj.Vertices.Length];
			for (int i = 0; i < view.Length; i++) view[i] = ToView(obj.Vertices[i].X, obj.Vertices[i].Y, obj.Vertices[i].Z);
			PointF[][] polys = new PointF[faces.Length][];
			depth = new float[faces.Length];
			for (int f = 0; f < faces.Length; f++)
			{
				int[] e = faces[f].Edges ?? new int[0];
				polys[f] = new PointF[e.Length];
				for (int k = 0; k < e.Length; k++)
				{
					// Every edge index must be a valid vertex index, or this throws.
					polys[f][k] = Project(view[e[k]]);
					// A face's depth is the mean view-space Z of its corners.
					depth[f] += view[e[k]].Z / Math.Max(1, e.Length);
				}
			}
			return polys;
		}

		public void DrawObject3D(Graphics g, Object3D obj) { DrawObject3D(g, obj, false, false, complexType); }
		public void DrawObject3D(Graphics g, Object3D obj, bool wireframe) { DrawObject3D(g, obj, wireframe, false, complexType); }
		public void DrawObject3D(Graphics g, Object3D obj, bool wireframe, bool outlineSameColor) { DrawObject3D(g, obj, wireframe, outlineSameColor, complexType); }

		/// <summary>Fills each face in its colour (none when wireframe) and outlines it; sort draws far faces first.</summary>
		public void DrawObject3D(Graphics g, Object3D obj, bool wireframe, bool outlineSameColor, bool sort)
		{
			float[] depth;
			PointF[][] polys = FacePolygons(obj, out depth);
			int[] order = new int[polys.Length];
			for (int i = 0; i < order.Length; i++) order[i] = i;
			// Sorting a copy keeps depth indexed by face while order is arranged by ascending
			// depth. ComplexType forces this sort even when sort is false.
			if (sort || complexType) Array.Sort((float[])depth.Clone(), order);
			// The reverse runs in both cases, so sorted faces go from highest mean Z to lowest,
			// and unsorted faces from last to first.
			Array.Reverse(order);
			foreach (int f in order)
			{
				// A face needs at least two points to be outlined and more than two to be filled.
				if (polys[f].Length < 2) continue;
				// A transparent face colour falls back to the object's fill colour.
				Color fill = obj.Faces[f].FaceColor == Color.Transparent ? obj.FillColor : obj.Faces[f].FaceColor;
				if (!wireframe && polys[f].Length > 2 && fill != Color.Transparent)
					using (SolidBrush b = new SolidBrush(fill)) g.FillPolygon(b, polys[f]);
				// The outline uses the fill colour only in wireframe mode without
				// outlineSameColor, and EdgeColor otherwise.
				Color edge = outlineSameColor ? obj.EdgeColor : (wireframe ? fill : obj.EdgeColor);
				if (edge != Color.Transparent)
					using (Pen p = new Pen(edge)) g.DrawPolygon(p, polys[f]);
			}
		}

		/// <summary>The outline of every face of the object on the screen.</summary>
		public GraphicsPath GetObject3DPath(Object3D obj)
		{
			float[] depth;
			GraphicsPath path = new GraphicsPath();
			// Faces with two or fewer points are left out of the path.
			foreach (PointF[] poly in FacePolygons(obj, out depth))
				if (poly.Length > 2) path.AddPolygon(poly);
			return path;
		}

		public void DrawString3D(Graphics g, Point3DF pt, string text, Font font, Color color, StringFormat format)
		{
			using (SolidBrush b = new SolidBrush(color))
				g.DrawString(text, font, b, World2ScreenF(pt.X, pt.Y, pt.Z), format);
		}

	}
}
