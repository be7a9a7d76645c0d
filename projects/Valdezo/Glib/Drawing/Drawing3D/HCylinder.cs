using System;
using Valdezo.Glib.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents a 3-dimensional cylinder lying along the X axis.
	/// </summary>
	public class HCylinder:Object3D
	{
		/// <summary>
		/// Creates a new instance of Cylinder.
		/// </summary>
		public HCylinder()
		{
			MakeCylinder(new Point3DF(0,0,0),1.0f,1.0f,90);
		}
	
		/// <summary>
		/// Creates a new instance of Cylinder using specified center point, width, radius and step 
		/// </summary>
		/// <param name="center">The center of the cylinder</param>
		/// <param name="width">The width of the cylinder</param>
		/// <param name="radius">The radius in top circle and bottom circle</param>
		/// <param name="step">The step in degree of the division of the round</param>
		public HCylinder(Point3DF center,float width,float radius,int step)
		{
			MakeCylinder(center,width,radius,step);
		}

		/// <summary>
		/// Makes the cylinder
		/// </summary>
		/// <param name="center">The center of the cylinder</param>
		/// <param name="width">The width of the cylinder</param>
		/// <param name="radius">The radius in top circle and bottom circle</param>
		/// <param name="step">The step in degree of the division of the round</param>
		public void MakeCylinder(Point3DF center,float width,float radius,int step)
		{
			// step must divide 360 so that the ring closes on a repeated 0°/360° point. For
			// example, step 90 gives n=5.
			int n=360/step+1;
			int k=0,i;
			vertices=new Vector3D[2*n];
			for(i=0;i<=360;i+=step)
			{
				// Each circle lies in the YZ plane. The two rings are at x=center.X and
				// x=center.X+width, so the cylinder lies along X.
				vertices[k++]=MakeUVCylinder(center,i,0,radius,0);//generate points on the circle of bottom
			}
			for(i=0;i<=360;i+=step)
			{
				vertices[k++]=MakeUVCylinder(center,i,width,radius,0);//generate points on the circle of top;
			}
			int[] m=new int[n-1];
			faces=new Face[1+n];
		
			// The bottom indices are kept in forward order here, unlike VCylinder. Together with
			// the reversed top indices, this keeps the two caps wound in opposite directions.
			for(i=0;i<n-1;i++)
				m[i]=i;
			faces[0]=new Face(fillcolor,m);//form bottom circle face
			for(i=0;i<n-1;i++)
				m[i]=vertices.Length-1-i;//form top circle face
			faces[1]=new Face(fillcolor,m);
			for(i=0;i<n-1;i++)
			{
				// The quad order is reversed compared with VCylinder to match the swapped axis, so
				// the side faces keep an outward winding.
				faces[2+i]=new Face(fillcolor,n+i,(n+i+1),i+1,i);//forms side faces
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
			float a,b,c;
			c=(float)(center.Z+radius*Math.Cos(GraphicsUtil.ToRadians(u)));
			b=(float)(center.Y+radius*(Math.Sin(GraphicsUtil.ToRadians(u))+(v*Math.Sin(GraphicsUtil.ToRadians(generator)))));
			a=(float)(center.X+v*Math.Cos(GraphicsUtil.ToRadians(generator)));
			Vector3D v1=new Vector3D(a,b,c);
			return v1;
		}
	}
}
