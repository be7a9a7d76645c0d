/*
 * Turns a dimension, a measurement tied to shapes and segments of a Picture, into a number and,
 * for some types, into a point. Calculate_dimension_amount picks a raw measurement by type and by
 * whether each end is a point, a whole segment or a whole shape. It then scales that measurement
 * by a division fraction or a multiplier and adds a dependent dimension's amount.
 * Calculate_dimension_point calls the amount, places it along the measured path and adds offset
 * dimensions. Dimensions refer to one another by key into the picture's dimension_list, and the
 * int overloads bind a dimension whose start shape is zero to a given shape for one call.
 */
using System;
using WeltaRia.Geometry2D;
namespace WeltaRia.Geometry2D
{
	/// <summary>
	/// A measurement defined against shapes and segments of a picture, resolved to an amount and
	/// optionally to a point.
	/// </summary>
	public class Dimension
	{
		/// <summary>
		/// The constructor casts an int to this enum, so stored integers depend on this member
		/// order.
		/// </summary>
		public enum dimension_types
		{
			dimension_amount,
			dimension_along_segments,
			dimension_between_points,
			horizontal_dimension,
			vertical_dimension
		}

		/// <summary>
		/// Selects the branch in both Calculate methods; a value outside the five members matches
		/// none, so the raw measurement stays 0 and the point stays NaN before offsets.
		/// </summary>
		public Dimension.dimension_types dimension_type;

		/// <summary>
		/// Key into picture.shape_list; zero marks a template that the int overloads bind to a
		/// shape for one call.
		/// </summary>
		public int start_shape_id;

		/// <summary>
		/// Key of the end shape; the along-segments measurement and the horizontal, vertical and
		/// along-segments point branches do not read it.
		/// </summary>
		public int end_shape_id;

		/// <summary>
		/// Key into the start shape's segment_list; zero, together with a NaN start position,
		/// selects the whole start shape.
		/// </summary>
		public int start_segment_id;

		/// <summary>
		/// Key into the end shape's segment_list; zero with a NaN end position selects the whole
		/// end shape.
		/// </summary>
		public int end_segment_id;

		/// <summary>
		/// Nonzero switches scaling to successive division fractions; the constructor leaves it at
		/// zero, so it applies only when set afterwards.
		/// </summary>
		public int total_division_number;

		/// <summary>
		/// Counter raised on each amount call in division mode and never reset here, so results
		/// depend on how many times the dimension has been evaluated.
		/// </summary>
		public int division_index;

		/// <summary>
		/// Position on the start segment handed to Get_proportional_point and to the leftmost and
		/// lowest point lookups; NaN is read as described in Calculate_dimension_amount.
		/// </summary>
		public double start_segment_position;

		/// <summary>
		/// Same role as start_segment_position, for the end segment.
		/// </summary>
		public double end_segment_position;

		/// <summary>
		/// Scale applied to the raw measurement when division mode is off; NaN stands for 1.
		/// </summary>
		public double multiplier_value;

		/// <summary>
		/// Used as the measurement only for dimension_amount; the other types compute it from the
		/// geometry.
		/// </summary>
		public double dimension_value;

		/// <summary>
		/// Zero means no dependent dimension; any other value is a key into the picture's dimension
		/// list.
		/// </summary>
		public int m_dependent_dimension_id;

		/// <summary>
		/// Supplies shape_list for the geometry and dimension_list for dependent and offset
		/// dimensions; set once by the constructor.
		/// </summary>
		private Picture picture;

		/// <summary>
		/// Key into picture.dimension_list whose amount is added to the point's X; zero means no
		/// offset.
		/// </summary>
		public int x_dimension_offset_id;

		/// <summary>
		/// Key into picture.dimension_list whose amount is added to the point's Y; zero means no
		/// offset.
		/// </summary>
		public int y_dimension_offset_id;

		/// <summary>
		/// Plain wrapper over m_dependent_dimension_id; the constructor assigns through it.
		/// </summary>
		public int dependent_dimension_id
		{
			get
			{
				return this.m_dependent_dimension_id;
			}
			set
			{
				this.m_dependent_dimension_id = value;
			}
		}

