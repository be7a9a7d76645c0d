using System;
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Encapsulates convenient algorith that generate 3D surface on XZ plane, the countour of the boundary can be a 
	/// smooth Bezier curve or line segments.
	/// </summary>
	public sealed partial class HShape:Object3D
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="HShape"/> class.
		/// </summary>
		/// <param name="topPts">The top points of the mesh.</param>
		/// <param name="bottomPts">The bottom points of the mesh.</param>
		/// <param name="width">The width of the mesh.</param>
		/// <param name="tension">The tension of the smooth Bezier curve consists of top and bottom, 
		/// if curve is line segment then it's not used.</param>
		/// <param name="topCurve">If true then top countour is Bezier curve, otherwise line segment.</param>
		/// <param name="bottomCurve">If true then bottom countour is Bezier curve, otherwise line segment.</param>
		public HShape(Point3DF[]topPts,Point3DF[]bottomPts,float width,float tension,bool topCurve,bool bottomCurve)
		{
			MakeShape(topPts,bottomPts,width,tension,topCurve,bottomCurve);
		}

		public HShape(Point3DF[]topPts,Point3DF[]bottomPts,float width,float tension,bool topCurve,bool bottomCurve,int segmentNumber)
		{
			MakeSegmentShape(topPts,bottomPts,width,tension,topCurve,bottomCurve,segmentNumber);
		}
		/// <summary>
		/// A default constructor, you can call some method(such as MakeShape) after created this
		/// </summary>
		public HShape()
		{
		
		}

		private void MakeShape(Point3DF[]topPts,Point3DF[]bottomPts,float width,float tension,bool topCurve,bool bottomCurve)
		{
			// Curved tops and curved bottoms together are rejected.
			if(topCurve)
				if(bottomCurve)
					throw new Exception(" Not Support Now ");
			// A curved top uses only topPts, with 10 samples per segment. In that case bottomPts
			// is ignored.
			if(topCurve&&!bottomCurve)
				MakeCanoncal(topPts,10,width,tension);
			else if(!topCurve&&bottomCurve)
				throw new Exception(" Not Support Now ");
			else
				MakeLineShape(topPts,bottomPts,width);
		}

		/// <summary>
		/// A cardinal cubic segment from pt1 to pt2, with tangents T·(pt2-pt0) and T·(pt3-pt1). It
		/// is the same method as in BezierCurve.
		/// </summary>
		internal Point3DF[] CanonicalSegment(Point3DF pt0,Point3DF pt1,Point3DF pt2,Point3DF pt3,float T,int resolution)
		{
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
				// resolution must be at least 2. A value of 1 gives 0/0 (NaN).
				float t=(float)(i)/(float)(ret.Length-1);
				ret[i].X=(float)(ax*t*t*t+bx*t*t+cx*t+dx);
				ret[i].Z=(float)(az*t*t*t+bz*t*t+cz*t+dz);
				ret[i].Y=pt0.Y;
			}
			return ret;
		}
		
	
	}
}
