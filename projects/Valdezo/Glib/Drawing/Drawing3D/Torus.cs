using System;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional Torus.
	/// </summary>
	public partial class Torus:Object3D
	{
		/// <summary>
		/// Initializes a new instance of the Torus class.
		/// </summary>
		public Torus()
		{
			// A full ring with axis radius 3 and tube radius 1. A 360° sweep with closed=false
			// leaves the ends open.
			Make3DTorus(3,1,0,360,false);
		}


		/// <summary>
		/// Initializes a new instance of the Torus class.
		/// </summary>
		/// <param name="radius">The radius of the axis of the torus.</param>
		/// <param name="radius2">The radius of the circle revolated about the torus axis.</param>
		/// <param name="start">The start angle of the section of the tours, in degrees, measured counterclockwise from the X axis</param>
		/// <param name="sweep">The angle formed by the start angle and end angle of the section of the tours, in degrees</param>
		/// <param name="closed">sets the opening of the end of the tours .if false, the torus is open at the end, otherwise the torus
		/// is closed at the end</param>
		public Torus(float radius,float radius2,float start,float sweep,bool closed)
		{
			Make3DTorus(radius,radius2,start,sweep,closed);
		}
		private Vector3D MakeTorus(float u,float v,float radius,float a)
		{
			// The tube circle (angle v, radius a) is swept around the Z axis (angle u). The result
			// is centred on the origin because no center is applied.
			float x=(float)((radius+a*Math.Cos(GraphicsUtil.ToRadians(v)))*Math.Cos(GraphicsUtil.ToRadians(u)));
			float y=(float)((radius+a*Math.Cos(GraphicsUtil.ToRadians(v)))*Math.Sin(GraphicsUtil.ToRadians(u)));
			float z=(float)(a*Math.Sin(GraphicsUtil.ToRadians(v)));
			Vector3D v1=new Vector3D(x,y,z);
			return v1;

		}
	}
}
