using System;

namespace WeltaRia.Geometry2D {
	/// <summary>
	/// A segment used in defining the style of shape. This can be a line or an arc.
	/// </summary>
	public class Segment {

		/// <summary>
		/// The type of the segment.
		/// </summary>
		public enum segment_types : int {line, circular_arc, elliptical_arc};

		// Private data members.
		private double m_start_angle = double.NaN;
		/// <summary>
		/// A NaN start angle marks a segment as a line in Get_segment_type; any arc constructor
		/// must set a real start angle.
		/// </summary>
		private double m_end_angle = double.NaN;
		/// <summary>
		/// A ratio of exactly 1 marks a circular arc; any other value, including near-1 values, is
		/// treated as elliptical.
		/// </summary>
		private double m_height_to_width_ratio;
		private bool m_convex_bool = true;
		private bool m_keep_parallel, m_keep_ellipse, m_keep_size, m_keep_radius;
		/// <summary>
		/// Filled by Get_length for elliptical arcs and read by Get_proportional_point, so it is
		/// only valid after Get_length has run.
		/// </summary>
		private double[] length_array;

		// Public Data Members.
		public double 			start_angle{get{return m_start_angle;}			set{m_start_angle = value;}}
		public double 			end_angle{get{return m_end_angle;}				set{m_end_angle = value;}}
		public bool				convex_bool{get{return m_convex_bool;}			set{m_convex_bool = value;}}
		public double 			height_to_width_ratio{get{return m_height_to_width_ratio;}	set{m_height_to_width_ratio = value;}}
		public bool				keep_parallel{get{return m_keep_parallel;} 		set{m_keep_parallel = value;}}
		public bool				keep_ellipse{get{return m_keep_ellipse;} 		set{m_keep_ellipse = value;}}
		public bool				keep_size{get{return m_keep_size;} 				set{m_keep_size = value;}}
		public bool				keep_radius{get{return m_keep_radius;} 			set{m_keep_radius = value;}}
		public Matrix_Pair	transformation_matrices = new Matrix_Pair();
		/// <summary>
		/// Number of chords used to measure an ellipse; more chords raise accuracy and cost, and
		/// the lookup table holds this many plus one entries.
		/// </summary>
		public int ellipse_approximation_points = 1000;

		// Public Methods

		/// <summary>
		/// Initializes a segment.
		/// </summary>
		public Segment() {}

		/// <summary>
		/// Initializes a line.
		/// </summary>
		/// <param name="start_point">The start point of the arc.</param>
		/// <param name="end_point">The end point of the arc.</param>
		public Segment(PointD start_point, PointD end_point) {
			start_angle				 = double.NaN;
			end_angle				 = double.NaN;
			height_to_width_ratio	 = 1;

			// A line is the unit diagonal from (-1,-1) to (1,1) in segment space, mapped onto the
			// given endpoints.
			PointD point_1 = new PointD(-1, -1);
			PointD point_2 = new PointD(1, 1);
			Change_dimension(point_1, point_2, start_point, end_point);
		}
		
		/// <summary>
		/// Initializes a circle.
		/// </summary>
		/// <param name="start_point">The start point of the arc.</param>
		/// <param name="end_point">The end point of the arc.</param>
		/// <param name="sweep_angle">The angle swept between the start point and the end point.</param>
		/// <param name="convex_bool">"true" for a convex arcs are convex, "false" for concave.</param>
		public Segment(PointD start_point, PointD end_point, double sweep_angle, bool convex_bool) {
			// The arc runs from 0 to sweep_angle on the unit circle; the matrix places it onto the
			// given endpoints.
			start_angle	= 0;
			end_angle	= sweep_angle;
			
			// Dimention 1 is chosen to be a arc around a circle of radius 1
			// centered on the origin.
			PointD dimension_1_point_1 = new PointD();

			dimension_1_point_1.X = System.Math.Cos(sweep_angle);
			dimension_1_point_1.Y = System.Math.Sin(sweep_angle);

			// Dimension 2 is chosen to be point at the (1,0) point
			PointD dimension_1_point_2 = new PointD(1, 0);
			
			// For a concave arc the two unit points are swapped, so the arc is traversed the other
			// way between the same endpoints.
			if (!convex_bool) {
				dimension_1_point_2.X = System.Math.Cos(sweep_angle);
				dimension_1_point_2.Y = System.Math.Sin(sweep_angle);
				dimension_1_point_1 = new PointD(1, 0);
			}
			
			height_to_width_ratio = 1;
			
			this.convex_bool = convex_bool;
			Change_dimension(dimension_1_point_1, dimension_1_point_2, start_point, end_point);
		}


