/*
 * Exercises the 2D geometry library: Matrix_Pair transforms, Segment kinds (line, circular arc,
 * circle, elliptical arc), and Shape as a closed path of segments keyed from 1. It also covers run
 * insertion into Segment_List and Dimension_List, and Picture, which sizes, places and copies
 * shapes from dimensions in Calculate_shape_positions. Polygon and Rectangle build the closed
 * shapes most tests start from, and Near compares points to six decimal places. Expected values
 * are worked by hand from the simple coordinates used.
 */
using System;
using WeltaRia.Geometry2D;
using Xunit;

namespace WeltaRia.Geometry2D.Tests
{
    public class GeometryTests
    {
        /// <summary>
        /// xUnit rounds both values to 6 decimal places before comparing, which absorbs
        /// floating-point error from trigonometry.
        /// </summary>
        static void Near(double x, double y, PointD p)
        {
            Assert.Equal(x, p.X, 6);
            Assert.Equal(y, p.Y, 6);
        }

        static PointD P(double x, double y) => new PointD(x, y);

        // Closed path of lines keyed from 1, as the shape's methods expect.
        static Shape Polygon(params PointD[] corners)
        {
            var shape = new Shape();
            for (int i = 0; i < corners.Length; i++)
                shape.segment_list.Add(i + 1, new Segment(corners[i], corners[(i + 1) % corners.Length]));
            return shape;
        }

        /// <summary>
        /// Corners run counterclockwise from (x,y), so segments 1 to 4 are bottom, right, top and
        /// left. The top (segment 3) runs from (x+w,y+h) back to (x,y+h).
        /// </summary>
        static Shape Rectangle(double x, double y, double w, double h) =>
            Polygon(P(x, y), P(x + w, y), P(x + w, y + h), P(x, y + h));

        [Fact]
        public void Matrix_pair_rotates_scales_and_translates_about_points_and_maps_back()
        {
            var pair = new Matrix_Pair();
            // A quarter turn about (1,1): (2,1) lies at offset (1,0), which turns to (0,1), giving
            // (1,2).
            pair.Add_rotation(Math.PI / 2, P(1, 1));
            Near(1, 2, pair.Transform_point(P(2, 1)));
            // Transforms apply in the order added: (1,2) scaled by 2 and 3 about the origin is
            // (2,6), then moved by (1,-1) to (3,5). The inverse undoes all three back to (2,1).
            pair.Add_scale(2, 3, P(0, 0));
            pair.Add_translation(1, -1);
            Near(3, 5, pair.Transform_point(P(2, 1)));
            Near(2, 1, pair.Inverse_transform_point(P(3, 5)));
        }

        [Fact]
        public void Matrix_pair_reflects_across_a_sloped_line()
        {
            var pair = new Matrix_Pair();
            // Reflecting across y = x + 2 maps (x,y) to (y-2, x+2), so (0,0) goes to (-2,2), while
            // a point on the line stays put.
            pair.Add_reflection(P(0, 2), P(1, 3));   // y = x + 2
            Near(-2, 2, pair.Transform_point(P(0, 0)));
            Near(1, 3, pair.Transform_point(P(1, 3)));
        }

        [Fact]
        public void Line_segment_has_its_ends_length_points_and_crossings()
        {
            // A 3-4-5 line: length 5, midpoint (1.5,2), and at x = 1.5 its y is 2. x = 5 lies past
            // its end at x = 3, so there is no crossing.
            var line = new Segment(P(0, 0), P(3, 4));
            Assert.Equal(Segment.segment_types.line, line.Get_segment_type());
            Near(0, 0, line.Get_start_point());
            Near(3, 4, line.Get_end_point());
            Assert.Equal(5, line.Get_length(), 9);
            Near(1.5, 2, line.Get_proportional_point(0.5));
            Assert.Equal(new[] { 2.0 }, Array.ConvertAll(line.Get_y_coordinate(1.5, 0, 1), v => Math.Round(v, 9)));
            Assert.Empty(line.Get_y_coordinate(5, 0, 1));
            // Proportions outside 0 to 1 are rejected.
            Assert.Throws<ArgumentException>(() => line.Get_proportional_point(1.5));
        }

