/*
 * Keeps a transform and its inverse side by side, so a point can be mapped forward and back
 * without inverting a matrix. Each Add_ call multiplies its step onto the right of primary and the
 * opposite step onto the left of inverse, so inverse undoes the steps in reverse order. Scaling,
 * rotation and reflection are built from translations around the core step, and both matrices
 * change on every call.
 */
namespace WeltaRia.Geometry2D
{
	public class Matrix_Pair
	{
		public Matrix primary;

		public Matrix inverse;

		public Matrix_Pair()
		{
			this.primary = new Matrix();
			this.inverse = new Matrix();
		}

		public Matrix_Pair Clone()
		{
			return new Matrix_Pair
			{
				primary = this.primary.Clone(),
				inverse = this.inverse.Clone()
			};
		}

		public void Add_scale(double horizontal_scale_amount, double vertical_scale_amount, PointD translate_to_origin)
		{
			// The pivot moves to the origin, the step is applied, and the pivot moves back, so the
			// pivot point stays fixed.
			this.Add_translation(-translate_to_origin.X, -translate_to_origin.Y);
			Scaling_Matrix scaling_Matrix = new Scaling_Matrix(horizontal_scale_amount, vertical_scale_amount);
			this.primary.matrix = Calculation.Matrix_multiply(this.primary.matrix, scaling_Matrix.matrix);
			// A scale amount of zero gives an infinite factor in the inverse.
			scaling_Matrix = new Scaling_Matrix(1.0 / horizontal_scale_amount, 1.0 / vertical_scale_amount);
			this.inverse.matrix = Calculation.Matrix_multiply(scaling_Matrix.matrix, this.inverse.matrix);
			this.Add_translation(translate_to_origin.X, translate_to_origin.Y);
		}

		public void Add_translation(double horizontal_translation_amount, double vertical_translation_amount)
		{
			Translation_Matrix translation_Matrix = new Translation_Matrix(horizontal_translation_amount, vertical_translation_amount);
			this.primary.matrix = Calculation.Matrix_multiply(this.primary.matrix, translation_Matrix.matrix);
			translation_Matrix = new Translation_Matrix(-horizontal_translation_amount, -vertical_translation_amount);
			this.inverse.matrix = Calculation.Matrix_multiply(translation_Matrix.matrix, this.inverse.matrix);
		}

		public void Add_rotation(double angle, PointD translate_to_origin)
		{
			this.Add_translation(-translate_to_origin.X, -translate_to_origin.Y);
			Rotation_Matrix rotation_Matrix = new Rotation_Matrix(angle);
			this.primary.matrix = Calculation.Matrix_multiply(this.primary.matrix, rotation_Matrix.matrix);
			rotation_Matrix = new Rotation_Matrix(-angle);
			this.inverse.matrix = Calculation.Matrix_multiply(rotation_Matrix.matrix, this.inverse.matrix);
			this.Add_translation(translate_to_origin.X, translate_to_origin.Y);
		}

		public void Add_reflection(PointD start_point, PointD end_point)
		{
			// Writes the mirror line as y = slope·x + intercept; a vertical line, with equal X
			// values, divides by zero here.
			double slope = (end_point.Y - start_point.Y) / (end_point.X - start_point.X);
			double translation_amount = start_point.Y - slope * start_point.X;
			// Shifts the line through the origin, turns it onto the X axis, flips Y, then undoes
			// the turn and the shift; e.g. points (0,1) and (2,3) give slope 1 and intercept 1.
			this.Add_translation(0.0, -translation_amount);
			double rotation_angle = Calculation.Calculate_angle(start_point, end_point);
			PointD origin = new PointD(0.0, 0.0);
			this.Add_rotation(-rotation_angle, origin);
			this.Add_scale(1.0, -1.0, origin);
			this.Add_rotation(rotation_angle, origin);
			this.Add_translation(0.0, translation_amount);
		}

		public PointD Transform_point(PointD point)
		{
			return this.primary.Transform_point(point);
		}

		public PointD Inverse_transform_point(PointD point)
		{
			return this.inverse.Transform_point(point);
		}
	}
}
