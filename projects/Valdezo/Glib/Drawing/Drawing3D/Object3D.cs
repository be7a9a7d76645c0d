using System.Drawing;

namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Abstract 3D object, any 3D model should inherit from this class.
	/// </summary>
	public abstract partial class Object3D
	{
		/// <summary>
		/// The center point of 3D object
		/// </summary>
		protected Point3DF center;
		/// <summary>
		/// The vertices of 3D object
		/// </summary>
		protected Vector3D[] vertices;
		/// <summary>
		/// The Faces of the object
		/// </summary>
		protected Face[] faces;
		/// <summary>
		/// The solid color of the object
		/// </summary>
		protected System.Drawing.Color fillcolor;
		/// <summary>
		/// The edge color of the object
		/// </summary>
		protected System.Drawing.Color edgecolor;
		
		/// <summary>
		/// Creates a new instance of Object3D
		/// </summary>
		public Object3D()
		{
			// Faces built by the Make methods copy fillcolor when they are created, so set
			// FillColor before building the mesh, or set each face's FaceColor later.
			FillColor = System.Drawing.Color.Transparent;
			EdgeColor = System.Drawing.Color.Gray;
		}

		/// <summary>
		/// Gets or sets the 3D point of the object's center
		/// </summary>
		public Point3DF Center  
		{
			get{return center;}
			set{center=value;}
		}
		/// <summary>
		/// Gets or sets the vertices of the 3D object
		/// </summary>
		public Vector3D[] Vertices
		{
			// The Face objects hold indices into this array, so replacing it with one of a
			// different length or order leaves those indices pointing at the wrong vertices.
			get{return vertices;}
			set{vertices=value;}
		}
		/// <summary>
		/// Gets or sets the solid color of the 3D surface 
		/// </summary>
		public System.Drawing.Color FillColor
		{
			get{return fillcolor;}
			set{fillcolor=value;}
		}
		/// <summary>
		/// Gets or sets the edges color of the 3D object
		/// </summary>
		public System.Drawing.Color EdgeColor
		{
			get{return edgecolor;}
			set{edgecolor=value;}
		}
		/// <summary>
		/// Gets or sets the collection of the Face object within a certain order
		/// </summary>
		public Face[] Faces
		{
			// The array is returned directly, not copied, so changes made through it also change
			// the object's faces.
			get{return faces;}
			set{faces=value;}
		}
	}
}