        [Fact]
        public void Circular_arc_finds_its_inner_top_and_only_the_crossings_on_the_arc()
        {
            // Upper half circle of radius 2 about the origin, from (-2,0) over the top to (2,0).
            var arc = new Segment(P(-2, 0), P(2, 0), Math.PI, true);
            // Radius 2, so the half circle's length is 2π. At y = 1 the crossings satisfy x² + 1 =
            // 4, giving ±√3 with the left one first. y = -1 is below the arc and has no crossing.
            Assert.Equal(Segment.segment_types.circular_arc, arc.Get_segment_type());
            Near(0, 0, arc.Get_center_point());
            Assert.Equal(2 * Math.PI, arc.Get_length(), 9);
            Near(0, 2, arc.Get_proportional_point(0.5));
            Near(0, 2, arc.Get_highest_point(0, 1));   // the top lies inside the arc
            Near(-2, 0, arc.Get_lowest_point(0, 1));   // the bottom does not: an end point is used
            // Height runs from the end points at y = 0 to the top at y = 2; width spans x = -2 to
            // 2.
            Assert.Equal(2, arc.Get_height(0, 1), 9);
            Assert.Equal(4, arc.Get_width(0, 1), 9);
            var xs = arc.Get_x_coordinate(1, 0, 1);
            Assert.Equal(2, xs.Length);
            Assert.Equal(-Math.Sqrt(3), xs[0], 6);
            Assert.Equal(Math.Sqrt(3), xs[1], 6);
            Assert.Empty(arc.Get_x_coordinate(-1, 0, 1));
        }

        [Fact]
        public void A_cloned_concave_arc_keeps_its_kind_and_direction()
        {
            var arc = new Segment(P(-2, 0), P(2, 0), Math.PI, false);
            // The clone must keep the arc type and the same start and end, rather than turn into a
            // line or reverse direction.
            var clone = arc.Clone();
            Assert.Equal(Segment.segment_types.circular_arc, clone.Get_segment_type());
            Near(-2, 0, clone.Get_start_point());
            Near(2, 0, clone.Get_end_point());
        }

        [Fact]
        public void An_arch_top_counts_in_the_shapes_height_and_crossings()
        {
            // A 4 by 2 box whose top edge, run from (4,2) back to (0,2), is a half circle bulging up:
            // counterclockwise along the path, which a concave arc is.
            var shape = Rectangle(0, 0, 4, 2);
            // The arc has centre (2,2) and radius 2, so it rises to y = 4. The box becomes 4 high,
            // with centre (2,2) in both directions. At y = 2, where the sides meet the arc, the
            // crossings across segments 1 to 4 are at x 0 and 4.
            shape.segment_list[3] = new Segment(P(4, 2), P(0, 2), Math.PI, false);
            Assert.Equal(4, shape.Get_height(), 6);
            Near(2, 2, shape.Get_center_point());
            Assert.Equal(new[] { 0.0, 4.0 }, Array.ConvertAll(shape.Get_y_coordinate(2, 1, 4, 0, 1), v => Math.Round(v, 6)));
        }

        [Fact]
        public void Circle_and_half_ellipse_measure_their_lengths()
        {
            // A circle of radius 2 centred at (1,1) has circumference 4π.
            Assert.Equal(4 * Math.PI, new Segment(P(1, 1), 2).Get_length(), 9);
            // Upper half of an ellipse 2 wide and 1 high each side of the origin.
            var ellipse = new Segment(P(0, 0), 1, 2, 0);
            Assert.Equal(Segment.segment_types.elliptical_arc, ellipse.Get_segment_type());
            // The half perimeter of an ellipse with semi-axes 2 and 1 is about 4.8442 (a full
            // perimeter near 9.6884), checked to 3 decimals. Its midpoint is the top, (0,1).
            Assert.Equal(4.8442, ellipse.Get_length(), 3);
            Near(0, 1, ellipse.Get_proportional_point(0.5));
        }

