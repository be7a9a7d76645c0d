/*
 * Plain data holder of an amount, a reference kind from the nested enum, a shape index and a
 * second amount; the constructor leaves each field at its default.
 */
using WeltaRia.Geometry2D;
namespace WeltaRia.Geometry2D
{
	public class Division_Distance
	{
		public enum division_distance_from_types
		{
			from_start_point,
			from_end_point,
			from_set_shape,
			from_equally_spaced_shape
		}

		public double distance_amount;

		public Division_Distance.division_distance_from_types division_distance_from_type;

		public int distance_from_shape_index;

		public double distance_from_division_start_amount;

		public Division_Distance(Dimension dimension)
		{
		}
	}
}
