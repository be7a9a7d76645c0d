using System;
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Encapsulates convenient algorithm that draw 3D Bezier Curve on XZ plane
	/// </summary>
	public sealed partial class BezierCurve:Object3D
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="BezierCurve"/> class.
		/// </summary>
		/// <param name="pt3D">The 3D points collection.</param>
		/// <param name="freq">The freq.</param>
		/// <param name="width">The width.</param>
		/// <param name="tension">The tension.</param>
		public BezierCurve(Point3DF[]pt3D,int freq,float width,float tension)
		{
			this.MakeCanoncal(pt3D,freq,width,tension);
		}

		public BezierCurve(Point3DF[]pt3D,int segmentNumber,int freq,float width,float tension)
		{
			this.MakeSegmentCurved(pt3D,freq,width,tension,segmentNumber);
		}
		/// <summary>
		/// Initializes a new instance of the <see cref="BezierCurve"/> class.
		/// </summary>
		/// <param name="pt3D">The 3D points collection.</param>
		public BezierCurve(Point3DF[]pt3D)
		{
			MakeBezier(pt3D,20,1.0f);
		}

		/// <summary>
		/// Find the interpolation-based point at some percent along the series of control points
		/// </summary>
		/// <param name="u"> The percent of the curve</param>
		/// <param name="nControls">The number of control points</param>
		/// <param name="controls">The 3D points.</param>
		/// <param name="Coffs">The value of intepolation </param>
		/// <returns></returns>
		private Point3DF ComputePoint(float u, int nControls, Point3DF[] controls, int[] Coffs)
		{
			// Point on a Bezier curve of degree nControls-1, where each control weight is
			// Coffs[k]·u^k·(1-u)^(n-1-k).
			int     k, kn;
			float   b;
			Point3DF retPt=new Point3DF(0, 0, 0);
			kn = nControls - 1;
		
			for(k = 0; k < nControls; k++) 
			{
			
				b = (float)(Coffs[k] * Math.Pow(u, k) * Math.Pow(1-u, kn-k));
				retPt.X += controls[k].X * b;
				retPt.Z += controls[k].Z * b;
				// Y is not blended. It is overwritten on each pass, so the result keeps the Y of
				// the last control point and the curve stays on that XZ plane.
				retPt.Y=controls[k].Y;
			}
			return retPt;
		}

		/// <summary>
		/// Beziers the specified controls.
		/// </summary>
		/// <param name="controls">The controls.</param>
		/// <param name="nControls">The n controls.</param>
		/// <param name="m">The m.</param>
		/// <returns></returns>
		private Point3DF[] Bezier(Point3DF[]controls,int nControls,int m)
		{
			// The coefficients are needed for degree nControls-1. For example, 4 controls give the
			// row 1,3,3,1.
			int[]Coffs=ComputeCoefficients(nControls-1);
			// Returns m+1 samples so that both endpoints u=0 and u=1 are included. With m=20 there
			// are 21 points.
			Point3DF[] ret=new Point3DF[m+1];
			for(int i=0;i<=m;i++)
			{
				ret[i]=ComputePoint((float)i/(float)m,nControls,controls,Coffs);
			}			
			return ret;
		}

		/// <summary>
		/// Interpolate graphics points between two points, the endpoint is an extrapolation of
		/// the line segment from p1 to p2
		/// </summary>
		/// <param name="pt0">1st point coordinates</param>
		/// <param name="pt1">2nd point coordinates</param>
		/// <param name="pt2">3rd point coordinates</param>
		/// <param name="pt3">4th point coordinates</param>
		/// <param name="T">percentage tension on the curve</param>
		/// <param name="resolution"></param>
		/// <returns></returns>
		internal Point3DF[] CanonicalSegment(Point3DF pt0,Point3DF pt1,Point3DF pt2,Point3DF pt3,float T,int resolution)
		{
			// A cubic Hermite (cardinal) segment from pt1 to pt2. The tangents are T times the
			// chords pt0→pt2 and pt1→pt3, so T=0.5 gives a Catmull-Rom curve.
			Point3DF[] ret=new Point3DF[resolution];
			float xa=T*(pt2.X-pt0.X);
			float za=T*(pt2.Z-pt0.Z);
			float xb=T*(pt3.X-pt1.X);
			float zb=T*(pt3.Z-pt1.Z);
			float ax=xa+xb+2*pt1.X-2*pt2.X;
			float az=za+zb+2*pt1.Z-2*pt2.Z;
			float bx=-2*xa-xb-3*pt1.X+3*pt2.X;
			float bz=-2*za-zb-3*pt1.Z+3*pt2.Z;
			float cx=xa;
			float cz=za;
			float dx=pt1.X;
			float dz=pt1.Z;
			// now convert the T percentage intervals into coordinate points
			for(int i=0;i<ret.Length;++i)
			{
				// With resolution 1 this divides 0 by 0 and gives NaN, so resolution must be at
				// least 2 to reach both pt1 (t=0) and pt2 (t=1).
				float t=(float)(i)/(float)(ret.Length-1);
				ret[i].X=(float)(ax*t*t*t+bx*t*t+cx*t+dx);
				ret[i].Z=(float)(az*t*t*t+bz*t*t+cz*t+dz);
				ret[i].Y=pt0.Y;
			}
			return ret;
		}
		
	
	}
}
