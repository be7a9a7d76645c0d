namespace WeltaRia.Geometry2D {
	/// <summary>
	/// Contains all the shape, Dimension, and Segment_Copy objects in the picture.
	/// </summary>
	public class Picture {
		/// <summary>
		/// Keyed from 1 upward; the position loop below visits keys 1 to Count.
		/// </summary>
		public Shape_List			shape_list;
		public Dimension_List		dimension_list;
		public Segment_Copy_List	segment_copy_list;

		/// <summary>
		/// All three lists start empty, so Calculate_shape_positions runs no loop body until
		/// shapes, dimensions and copies are added.
		/// </summary>
		public Picture() {
			shape_list = new Shape_List();
			dimension_list = new Dimension_List();
			segment_copy_list = new Segment_Copy_List();
		}

		/// <summary>
		/// Fixes all shapes' position to be the same as they were before the Shapes were moved.
		/// </summary>
		public void Calculate_shape_positions() {
			/* Count how many times each Dimension is referenced by Shapes.
			 */
			Count_number_of_divisions();

			// The bound is Count, so every shape from key 1 to key Count is moved or resized here.
			for (int shape_index = 1; shape_index <= shape_list.Count; shape_index++) {
				Shape temp_shape = (Shape) shape_list[shape_index];

				// If the dimension_1_id is a 0, this Shape is an indevelopment Shape to be ignored.
				if (temp_shape.dimension_1_id != 0) {

					// Each position type reads its dimension ids in a fixed order, so an id stored
					// in the wrong slot is used as the wrong quantity rather than raising an
					// error.
					if (temp_shape.position_type == Shape.position_types.centered_by_dimension) {
						PointD point_1;
				
						/* The 1st and 2nd assignments position the Point at the center of the Shape,
						 * and the 3rd assignment positions the Point at the southeast corner of the Shape.  */
						point_1 = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_point();

						/* Change the Shape's width and height and then align its center
						 * with the Point assigned by Dimension_1 and Dimension_2.     */
						double new_width  = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_amount();
						// Size is changed before the center is moved, so the resize cannot shift
						// the center away from point_1.
						double new_height = ((Dimension) dimension_list[temp_shape.dimension_3_id]).Calculate_dimension_amount();
						temp_shape.Change_width_and_height_amount(new_width, new_height);
						temp_shape.Change_center_postion(point_1.X, point_1.Y);
					} else if (temp_shape.position_type == Shape.position_types.centered_by_values) {
						/* The 1st and 2nd assignments position the Point at the center of the Shape,
						 * and the 3rd assignment positions the Point at the southeast corner of the Shape.  */
						double center_x = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_amount();
						double center_y = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_amount();

						/* Change the Shape's width and height and then align its center
						 * with the Point assigned by Dimension_1 and Dimension_2.*/
						double new_width  = ((Dimension) dimension_list[temp_shape.dimension_3_id]).Calculate_dimension_amount();
						double new_height = ((Dimension) dimension_list[temp_shape.dimension_4_id]).Calculate_dimension_amount();
						// Resize first, then recenter, for the same reason as the
						// centered_by_dimension branch.
						temp_shape.Change_width_and_height_amount(new_width, new_height);
						temp_shape.Change_center_postion(center_x, center_y);
					} else if (temp_shape.position_type == Shape.position_types.height_and_width_only) {
						/* Only change the height and width of the Shape.*/
						double new_width  = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_amount();
						double new_height = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_amount();
						temp_shape.Change_width_and_height_amount(new_width, new_height);
					} else if (temp_shape.position_type == Shape.position_types.width_by_points) {
						/* Find the slope and distance of the two points given by Dimension_1
						 * and Dimension_2. */
						PointD point_1 = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_point();
						PointD point_2 = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_point();
						// Angle is taken from point_2 to point_1; the shape is later rotated to
						// this slope, so swapping the arguments reverses its direction.
						double slope = Calculation.Calculate_angle(point_2, point_1);
						double height = ((Dimension) dimension_list[temp_shape.dimension_3_id]).Calculate_dimension_amount();

						/* Change the height and width of the Shape, then change the 
						 * center position and slope of the Shape so that it is centered
						 * between the two given points and has the given slope. */
						double distance = Calculation.Calculate_distance(point_1, point_2);

						// Midpoint of the two points; for (0,0) and (4,2) the center is (2,1).
						double center_x = (point_1.X + point_2.X) / 2.0;
						double center_y = (point_1.Y + point_2.Y) / 2.0;
						PointD center_point = new PointD(center_x, center_y);

						// Undo the current rotation first so the width and height are applied
						// along the unrotated axes, then rotate to the new slope.
						temp_shape.Rotate(-temp_shape.rotation_angle);
						temp_shape.Change_width_and_height_amount(distance, height);
						temp_shape.Rotate(slope);
						// rotation_angle must be kept in step with the actual rotation, because
						// the next pass undoes exactly this value.
						temp_shape.rotation_angle = slope;
						temp_shape.Change_center_postion(center_x, center_y);

					} else if (temp_shape.position_type == Shape.position_types.height_by_points) {
						/* Use the two sets of points given to calculate the rotation and
						 * height (centered on the center point).  Width should be constrained. */
						temp_shape.Rotate(-temp_shape.rotation_angle);
						
						// Create the scale. Width of Shape is Dimension.Value, Height is scaled by the distance between Points.

						PointD new_point_1 = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_point(1);
						// Points 1 and 2 are read with argument 1, while points 4 and 5 below are
						// read with the current shape key.
						PointD new_point_2 = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_point(1);

						double new_shape_width = ((Dimension) dimension_list[temp_shape.dimension_3_id]).Calculate_dimension_amount();

						PointD old_point_1 = ((Dimension) dimension_list[temp_shape.dimension_4_id]).Calculate_dimension_point(shape_index);
						// The old points are read before the resize and are read again after each
						// transform, because resizing and rotating the shape moves them.
						PointD old_point_2 = ((Dimension) dimension_list[temp_shape.dimension_5_id]).Calculate_dimension_point(shape_index);

						double old_shape_width	= Calculation.Calculate_distance(old_point_1, old_point_2);

						double distance = Calculation.Calculate_distance(new_point_1, new_point_2);
						// Height scales with the ratio of new to old point distance; an old
						// distance of 2, a new distance of 3 and a height of 10 give 15. If
						// old_shape_width is 0 the result is infinite or NaN.
						double new_shape_height = (distance / old_shape_width) * temp_shape.Get_height();
					
						temp_shape.Change_width_and_height_amount(new_shape_width, new_shape_height);


						// Rotate the Shape with respect to the 2nd pair of Points.
						old_point_1 = ((Dimension) dimension_list[temp_shape.dimension_4_id]).Calculate_dimension_point(shape_index);
						old_point_2 = ((Dimension) dimension_list[temp_shape.dimension_5_id]).Calculate_dimension_point(shape_index);
						double old_shape_slope = Calculation.Calculate_angle(old_point_1, old_point_2);
						double new_shape_slope	= Calculation.Calculate_angle(new_point_1, new_point_2);

						// Only the difference in slope is applied, because the shape already
						// carries the old slope.
						double	rotation_angle	= new_shape_slope - old_shape_slope;
						
						temp_shape.Rotate(rotation_angle);

						// Translate to the new location.

						old_point_1 = ((Dimension) dimension_list[temp_shape.dimension_4_id]).Calculate_dimension_point(shape_index);
						old_point_2 = ((Dimension) dimension_list[temp_shape.dimension_5_id]).Calculate_dimension_point(shape_index);
						// The shape is translated last, so new_point_1 and the re-read old_point_1
						// coincide after the rotation.
						temp_shape.Translate(new_point_1.X - old_point_1.X, new_point_1.Y - old_point_1.Y);

					} else if (temp_shape.position_type == Shape.position_types.height_and_width_by_points) {
						PointD point_1 = ((Dimension) dimension_list[temp_shape.dimension_1_id]).Calculate_dimension_point();
						PointD point_2 = ((Dimension) dimension_list[temp_shape.dimension_2_id]).Calculate_dimension_point();
						PointD point_3 = ((Dimension) dimension_list[temp_shape.dimension_3_id]).Calculate_dimension_point();
						PointD point_4 = ((Dimension) dimension_list[temp_shape.dimension_4_id]).Calculate_dimension_point();
						// Height comes from points 1 and 2 and width from points 3 and 4; the
						// center takes x from the width pair and y from the height pair.
						double height  = Calculation.Calculate_distance(point_1, point_2);
						double width   = Calculation.Calculate_distance(point_3, point_4);
						double new_center_x, new_center_y;
				
						new_center_x = (point_3.X + point_4.X) / 2.0;
						new_center_y = (point_1.Y + point_2.Y) / 2.0;
						PointD new_center_point = new PointD(new_center_x, new_center_y);
						temp_shape.Change_width_and_height_amount(width, height);
						temp_shape.Change_center_postion(new_center_x, new_center_y);
					}
				}
			}

			// Segment copies are keyed from 1 to Count, like shapes, and run after every shape
			// is repositioned so they copy final geometry.
			for (int segment_index = 1; segment_index <= segment_copy_list.Count; segment_index++) {
				segment_copy_list[segment_index].Copy_segments();
			}
		}

		public void Check_limitations() {
		}

		/// <summary>
		/// Counts the number of times each Dimension is referenced by a Shape so that
		/// Dimension.Value can split the refrenced length equally and add an x constraint
		/// if the Shape is centered most of the time.
		/// </summary>
		public void Count_number_of_divisions() {
			Dimension temp_dimension;
			Shape temp_shape;

			// Visits keys 1 to Count, so every dimension gets a fresh total_division_number.
			for (int dimension_index = 1; dimension_index <= dimension_list.Count; dimension_index++) {
				temp_dimension = (Dimension) dimension_list[dimension_index];
				// Both counters are reset on every call, so totals are never carried over between
				// passes.
				temp_dimension.total_division_number = 0;
				temp_dimension.division_index = 0;

				for (int shape_index = 1; shape_index <= shape_list.Count; shape_index++) {
					temp_shape = (Shape) shape_list[shape_index];
					
					// Only dimensions with neither a multiplier nor a fixed value are counted;
					// both values must be NaN.
					if (double.IsNaN(temp_dimension.multiplier_value) & double.IsNaN(temp_dimension.dimension_value)) {
						// The non-short-circuit | only tests ids 1 to 4, so a reference through
						// dimension_5_id is not counted.
						if (temp_shape.dimension_1_id == dimension_index | 
							temp_shape.dimension_2_id == dimension_index | 
							temp_shape.dimension_3_id == dimension_index | 
							temp_shape.dimension_4_id == dimension_index) {
							temp_dimension.total_division_number += 1;
						}
					}
				}
				// Stores the dimension back under the same key after its counters are updated.
				dimension_list[dimension_index] = temp_dimension;
			}
		}
	}
}
