/*
 * Both constructors pass four corner points and a depth to MakeTriAngle3D.
 */
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional TriAngle.
	/// </summary>
	public partial class TriAngle3D:Object3D
	{
		public TriAngle3D()
		{
			// The default corners all lie at Y = 1 and span X 0 to 2 and Z 0 to 2, with depth 1.
			MakeTriAngle3D(new Point3DF(0,1f,0),new Point3DF(0,1.0f,1.0f),new Point3DF(2.0f,1.0f,2.0f),new Point3DF(2.0f,1.0f,0),1.0f);
		}
		public TriAngle3D(Point3DF p1,Point3DF p2,Point3DF p3,Point3DF p4,float deep)
		{
			MakeTriAngle3D(p1,p2,p3,p4,deep);
		}


	}
}