		/// <summary>
		/// Initializes a circle.
		/// </summary>
		/// <param name="start_point">The start point of the arc.</param>
		/// <param name="mid_point">The mid point of the arc.</param>
		/// <param name="end_point">The end point of the arc.</param>
		/// <param name="convex_bool">"true" for a convex arcs are convex, "false" for concave.</param>
		public Segment(PointD start_point, PointD mid_point, PointD end_point, bool convex_bool) {
			double slope_1, slope_2, center_x, center_y, start_angle, end_angle, sweep_angle;
			// Vertical chords give infinite slopes, and collinear points make slope_2 - slope_1
			// zero, so the center then becomes infinite or NaN.
			slope_1 = (mid_point.Y - start_point.Y) / (mid_point.X - start_point.X);
			slope_2 = (end_point.Y - mid_point.Y) / (end_point.X - mid_point.X);
			PointD center_point = new PointD();
			
			// Finding the center of a circle from 3 points on the circle.
			center_point.X = (slope_1 * slope_2 * (start_point.Y - end_point.Y) + slope_2 * (start_point.X + mid_point.X) - slope_1 * (mid_point.X + end_point.X)) / (2 * (slope_2 - slope_1));
			center_point.Y = (-1 / slope_1) * (center_point.X - ((start_point.X + mid_point.X) / 2)) + ((start_point.Y + mid_point.Y) / 2);

			start_angle = Calculation.Calculate_angle(center_point, end_point);
			end_angle = Calculation.Calculate_angle(center_point, start_point);
			// Only the magnitude is kept, so the direction of travel comes from convex_bool alone.
			sweep_angle = System.Math.Abs(end_angle - start_angle);

			this.start_angle	= 0;
			this.end_angle		= sweep_angle;
			
			// Dimention 1 is chosen to be a arc around a circle of radius 1
			// centered on the origin.
			PointD dimension_1_point_1 = new PointD();

			dimension_1_point_1.X = System.Math.Cos(sweep_angle);
			dimension_1_point_1.Y = System.Math.Sin(sweep_angle);

			// Dimension 2 is chosen to be point at the (1,0) point
			PointD dimension_1_point_2 = new PointD(1, 0);
			
			if (!convex_bool) {
				dimension_1_point_2.X = System.Math.Cos(sweep_angle);
				dimension_1_point_2.Y = System.Math.Sin(sweep_angle);
				dimension_1_point_1 = new PointD(1, 0);
			}
			
			height_to_width_ratio = 1;
			
			this.convex_bool = convex_bool;
			Change_dimension(dimension_1_point_1, dimension_1_point_2, start_point, end_point);
		}
		/// <summary>
		/// Initializes an ellipse.
		/// </summary>
		/// <param name="start_point">The start point of the arc.</param>
		/// <param name="end_point">The end point of the arc.</param>
		/// <param name="sweep_angle">The angle swept between the start point and the end point.</param>
		/// <param name="start_angle">The angle at which the arc starts.</param>
		/// <param name="height_to_width_ratio">Height to width ratio of the ellipse before rotation.</param>
		/// <param name="convex_bool">"true" for a convex arcs are convex, "false" for concave.</param>
		public Segment (PointD start_point, PointD end_point, double sweep_angle, double start_angle,
			double height_to_width_ratio, bool convex_bool) {
				this.start_angle			= start_angle;
				this.end_angle				= start_angle + sweep_angle;
				this.height_to_width_ratio	= height_to_width_ratio;
				this.convex_bool			= convex_bool;

				PointD transformed_center_point = new PointD(0, 0);
				// The ratio scale is added before Get_point_at_unit_angle is called, so the unit
				// points are read on the ellipse; Change_dimension then rebuilds the matrix with
				// the same scale.
				transformation_matrices.Add_scale(1, this.height_to_width_ratio, transformed_center_point);

				PointD temp_1 = new PointD();
				PointD temp_2 = new PointD();

				// For convex arcs the end angle maps to start_point, matching the other
				// constructors, which map the sweep end to start_point.
				if (convex_bool) {
					temp_2 = Get_point_at_unit_angle(this.start_angle);
					temp_1 = Get_point_at_unit_angle(end_angle);
					
				} else {
					temp_1 = Get_point_at_unit_angle(this.start_angle);
					temp_2 = Get_point_at_unit_angle(end_angle);
				}
				Change_dimension(temp_1, temp_2, start_point, end_point);
		}

		/// <summary>
		/// used for dimension not defined by the picture.  Overload of Segment class.
		/// </summary>
		/// <param name="center_point">point to be taken as center</param>
		/// <param name="radius">radius of the circle to be drawn, also length to start and end points in x direction</param>
		public Segment (PointD center_point, double radius) {
			start_angle				 = 0;
			end_angle				 = 2 * Math.PI;
			height_to_width_ratio	 = 1;

			// The unit points (-1,0) and (1,0) map onto the two ends of a horizontal diameter, so
			// the circle has the given radius.
			PointD point_1 = new PointD(-1, 0);
			PointD point_2 = new PointD(1, 0);
			PointD dimension_1 = new PointD();
			dimension_1.X = center_point.X - radius;
			dimension_1.Y = center_point.Y;
			PointD dimension_2 = new PointD();
			dimension_2.X = center_point.X + radius;
			dimension_2.Y = center_point.Y;

			Change_dimension(point_1, point_2, dimension_1, dimension_2);
		}


