/*
 * Models a 2D outline as a ring of segments held in segment_list under keys 1 to Count, and
 * measures or reshapes it through those segments. Bounding-box queries ask every segment for its
 * extreme point and keep the overall extreme. Length, coordinate and point-along-span queries walk
 * a range of keys, clipping the first and last segment at positions from 0 to 1. Edits work in one
 * of three ways: reshaping single segments with Change_dimension, rebuilding the list under new
 * keys in Join_segments, or appending scale, rotation and translation entries to each segment's
 * transformation_matrices. The resizing and moving edits measure the bounding box before they
 * change anything.
 */
using System;
using System.Collections.Generic;
using System.Linq;
namespace WeltaRia.Geometry2D
{
    public class Shape
    {
        /// <summary>
        /// Labels how a shape is placed; the methods of this class store it but never branch on it.
        /// </summary>
        public enum position_types
        {
            centered_on_point, centered_by_values, height_by_points,
            width_by_points,
            height_and_width_by_points,
            height_and_width_only,
            // Picture's name for a shape centered on the point that its first dimension gives.
            centered_by_dimension = centered_on_point,
        }

        /// <summary>
        /// The five dimension ids and two positions are plain state that no method of this class
        /// reads or writes. Clone therefore copies them, and the shape built by Add_surround leaves
        /// them at their defaults.
        /// </summary>
        public int m_dimension_1_id, m_dimension_2_id, m_dimension_3_id, m_dimension_4_id, m_dimension_5_id;
        public float m_dimension_1_position, m_dimension_2_position;
        public position_types m_position_type;
        /// <summary>
        /// Holds the running total of every angle passed to Rotate; the turn itself is stored in
        /// each segment's transformation_matrices.
        /// </summary>
        public double m_rotation_angle;
        /// <summary>
        /// Segments are read by keys 1 to Count. Change_width_and_height_ratio treats key Count and
        /// key 1 as neighbours, and Join_segments renumbers the keys from 1 with no gaps.
        /// </summary>
        public Segment_List segment_list = new Segment_List();
        /// <summary>
        /// Each property reads and writes its public field directly, so both routes change the same
        /// state.
        /// </summary>
        public int dimension_1_id { get { return m_dimension_1_id; } set { m_dimension_1_id = value; } }
        public float dimension_1_position { get { return m_dimension_1_position; } set { m_dimension_1_position = value; } }
        public int dimension_2_id { get { return m_dimension_2_id; } set { m_dimension_2_id = value; } }
        public float dimension_2_position { get { return m_dimension_2_position; } set { m_dimension_2_position = value; } }
        public int dimension_3_id { get { return m_dimension_3_id; } set { m_dimension_3_id = value; } }
        public int dimension_4_id { get { return m_dimension_4_id; } set { m_dimension_4_id = value; } }
        public int dimension_5_id { get { return m_dimension_5_id; } set { m_dimension_5_id = value; } }
        public position_types position_type { get { return m_position_type; } set { m_position_type = value; } }
        public double rotation_angle { get { return m_rotation_angle; } set { m_rotation_angle = value; } }

        public Shape()
        {
        }

        public Shape Clone()
        {
            // The placing fields are copied as they are; the segments are cloned one by one.
            Shape shape = (Shape)MemberwiseClone();
            // MemberwiseClone is shallow. Without this line the copy would share the original's
            // Segment_List object, and a segment added or removed through one shape would show in
            // the other.
            shape.segment_list = segment_list.Clone();
            return shape;
        }

        public void Dispose()
        {
        }

        /// <summary>
        /// Asks every segment for its highest point over its full range (positions 0 to 1) and
        /// returns the one with the greatest Y. The lowest, leftmost and rightmost getters follow
        /// the same pattern with their own axis and comparison.
        /// </summary>
        public PointD Get_highest_point()
        {
            PointD[] highest_points = new PointD[segment_list.Values.Count];
            int shape_index = 0;
            foreach (Segment segment in segment_list.Values)
            {
                highest_points[shape_index] = segment.Get_highest_point(0,1);
                shape_index++;
            }
            PointD[] highest_points_array = highest_points;
            return WeltaRia.Geometry2D.Calculation.Greatest_y(highest_points_array);
        }

