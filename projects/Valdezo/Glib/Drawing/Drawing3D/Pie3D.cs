using System;
using Valdezo.Glib.Drawing;
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional pie.
	/// </summary>
	public partial class Pie3D:Object3D
	{
		#region Member Functions

		/// <summary>
		/// Initializes a new instance of the Pie3D class.
		/// </summary>
		public Pie3D()
		{
			// The default pie is a quarter slice, starting at 0° and sweeping 90°.
			MakePie3D(new Point3DF(0,0,0),1.0f,1.0f,0,90);
		}

		/// <summary>
		/// Initializes a new instance of the Pie3D class with specified center point , height, radius, start,sweep.
		/// </summary>
		/// <param name="center">The center of the pie</param>
		/// <param name="height">The height of the pie</param>
		/// <param name="radius">The radius of the pie</param>
		/// <param name="start">The start angle (in degrees) to begin drawing</param>
		/// <param name="sweep">the arc that used to define the pie</param>
		public Pie3D(Point3DF center,float height,float radius,float start,float sweep)
		{
			MakePie3D(center,height,radius,start,sweep);
		}

		private Vector3D MakeUVCylinder(Point3DF center,float u,float v,float radius,float generator )
		{
			// In the XY circle of given radius, v lifts the point along Z. With generator=0 the
			// sine term drops out, so v does not affect Y.
			float a=(float)(center.X+radius*Math.Cos(GraphicsUtil.ToRadians(u)));
			float b=(float)(center.Y+radius*(Math.Sin(GraphicsUtil.ToRadians(u))+(v*Math.Sin(GraphicsUtil.ToRadians(generator)))));
			float c=(float)(center.Z+v*Math.Cos(GraphicsUtil.ToRadians(generator)));
			Vector3D v1=new Vector3D(a,b,c);
			return v1;
		}
		#endregion
	}
}