		/// <summary>
		/// Initializes an ellipse centered at the point given, with the height given, width given, and
		/// rotation angle given. 
		/// </summary>
		/// <param name="center_point">The x,y point that the ellipse is centered on.</param>
		/// <param name="height">The height of the ellipse</param>
		/// <param name="width">The width of the ellipse</param>
		/// <param name="rotation_angle">The angle of rotation about the point (0,0)</param>
		public Segment (PointD center_point, double height, double width, double rotation_angle) {
			start_angle				 = 0;
			end_angle				 = Math.PI;
			// A zero width gives an infinite or NaN ratio.
			height_to_width_ratio	 = height / width;

			// Begin of math used to create the transformation.

			PointD point_1 = new PointD(1, 0);	// This point will create the final width.
			PointD point_2 = new PointD(0, 1);	// This point will create the final height.
			
			// These points just set the arc to be the right width and height. The rotation is
			// done in the next set of codes.

			PointD dimension_1 = new PointD();	// This point will move the point (1,0) to its temporary position.
			dimension_1.X = center_point.X + width;
			dimension_1.Y = center_point.Y;
			PointD dimension_2 = new PointD();	// This point will move the point (0,1) to its temporary position.
			dimension_2.X = center_point.X;
			dimension_2.Y = center_point.Y + height;

			// This method does the math to create the right height and width.

			Change_dimension(point_1, point_2, dimension_1, dimension_2);

			// Now this code rotates the segment by the rotation angle.

			PointD rotation_point = new PointD(0, 0);
			// The rotation is about the picture origin, not about center_point, so a nonzero
			// center also moves the ellipse.
			transformation_matrices.Add_rotation(rotation_angle, rotation_point);
		}

		private void Dispose() {}

		/// <summary>
		/// Creates a second instance of the present segment.
		/// </summary>
		/// <returns>A clone of the method caller.</returns>
		public Segment Clone() {
			// The clone copies the matrices, angles, ratio, direction and two keep flags; the other
			// keep flags keep their defaults.
			Segment		clone_segment			= new Segment();
			clone_segment.transformation_matrices = transformation_matrices.Clone();
			clone_segment.start_angle			= start_angle;
			clone_segment.end_angle				= end_angle;
			clone_segment.height_to_width_ratio	= height_to_width_ratio;
			clone_segment.convex_bool			= convex_bool;
			clone_segment.keep_ellipse			= keep_ellipse;
			clone_segment.keep_parallel			= keep_parallel;
			return		clone_segment;
		}

		/// <summary>
		/// Derives the height of bounding rectangle for the segment.
		/// </summary>
		/// <returns>Height of Segment</returns>
		public double Get_full_segment_height(){
			// Get the uppend left corner of the height.
			PointD point_1 = transformation_matrices.Transform_point(new PointD(-1, 1));

			// Get the lower left corner of the height
			PointD point_2 = transformation_matrices.Transform_point(new PointD(-1, -1));

			// Calculate the difference of the height.
			return Calculation.Calculate_distance(point_2, point_1);
		}

		/// <summary>
		/// Derives the width of the bounding rectangle of the segment
		/// </summary>
		/// <returns>Width of segment</returns>
		public double Get_full_segment_width() {
			// Top edge of the unit square from (-1,1) to (1,1); the distance between the two
			// images is the width after any rotation.
			PointD point_1 = transformation_matrices.Transform_point( new PointD(-1, 1));
			PointD point_2 = transformation_matrices.Transform_point( new PointD(1, 1));
			return Calculation.Calculate_distance(point_2, point_1);
		}

		/// <summary>
		/// Derives the angle of rotation of the segment from the x axis
		/// </summary>
		/// <returns>Angle of rotation</returns>
		public double Get_rotation_angle() {
			// Slope of the transformed top edge of the unit square.
			PointD point_1 = transformation_matrices.Transform_point( new PointD(-1, 1));
			PointD point_2 = transformation_matrices.Transform_point( new PointD(1, 1));
			return Calculation.Calculate_angle(point_1, point_2);
		}

		/// <summary>
		/// Gets the center of the segment after transformation
		/// </summary>
		/// <returns>Center of the segment</returns>
		public PointD Get_center_point() {
			return transformation_matrices.Transform_point(new PointD(0, 0));
		}

		/// <summary>
		/// Derives the width of the arch from the center to the radius of the arc
		/// </summary>
		/// <returns>Horizontal radius of the segment</returns>
		public double Get_horizontal_radius() {
			// Distance from the transformed origin to the transformed (1,0).
			PointD center_point = Get_center_point();
			PointD point_1 = new PointD(1, 0);
			PointD point_2 = transformation_matrices.Transform_point(point_1);
			double distance = Calculation.Calculate_distance(center_point, point_2);
			return distance;
		}

		/// <summary>
		/// Takes a point in the segment's frame of refrence and transforms it to the Picture frame
		/// of refrence.
		/// </summary>
		/// <param name="point">The point to be transformed.</param>
		/// <returns></returns>
		public PointD Transform_point(PointD point) {
			return transformation_matrices.Transform_point(point);
		}

		/// <summary>
		/// Takes a point in the Picture's frame of refrence and transforms it to the segment's frame
		/// of reference.
		/// </summary>
		/// <param name="point">The point to be inverse transformed.</param>
		/// <returns></returns>
		public PointD Inverse_transform_point(PointD point) { 
			return transformation_matrices.Inverse_transform_point(point);
		}

		/// <summary>
		/// Gets the segment type.
		/// </summary>
		/// <returns>Returns "line", "circular_arc", or "elliptical_arc".</returns>
		public segment_types Get_segment_type() {
				// Type is derived each call from the NaN start angle and the ratio, so changing
				// either field changes the type.
				if (double.IsNaN(start_angle)) {
					return segment_types.line;
				} else if (height_to_width_ratio == 1) {
					return segment_types.circular_arc;
				} else {
					return segment_types.elliptical_arc;
				}
		}

		/// <summary>
		/// Gets the start point in the Picture's frame of reference.
		/// </summary>
		/// <returns>The start point</returns>
		public PointD Get_start_point() {
			return Get_proportional_point(0);
		}