		/// <summary>
		/// Stores its arguments as given, in a different order from the parameter list;
		/// total_division_number and division_index are not parameters and start at zero.
		/// </summary>
		public Dimension(int dimension_type, int start_shape_id, int end_shape_id, int start_segment_id, int end_segment_id, double start_segment_position_value, double end_segment_position_value, double dimension_value, double multiplier_value, int dependent_dimension_id, int x_dimension_offset_id, int y_dimension_offset_id, Picture picture)
		{
			this.start_shape_id = start_shape_id;
			this.end_shape_id = end_shape_id;
			// No range check: an int that is not a member becomes an unnamed enum value, which no
			// branch handles.
			this.dimension_type = (Dimension.dimension_types)dimension_type;
			this.start_segment_id = start_segment_id;
			this.start_segment_position = start_segment_position_value;
			this.end_segment_id = end_segment_id;
			this.end_segment_position = end_segment_position_value;
			this.dimension_value = dimension_value;
			this.multiplier_value = multiplier_value;
			this.dependent_dimension_id = dependent_dimension_id;
			this.picture = picture;
			this.x_dimension_offset_id = x_dimension_offset_id;
			this.y_dimension_offset_id = y_dimension_offset_id;
		}

		/// <summary>
		/// Computes the raw measurement for the type, scales it, then adds the dependent
		/// dimension's amount.
		/// </summary>
		public double Calculate_dimension_amount()
		{
			// Stays 0 when dimension_type matches no branch.
			double measurement = 0.0;
			if (this.dimension_type == Dimension.dimension_types.dimension_amount)
			{
				measurement = this.dimension_value;
			}
			else
			{
				if (this.dimension_type == Dimension.dimension_types.dimension_along_segments)
				{
					// Path length on the start shape between the two segments and positions;
					// end_shape_id is not read here.
					measurement = this.picture.shape_list[this.start_shape_id].Get_segment_lengths(this.start_segment_id, this.end_segment_id, this.start_segment_position, this.end_segment_position);
				}
				else if (this.dimension_type == Dimension.dimension_types.dimension_between_points)
				{
					// A NaN position means "the whole segment or shape" instead of a point on it;
					// a segment id of zero then means the whole shape.
					if (!double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						// Both positions given: straight distance between the two points on their
						// segments.
						measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position), this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position));
					}
					else if (double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						// The start is not a point: segment id zero measures from the whole start
						// shape, otherwise from the whole start segment, to the end point.
						if (this.start_segment_id == 0)
						{
							measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id], this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position));
						}
						else
						{
							measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id], this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position));
						}
					}
					else if (!double.IsNaN(this.start_segment_position) & double.IsNaN(this.end_segment_position))
					{
						// Mirror of the case above, with the end as the whole shape or segment and
						// the start as the point.
						if (this.end_segment_id == 0)
						{
							measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position), this.picture.shape_list[this.end_shape_id]);
						}
						else
						{
							measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position), this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id]);
						}
					}
					else if (!(this.start_segment_id == 0) & !(this.end_segment_id == 0))
					{
						// Both positions NaN, so the segment ids decide; both nonzero measures
						// segment to segment.
						measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id], this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id]);
					}
					else if (this.start_segment_id == 0 & !(this.end_segment_id == 0))
					{
						// Start whole shape, end whole segment.
						measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id], this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id]);
					}
					else if (!(this.start_segment_id == 0) & this.end_segment_id == 0)
					{
						measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id], this.picture.shape_list[this.end_shape_id]);
					}
					else
					{
						// Both segment ids zero: shape to shape.
						measurement = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id], this.picture.shape_list[this.end_shape_id]);
					}
				}
				else if (this.dimension_type == Dimension.dimension_types.horizontal_dimension)
				{
					if (!double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						// When both ends lie on one shape, the result is that shape's full width
						// and the positions are not used.
						if (this.start_shape_id == this.end_shape_id)
						{
							PointD X = this.picture.shape_list[this.start_shape_id].Get_rightmost_point();
							PointD Y = this.picture.shape_list[this.end_shape_id].Get_leftmost_point();
							// Rightmost x minus leftmost x of the one shape, since start and end
							// shape ids are equal.
							measurement = X.X - Y.X;
						}
						else
						{
							PointD[] X = new PointD[]
							{
								this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position),
								this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position)
							};
							// Two proportional points: width is greatest x minus least x, so the
							// result is never negative.
							measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
						}
					}
					else if (double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						if (this.start_segment_id == 0)
						{
							Shape shape = this.picture.shape_list[this.start_shape_id];
							PointD Y = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position);
							// The span covers the whole shape and the point, e.g. a shape from x=2
							// to 5 with the point at 8 gives 6.
							PointD[] X = new PointD[]
							{
								shape.Get_rightmost_point(),
								shape.Get_leftmost_point(),
								Y
							};
							measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
						}
						else
						{
							Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
							PointD Y = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position);
							PointD[] X = new PointD[]
							{
								segment.Get_rightmost_point(0.0, 1.0),
								segment.Get_leftmost_point(0.0, 1.0),
								Y
							};
							// Positions 0.0 to 1.0 take the whole segment, so the span covers the
							// segment's x extent and the point.
							measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
						}
					}
					else if (!double.IsNaN(this.start_segment_position) & double.IsNaN(this.end_segment_position))
					{
						// Here the end is the whole shape or segment and the start is the point;
						// the span over both comes out the same whichever end is which.
						if (this.end_segment_id == 0)
						{
							Shape shape = this.picture.shape_list[this.end_shape_id];
							PointD Y = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position);
							PointD[] X = new PointD[]
							{
								shape.Get_rightmost_point(),
								shape.Get_leftmost_point(),
								Y
							};
							measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
						}
						else
						{
							Segment segment = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
							PointD Y = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position);
							PointD[] X = new PointD[]
							{
								segment.Get_rightmost_point(0.0, 1.0),
								segment.Get_leftmost_point(0.0, 1.0),
								Y
							};
							measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
						}
					}
					else if (!(this.start_segment_id == 0) & !(this.end_segment_id == 0))
					{
						// Four extremes, two per segment, so the width runs from the least x of
						// either segment to the greatest, across any gap or overlap.
						Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
						Segment segment2 = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
						PointD[] X = new PointD[]
						{
							segment.Get_rightmost_point(0.0, 1.0),
							segment.Get_leftmost_point(0.0, 1.0),
							segment2.Get_rightmost_point(0.0, 1.0),
							segment2.Get_leftmost_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
					}
					else if (this.start_segment_id == 0 & !(this.end_segment_id == 0))
					{
						Shape shape = this.picture.shape_list[this.start_shape_id];
						Segment segment = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
						PointD[] X = new PointD[]
						{
							shape.Get_rightmost_point(),
							shape.Get_leftmost_point(),
							segment.Get_rightmost_point(0.0, 1.0),
							segment.Get_leftmost_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
					}
					else if (!(this.start_segment_id == 0) & this.end_segment_id == 0)
					{
						Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
						Shape shape = this.picture.shape_list[this.end_shape_id];
						PointD[] X = new PointD[]
						{
							shape.Get_rightmost_point(),
							shape.Get_leftmost_point(),
							segment.Get_rightmost_point(0.0, 1.0),
							segment.Get_leftmost_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
					}
					else
					{
						// Both ends are whole shapes: from the least x of either shape to the
						// greatest.
						Shape shape = this.picture.shape_list[this.start_shape_id];
						Shape shape2 = this.picture.shape_list[this.end_shape_id];
						PointD[] X = new PointD[]
						{
							shape.Get_rightmost_point(),
							shape.Get_leftmost_point(),
							shape2.Get_rightmost_point(),
							shape2.Get_leftmost_point()
						};
						measurement = Calculation.Greatest_x(X).X - Calculation.Least_x(X).X;
					}
				}
				else if (this.dimension_type == Dimension.dimension_types.vertical_dimension)
				{
					// Mirrors the horizontal branch with y in place of x, and highest and lowest
					// in place of rightmost and leftmost.
					if (!double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						// Same-shape case gives the full height of the shape, ignoring positions.
						if (this.start_shape_id == this.end_shape_id)
						{
							PointD X = this.picture.shape_list[this.start_shape_id].Get_highest_point();
							PointD Y = this.picture.shape_list[this.end_shape_id].Get_lowest_point();
							// Highest y minus lowest y of the one shape.
							measurement = X.Y - Y.Y;
						}
						else
						{
							PointD[] X = new PointD[]
							{
								this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position),
								this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position)
							};
							measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
						}
					}
					else if (double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
					{
						if (this.start_segment_id == 0)
						{
							Shape shape = this.picture.shape_list[this.start_shape_id];
							PointD Y = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position);
							PointD[] X = new PointD[]
							{
								shape.Get_highest_point(),
								shape.Get_lowest_point(),
								Y
							};
							measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
						}
						else
						{
							Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
							PointD Y = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position);
							PointD[] X = new PointD[]
							{
								segment.Get_highest_point(0.0, 1.0),
								segment.Get_lowest_point(0.0, 1.0),
								Y
							};
							measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
						}
					}
					else if (!double.IsNaN(this.start_segment_position) & double.IsNaN(this.end_segment_position))
					{
						if (this.end_segment_id == 0)
						{
							Shape shape = this.picture.shape_list[this.end_shape_id];
							PointD Y = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position);
							PointD[] X = new PointD[]
							{
								shape.Get_highest_point(),
								shape.Get_lowest_point(),
								Y
							};
							measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
						}
						else
						{
							Segment segment = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
							PointD Y = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position);
							PointD[] X = new PointD[]
							{
								segment.Get_highest_point(0.0, 1.0),
								segment.Get_lowest_point(0.0, 1.0),
								Y
							};
							measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
						}
					}
					else if (!(this.start_segment_id == 0) & !(this.end_segment_id == 0))
					{
						// From the least y of the two segments to the greatest.
						Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
						Segment segment2 = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
						PointD[] X = new PointD[]
						{
							segment.Get_highest_point(0.0, 1.0),
							segment.Get_lowest_point(0.0, 1.0),
							segment2.Get_highest_point(0.0, 1.0),
							segment2.Get_lowest_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
					}
					else if (this.start_segment_id == 0 & !(this.end_segment_id == 0))
					{
						Shape shape = this.picture.shape_list[this.start_shape_id];
						Segment segment = this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id];
						PointD[] X = new PointD[]
						{
							shape.Get_highest_point(),
							shape.Get_lowest_point(),
							segment.Get_highest_point(0.0, 1.0),
							segment.Get_lowest_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
					}
					else if (!(this.start_segment_id == 0) & this.end_segment_id == 0)
					{
						Segment segment = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id];
						Shape shape = this.picture.shape_list[this.end_shape_id];
						PointD[] X = new PointD[]
						{
							shape.Get_highest_point(),
							shape.Get_lowest_point(),
							segment.Get_highest_point(0.0, 1.0),
							segment.Get_lowest_point(0.0, 1.0)
						};
						measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
					}
					else
					{
						// Both ids zero: the vertical extent across both shapes.
						Shape shape = this.picture.shape_list[this.start_shape_id];
						Shape shape2 = this.picture.shape_list[this.end_shape_id];
						PointD[] X = new PointD[]
						{
							shape.Get_highest_point(),
							shape.Get_lowest_point(),
							shape2.Get_highest_point(),
							shape2.Get_lowest_point()
						};
						measurement = Calculation.Greatest_y(X).Y - Calculation.Least_y(X).Y;
					}
				}
			}
			// Added after scaling, so the dependent amount is not multiplied or divided.
			double dependent_amount = 0.0;
			// Chained dimensions recurse; a cycle through dependent ids would not terminate.
			if (this.dependent_dimension_id != 0)
			{
				dependent_amount = this.picture.dimension_list[this.dependent_dimension_id].Calculate_dimension_amount();
			}
			double multiplier;
			// Division takes precedence over the multiplier. Each call advances division_index, so
			// repeated calls return successive fractions: with 3 divisions, 1/4, 2/4, 3/4, and
			// beyond that fractions above one.
			if (this.total_division_number != 0)
			{
				this.division_index++;
				multiplier = Convert.ToDouble(this.division_index) / Convert.ToDouble(this.total_division_number + 1);
			}
			else if (double.IsNaN(this.multiplier_value))
			{
				// NaN marks an unset multiplier, taken as 1 so the raw measurement passes through
				// unchanged.
				multiplier = 1.0;
			}
			else
			{
				multiplier = this.multiplier_value;
			}
			// E.g. measurement 10, multiplier 0.5 and a dependent amount of 3 give 0.5 × 10 + 3 =
			// 8.
			return multiplier * measurement + dependent_amount;
		}

		/// <summary>
		/// Derives the point the measurement reaches; only fully specified segment-to-segment cases
		/// yield coordinates, others stay NaN before offsets.
		/// </summary>
		public PointD Calculate_dimension_point()
		{
			// NaN coordinates mark that no branch below placed the point.
			PointD result = new PointD(double.NaN, double.NaN);
			// Each branch needs both segment ids nonzero and both positions set, so each end is an
			// actual point on a segment.
			if (this.dimension_type == Dimension.dimension_types.dimension_between_points & !(this.start_segment_id == 0) & !(this.end_segment_id == 0) & !double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
			{
				// The straight line from the start point to the end point, along which the amount
				// is placed.
				Segment segment = new Segment(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position), this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position));
				// The amount is computed here and may advance division_index as a side effect.
				double amount = this.Calculate_dimension_amount();
				double distance = Calculation.Calculate_distance(this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_proportional_point(this.start_segment_position), this.picture.shape_list[this.end_shape_id].segment_list[this.end_segment_id].Get_proportional_point(this.end_segment_position));
				// Fraction of the straight distance, e.g. amount 3 over distance 12 places the
				// point a quarter of the way.
				double proportion_amount = amount / distance;
				// The proportion exceeds 1 when the amount is larger than the distance, for
				// example once a dependent amount is added.
				result = segment.Get_proportional_point(proportion_amount);
			}
			else if (this.dimension_type == Dimension.dimension_types.dimension_along_segments & !(this.start_segment_id == 0) & !(this.end_segment_id == 0) & !double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
			{
				// Along segments, the amount becomes a fraction of the path length on the start
				// shape and then a point on that path.
				double amount = this.Calculate_dimension_amount();
				double proportion_amount;
				// Avoids dividing by a zero path length when the amount is zero.
				if (amount == 0.0)
				{
					proportion_amount = 0.0;
				}
				else
				{
					double segment_lengths = this.picture.shape_list[this.start_shape_id].Get_segment_lengths(this.start_segment_id, this.end_segment_id, this.start_segment_position, this.end_segment_position);
					// E.g. amount 5 over a path of 20 gives 0.25.
					proportion_amount = amount / segment_lengths;
				}
				// The path lies on the start shape; end_shape_id is not read.
				result = this.picture.shape_list[this.start_shape_id].Get_proportional_point(this.start_segment_id, this.end_segment_id, this.start_segment_position, this.end_segment_position, proportion_amount);
			}
			else if (this.dimension_type == Dimension.dimension_types.horizontal_dimension & !(this.start_segment_id == 0) & !(this.end_segment_id == 0) & !double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
			{
				double amount = this.Calculate_dimension_amount();
				// X is the leftmost x of the start segment between the two positions plus the
				// amount; the end shape is not read.
				result.X = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_leftmost_point(this.start_segment_position, this.end_segment_position).X + amount;
				// Takes the first y returned where the shape crosses that x.
				result.Y = this.picture.shape_list[this.start_shape_id].Get_y_coordinate(result.X, this.start_segment_id, this.end_segment_id, this.start_segment_position, this.end_segment_position)[0];
			}
			else if (this.dimension_type == Dimension.dimension_types.vertical_dimension & !(this.start_segment_id == 0) & !(this.end_segment_id == 0) & !double.IsNaN(this.start_segment_position) & !double.IsNaN(this.end_segment_position))
			{
				double amount = this.Calculate_dimension_amount();
				// Y is the lowest y of the start segment between the positions plus the amount; X
				// is the first x the start shape has at that height.
				result.Y = this.picture.shape_list[this.start_shape_id].segment_list[this.start_segment_id].Get_lowest_point(this.start_segment_position, this.end_segment_position).Y + amount;
				result.X = this.picture.shape_list[this.start_shape_id].Get_x_coordinate(result.Y, this.start_segment_id, this.end_segment_id, this.start_segment_position, this.end_segment_position)[0];
			}
			// Offset dimensions shift the point; adding to NaN coordinates leaves them NaN.
			if (this.x_dimension_offset_id != 0)
			{
				// Each offset dimension's own amount call may advance that dimension's
				// division_index as well.
				result.X += this.picture.dimension_list[this.x_dimension_offset_id].Calculate_dimension_amount();
			}
			if (this.y_dimension_offset_id != 0)
			{
				result.Y += this.picture.dimension_list[this.y_dimension_offset_id].Calculate_dimension_amount();
			}
			return result;
		}

		/// <summary>
		/// A dimension with start shape zero is a template bound to the given shape for this call
		/// only, then reset to zero.
		/// </summary>
		public double Calculate_dimension_amount(int shape_id)
		{
			// shape_id is read only when start_shape_id is zero.
			double result = 0.0;
			if (this.start_shape_id == 0)
			{
				// Both ends go to the same shape, so horizontal and vertical dimensions with both
				// positions set take the same-shape branch and give that shape's full width or
				// height.
				this.start_shape_id = shape_id;
				this.end_shape_id = shape_id;
				result = this.Calculate_dimension_amount();
				// Resetting to zero keeps the dimension a template, so the next call can bind a
				// different shape.
				this.start_shape_id = 0;
				this.end_shape_id = 0;
			}
			else
			{
				// Already bound to a shape: shape_id is ignored.
				result = this.Calculate_dimension_amount();
			}
			return result;
		}

		/// <summary>
		/// Same temporary binding as the amount overload.
		/// </summary>
		public PointD Calculate_dimension_point(int shape_id)
		{
			// Default value, replaced on both paths below.
			PointD result = new PointD();
			if (this.start_shape_id == 0)
			{
				this.start_shape_id = shape_id;
				this.end_shape_id = shape_id;
				result = this.Calculate_dimension_point();
				this.start_shape_id = 0;
				this.end_shape_id = 0;
			}
			else
			{
				result = this.Calculate_dimension_point();
			}
			return result;
		}
	}
}
