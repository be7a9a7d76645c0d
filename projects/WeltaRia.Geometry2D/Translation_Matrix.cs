/*
 * Moves points by the given amounts, leaving the identity linear part untouched.
 */
namespace WeltaRia.Geometry2D
{
	public class Translation_Matrix : Matrix
	{
		public Translation_Matrix(double horizontal_change, double vertical_change)
		{
			this.matrix[2, 0] = horizontal_change;
			this.matrix[2, 1] = vertical_change;
		}
	}
}
