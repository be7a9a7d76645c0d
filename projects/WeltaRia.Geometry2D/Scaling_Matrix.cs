/*
 * Scales X and Y separately about the origin, with no offset.
 */
namespace WeltaRia.Geometry2D
{
	public class Scaling_Matrix : Matrix
	{
		public Scaling_Matrix(double horizontal_change, double vertical_change)
		{
			this.matrix[0, 0] = horizontal_change;
			this.matrix[1, 1] = vertical_change;
		}
	}
}
