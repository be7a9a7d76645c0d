/*
 * Declares a class with no state and only a parameterless constructor.
 */
namespace WeltaRia.Geometry2D
{
	public class Limitation
	{
		public Limitation()
		{
		}
	}
}
