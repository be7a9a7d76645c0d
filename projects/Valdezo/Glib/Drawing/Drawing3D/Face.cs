using System;
using System.Drawing;
namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Describes a single surface in 3D space, that is consists of a suite in order vertices .
	/// </summary>
	public class Face
	{
		/// <summary>
		/// The index collection of the Vertices arrary
		/// </summary>
		private int[] vertices;
		/// <summary>
		/// The color of the Face's surface
		/// </summary>
		private System.Drawing.Color faceColor;
		/// <summary>
		/// The color of the face's edges
		/// </summary>
		private System.Drawing.Color edgeColor;
		/// <summary>
		/// Determines whether the face is on the view direction , that is on the behind of a visual object.
		/// </summary>
		private bool behind;
		/// <summary>
		/// Creates an instance of Face class.
		/// </summary>
		public Face()
		{
			faceColor=Color.Transparent;
			edgeColor=Color.Transparent;
		}
		/// <summary>
		/// Creates the Face with the specified number of edges .
		/// </summary>
		/// <param name="nEdges">The number of Edges.</param>
		public Face(int nEdges)
		{
			// The indices start as all zeros and the colours are left at default, not Transparent.
			vertices=new int[nEdges];
		}

		/// <summary>
		/// Create the face with the specified vertex indices and Face color
		/// </summary>
		/// <param name="facecolor">The color of the face</param>
		/// <param name="nums">The vertex indices of the face</param>
		public Face(System.Drawing.Color facecolor,params int[] nums)
		{
			vertices=new int[nums.Length];
			// The indices are copied, so a caller can reuse its array for the next face.
			Array.Copy(nums,vertices,nums.Length);
			faceColor=facecolor;
		}

		/// <summary>
		/// Gets or sets the color of this Face.
		/// </summary>
		public System.Drawing.Color FaceColor
		{
			get {return faceColor;}
			set{faceColor=value;}
		}

		/// <summary>
		/// Gets or sets the vertices collection of this Face.
		/// </summary>
		public int[] Edges
		{
			// Values are indices into the owner's Vertices array, not coordinates. The order gives
			// the winding.
			get{return vertices;}
			set{vertices=value;}
		}
		/// <summary>
		/// Gets or sets the boolean value of whether the face is on the view direction , that is on the behind of a visual object.
		/// </summary>
		public bool Behind
		{
			get{return behind;}
			set{behind=value;}
		}
		
	}
}
