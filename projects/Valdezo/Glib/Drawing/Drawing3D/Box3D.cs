using System.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Represents the cuboid :which sides are parallel to coordinates planes, that be used to
	/// describe 3D object
	/// </summary>
	public class Box3D
	{
		#region Member Variables
		/// <summary>
		/// Left coordinate
		/// </summary>
		private float x1;		
		/// <summary>
		/// Top coordinate
		/// </summary>
		private float y1;
		/// <summary>
		/// Front coordinate
		/// </summary>
		private float z1;
		/// <summary>
		/// Right coordinate
		/// </summary>
		private float x2;
		/// <summary>
		/// Bottom coordinate
		/// </summary>
		private float y2;
		/// <summary>
		/// Behind coordinate
		/// </summary>
		private float z2;
		#endregion
		#region Member Methods

		/// <summary>
		/// Initializes an instance 
		/// </summary>
		public Box3D()
		{
			
		}
		/// <summary>
		/// Initializes a new instance of the Box3D class with the specified
		/// location, width, height, deeph which describe a cuboid .
		/// </summary>
		/// <param name="location">A Point3DF that represents the top-left left front corner of the cuboid.</param>
		/// <param name="width">The width of the cuboid.</param>
		/// <param name="height">The height of the cuboid.</param>
		/// <param name="deep">The depth of the cuboid.</param>
		public Box3D(Point3DF location, float width, float height,float deep)
		{
			// Only the near corner is stored from location. Width, Height and Deep set the far
			// corner, so they must be assigned after x1, y1 and z1.
			x1 = location.X;
			y1 = location.Y;
			z1=location.Z;
			// Negative sizes are allowed. They put the far corner before the near one, as the
			// default Cube does with a depth of -2.
			Width = width;
			Height = height;
			Deep=deep;
		}
		/// <summary>
		/// Gets or sets the 3D Point  that represents the top-left left front corner of this Rectangle structure
		/// </summary>
		public Point3DF Location
		{
			get{return new Point3DF(x1,y1,z1);}
			// Moving the location does not move x2, y2 or z2, so the size changes. Set Width,
			// Height and Deep again to keep the box the same size.
			set{x1=value.X;y1=value.Y;z1=value.Z;}
		}
		/// <summary>
		/// Gets or sets the width of this Rectangle.
		/// </summary>
		public float Width
		{
			get{return x2-x1;}
			// The far edge is derived from the current Left. Changing Left later changes the
			// width.
			set{x2=x1+value;}
		}
		/// <summary>
		/// Gets or sets the height of this Rectangle structure.
		/// </summary>
		public float Height
		{
			get{return y2-y1;}
			set{y2=y1+value;}
		}
		/// <summary>
		/// Gets or sets the deep of this Rectangle structure.
		/// </summary>
		public float Deep
		{
			get{return z2-z1;}
			set{z2=z1+value;}
		}
		
		/// <summary>
		/// Gets or sets the x-coordinate of the top-left left front corner of this Rectangle structure.
		/// </summary>
		public float Left
		{
			get{return x1;}
			// Only the near edge is set, and Right stays where it is. For example, if Left=0 and
			// Right=2, setting Left=1 makes Width 1.
			set{x1=value;}
		}

		/// <summary>
		/// Gets or sets the y-coordinate of the top-left left front corner of this Rectangle structure.
		/// </summary>
		public float Top
		{
			get{return y1;}
			set{y1=value;}
		}
		/// <summary>
		/// Gets or sets the z-coordinate of the top-left left front corner of this Rectangle structure.
		/// </summary>
		public float Front
		{
			get{return z1;}
			set{z1=value;}
		}
		
		/// <summary>
		/// Gets or sets the x-coordinate of the lower-right right behind corner of this Rectangle structure.
		/// </summary>
		public float Right
		{
			get{return x2;}
			// Setting the far edge directly changes Width by the same amount.
			set{x2=value;}
		}
		/// <summary>
		/// Gets or sets the y-coordinate of the lower-right right behind corner of this Rectangle structure.
		/// </summary>
		public float Bottom
		{
			get{return y2;}
			set{y2=value;}
		}
		/// <summary>
		/// Gets or sets the z-coordinate of the lower-right right behind corner of this Rectangle structure.
		/// </summary>
		public float Behind
		{
			get{return z2;}
			set{z2=value;}
		}

		/// <summary>
		/// return the string format .
		/// </summary>
		/// <returns></returns>
		public override string ToString()
		{
			// Prints the near corner followed by the sizes, not the far corner.
			return "{"+x1+", "+y1+", "+z1+", "+Width.ToString()+", "+Height.ToString()+", "+Deep.ToString()+ "}";
		}

		#endregion
	
	}
}