        [Fact]
        public void A_point_along_an_uneven_elliptical_arc_is_measured_from_its_start()
        {
            // The upper half of an ellipse 2 wide and 1 high, and its left quarter (from (-2,0) to
            // the top): half way along the quarter is a quarter of the way along the half.
            var half = new Segment(P(-2, 0), P(2, 0), Math.PI, 0, 0.5, true);
            var quarter = new Segment(P(-2, 0), P(0, 1), Math.PI / 2, Math.PI / 2, 0.5, true);
            PointD expected = half.Get_proportional_point(0.25), actual = quarter.Get_proportional_point(0.5);
            // Points along an uneven ellipse are only approximated, so the two are compared within
            // 0.01, and both are printed on failure.
            Assert.True(Calculation.Calculate_distance(expected, actual) < 0.01, expected + " " + actual);
        }

        [Fact]
        public void Shape_measures_moves_rotates_and_resizes()
        {
            // 4 by 2 gives perimeter 12 and centre (2,1). Moving by (3,1) puts the centre at
            // (5,2).
            var shape = Rectangle(0, 0, 4, 2);
            Assert.Equal(4, shape.Get_width(), 9);
            Assert.Equal(2, shape.Get_height(), 9);
            Assert.Equal(12, shape.Get_perimeter(), 9);
            Near(2, 1, shape.Get_center_point());

            shape.Translate(3, 1);
            Near(5, 2, shape.Get_center_point());
            // A quarter turn swaps width and height, and the centre stays at (5,2), so the shape
            // turns about its own centre.
            shape.Rotate(Math.PI / 2);
            Assert.Equal(2, shape.Get_width(), 6);
            Assert.Equal(4, shape.Get_height(), 6);
            Near(5, 2, shape.Get_center_point());

            // Change_width_and_height_amount sets an absolute size of 8 by 6.
            // Change_center_postion then moves the centre to the origin without changing that
            // size.
            shape.Change_width_and_height_amount(8, 6);
            shape.Change_center_postion(0, 0);
            Assert.Equal(8, shape.Get_width(), 6);
            Assert.Equal(6, shape.Get_height(), 6);
            Near(0, 0, shape.Get_center_point());
        }

        [Fact]
        public void Resize_keeps_a_fixed_size_segment_and_stretches_its_neighbours_to_meet_it()
        {
            var shape = Rectangle(0, 0, 4, 2);
            shape.segment_list[3].keep_size = true;   // top edge (4,2) -> (0,2)
            // Doubling turns the 4 by 2 box into 8 by 4, but the fixed top edge keeps its length 4
            // and lands from (6,4) to (2,4). The right side keeps its (8,0) start and bends in to
            // meet it at (6,4), and the left side starts at (2,4).
            shape.Change_width_and_height_ratio(2, 2);
            Near(6, 4, shape.segment_list[3].Get_start_point());
            Near(2, 4, shape.segment_list[3].Get_end_point());
            Near(6, 4, shape.segment_list[2].Get_end_point());
            Near(2, 4, shape.segment_list[4].Get_start_point());
            Near(8, 0, shape.segment_list[2].Get_start_point());
        }

        [Fact]
        public void Path_lengths_and_points_run_across_segments()
        {
            var shape = Rectangle(0, 0, 4, 2);
            // Half of segment 1 (2), all of segment 2 (2) and half of segment 3 (2) give 6. Half
            // way along that run is 3 units from (2,0): 2 to (4,0), then 1 up to (4,1). Proportion
            // 0 is the run's start, (2,0).
            Assert.Equal(6, shape.Get_segment_lengths(1, 3, 0.5, 0.5), 9);
            Near(4, 1, shape.Get_proportional_point(1, 3, 0.5, 0.5, 0.5));
            Near(2, 0, shape.Get_proportional_point(1, 3, 0.5, 0.5, 0));
        }