		/// <summary>
		/// Gets the end point in the Picture's frame of reference.
		/// </summary>
		/// <returns>The end point</returns>
		public PointD Get_end_point() {
			return Get_proportional_point(1);
		}

		/// <summary>
		/// Calculates sweep angle of a cirluar arc, or finds out how long a line is.
		/// </summary>
		/// <returns>The length of the line or the sweep angle of the arc</returns>
		public double Get_sweep_angle() {
			// For a line both angles are NaN, so the result is NaN rather than a length.
			return end_angle - start_angle;
		}

		/// <summary>
		/// Gets the highest point on the arc.
		/// </summary>
		/// <returns></returns>
		public PointD Get_highest_point(double start_index, double end_index) {
			// 90 degrees in radians, that is pi/2, the top of the unit circle before the
			// transform.
			PointD paths_highest_point = Get_point_at_unit_angle(90.0 / 360.0 * 2 * Math.PI);
			if(Are_coordinates_within_sweep_angle(paths_highest_point.X, paths_highest_point.Y, start_index, end_index)) {
				// The extreme point is compared with both endpoints only when it lies inside the
				// selected range.
				return Calculation.Greatest_y(Get_start_point(), Get_end_point(), paths_highest_point);
			} else {
				return Calculation.Greatest_y(Get_start_point(), Get_end_point());
			}
		}

		/// <summary>
		/// Gets the lowest points on the path.
		/// </summary>
		/// <returns></returns>
		public PointD Get_lowest_point(double start_index, double end_index) {
			PointD paths_lowest_point = Get_point_at_unit_angle(270.0 / 360.0 * 2 * Math.PI);
			if (Are_coordinates_within_sweep_angle(paths_lowest_point.X, paths_lowest_point.Y, start_index, end_index)) {
				return Calculation.Least_y(Get_start_point(), Get_end_point(), paths_lowest_point);
			} else {
				return Calculation.Least_y(Get_start_point(), Get_end_point());
			}
		}

		/// <summary>
		/// Gets rightmost point of the arc.
		/// </summary>
		/// <returns></returns>
		public PointD Get_rightmost_point(double start_position, double end_position) {
			PointD paths_rightmost_point = Get_point_at_unit_angle(0.0);
			if(Are_coordinates_within_sweep_angle(paths_rightmost_point.X, paths_rightmost_point.Y, start_position, end_position)) {
				return Calculation.Greatest_x(Get_start_point(), Get_end_point(), paths_rightmost_point);
			} else {
				return Calculation.Greatest_x(Get_start_point(), Get_end_point());
			}
		}

		/// <summary>
		/// Gets the leftmost point of the arc.
		/// </summary>
		/// <returns></returns>
		public PointD Get_leftmost_point(double start_index, double end_index) {
			PointD paths_leftmost_point = Get_point_at_unit_angle(180.0 / 360 * 2 * Math.PI);
			if(Are_coordinates_within_sweep_angle(paths_leftmost_point.X, paths_leftmost_point.Y, start_index, end_index)) {
				return Calculation.Least_x(Get_start_point(), Get_end_point(), paths_leftmost_point);
			} else {
				return Calculation.Least_x(Get_start_point(), Get_end_point());
			}
		}

		/// <summary>
		/// Gets the height of the selected portion of the segment.
		/// </summary>
		/// <param name="start_index"></param>
		/// <param name="end_index"></param>
		/// <returns></returns>
		public double Get_height(double start_index, double end_index) {
			PointD highest_point = Get_highest_point(start_index, end_index);
			PointD lowest_point = Get_lowest_point(start_index, end_index);
			return highest_point.Y - lowest_point.Y;
		}

		/// <summary>
		/// Gets the width of the seleted portion of the segment.
		/// </summary>
		/// <param name="start_index"></param>
		/// <param name="end_index"></param>
		/// <returns></returns>
		public double Get_width(double start_index, double end_index) {
			PointD rightmost_point = Get_rightmost_point(start_index, end_index);
			PointD leftmost_point = Get_leftmost_point(start_index, end_index);
			return rightmost_point.X - leftmost_point.X;
		}

		/// <summary>
		/// Gets the segment's length.
		/// </summary>
		/// <returns></returns>
		public double Get_length() {
			double segment_length = 0;

			switch(Get_segment_type()) {
				case segment_types.line:
					segment_length = Calculation.Calculate_distance(Get_start_point(), Get_end_point());
					break;
				case segment_types.circular_arc:
					// Radius is the distance from start point to center, so this holds only while
					// the transform scales both axes equally.
					segment_length = Get_sweep_angle() * Calculation.Calculate_distance(Get_start_point(), Get_center_point());
					break;
				case segment_types.elliptical_arc:
					// Chord step; a sweep of pi over 1000 points gives steps of about 0.00314 rad.
					double angle	  = (end_angle - start_angle) / ellipse_approximation_points; 
					double temp_angle = end_angle;
						segment_length	  = 0;
						// Entry i holds the running length after i chords from end_angle, where
						// Get_proportional_point reads it, so entry 0 is 0 and the last entry is
						// the total.
						length_array = new double[ellipse_approximation_points + 1];
						length_array[0]	  = 0;

					PointD temp_point_1 = new PointD(0, 0);
						temp_point_1.X	= Math.Cos(temp_angle);
						temp_point_1.Y	= Math.Sin(temp_angle);
						temp_point_1	= Transform_point(temp_point_1);
					PointD temp_point_2 = new PointD(0, 0);

					for(int i = 0; i < ellipse_approximation_points; i++) {
						temp_angle	-= angle;
						temp_point_2.X	= Math.Cos(temp_angle);
						temp_point_2.Y	= Math.Sin(temp_angle);
						temp_point_2	= Transform_point(temp_point_2);
						
						segment_length += Calculation.Calculate_distance(temp_point_1, temp_point_2);
						length_array[i + 1] = segment_length;
						// Copied by value because Transform_point below replaces temp_point_2 with
						// a new object.
						temp_point_1.X = temp_point_2.X;
						temp_point_1.Y = temp_point_2.Y;
					} 
					break;
			}
			return segment_length;
		}