        public PointD Get_lowest_point()
        {
            PointD[] lowest_points = new PointD[segment_list.Values.Count];
            int shape_index = 0;
            foreach (Segment segment in segment_list.Values)
            {
                lowest_points[shape_index] = segment.Get_lowest_point(0, 1);
                shape_index++;
            }
            PointD[] lowest_points_array = lowest_points;
            return WeltaRia.Geometry2D.Calculation.Least_y(lowest_points_array);
        }

        public PointD Get_leftmost_point()
        {
            PointD[] leftmost_points = new PointD[segment_list.Values.Count];
            int shape_index = 0;
            foreach (Segment segment in segment_list.Values)
            {
                leftmost_points[shape_index] = segment.Get_leftmost_point(0,1);
                shape_index++;
            }
            PointD[] leftmost_points_array = leftmost_points;
            return WeltaRia.Geometry2D.Calculation.Least_x(leftmost_points_array);
        }

        public PointD Get_rightmost_point()
        {
            PointD[] rightmost_points = new PointD[segment_list.Values.Count];
            int shape_index = 0;
            foreach (Segment segment in segment_list.Values)
            {
                rightmost_points[shape_index] = segment.Get_rightmost_point(0,1);
                shape_index++;
            }
            PointD[] rightmost_points_array = rightmost_points;
            return WeltaRia.Geometry2D.Calculation.Greatest_x(rightmost_points_array);
        }

        /// <summary>
        /// Returns the middle of the bounding box, not a centroid: with Y from -2 to 6 and X from 1
        /// to 5 the result is (3, 2). Each call rescans every segment four times.
        /// </summary>
        public PointD Get_center_point()
        {
            PointD point = new PointD();
            point.Y = (Get_highest_point().Y + Get_lowest_point().Y) / 2;
            point.X = (Get_leftmost_point().X + Get_rightmost_point().X) / 2;
            return point;
        }

        /// <summary>
        /// Gives the bounding-box height, e.g. a highest Y of 6 minus a lowest Y of -2 gives 8;
        /// Get_width works the same way along X.
        /// </summary>
        public double Get_height()
        {
            PointD highest_point = Get_highest_point();
            PointD lowest_point = Get_lowest_point();
            return highest_point.Y - lowest_point.Y;
        }

        public double Get_width()
        {
            PointD rightmost_point = Get_rightmost_point();
            PointD leftmost_point = Get_leftmost_point();
            return rightmost_point.X - leftmost_point.X;
        }

        /// <summary>
        /// Measures the path from a position on the start segment to a position on the end segment,
        /// where positions run from 0 at a segment's start to 1 at its end. For start key 2 at 0.5
        /// and end key 4 at 0.25, it adds key 2 from 0.5 to 1, key 4 from 0 to 0.25, and all of key
        /// 3.
        /// </summary>
        public double Get_segment_lengths(int start_segment_index, int end_segment_index, double start_point_position, double end_point_position)
        {
            double length = 0;
            // On a single segment only the part between the two positions counts.
            if (start_segment_index == end_segment_index)
            {
                length = this.segment_list[start_segment_index].Get_partial_length(start_point_position, end_point_position);
            }
            else
            {
                length = this.segment_list[start_segment_index].Get_partial_length(start_point_position, 1);
                length += this.segment_list[end_segment_index].Get_partial_length(0, end_point_position);
                // Only keys strictly between the two ends are added whole. When the start key is
                // above the end key, this loop adds nothing and only the two partial pieces count.
                for (int current_segment_index = start_segment_index + 1; current_segment_index < end_segment_index;
                    current_segment_index++)
                {
                    length += this.segment_list[current_segment_index].Get_length();
                }
            }
            return length;
        }

        /// <summary>
        /// Adds up every segment's full length in whatever order Values yields them.
        /// </summary>
        public double Get_perimeter()
        {
            double length = 0;
            foreach (Segment segment in this.segment_list.Values)
            {
                length += segment.Get_length();
            }
            return length;
        }

        public double Get_area()
        {
            return 0;
        }

