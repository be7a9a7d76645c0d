using System;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional cylinder.
	/// </summary>
	public class Cylinder:Object3D
	{
		#region Member Functions
		/// <summary>
		/// Initializes a new instance of the Cylinder class.
		/// </summary>
		public Cylinder()
		{
			MakeCylinder(new Point3DF(0,0,0),1.0f,1.0f,90);
		}
	
		/// <summary>
		/// Initializes a new instance of the Cylinder class with specified 3D centenr point, height, radius and step
		/// </summary>
		/// <param name="center">The center of the cylinder</param>
		/// <param name="height">The height of the cylinder</param>
		/// <param name="radius">The radius in top circle and bottom circle</param>
		/// <param name="step">The step in degree of the division of the round</param>
		public Cylinder(Point3DF center,float height,float radius,int step)
		{
			MakeCylinder(center,height,radius,step);
		}

		/// <summary>
		/// Makes a 3D cylinder
		/// </summary>
		/// <param name="center">The center of the cylinder</param>
		/// <param name="height">The height of the cylinder</param>
		/// <param name="radius">The radius in top circle and bottom circle</param>
		/// <param name="step">The step in degree of the division of the round</param>
		public void MakeCylinder(Point3DF center,float height,float radius,int step)
		{
			// step must divide 360 for the last sample to land on 360°, which repeats the 0°
			// point. For example, step 90 gives n=5 points per ring. A step of 0 throws.
			int n=360/step+1;
			int k=0,i;
			vertices=new Vector3D[2*n];
			for(i=0;i<=360;i+=step)
			{
				// In this class the third argument is treated as the offset along the generator
				// and is added to center.Z, so the bottom ring lies at center.Z.
				vertices[k++]=MakeUVCylinder(center,i,0,radius,0);//generate points on the circle of bottom
			}
			for(i=0;i<=360;i+=step)
			{
				vertices[k++]=MakeUVCylinder(center,i,height,radius,0);//generate points on the circle of top;
			}
			// The duplicated 360° point is left out of the caps, so each cap has n-1 corners.
			int[] m=new int[n-1];
			faces=new Face[1+n];
		
			// The indices are reversed so that the bottom cap winds the opposite way to the top
			// cap, and each cap faces outward.
			for(i=0;i<n-1;i++)
				m[n-2-i]=i;
			faces[0]=new Face(fillcolor,m);//form bottom circle face
			for(i=0;i<n-1;i++)
				m[n-2-i]=vertices.Length-1-i;//form top circle face
			faces[1]=new Face(fillcolor,m);
			for(i=0;i<n-1;i++)
			{
				// Each side quad joins bottom points i and i+1 to the top points above them. With
				// 2+(n-1) faces the array of 1+n faces is filled exactly.
				faces[2+i]=new Face(fillcolor,i,(i+1),n+i+1,n+i);//forms side faces
			}

		}
		/// <summary>
		/// Make the point based on the center point in 3D space 
		/// </summary>
		/// <param name="center">The center of the top or bottom circle</param>
		/// <param name="u">The angle between the point on the circle and the x aris</param>
		/// <param name="v">The translate value in the same generator</param>
		/// <param name="radius">The radius of the top or bottom circle</param>
		/// <param name="generator">The angle between the generator vector and yz coordinte plane</param>
		/// <returns></returns>
		private Vector3D MakeUVCylinder(Point3DF center,float u,float v,float radius,float generator )
		{
			float a=(float)(center.X+radius*Math.Cos(GraphicsUtil.ToRadians(u)));
		    // When generator is 0, the sine term is zero and v has no effect on Y.
		    float b=(float)(center.Y+radius*(Math.Sin(GraphicsUtil.ToRadians(u))+(v*Math.Sin(GraphicsUtil.ToRadians(generator)))));
		    float c=(float)(center.Z+v*Math.Cos(GraphicsUtil.ToRadians(generator)));
			Vector3D v1=new Vector3D(a,b,c);
			return v1;
		}
		#endregion
	}
}