		/// <summary>
		/// Gets the length of the selected part of the segment.
		/// </summary>
		/// <param name="segment_start_position"></param>
		/// <param name="segment_end_position"></param>
		/// <returns></returns>
		public double Get_partial_length(double segment_start_position, double segment_end_position) {
			double full_length		 = Get_length();
			// Linear in the positions; for an ellipse this is approximate because positions are
			// mapped by arc length.
			double selected_length = Math.Abs(full_length * segment_end_position - full_length * segment_start_position);
			return selected_length;
		}

		/// <summary>
		/// Gets the area of the segment.
		/// </summary>
		/// <returns></returns>
		public double Get_area() {
			double segment_area = 0;

			switch(Get_segment_type()) {
				case segment_types.line:
					segment_area = 0;
					break;
				case segment_types.circular_arc:
					segment_area = 0;
					break;
				case segment_types.elliptical_arc:
					segment_area = 0;
					break;
			}
			return segment_area;
		}

		/// <summary>
		/// Returns an array describing where the segment passes through a given y-coordinate.
		/// </summary>
		/// <param name="y_coordinate">The y-coordinate that the segment is tested for passing through</param>
		/// <returns>An array of the x-coordinates where the segment passes through the given y-coordinate</returns>
		public double[] Get_x_coordinate(double y_coordinate, double start_index, double end_index) {
			double[] y;
			double temp_y_coordinate = y_coordinate;
			double[,] temp_inverse_matrix;

			if(Get_segment_type() == segment_types.line) {
				double[,] temp_primary_matrix = transformation_matrices.primary.matrix;
				// Inverts y = m01*t + m11*t + m21 for the parameter t on the unit diagonal, and
				// accepts the point only when t lies within -1..1.
				temp_y_coordinate = (y_coordinate - temp_primary_matrix[2,1]) / (temp_primary_matrix[0,1] + temp_primary_matrix[1,1]);
				if(temp_y_coordinate >= -1 & temp_y_coordinate <= 1) {
					y = new double[1];
					y[0] = temp_primary_matrix[0,0] * temp_y_coordinate + temp_primary_matrix[1,0] * temp_y_coordinate + temp_primary_matrix[2,0];
				} else {
					y = new double[0];
				}
			} else {
				temp_inverse_matrix = transformation_matrices.inverse.matrix;

				// Discriminant of the quadratic in x from the inverse-transformed point lying on
				// the unit circle; when it is negative, Sqrt gives NaN and both roots fail the
				// range test.
				double value_1 = Math.Sqrt(Math.Pow(2 * temp_y_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[1,0] + 
					2 * temp_y_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[1,1] +
					2 * temp_inverse_matrix[0,0] * temp_inverse_matrix[2,0] +
					2 * temp_inverse_matrix[0,1] * temp_inverse_matrix[2,1], 2) - 
					4 * (Math.Pow(temp_inverse_matrix[0,0], 2) + Math.Pow(temp_inverse_matrix[0,1],2)) * 
					(-1 + Math.Pow(temp_y_coordinate, 2) * Math.Pow(temp_inverse_matrix[1,0], 2) + 
					Math.Pow(temp_y_coordinate, 2) * Math.Pow(temp_inverse_matrix[1,1], 2) +
					2 * temp_y_coordinate * temp_inverse_matrix[1,0] * temp_inverse_matrix[2,0] + 
					Math.Pow(temp_inverse_matrix[2,0], 2) +
					2 * temp_y_coordinate * temp_inverse_matrix[1,1] * temp_inverse_matrix[2,1] + 
					Math.Pow(temp_inverse_matrix[2,1], 2)));
				double root_1 = 1 / (2 * (Math.Pow(temp_inverse_matrix[0,0], 2) + Math.Pow(temp_inverse_matrix[0,1], 2))) *
					(-2 * temp_y_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[1,0] - 
					2 * temp_y_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[1,1] -
					2 * temp_inverse_matrix[0,0] * temp_inverse_matrix[2,0] - 
					2 * temp_inverse_matrix[0,1] * temp_inverse_matrix[2,1] + value_1);
				double root_2 = 1 / (2 * (Math.Pow(temp_inverse_matrix[0, 0], 2) + Math.Pow(temp_inverse_matrix[0, 1], 2))) *
					(-2 * temp_y_coordinate * temp_inverse_matrix[0, 0] * temp_inverse_matrix[1, 0] - 
					2 * temp_y_coordinate * temp_inverse_matrix[0, 1] * temp_inverse_matrix[1, 1] - 
					2 * temp_inverse_matrix[0, 0] * temp_inverse_matrix[2, 0] -
					2 * temp_inverse_matrix[0, 1] * temp_inverse_matrix[2, 1] - value_1);

				// Each root is kept only if its angle lies between the selected start and end
				// positions.
				bool is_root_1_in_range = Are_coordinates_within_sweep_angle(root_1, y_coordinate, start_index, end_index);
				bool is_root_2_in_range = Are_coordinates_within_sweep_angle(root_2, y_coordinate, start_index, end_index);

				if(is_root_1_in_range && is_root_2_in_range) {
					y = new double[2];
					// Roots are returned in ascending order.
					if (root_1 <= root_2) {
						y[0] = root_1;
						y[1] = root_2;
					} else {
						y[0] = root_2;
						y[1] = root_1;
					}
				} else if(is_root_1_in_range && !is_root_2_in_range) {
					y = new double[1];
					y[0] = root_1;
				} else if(!is_root_1_in_range && is_root_2_in_range) {
					y = new double[1];
					y[0] = root_2;
				} else {
					y = new double[0];
				}
			}
			return y;
		}

