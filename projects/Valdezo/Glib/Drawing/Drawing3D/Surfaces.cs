/*
 * Object3D subclass with no geometry; construction leaves only the base transparent fill and gray
 * edges.
 */
namespace Valdezo.Glib.Drawing.Drawing3D
{
	public class Surfaces:Object3D
	{
		public Surfaces()
		{
		}
	}
}