        [Fact]
        public void Join_segments_bridges_two_cut_segments_and_renumbers()
        {
            var shape = Rectangle(0, 0, 4, 2);
            // The join cuts segment 1 at its middle (2,0) and segment 3 at its middle (2,2), and
            // drops segment 2 between them. A bridge line between the cuts gets key 2 and is
            // returned, leaving 4 segments and width 2.
            int bridge = shape.Join_segments(1, 3, 0.5, 0.5, 0, 0, 1, false);
            Assert.Equal(2, bridge);
            Assert.Equal(4, shape.segment_list.Count);
            Near(2, 0, shape.segment_list[1].Get_end_point());
            Near(2, 0, shape.segment_list[2].Get_start_point());
            Near(2, 2, shape.segment_list[2].Get_end_point());
            Near(2, 2, shape.segment_list[3].Get_start_point());
            Assert.Equal(2, shape.Get_width(), 9);
        }

        [Fact]
        public void Join_segments_removes_every_segment_between_the_two()
        {
            var shape = Polygon(P(0, 0), P(4, 0), P(5, 2), P(2, 4), P(-1, 2));
            var last = shape.segment_list[5];
            // Segment 5 runs from (-1,2) to (0,0), so its middle is (-0.5,1). Segments 2 to 4 are
            // removed. The bridge takes key 2, and the same segment 5 object moves down to key 3.
            int bridge = shape.Join_segments(1, 5, 0.5, 0.5, 0, 0, 1, false);
            Assert.Equal(2, bridge);
            Assert.Equal(3, shape.segment_list.Count);
            Assert.Same(last, shape.segment_list[3]);
            Near(2, 0, shape.segment_list[2].Get_start_point());
            Near(-0.5, 1, shape.segment_list[2].Get_end_point());
        }

        [Fact]
        public void Inserting_a_segment_run_replaces_the_key_and_moves_later_segments_up()
        {
            var list = new Segment_List();
            var first = new Segment(P(0, 0), P(1, 0));
            var replaced = new Segment(P(1, 0), P(2, 0));
            var last = new Segment(P(2, 0), P(3, 0));
            list.Add(1, first); list.Add(2, replaced); list.Add(3, last);
            var run = new Segment_List();
            var a = new Segment(P(1, 0), P(1.5, 1));
            var b = new Segment(P(1.5, 1), P(2, 0));
            run.Add(1, a); run.Add(2, b);
            // Adding a list at an existing key replaces that one segment with the run. Later keys
            // shift up by the run's count minus one, so key 3 becomes 4.
            list.Add(2, run);
            Assert.Equal(4, list.Count);
            Assert.Same(first, list[1]);
            Assert.Same(a, list[2]);
            Assert.Same(b, list[3]);
            Assert.Same(last, list[4]);
        }

        [Fact]
        public void Inserting_a_dimension_run_moves_the_later_dimensions_up()
        {
            Dimension Amount(double value) =>
                new Dimension(0, 0, 0, 0, 0, double.NaN, double.NaN, value, double.NaN, 0, 0, 0, null);
            var list = new Dimension_List();
            Dimension first = Amount(1), replaced = Amount(2), third = Amount(3), last = Amount(4);
            list.Add(1, first); list.Add(2, replaced); list.Add(3, third); list.Add(4, last);
            var run = new Dimension_List();
            Dimension a = Amount(5), b = Amount(6);
            run.Add(1, a); run.Add(2, b);
            // One replaced entry becomes two, so 3 moves to 4, 4 moves to 5, and the count is 5.
            list.Add(2, run);
            Assert.Equal(5, list.Count);
            Assert.Same(first, list[1]);
            Assert.Same(a, list[2]);
            Assert.Same(b, list[3]);
            Assert.Same(third, list[4]);
            Assert.Same(last, list[5]);
        }

