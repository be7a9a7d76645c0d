// The piece of Shape whose curves Object3D's meshes are sampled from.
namespace Valdezo.Glib.Drawing.Drawing3D
{
	public sealed partial class Shape
	{
		protected override Point3DF[] CurveSegment(Point3DF pt0, Point3DF pt1, Point3DF pt2, Point3DF pt3, float tension, int resolution)
		{
			return CanonicalSegment(pt0, pt1, pt2, pt3, tension, resolution);
		}
	}
}