		/// <summary>
		/// Returns an array describing where the segment passes through a given x-coordinate.
		/// </summary>
		/// <param name="x_coordinate">The x-coordinate that the segment is tested for passing through.</param>
		/// <returns>An array of the y-coordinates where the segment passes through the given x-coordinate.</returns>
		public double[] Get_y_coordinate(double x_coordinate, double start_index, double end_index) {
			double[] y;
			double temp_x_coordinate = x_coordinate;
			double[,] temp_inverse_matrix;

			if(Get_segment_type() == segment_types.line) {
				double[,] temp_primary_matrix = transformation_matrices.primary.matrix;
				// The same parameter inversion as Get_x_coordinate with the axes swapped; a zero
				// denominator gives infinity or NaN.
				temp_x_coordinate = (x_coordinate - temp_primary_matrix[2,0]) / (temp_primary_matrix[0,0] + temp_primary_matrix[1,0]);
				if(temp_x_coordinate >= -1 & temp_x_coordinate <= 1) {
					y = new double[1];
					y[0] = temp_primary_matrix[0,1] * temp_x_coordinate + temp_primary_matrix[1,1] *  temp_x_coordinate + temp_primary_matrix[2,1];
				} else {
					y = new double[0];
				}
			} else {
				temp_inverse_matrix = transformation_matrices.inverse.matrix;

				double value_1 = Math.Sqrt(Math.Pow(2 * temp_x_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[1,0] +
					2 * temp_x_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[1,1] +
					2 * temp_inverse_matrix[1,0] * temp_inverse_matrix[2,0] +
					2 * temp_inverse_matrix[1,1] * temp_inverse_matrix[2,1], 2) -
					4 * (Math.Pow(temp_inverse_matrix[1,0], 2) + Math.Pow(temp_inverse_matrix[1,1], 2)) * 
					(-1 + Math.Pow(temp_x_coordinate, 2) * Math.Pow(temp_inverse_matrix[0,0], 2) +
					Math.Pow(temp_x_coordinate, 2) * Math.Pow(temp_inverse_matrix[0,1], 2) +
					2 * temp_x_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[2,0] +
					Math.Pow(temp_inverse_matrix[2,0], 2) + 
					2 * temp_x_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[2,1] + 
					Math.Pow(temp_inverse_matrix[2,1], 2)));
				double root_1 = 1 / (2 * (Math.Pow(temp_inverse_matrix[1,0], 2) + Math.Pow(temp_inverse_matrix[1,1], 2))) *
					(-2 * temp_x_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[1,0] - 
					2 * temp_x_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[1,1] -
					2 * temp_inverse_matrix[1,0] * temp_inverse_matrix[2,0] - 
					2 * temp_inverse_matrix[1,1] * temp_inverse_matrix[2,1] + value_1);
				double root_2 = 1 / (2 * (Math.Pow(temp_inverse_matrix[1,0], 2) + Math.Pow(temp_inverse_matrix[1,1], 2))) *
					(-2 * temp_x_coordinate * temp_inverse_matrix[0,0] * temp_inverse_matrix[1,0] - 
					2 * temp_x_coordinate * temp_inverse_matrix[0,1] * temp_inverse_matrix[1,1] -
					2 * temp_inverse_matrix[1,0] * temp_inverse_matrix[2,0] - 
					2 * temp_inverse_matrix[1,1] * temp_inverse_matrix[2,1] - value_1);

				bool is_root_1_in_range, is_root_2_in_range;
				is_root_1_in_range = Are_coordinates_within_sweep_angle(x_coordinate, root_1, start_index, end_index);
				is_root_2_in_range = Are_coordinates_within_sweep_angle(x_coordinate, root_2, start_index, end_index);

				if(is_root_1_in_range & is_root_2_in_range) {
					y = new double[2];
					if(root_1 < root_2) {
						y[0] = root_1;
						y[1] = root_2;
					} else {
						y[0] = root_2;
						y[1] = root_1;
					}
				} else if(is_root_1_in_range & !is_root_2_in_range) {
					y = new double[1];
					y[0] = root_1;
				} else if(!is_root_1_in_range & is_root_2_in_range) {
					y = new double[1];
					y[0] = root_2;
				} else {
					y = new double[0];
				}
			}
			return y;
		}