        [Fact]
        public void Picture_copies_a_run_of_segments_into_another_shape()
        {
            var picture = new Picture();
            var box = Rectangle(0, 0, 4, 2);
            picture.shape_list.Add(1, box);
            picture.shape_list.Add(2, Polygon(P(10, 0), P(14, 0), P(14, 2), P(12, 3), P(10, 2)));
            // The box's top edge (between its sides 2 and 4) takes the other shape's roof (its 3 and 4).
            picture.dimension_list.Add(1, new Dimension(1, 2, 2, 3, 4, 0, 1, double.NaN, double.NaN, 0, 0, 0, picture));
            picture.dimension_list.Add(2, new Dimension(1, 1, 1, 2, 4, 1, 0, double.NaN, double.NaN, 0, 0, 0, picture));
            // The copy reads the run named by dimension 1 and puts it in place of the edge named
            // by dimension 2.
            picture.segment_copy_list.Add(1, new Segment_Copy(picture) { from_dimension_id = 1, replace_dimension_id = 2 });

            // Copies and positions are worked out in this one call, after every shape, dimension
            // and copy is in place.
            picture.Calculate_shape_positions();

            Shape house = picture.shape_list[1];
            // The box's top is replaced by the two roof lines, moved from x 14..10 to x 4..0, so
            // the peak (12,3) lands at (2,3). That makes 5 segments and height 3, while the source
            // shape keeps its own 5.
            Assert.Equal(5, house.segment_list.Count);
            Near(4, 2, house.segment_list[3].Get_start_point());
            Near(2, 3, house.segment_list[3].Get_end_point());
            Near(0, 2, house.segment_list[4].Get_end_point());
            Assert.Equal(3, house.Get_height(), 6);
            Assert.Equal(5, picture.shape_list[2].segment_list.Count);
        }

        [Fact]
        public void Picture_places_shapes_by_values_and_by_a_dimension_point()
        {
            var picture = new Picture();
            var byValues = Rectangle(0, 0, 4, 2);
            var byPoint = Rectangle(0, 0, 4, 2);
            var anchor = Rectangle(20, 0, 4, 2);
            picture.shape_list.Add(1, byValues);
            picture.shape_list.Add(2, byPoint);
            picture.shape_list.Add(3, anchor);
            Dimension Amount(double value) =>
                new Dimension(0, 0, 0, 0, 0, double.NaN, double.NaN, value, double.NaN, 0, 0, 0, picture);
            picture.dimension_list.Add(1, Amount(10));
            picture.dimension_list.Add(2, Amount(-5));
            picture.dimension_list.Add(3, Amount(8));
            picture.dimension_list.Add(4, Amount(6));
            // Half way from the anchor's (20,0) corner to its (24,2) corner.
            picture.dimension_list.Add(5, new Dimension(2, 3, 3, 1, 3, 0, 0, double.NaN, 0.5, 0, 0, 0, picture));

            byValues.dimension_1_id = 1; byValues.dimension_2_id = 2;
            // Dimensions 1 to 4 give centre x 10 and y -5, width 8 and height 6, as asserted
            // below.
            byValues.dimension_3_id = 3; byValues.dimension_4_id = 4;
            byValues.position_type = Shape.position_types.centered_by_values;
            // Dimension 5 gives the centre point (22,1), half way between (20,0) and (24,2).
            // Dimension 4 gives width 6 and dimension 3 gives height 8.
            byPoint.dimension_1_id = 5; byPoint.dimension_2_id = 4; byPoint.dimension_3_id = 3;
            byPoint.position_type = Shape.position_types.centered_by_dimension;

            picture.Calculate_shape_positions();

            Near(10, -5, byValues.Get_center_point());
            Assert.Equal(8, byValues.Get_width(), 6);
            Assert.Equal(6, byValues.Get_height(), 6);
            Near(22, 1, byPoint.Get_center_point());
            Assert.Equal(6, byPoint.Get_width(), 6);
            Assert.Equal(8, byPoint.Get_height(), 6);
        }