        /// <summary>
        /// Collects the X values where the span between the given positions crosses the horizontal
        /// line at y_coordinate. Room is reserved for two hits per segment, and only the first two
        /// values a segment returns are kept. The filled slots are then copied into an exactly
        /// sized array, so keys 2 to 4 reserve 6 slots, and hits of 2, 0 and 1 give a result of
        /// length 3.
        /// </summary>
        public double[] Get_x_coordinate(double y_coordinate, int start_segment_index, int end_segment_index, double start_segment_position, double end_segment_postion)
        {

            int total_number_of_segments = end_segment_index - start_segment_index + 1;
            double[] x_coordinates = new double[2 * total_number_of_segments];
            int current_x_index = 0;
            for (int current_segment_index = start_segment_index; current_segment_index <= end_segment_index; current_segment_index++)
            {
                double current_start_position;
                double current_end_position;
                // Only the first segment starts partway and only the last ends partway; the
                // segments between them are searched over 0 to 1.
                if (current_segment_index == start_segment_index)
                {
                    current_start_position = start_segment_position;
                }
                else
                {
                    current_start_position = 0;
                }

                if (current_segment_index == end_segment_index)
                {
                    current_end_position = end_segment_postion;
                }
                else
                {
                    current_end_position = 1;
                }

                double[] current_x_coordinates = segment_list[current_segment_index].Get_x_coordinate(y_coordinate, current_start_position, current_end_position);
                if (current_x_coordinates.GetLength(0) >= 1)
                {
                    x_coordinates[current_x_index] = current_x_coordinates[0];
                    current_x_index++;
                    if (current_x_coordinates.GetLength(0) == 2)
                    {
                        x_coordinates[current_x_index] = current_x_coordinates[1];
                        current_x_index++;
                    }
                }

            }
            double[] final_x_coordinates = new double[current_x_index];
            for (int i = 0; i <= current_x_index - 1; i++)
                final_x_coordinates[i] = x_coordinates[i];

            return final_x_coordinates;
        }

        /// <summary>
        /// Mirrors Get_x_coordinate for the vertical line at x_coordinate and returns Y values in
        /// segment order, at most two per segment.
        /// </summary>
        public double[] Get_y_coordinate(double x_coordinate, int start_segment_index, int end_segment_index, double start_segment_position, double end_segment_position)
        {
            int total_number_of_segments = end_segment_index - start_segment_index + 1;
            double[] y_coordinates = new double[2 * total_number_of_segments];
            int current_y_index = 0;
            for (int current_segment_index = start_segment_index; current_segment_index <= end_segment_index; current_segment_index++)
            {
                double current_start_position;
                double current_end_position;
                double[] current_y_coordinates;
                if (current_segment_index == start_segment_index)
                {
                    current_start_position = start_segment_position;
                }
                else
                {
                    current_start_position = 0;
                }

                if (current_segment_index == end_segment_index)
                {
                    current_end_position = end_segment_position;
                }
                else
                {
                    current_end_position = 1;
                }

                current_y_coordinates = segment_list[current_segment_index].Get_y_coordinate(x_coordinate, current_start_position, current_end_position);

                if (current_y_coordinates.GetLength(0) >= 1)
                {
                    y_coordinates[current_y_index] = current_y_coordinates[0];
                    current_y_index++;
                    if (current_y_coordinates.GetLength(0) == 2)
                    {
                        y_coordinates[current_y_index] = current_y_coordinates[1];
                        current_y_index++;
                    }
                }
            }
            double[] final_y_coordinates = new double[current_y_index];
            for (int i = 0; i <= current_y_index - 1; i++)
                final_y_coordinates[i] = y_coordinates[i];
            return final_y_coordinates;
        }

