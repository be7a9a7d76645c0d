using System;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional Sphere.
	/// </summary>
	public partial class Sphere:Object3D
	{
		#region Member Functions

		/// <summary>
		/// Initializes a new instance of the Sphere class.
		/// </summary>
		public Sphere()
		{
			// The default sphere has radius 5 and is centred on the origin.
			MakeSphere3D(new Point3DF(0,0,0),5);
		}

		/// <summary>
		/// Initializes a new instance of the Sphere class with specified center point and radius.
		/// </summary>
		/// <param name="center">The center of the sphere.</param>
		/// <param name="radius">The radius of the sphere.</param>
		public Sphere(Point3DF center,float radius)
		{
			MakeSphere3D(center,radius);
		}

		private Vector3D MakeSphere(Point3DF center,float u,float v,float radius)
		{
			// u is longitude around Y and v is latitude. At v=±90° every u collapses to the pole,
			// at center.Y±radius.
			float a=(float)(center.X+radius*Math.Cos(GraphicsUtil.ToRadians(v))*Math.Cos(GraphicsUtil.ToRadians(u)));
			float b=(float)(center.Y+radius*Math.Sin(GraphicsUtil.ToRadians(v)));
			float c=(float)(center.Z+radius*Math.Cos(GraphicsUtil.ToRadians(v))*Math.Sin(GraphicsUtil.ToRadians(u)));
			Vector3D v1=new Vector3D(a,b,c);
			return v1;
		}
		#endregion
	}
}
