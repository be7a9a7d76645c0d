/*
 * Stores a 2D affine transform as a 3×2 array, identity by default, and maps points with it.
 */
namespace WeltaRia.Geometry2D
{
	public class Matrix
	{
		public double[,] matrix = new double[3, 2];

		public Matrix()
		{
			this.matrix[0, 0] = 1.0;
			this.matrix[1, 1] = 1.0;
		}

		public Matrix Clone()
		{
			return new Matrix
			{
				matrix = (double[,])this.matrix.Clone()
			};
		}

		public PointD Transform_point(PointD point)
		{
			PointD result = new PointD();
			// Row 2 is the offset, so the point acts as the row vector (X, Y, 1).
			result.X = point.X * this.matrix[0, 0] + point.Y * this.matrix[1, 0] + this.matrix[2, 0];
			result.Y = point.X * this.matrix[0, 1] + point.Y * this.matrix[1, 1] + this.matrix[2, 1];
			return result;
		}
	}
}