        /// <summary>
        /// Finds the point a given fraction along the span's length, e.g. 0.3 of a span 10 long
        /// lies 3 from the start. The loop walks the segments and adds each one's clipped length
        /// until the total reaches that target. A fraction of 0 or less skips the loop and returns
        /// the point at the start position.
        /// </summary>
        public PointD Get_proportional_point(int start_segment_index, int end_segment_index, double start_point_position, double end_point_position, double segment_list_position)
        {
            double length_from_point_1_to_stip_value = segment_list_position * Get_segment_lengths(start_segment_index, end_segment_index, start_point_position, end_point_position);
            double length_from_point_1_to_current_point = 0;
            // This starting value is returned unchanged when the loop never runs.
            PointD final_point = this.segment_list[start_segment_index].Get_proportional_point(start_point_position);

            int segment_index = start_segment_index;
            while (length_from_point_1_to_current_point < length_from_point_1_to_stip_value)
            {
                double total_length_of_current_segment;
                // Each segment's counted length matches Get_segment_lengths: clipped at the start
                // position on the first key, at the end position on the last key, and whole in
                // between.
                if (start_segment_index == end_segment_index)
                {
                    total_length_of_current_segment = segment_list[segment_index].Get_partial_length(start_point_position, end_point_position);
                }
                else
                {
                    if (segment_index == start_segment_index)
                    {
                        total_length_of_current_segment = segment_list[segment_index].Get_partial_length(start_point_position, 1);
                    }
                    else
                    {
                        if (segment_index == end_segment_index)
                        {
                            total_length_of_current_segment = segment_list[segment_index].Get_partial_length(0, end_point_position);
                        }
                        else
                        {
                            total_length_of_current_segment = segment_list[segment_index].Get_length();
                        }
                    }
                }

                double length_upto_which_point_to_be_found_in_current_segment = length_from_point_1_to_stip_value - length_from_point_1_to_current_point;
                // The target falls inside this segment. Its position is measured from the
                // segment's own start, so on the first segment the length before
                // start_point_position is added back. The sum is then divided by the whole segment
                // length, treating positions as fractions of length. Example: with 2 already
                // walked, a target of 3 and a 5-long segment that is not the first, the position
                // is (1 + 0) / 5 = 0.2.
                if (length_upto_which_point_to_be_found_in_current_segment <= total_length_of_current_segment)
                {
                    double total_length_of_segment = segment_list[segment_index].Get_length();
                    double length_upto_the_start_point = 0;
                    if (segment_index == start_segment_index)
                    {
                        length_upto_the_start_point = segment_list[segment_index].Get_partial_length(0, start_point_position);
                    }
                    double position = (length_upto_which_point_to_be_found_in_current_segment + length_upto_the_start_point) / total_length_of_segment;
                    final_point = segment_list[segment_index].Get_proportional_point(position);
                }
                // Adding the counted length even after a hit brings the total to at least the
                // target, which ends the loop.
                length_from_point_1_to_current_point += total_length_of_current_segment;
                segment_index++;
            }
            return final_point;
        }

