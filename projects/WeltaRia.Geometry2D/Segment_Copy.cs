namespace WeltaRia.Geometry2D {
	/// <summary>
	/// A class to copy a Dimension's reference Segment and then translate that copy
	/// to line up with another known Segment.
	/// </summary>
	public class Segment_Copy {
		/// <summary>
		/// The Dimension that represents the old Shape the segment is being taken from.
		/// </summary>
		public int replace_dimension_id;

		/// <summary>
		/// The Dimension that represents the new Shape the copied Segment is replacing.
		/// </summary>
		public int from_dimension_id;

		private Picture			picture;

		/// <summary>
		/// Constructor for the Segment_Copy, a part of the Picture
		/// constructor, so the Segment can copy the proper Shapes.
		/// </summary>
		/// <param name="picture"></param>
		public Segment_Copy(Picture picture) {
			// Holds a reference to the picture, so copies read and write the live shape and
			// dimension lists.
			this.picture = picture;
		}

		/// <summary>
		/// Does the copying of the Segment.
		/// </summary>
		public void Copy_segments() {
			Dimension	temp_new_dimension	= (Dimension) picture.dimension_list[from_dimension_id];
			Dimension	temp_old_dimension	= (Dimension) picture.dimension_list[replace_dimension_id];

			Shape	temp_new_shape						= (Shape) picture.shape_list[temp_new_dimension.start_shape_id];
			Shape	temp_old_shape						= (Shape) picture.shape_list[temp_old_dimension.start_shape_id];
			// The clone is taken from the new shape, the source of the copied run.
			Shape	temp_old_shape_clone	= temp_new_shape.Clone();

			// Joins in reverse order, end to start, which the later translation by the clone's
			// first segment start assumes.
			int delete_index = temp_old_shape_clone.Join_segments(temp_new_dimension.end_segment_id,
				temp_new_dimension.start_segment_id,
				temp_new_dimension.end_segment_position,
				temp_new_dimension.start_segment_position,
				0			  , 0,
				1			  , false);

			// The segment returned by the join is removed from the clone before its run is
			// inserted.
			temp_old_shape_clone.segment_list.Remove(delete_index);

			int segment_clone_id = temp_old_shape.Join_segments(	temp_old_dimension.start_segment_id,
				temp_old_dimension.end_segment_id,
				temp_old_dimension.start_segment_position,
				temp_old_dimension.end_segment_position,
				0			  , 0,
				1			  , false);

			// The clone is moved so its first segment starts at the end of the old dimension's
			// start segment.
			PointD	translate_point  = temp_old_shape_clone.segment_list[1].Get_proportional_point(0);
			PointD	segment_position = temp_old_shape.segment_list[temp_old_dimension.start_segment_id].Get_proportional_point(1);

			double	translate_x		 = segment_position.X - translate_point.X;
			double	translate_y		 = segment_position.Y - translate_point.Y;

			temp_old_shape_clone.Translate(translate_x, translate_y);

			// The clone run is inserted at the join key, shifting the later segments to higher
			// keys.
			temp_old_shape.segment_list.Add(segment_clone_id, temp_old_shape_clone.segment_list);
			picture.shape_list[temp_old_dimension.start_shape_id] = temp_old_shape;
		}
	}
}
