/*
 * Rotation by an angle in radians; with the row-vector layout of Matrix, a positive angle turns
 * the X axis toward Y.
 */
using System;
namespace WeltaRia.Geometry2D
{
	public class Rotation_Matrix : Matrix
	{
		public Rotation_Matrix(double rotation_angle)
		{
			double cos = Math.Cos(rotation_angle);
			double sin = Math.Sin(rotation_angle);
			this.matrix[0, 0] = cos;
			this.matrix[0, 1] = sin;
			this.matrix[1, 0] = -sin;
			this.matrix[1, 1] = cos;
		}
	}
}