        /// <summary>
        /// Trims two segments at the given positions and bridges the gap with a new segment. It
        /// then drops the segments lying between them, renumbers the list from 1, and returns the
        /// new key of the bridging segment.
        /// </summary>
        public int Join_segments(int segment_1_index, int segment_2_index, double segment_1_position, double segment_2_position, double sweep_angle, double start_angle, double height_to_width, bool convex)
        {
            PointD segment_1_intersection_point = new PointD();
            PointD segment_2_intersection_point = new PointD();
            // With one key, the segment is reshaped to run between its two positions, and the
            // bridge then runs from its new end back to its new start.
            if (segment_1_index == segment_2_index)
            {
                Segment segment = this.segment_list[segment_1_index];
                segment.Change_dimension(segment.Get_start_point(), segment.Get_end_point(), segment.Get_proportional_point(segment_1_position), segment.Get_proportional_point(segment_2_position));


                segment_1_intersection_point = segment.Get_end_point();
                segment_2_intersection_point = segment.Get_start_point();
            }
            else
            {
                // The first segment is cut to end at its position and the second is cut to start
                // at its position; the bridge runs from the first cut point to the second.
                Segment segment_1 = this.segment_list[segment_1_index];
                segment_1_intersection_point = segment_1.Get_proportional_point(segment_1_position);
                segment_1.Change_dimension(segment_1.Get_start_point(), segment_1.Get_end_point(), segment_1.Get_start_point(), segment_1_intersection_point);
                this.segment_list[segment_1_index] = segment_1;

                Segment segment_2 = this.segment_list[segment_2_index];
                PointD segment_2_start_point = segment_2.Get_proportional_point(segment_2_position);
                segment_2.Change_dimension(segment_2.Get_start_point(), segment_2.Get_end_point(), segment_2_start_point, segment_2.Get_end_point());
                this.segment_list[segment_2_index] = segment_2;
                segment_2_intersection_point = segment_2_start_point;
            }

            Segment joining_segment;
            // Any height-to-width ratio other than 1 gives an elliptical bridge. A ratio of 1
            // gives a circular arc when sweep_angle is positive and a straight line otherwise, so
            // a zero or negative sweep with a ratio of 1 always yields a line.
            if (height_to_width != 1)
            {
                joining_segment = new Segment(segment_1_intersection_point, segment_2_intersection_point, sweep_angle, start_angle, height_to_width, convex);
            }
            else if (sweep_angle > 0)
            {
                joining_segment = new Segment(segment_1_intersection_point, segment_2_intersection_point, sweep_angle, convex);
            }
            else
            {
                joining_segment = new Segment(segment_1_intersection_point, segment_2_intersection_point);
            }

            // Taken before the removals because Count shrinks as keys are removed. The removals
            // and the renumbering pass below must still visit every key the list had before.
            int original_segment_list_count = segment_list.Count;
            int current_segment_index;
            // In the ordered case only keys strictly between the two are dropped: with 6 segments,
            // keys 2 and 5 remove 3 and 4. Equal keys drop nothing.
            if (segment_1_index <= segment_2_index)
            {
                for (current_segment_index = 1; current_segment_index <= original_segment_list_count; current_segment_index++)
                {
                    if (current_segment_index > segment_1_index & current_segment_index < segment_2_index)
                    {
                        this.segment_list.Remove(current_segment_index);
                    }
                }
            }
            else
            {
                // In the wrapped case the join crosses from the end of the ring back to its start,
                // so keys below segment_2_index and above segment_1_index are dropped. With 6
                // segments, keys 5 and 2 remove 1 and 6.
                for (current_segment_index = 1; current_segment_index <= original_segment_list_count; current_segment_index++)
                {
                    if (current_segment_index < segment_2_index | current_segment_index > segment_1_index)
                    {
                        this.segment_list.Remove(current_segment_index);
                    }
                }
            }

            Segment_List new_segment_list = new Segment_List();
            int new_segment_index = 0;
            int return_index = 0;
            for (current_segment_index = 1; current_segment_index <= original_segment_list_count; current_segment_index++)
            {
                // Since & binds tighter than |, this reads as (ordered and at segment_2_index) or
                // (wrapped and just after segment_1_index). The bridge goes in before the
                // surviving segment at that key. Joining 2 to 5 in 6 segments maps 1→1, 2→2,
                // bridge→3, 5→4 and 6→5, and returns 3.
                if ((segment_1_index <= segment_2_index & current_segment_index == segment_2_index | segment_1_index > segment_2_index & current_segment_index == segment_1_index + 1))
                {
                    new_segment_index += 1;
                    new_segment_list.Add(new_segment_index, joining_segment);
                    return_index = new_segment_index;
                }
                // Keys removed above are skipped (Contains, as the indexer wraps Count + 1 to key
                // 1), so the new list has no gaps and starts again at 1.
                if (this.segment_list.Contains(current_segment_index))
                {
                    new_segment_index += 1;
                    new_segment_list.Add(new_segment_index, this.segment_list[current_segment_index]);
                }
            }
            // The field is pointed at a new object, so a caller still holding the previous list
            // sees it with the dropped keys removed but not renumbered.
            this.segment_list = new_segment_list;
            return return_index;
        }

        /// <summary>
        /// Builds total_number_of_arcs three-point arcs that trace the ellipse backwards from its
        /// end angle, each covering an equal share of the sweep. The arcs are keyed 1 to n and
        /// passed to segment_list.Add under the ellipse's key. A sweep of 90 split into 3 gives 30
        /// per arc, and the first arc runs from the end angle through end - 15 to end - 30.
        /// </summary>
        public void Split_ellipse_into_into_circular_arcs(int ellipse_index, int total_number_of_arcs)
        {
            Segment ellipse = this.segment_list[ellipse_index];
            double arc_sweep_angle = ellipse.Get_sweep_angle() / total_number_of_arcs;
            Segment_List arc_list = new Segment_List();

            double current_angle = ellipse.end_angle;
            PointD previous_point = ellipse.Get_point_at_unit_angle(current_angle);

            for (int current_number_of_arcs = 0; current_number_of_arcs < total_number_of_arcs; current_number_of_arcs++)
            {
                PointD middle_point = ellipse.Get_point_at_unit_angle(current_angle - arc_sweep_angle / 2);
                PointD end_point = ellipse.Get_point_at_unit_angle(current_angle - arc_sweep_angle);
                arc_list[current_number_of_arcs + 1] = new Segment(previous_point, middle_point, end_point, ellipse.convex_bool);
                current_angle -= arc_sweep_angle;
                previous_point.X = end_point.X;
                previous_point.Y = end_point.Y;
            }
            this.segment_list.Add(ellipse_index, arc_list);
        }