		/// <summary>
		/// Gets a point a particular prorportion of the way around the segment.
		/// </summary>
		/// <param name="segment_position">The proportion</param>
		/// <returns>Coordinates of the segment position</returns>
		public PointD Get_proportional_point(double segment_position) {
			// Positions outside 0..1 throw, so callers must clamp before asking for a point.
			if((segment_position < 0) || (segment_position > 1)) throw new ArgumentException("The segment postition must be between 0 and 1.", "segment_position");
			PointD temp_point = new PointD();
			switch(Get_segment_type()) {
				case segment_types.line:
					// Maps 0..1 onto the diagonal parameter -1..1; a position of 0.25 gives
					// (-0.5,-0.5) before the transform.
					segment_position *= 2;
					if(segment_position == 1) {
						temp_point.X = 0;
						temp_point.Y = 0;
					} else {
						temp_point.X = segment_position - 1;
						temp_point.Y = segment_position - 1;
					}
					temp_point = transformation_matrices.Transform_point(temp_point);
					break;
				case segment_types.circular_arc:
					// Concave arcs are walked in reverse so that position 0 is still the start
					// point.
					if(!convex_bool) segment_position = 1.0 - segment_position;
					// Walks back from end_angle, so a position of 0 is the end angle, which the
					// constructors place at the start point.
					double angle = end_angle - segment_position * Get_sweep_angle();
					temp_point.X = Math.Cos(angle);
					temp_point.Y = Math.Sin(angle);
					temp_point = transformation_matrices.Transform_point(temp_point);
					break;
				case segment_types.elliptical_arc:
					// If the ellipse is not longitude drawn from the starting angle to the end angle of the
					// ellipse, then it is latitude drawn from the starting angle to the end angle.

					if(!convex_bool) segment_position = 1.0 - segment_position; 

					// Determine the length to the approximate point to test inside the array list of 
					// approximate points determined by Get_length.
					double segment_length = Get_length() * segment_position;

					// Search throught the array until a close enough approximation is located.
					for(int i = 0; i < length_array.GetLength(0); i++) {
						// i + 1 goes past the last element on the final pass; if no bracket was
						// matched earlier, that index throws.
						if(length_array[i] <= segment_length && segment_length <= length_array[i + 1]) {
							// Find our what angle the approximate point occurs between.
							double iteration_angle = (end_angle - start_angle) / ellipse_approximation_points;

							// Determines which point in the array is closest and then which
							// angle is represented by that point.
							double temp_angle = 0;
							if(System.Math.Abs(length_array[i] - segment_length) < 
								System.Math.Abs(length_array[i + 1] - segment_length)) {
								temp_angle = end_angle - iteration_angle * i;
							} else {
								temp_angle = end_angle - iteration_angle * (i + 1);
							}

							// Transform the point on the unit circle corresponding to the angle.
							temp_point.X = System.Math.Cos(temp_angle);
							temp_point.Y = System.Math.Sin(temp_angle);
							temp_point = Transform_point(temp_point);

							// End the for statment.
							i = length_array.GetLength(0);
						}
					}
					break;
			}
			return temp_point;
		}

		/// <summary>
		/// Finds the point on the segment that is at a particular distance away from a particular segment_position.
		/// </summary>
		/// <param name="distance">Distance along the segment from the segment position</param>
		/// <param name="segment_position">Increment along the length of the segment</param>
		/// <returns>The point on the segment on an arc length based on two segment positions</returns>
		public PointD Get_absolute_point(double distance, double segment_position) {
			// Converts a distance into a proportion; a length of 10, a position of 0.2 and a
			// distance of 3 give 0.5. A zero length divides by zero.
			double segment_position_distance = (Get_length() * segment_position + distance) / Get_length();
			return Get_proportional_point(segment_position_distance);
		}

		/// <summary>
		/// Tests to see whether or not the point lies on the segment.
		/// </summary>
		/// <param name="point">A point not including the start and end points of the arc.</param>
		/// <returns></returns>
		public bool Is_point_on_segment(PointD point) {
			double[] yBounds = Get_y_coordinate(point.X, 0, 1);
			bool found = false;
			for(int i = 0; i < yBounds.Length; i++) {
				// Compared to 7 decimal places to allow for rounding in the root formulas.
				if(System.Math.Round(yBounds[i], 7) == System.Math.Round(point.Y, 7)) {
					found = true;
					i = yBounds.Length;
				}
			}
			return found;
		}

