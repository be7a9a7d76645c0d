using System;
namespace WeltaRia.Geometry2D
{
	/// <summary>
	/// Angle in radians; positive turns counter-clockwise with y up.
	/// </summary>
	public class Rotation_Matrix : Matrix
	{
		public Rotation_Matrix(double rotation_angle)
		{
			double num = Math.Cos(rotation_angle);
			double num2 = Math.Sin(rotation_angle);
			this.matrix[0, 0] = num;
			this.matrix[0, 1] = num2;
			this.matrix[1, 0] = -num2;
			this.matrix[1, 1] = num;
		}
	}
}