        public void Restore_circular_arcs_to_ellipse(int start_segment_index, int end_segment_index)
        {
        }

        public void Change_dimension(PointD old_point_1, PointD old_point_2, PointD new_point_1, PointD new_point_2 )
        {
            foreach (Segment segment in this.segment_list.Values)
            {
            }
        }

        public void Change_arc_sweep_angle(int segment_index, double angle_change_amount)
        {
        }

        /// <summary>
        /// Scales the shape by the two factors about the origin, then repairs the segments flagged
        /// keep_size. Free lines get a scale entry about (0, 0). Other free segment types have
        /// their endpoints moved to X times width_amount and Y times height_amount.
        /// </summary>
        public void Change_width_and_height_ratio(double width_amount, double height_amount)
        {
            PointD point = new PointD(0, 0);
            foreach (Segment segment in this.segment_list.Values)
            {
                if (segment.keep_size == false)
                {
                    if (segment.Get_segment_type() == Segment.segment_types.line)
                    {
                        segment.transformation_matrices.Add_scale(width_amount, height_amount, point);
                    }
                    else
                    {
                        PointD segment_start_point = segment.Get_start_point();
                        PointD segment_end_point = segment.Get_end_point();
                        PointD new_segment_start_point = new PointD();
                        new_segment_start_point.X = segment_start_point.X * width_amount;
                        new_segment_start_point.Y = segment_start_point.Y * height_amount;

                        PointD new_segment_end_point = new PointD();
                        new_segment_end_point.X = segment_end_point.X * width_amount;
                        new_segment_end_point.Y = segment_end_point.Y * height_amount;

                        segment.Change_dimension(segment_start_point, segment_end_point, new_segment_start_point, new_segment_end_point);
                    }
                }
            }
            // Kept segments are visited by key, with key Count treated as the one before 1 and key
            // 1 as the one after Count, so the ring closes.
            for (int segment_index = 1; segment_index <= this.segment_list.Count; segment_index++)
            {
                bool neighbouring_segment_keeps_full_size = false;
                // A kept segment is moved only when neither of its neighbours is kept as well.
                if (this.segment_list[segment_index].keep_size)
                {
                    if (segment_index == 1)
                    {
                        if (this.segment_list[this.segment_list.Count].keep_size)
                        {
                            neighbouring_segment_keeps_full_size = true;
                        }
                    }
                    else if (this.segment_list[segment_index - 1].keep_size)
                    {
                        neighbouring_segment_keeps_full_size = true;
                    }
                    if (segment_index == this.segment_list.Count)
                    {
                        if (this.segment_list[1].keep_size)
                        {
                            neighbouring_segment_keeps_full_size = true;
                        }
                    }
                    else if (this.segment_list[segment_index + 1].keep_size)
                    {
                        neighbouring_segment_keeps_full_size = true;
                    }

                    // Moves the kept segment so its center lands where scaling would have put it
                    // without changing its size. A center of (3, 1) with width_amount 2 and
                    // height_amount 1 goes to (6, 1), a translation of (3, 0).
                    if (neighbouring_segment_keeps_full_size == false)
                    {
                        PointD translation_point = new PointD();
                        translation_point.X = this.segment_list[segment_index].Get_center_point().X * width_amount;
                        translation_point.Y = this.segment_list[segment_index].Get_center_point().Y * height_amount;
                        this.segment_list[segment_index].transformation_matrices.Add_translation(translation_point.X - this.segment_list[segment_index].Get_center_point().X, translation_point.Y - this.segment_list[segment_index].Get_center_point().Y);
                    }
                    // Each free neighbour is reshaped to meet the kept segment: the previous one
                    // now ends at the kept segment's start point, and the next one starts at its
                    // end point.
                    if (segment_index == 1)
                    {
                        if (this.segment_list[this.segment_list.Count].keep_size == false)
                        {
                            this.segment_list[this.segment_list.Count].Change_dimension(this.segment_list[this.segment_list.Count].Get_start_point(), this.segment_list[this.segment_list.Count].Get_end_point(), this.segment_list[this.segment_list.Count].Get_start_point(), this.segment_list[1].Get_start_point());
                        }
                    }
                    else if (this.segment_list[segment_index - 1].keep_size == false)
                    {
                        this.segment_list[segment_index - 1].Change_dimension(this.segment_list[segment_index - 1].Get_start_point(), this.segment_list[segment_index - 1].Get_end_point(), this.segment_list[segment_index - 1].Get_start_point(), this.segment_list[segment_index].Get_start_point());
                    }
                    if (segment_index == this.segment_list.Count)
                    {
                        if (this.segment_list[1].keep_size == false)
                        {
                            this.segment_list[1].Change_dimension(this.segment_list[1].Get_start_point(), this.segment_list[1].Get_end_point(), this.segment_list[segment_index].Get_end_point(), this.segment_list[1].Get_end_point());
                        }
                    }
                    else if (this.segment_list[segment_index + 1].keep_size == false)
                    {
                        this.segment_list[segment_index + 1].Change_dimension(this.segment_list[segment_index + 1].Get_start_point(), this.segment_list[segment_index + 1].Get_end_point(), this.segment_list[segment_index].Get_end_point(), this.segment_list[segment_index + 1].Get_end_point());
                    }
                }
            }
        }

