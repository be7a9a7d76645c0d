namespace Valdezo.Glib.Drawing.Drawing3D
{
	/// <summary>
	/// Cube is 3D object which is matched based on XYZ coordinate system, sides are 
	/// parallel to axes. 
	/// </summary>
	public partial class Cube:Object3D
	{
		/// <summary>
		/// Creates a new instance of Cube class.
		/// </summary>
		public Cube()
		{
			// The default cube is 2×2×2 and centred on the origin. It starts at z=1 and has a
			// negative depth, so it runs back to z=-1.
			MakeCube(new Box3D(new Point3DF(-1,-1,1),2,2,-2));
		}

		/// <summary>
		/// Creates a new instance of Cube using cuboid of 3D space 
		/// </summary>
		/// <param name="bound3D">Cuboid in 3D int space</param>
		public Cube(Box3D bound3D)
		{
			MakeCube(bound3D);
		}
	}
}