		/// <summary>
		/// Changes the segment's orientation based on 4 user defined points.
		/// </summary>
		/// <param name="old_point_1">A point that defines the shape</param>
		/// <param name="old_point_2">A point that defines the shape</param>
		/// <param name="new_point_1">A point that defines the position</param>
		/// <param name="new_point_2">A point that defines the position</param>
		public void Change_dimension(PointD old_point_1, PointD old_point_2, PointD new_point_1, PointD new_point_2) {
			PointD temp_point_1, temp_point_2;
			double	distance_1,	temp_distance_1,
					scale_x,		scale_y,
					original_slope, temp_slope, rotation_slope,
					translate_x,	translate_y;

			// Get the inverse transformation from the new point to the
			// old point.
			temp_point_1 = transformation_matrices.Inverse_transform_point(old_point_1);
			// The old points are taken back to unit space under the current matrix before it is
			// replaced.
			temp_point_2 = transformation_matrices.Inverse_transform_point(old_point_2);
			// Each step below maps these unit-space points through the whole matrix built so far.
			PointD unit_point_1 = temp_point_1, unit_point_2 = temp_point_2;

			// The matrix is rebuilt from scratch; it is not composed with the previous transform.
			transformation_matrices		= new Matrix_Pair();

			PointD rotation_point;
			// Give the scales default values of 1.
			rotation_point = new PointD(0,0);
			// The ratio scale comes first, so every later step works on the ellipse shape and not
			// on the raw unit circle.
			transformation_matrices.Add_scale(1, height_to_width_ratio, rotation_point);

			// Transform the inverse-transformed points.
			temp_point_1 = Transform_point(unit_point_1);
			temp_point_2 = Transform_point(unit_point_2);
			
			// Get the distance of the segment and the new
			// segment.
			distance_1 = Calculation.Calculate_distance(temp_point_1, temp_point_2);
			temp_distance_1 = Calculation.Calculate_distance(new_point_1, new_point_2);
			

			scale_x = temp_distance_1 / distance_1;
			// The scale is uniform; equal x and y factors keep the ratio set above.
			scale_y = temp_distance_1 / distance_1;
			rotation_point = new PointD(0,0);
			transformation_matrices.Add_scale(scale_x, scale_y, rotation_point);

			// Transform the original points again.
			temp_point_1 = Transform_point(unit_point_1);
			temp_point_2 = Transform_point(unit_point_2);

			// Change the angle between the transformed points
			// to match the angle between the new points.
			original_slope  = Calculation.Calculate_angle(new_point_1, new_point_2);
			temp_slope		= Calculation.Calculate_angle(temp_point_1, temp_point_2);
			rotation_slope	  = original_slope - temp_slope;

			rotation_point	  = new PointD(0, 0);
			// The rotation is about the origin before translating, so the later translation only
			// has to match point 1.
			transformation_matrices.Add_rotation(rotation_slope, rotation_point);

			// Change the position of the transformed point 1 so that it
			// matches the position of the new point 1
			temp_point_1 = Transform_point(unit_point_1);
			translate_x = new_point_1.X - temp_point_1.X;
			translate_y = new_point_1.Y - temp_point_1.Y;
			// Translation is applied last, so point 2 lands on new_point_2 only when scale and
			// rotation are already exact.
			transformation_matrices.Add_translation(translate_x, translate_y);
		}

		/// <summary>
		/// Extends the length of a straight line.
		/// </summary>
		/// <param name="segment_position"></param>
		public void Extend_length(double segment_position) {
			segment_types segment_type = Get_segment_type();
			if(!(segment_type == segment_types.line)) return;
			PointD start_point, middle_point, end_point;
			start_point = Get_start_point();
			end_point = Get_end_point();
			middle_point = Get_proportional_point(segment_position);
			// Keeps the start point and moves the end to the chosen position; positions are
			// limited to 0..1 by Get_proportional_point, so this can only shorten the line.
			Change_dimension(start_point, end_point,start_point , middle_point);
		}

		/// <summary>
		/// Tests whether or not the point lies within the sweep angle of an arc.
		/// </summary>
		/// <param name="x_coordinate">The x-coordinate of the point</param>
		/// <param name="y_coordinate">The y-coordinate of the point</param>
		/// <returns>Whether it lies within the sweep angle of the arc</returns>
		public bool Are_coordinates_within_sweep_angle(double x_coordinate, double y_coordinate, double start_index, double end_index) {
			PointD point = new PointD(x_coordinate, y_coordinate);
			double point_angle = Calculation.Calculate_angle(Get_center_point(), point);
			double end = Calculation.Calculate_angle(Get_center_point(), Get_proportional_point(end_index));
			double start = Calculation.Calculate_angle(Get_center_point(), Get_proportional_point(start_index));
			// A convex arc runs clockwise from its start position, a concave one counterclockwise
			// (as Get_proportional_point walks it). Either gives false for ranges that cross the
			// wrap point of Calculate_angle.
			return (convex_bool ? (end <= point_angle & point_angle <= start) : (start <= point_angle & point_angle <= end));

		}

		/// <summary>
		/// Finds a point on the segment using a given angle from straight up
		/// in a clock wise direction.
		/// </summary>
		/// <param name="angle"></param>
		/// <returns></returns>
		public PointD Get_point_at_unit_angle(double angle) {
			PointD point;
			double x_coordinate;
			double y_coordinate;
			switch(Get_segment_type()) {
				case segment_types.line:
					return Get_center_point();
				case segment_types.circular_arc:
					x_coordinate = Math.Cos(angle);
					y_coordinate = Math.Sin(angle);
					point = new PointD(x_coordinate, y_coordinate);
					point = Transform_point(point);
					// Falls back to the start point when the angle lies outside the arc, so
					// extreme-point searches then use only the endpoints.
					if(!Are_coordinates_within_sweep_angle(point.X, point.Y, 0, 1)) {
						point = Get_start_point();
					}
					return point;
				case segment_types.elliptical_arc:
					x_coordinate = Math.Cos(angle);
					y_coordinate = Math.Sin(angle);
					point = new PointD(x_coordinate, y_coordinate);
					point = transformation_matrices.Transform_point(point);
					if(!Are_coordinates_within_sweep_angle(point.X, point.Y, 0, 1)) {
						point = Get_start_point();
					}
					return point;
			}
			return Get_center_point();
		}
	}
}