        /// <summary>
        /// Turns target sizes into factors, e.g. a width of 4 made 10 gives 2.5. A zero current
        /// width or height makes the factor infinite or NaN instead of throwing.
        /// </summary>
        public void Change_width_and_height_amount(double new_width_amount, double new_height_amount)
        {
            double width_ratio = new_width_amount / Get_width();
            double height_ratio = new_height_amount / Get_height();
            Change_width_and_height_ratio(width_ratio, height_ratio);
        }

        /// <summary>
        /// For each segment, offset_array[segment_index] gives the offset of the segment being
        /// reshaped and the next entry that of the segment after it. Each pass reshapes the middle
        /// segment of a three-segment window to run between the two intersection points, then
        /// slides the window forward one key.
        /// </summary>
        public void Change_width_and_height_by_offsets(double[] offset_array)
        {
            double previous_offset = offset_array[offset_array.GetLength(0) - 1];
            PointD segment_1_start_point = this.segment_list[offset_array.GetLength(0) - 1].Get_start_point();
            PointD segment_1_end_point = this.segment_list[offset_array.GetLength(0) - 1].Get_end_point();

            PointD segment_2_start_point = this.segment_list[0].Get_start_point();
            PointD segment_2_end_point = this.segment_list[0].Get_end_point();

            for (int segment_index = 1; segment_index <= this.segment_list.Count; segment_index++)
            {
                double latter_offset = offset_array[segment_index];
                PointD intersection_point_1 = WeltaRia.Geometry2D.Calculation.Calculate_intersection_of_lines_with_offsets(segment_1_start_point, segment_1_end_point, segment_2_start_point, segment_2_end_point, previous_offset, latter_offset);

                PointD segment_3_start_point = this.segment_list[segment_index + 1].Get_start_point();
                PointD segment_3_end_point = this.segment_list[segment_index + 1].Get_end_point();

                double next_offset = offset_array[segment_index + 1];
                PointD intersection_point_2 = WeltaRia.Geometry2D.Calculation.Calculate_intersection_of_lines_with_offsets(segment_2_start_point, segment_2_end_point, segment_3_start_point, segment_3_end_point, latter_offset, next_offset);

                this.segment_list[segment_index].Change_dimension(segment_2_start_point, segment_2_end_point, intersection_point_1, intersection_point_2);
                previous_offset = 0;
                segment_1_start_point = segment_2_start_point;
                segment_1_end_point = segment_2_end_point;
                segment_2_start_point = segment_3_start_point;
                segment_2_end_point = segment_3_end_point;
            }
        }

        /// <summary>
        /// Offsets keys from start to end in order. Each call reads the endpoints that the previous
        /// call just wrote to their shared neighbour, so the order of calls matters.
        /// </summary>
        public void Offset_segments(int start_segment_id, int end_segment_id, double offset_amount)
        {
            for (int segment_index = start_segment_id; segment_index <= end_segment_id; segment_index++)
            {
                Offset_segment(segment_index, offset_amount);
            }
        }