        [Fact]
        public void Picture_centres_a_shape_up_a_vertical_dimension_of_the_frame()
        {
            // Half the frame's height up its right side (its segment 2) is (12, 3).
            var picture = new Picture();
            Shape lite = Rectangle(0, 0, 1, 1);
            picture.shape_list.Add(1, lite);
            picture.shape_list.Add(2, Rectangle(0, 0, 12, 6));
            // Dimension 1 points half way up the frame's right side, (12,0) to (12,6), which is
            // (12,3). Dimension 2's value of 2 is used for both the second and third slots.
            picture.dimension_list.Add(1, new Dimension(4, 2, 2, 2, 2, 0, 1, double.NaN, 0.5, 0, 0, 0, picture));
            picture.dimension_list.Add(2, new Dimension(0, 0, 0, 0, 0, double.NaN, double.NaN, 2, double.NaN, 0, 0, 0, picture));
            lite.dimension_1_id = 1; lite.dimension_2_id = 2; lite.dimension_3_id = 2;
            lite.position_type = Shape.position_types.centered_by_dimension;

            picture.Calculate_shape_positions();

            Near(12, 3, lite.Get_center_point());
        }

        [Fact]
        public void Picture_shares_an_unvalued_dimension_evenly_among_the_shapes_that_read_it()
        {
            // Two lites centred across a 12 wide frame's width: the first at a third, the second at two thirds.
            var picture = new Picture();
            Shape left = Rectangle(0, 0, 1, 1), right = Rectangle(0, 0, 1, 1);
            picture.shape_list.Add(1, left);
            picture.shape_list.Add(2, right);
            picture.shape_list.Add(3, Rectangle(0, 0, 12, 6));
            // Dimension 1 names the frame's bottom edge (0 to 12) but has no value, so the two
            // shapes that read it share it evenly: 12/3 puts them at x 4 and 8.
            picture.dimension_list.Add(1, new Dimension(3, 3, 3, 1, 1, 0, 0, double.NaN, double.NaN, 0, 0, 0, picture));
            foreach (double value in new[] { 3.0, 2, 4 })
                picture.dimension_list.Add(picture.dimension_list.Count + 1, new Dimension(0, 0, 0, 0, 0, double.NaN, double.NaN, value, double.NaN, 0, 0, 0, picture));
            foreach (Shape lite in new[] { left, right })
            {
                lite.dimension_1_id = 1; lite.dimension_2_id = 2; lite.dimension_3_id = 3; lite.dimension_4_id = 4;
                lite.position_type = Shape.position_types.centered_by_values;
            }

            picture.Calculate_shape_positions();

            Near(4, 3, left.Get_center_point());
            Near(8, 3, right.Get_center_point());
            Assert.Equal(2, right.Get_width(), 6);
        }

        [Fact]
        public void Picture_places_the_shape_under_its_highest_key_too()
        {
            var picture = new Picture();
            Shape only = Rectangle(0, 0, 4, 2);
            // With one shape, key 1 is also the highest key, and it must still be placed.
            picture.shape_list.Add(1, only);
            foreach (double value in new[] { 10.0, -5, 8, 6 })
                picture.dimension_list.Add(picture.dimension_list.Count + 1, new Dimension(0, 0, 0, 0, 0, double.NaN, double.NaN, value, double.NaN, 0, 0, 0, picture));
            only.dimension_1_id = 1; only.dimension_2_id = 2; only.dimension_3_id = 3; only.dimension_4_id = 4;
            only.position_type = Shape.position_types.centered_by_values;

            picture.Calculate_shape_positions();

            Near(10, -5, only.Get_center_point());
            Assert.Equal(8, only.Get_width(), 6);
        }

        [Fact]
        public void A_point_past_the_end_of_a_diagonal_line_is_as_far_from_it_as_from_that_end()
        {
            // (13, 9) is within the line's height but its foot on the line lies past (10, 10).
            Assert.Equal(Math.Sqrt(10), Calculation.Calculate_distance(P(13, 9), new Segment(P(0, 0), P(10, 10))), 6);
        }
    }
}
