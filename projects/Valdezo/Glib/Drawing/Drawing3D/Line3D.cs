/*
 * Both constructors pass a start point, a finish point and a width to MakeLine3D.
 */
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional line.
	/// </summary>
	public partial class Line3D:Object3D
	{
		public Line3D()
		{
			// Default runs from the origin to (0,0,2), a length of 2 along Z, with width 0.1.
			MakeLine3D(new Point3DF(0,0,0),new Point3DF(0,0,2.0f),0.1f);
		}
		public Line3D(Point3DF start,Point3DF finish,float width)
		{
			MakeLine3D(start,finish,width);
		}


	}
}