        /// <summary>
        /// Moves one segment's line by offset_amount while its neighbours' lines stay at offset 0.
        /// The previous neighbour is cut to end at point_1, the segment runs from point_1 to
        /// point_2, and the next neighbour starts at point_2, so the joints stay shared.
        /// </summary>
        public void Offset_segment(int segment_id, double offset_amount)
        {
            PointD segment_1_start_point = this.segment_list[segment_id - 1].Get_start_point();
            PointD segment_1_end_point = this.segment_list[segment_id - 1].Get_end_point();

            PointD segment_2_start_point = this.segment_list[segment_id].Get_start_point();
            PointD segment_2_end_point = this.segment_list[segment_id].Get_end_point();

            PointD segment_3_start_point = this.segment_list[segment_id + 1].Get_start_point();
            PointD segment_3_end_point = this.segment_list[segment_id + 1].Get_end_point();

            PointD point_1 = WeltaRia.Geometry2D.Calculation.Calculate_intersection_of_lines_with_offsets(segment_1_start_point, segment_1_end_point, segment_2_start_point, segment_2_end_point, 0, offset_amount);
            PointD point_2 = WeltaRia.Geometry2D.Calculation.Calculate_intersection_of_lines_with_offsets(segment_2_start_point, segment_2_end_point, segment_3_start_point, segment_3_end_point, offset_amount, 0);
            this.segment_list[segment_id - 1].Change_dimension(segment_1_start_point, segment_1_end_point, segment_1_start_point, point_1);
            this.segment_list[segment_id].Change_dimension(segment_2_start_point, segment_2_end_point, point_1, point_2);
            this.segment_list[segment_id + 1].Change_dimension(segment_3_start_point, segment_3_end_point, point_2, segment_3_end_point);
        }

        /// <summary>
        /// Translates by the gap between the target and the current bounding-box center, so a
        /// center of (2, 3) moved to (5, 1) shifts by (3, -2).
        /// </summary>
        public void Change_center_postion(double x_center_postion_value, double y_center_postion_value)
        {
            PointD existing_center_postiion_value = Get_center_point();
            Translate(x_center_postion_value - existing_center_postiion_value.X, y_center_postion_value - existing_center_postiion_value.Y);
        }

        /// <summary>
        /// Builds a copy holding only a clone of the segments, so its placement fields keep their
        /// defaults. The copy is resized to this shape's width and height less twice offset_value,
        /// e.g. 10 by 6 with an offset of 1 becomes 8 by 4. It is then shifted by offset_value on
        /// both axes.
        /// </summary>
        public Shape Add_surround(double offset_value)
        {
            Shape new_shape = new Shape();
            new_shape.segment_list = this.segment_list.Clone();
            new_shape.Change_width_and_height_amount(Get_width() - 2 * offset_value, Get_height() - 2 * offset_value);
            new_shape.Translate(offset_value, offset_value);
            return new_shape;
        }

        /// <summary>
        /// The center is taken once before the loop so every segment turns about the same point;
        /// rotation_angle only records the sum.
        /// </summary>
        public void Rotate(double angle)
        {
            PointD center_point = Get_center_point();
            foreach (Segment segment in this.segment_list.Values)
            {
                segment.transformation_matrices.Add_rotation(angle, center_point);
            }
            rotation_angle += angle;
        }

        /// <summary>
        /// Appends the same translation to every segment without measuring anything, so the order
        /// in which segments are visited does not matter.
        /// </summary>
        public void Translate(double horizontal_amount, double veticle_amount)
        {
            foreach (Segment segment in this.segment_list.Values)
            {
                segment.transformation_matrices.Add_translation(horizontal_amount,veticle_amount);

            }
        }

        public void Add_contained_shape(Shape shape)
        {
        }

        public void Add_division()
        {
        }

        public void Set_distance(int shape_id, int division_id, Division_Distance distance)
        {
        }

        public void Set_anchor_point()
        {
        }
        private void Remove_contained_shape(Shape shape, int division_id)
        {
        }
        private void Remove_joints()
        {
        }
        private void Calculate_anchor_points()
        {
        }
        private void Adjust_contained_shapes_to_anchor_points()
        {
        }
        private void Set_joints()
        {
        }
    }
}
