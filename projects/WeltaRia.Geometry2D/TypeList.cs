/*
 * Computes 2D geometry on points, segments and shapes: distances, angles, slopes, intersections of
 * offset lines and segment intersections. Shape distances come from scanning every segment in each
 * shape's segment_list and keeping the minimum. Segment distances come from point-to-segment
 * distances at the endpoints, plus sampled points on arcs. Arc work happens in the segment's own
 * frame: Inverse_transform_point maps a point there, Calculate_angle from the origin gives a unit
 * angle, and Get_point_at_unit_angle maps that angle back to a point on the arc. Intersections are
 * solved in closed form for infinite lines and full circles, then Validate_solutions filters the
 * candidates.
 */
using System;


namespace WeltaRia.Geometry2D
{
    public class Anchor_Point
    {
        public Anchor_Point()
        {

        }
    }

    /// <summary>
    /// The parameterless constructor is the only instance member; every calculation below is
    /// static, so callers need no instance and no state is kept between calls.
    /// </summary>
    public class Calculation
    {
        public Calculation()
        {
        }

        /// <summary>
        /// Plain Euclidean distance, for example (0,0) and (3,4) give sqrt(9 + 16) = 5.
        /// </summary>
        public static double Calculate_distance(PointD point_1, PointD point_2)
        {
            return Math.Sqrt(Math.Pow(point_1.X - point_2.X, 2) + Math.Pow(point_1.Y - point_2.Y, 2));
        }

        /// <summary>
        /// Returns the smallest of the distances to the two endpoints and to the segment's
        /// interior. Lines use a perpendicular projection. Arcs sample the arc point that has the
        /// same unit angle as the query point, and elliptical arcs may also probe along one axis.
        /// </summary>
        public static double Calculate_distance(PointD point, Segment segment)
        {
            if (segment.Get_segment_type() == Segment.segment_types.line)
            {
                PointD start_pt = segment.Get_start_point();
                PointD end_pt = segment.Get_end_point();
                // Both endpoint distances are taken from the unrounded endpoints, before the
                // rounding below touches the coordinates.
                double distance_to_start_point = Calculate_distance(point, start_pt);
                double distance_to_end_point = Calculate_distance(point, end_pt);
                double distance_to_line = 0;

                // round zeros as 1.633e-32,  and other rounding thing will cause this bug
                start_pt.X = Math.Round(start_pt.X, 9);
                start_pt.Y = Math.Round(start_pt.Y, 9);
                end_pt.X = Math.Round(end_pt.X, 9);
                end_pt.Y = Math.Round(end_pt.Y, 9);

                // The perpendicular formula is used only when the point's perpendicular foot lies
                // strictly between the endpoints. Otherwise the nearest endpoint is the answer, so
                // the end distance here only stands in and the final minimum picks the nearer end.
                if (((point.X - start_pt.X) * (end_pt.X - start_pt.X) + (point.Y - start_pt.Y) * (end_pt.Y - start_pt.Y)) > 0 &
                    ((point.X - end_pt.X) * (start_pt.X - end_pt.X) + (point.Y - end_pt.Y) * (start_pt.Y - end_pt.Y)) > 0)
                {
                    // The perpendicular distance is the distance to the start times the sine of
                    // the angle between start→point and start→end. Example: start (0,0), end
                    // (4,0), point (2,3). Both dot products above are 8, so the foot lies between
                    // the ends. The angles are 0.983 and 0, and |√13 · sin 0.983| = 3.0, so the
                    // method returns 3.
                    double epsilon = Math.Abs(Calculate_angle(start_pt, point) - Calculate_angle(start_pt, end_pt));
                    distance_to_line = Math.Abs(distance_to_start_point * Math.Sin(epsilon));
                }
                else
                {
                    distance_to_line = distance_to_end_point;
                }
                // The endpoint distances are folded in too, so the result never exceeds the
                // distance to the nearer endpoint even when the perpendicular branch ran.
                return Math.Min(Math.Min(distance_to_start_point, distance_to_end_point), distance_to_line);
            }
            else
            {
                // Arc branch: endpoint distances use the original, untransformed query point.
                double distance_to_start_point = Calculate_distance(point, segment.Get_start_point());
                double distance_to_end_point = Calculate_distance(point, segment.Get_end_point());

                // Origin of the segment's own frame, used both as the apex for the angle and as
                // the centre for the inside test below.
                PointD x_plus = new PointD(0, 0);

                // Only the transformed point is used to choose an angle and to test whether the
                // point lies inside the unit curve. All distances still use the original point.
                PointD new_point = segment.Inverse_transform_point(point);

                // Calculate_angle returns a value in [0, 2π), so the range check below compares
                // against start_angle and end_angle on that scale.
                double angle = Calculate_angle(x_plus, new_point);

                // Comparisons are strict: a point whose angle falls outside the arc's angular
                // span, or exactly on its bounds, is measured to the endpoints only.
                if (segment.start_angle < angle & angle < segment.end_angle)
                {
                    PointD point_at_angle = new PointD();
                    // For a circular arc, the point at the same unit angle lies on the ray from
                    // the centre through the query point, which makes it the nearest arc point on
                    // that ray.
                    point_at_angle = segment.Get_point_at_unit_angle(angle);
                    double distance_to_arc = Calculate_distance(point, point_at_angle);

                    // The extra axis probe runs only for elliptical arcs, and only when the
                    // transformed point lies inside the unit circle.
                    if ((segment.Get_segment_type() == Segment.segment_types.elliptical_arc) & Calculate_distance(x_plus, new_point) < 1)
                    {
                        // The height-to-width ratio picks the probe axis: below 1 the gaps are
                        // measured vertically at the point's X, otherwise horizontally at the
                        // point's Y.
                        if (segment.height_to_width_ratio < 1)
                        {
                            double distance_to_vertical_leg = double.MaxValue;

                            // Each y value the segment returns at point.X (arguments 0 and 1 as
                            // given) yields a vertical gap, and the smallest gap is kept. An empty
                            // array leaves double.MaxValue, which the minimum below then ignores.
                            double[] y_coordinates = segment.Get_y_coordinate(point.X, 0, 1);

                            foreach (double y_coordinate in y_coordinates)
                            {
                                double y_value = (double)y_coordinate;
                                double difference = Math.Abs(y_value - point.Y);
                                distance_to_vertical_leg = Math.Min(difference, distance_to_vertical_leg);
                            }
                            return Math.Min(Math.Min(Math.Min(distance_to_start_point, distance_to_end_point), distance_to_arc), distance_to_vertical_leg);
                        }
                        else
                        {
                            double distance_to_horizontal_leg = double.MaxValue;

                            // Mirror of the vertical probe: x values at point.Y give horizontal
                            // gaps.
                            double[] x_coordinates = segment.Get_x_coordinate(point.Y, 0, 1);

                            foreach (double x_coordinate in x_coordinates)
                            {
                                double x_value = (double)x_coordinate;
                                double difference = Math.Abs(x_value - point.X);
                                distance_to_horizontal_leg = Math.Min(difference, distance_to_horizontal_leg);
                            }
                            return Math.Min(Math.Min(Math.Min(distance_to_start_point, distance_to_end_point), distance_to_arc), distance_to_horizontal_leg);
                        }
                    }
                    else return Math.Min(Math.Min(distance_to_start_point, distance_to_end_point), distance_to_arc);
                }
                else return Math.Min(distance_to_start_point, distance_to_end_point);
            }
        }

        /// <summary>
        /// Delegates with the arguments swapped so both argument orders share one implementation.
        /// </summary>
        public static double Calculate_distance(Segment segment, PointD point)//calculates distance from a point to a Segment
        {
            return (Calculate_distance(point, segment));
        }

        /// <summary>
        /// Reduces segment-to-segment distance to point-to-segment distances at the four endpoints.
        /// Each case that involves an arc adds a fifth sample taken on the arc, and two elliptical
        /// arcs use a one-dimensional search instead.
        /// </summary>
        public static double Calculate_distance(Segment segment_1, Segment segment_2)
        {
            // Every branch below overwrites this value; the branch for two elliptical arcs returns
            // its own result directly.
            double minimum_distance = 0;

            //calculate distance between lines
            if (segment_1.Get_segment_type() == Segment.segment_types.line)
            {
                if (segment_2.Get_segment_type() == Segment.segment_types.line)
                {
                    // Two lines: the minimum over each endpoint measured against the other
                    // segment.
                    double dist_1 = Calculate_distance(segment_1.Get_start_point(), segment_2);
                    double dist_2 = Calculate_distance(segment_1.Get_end_point(), segment_2);
                    double dist_3 = Calculate_distance(segment_2.Get_start_point(), segment_1);
                    double dist_4 = Calculate_distance(segment_2.Get_end_point(), segment_1);

                    minimum_distance = Math.Min(dist_1, Math.Min(dist_2, Math.Min(dist_3, dist_4)));
                }
                else
                {
                    double dist_1 = Calculate_distance(segment_1.Get_start_point(), segment_2);
                    double dist_2 = Calculate_distance(segment_1.Get_end_point(), segment_2);
                    double dist_3 = Calculate_distance(segment_2.Get_start_point(), segment_1);
                    double dist_4 = Calculate_distance(segment_2.Get_end_point(), segment_1);
                    // Direction of the line as seen in the arc's frame, taken as the angle between
                    // the line's transformed endpoints.
                    double epsilon = Calculate_angle(segment_2.Inverse_transform_point(segment_1.Get_start_point()), segment_2.Inverse_transform_point(segment_1.Get_end_point()));
                    // Rotating the line direction by +π/2 gives the normal; on a circle, the point
                    // where the radius lies along that normal is the arc point closest to or
                    // farthest from the line.
                    epsilon = Calculate_perpendicular_angle(epsilon);

                    // That arc point is measured against the line and competes with the four
                    // endpoint distances.
                    double dist_5 = Calculate_distance(segment_2.Get_point_at_unit_angle(epsilon), segment_1);

                    minimum_distance = Math.Min(dist_1, Math.Min(dist_2, Math.Min(dist_3, Math.Min(dist_4, dist_5))));
                }
            }
            else if (segment_2.Get_segment_type() == Segment.segment_types.line)
            {
                double dist_1 = Calculate_distance(segment_1.Get_start_point(), segment_2);
                double dist_2 = Calculate_distance(segment_1.Get_end_point(), segment_2);
                double dist_3 = Calculate_distance(segment_2.Get_start_point(), segment_1);
                double dist_4 = Calculate_distance(segment_2.Get_end_point(), segment_1);
                // Same sample as the line-first case, with the roles swapped: here the arc is
                // segment_1.
                double epsilon = Calculate_angle(segment_1.Inverse_transform_point(segment_2.Get_start_point()), segment_1.Inverse_transform_point(segment_2.Get_end_point()));
                epsilon = Calculate_perpendicular_angle(epsilon);
                double dist_5 = Calculate_distance(segment_1.Get_point_at_unit_angle(epsilon), segment_2);

                minimum_distance = Math.Min(dist_1, Math.Min(dist_2, Math.Min(dist_3, Math.Min(dist_4, dist_5))));
            }
            else if (segment_2.Get_segment_type() == Segment.segment_types.circular_arc)
            {
                double dist_1 = Calculate_distance(segment_1.Get_start_point(), segment_2);
                double dist_2 = Calculate_distance(segment_1.Get_end_point(), segment_2);
                double dist_3 = Calculate_distance(segment_2.Get_start_point(), segment_1);
                double dist_4 = Calculate_distance(segment_2.Get_end_point(), segment_1);

                // Angle from segment_1's centre toward segment_2's centre, both mapped into
                // segment_1's frame. For circles, the nearest points lie on the line joining the
                // centres.
                double epsilon = Calculate_angle(segment_1.Inverse_transform_point(segment_1.Get_center_point()), segment_1.Inverse_transform_point(segment_2.Get_center_point()));
                // The point on segment_1 facing segment_2's centre is measured against segment_2
                // as the fifth candidate.
                double dist_5 = Calculate_distance(segment_1.Get_point_at_unit_angle(epsilon), segment_2);

                minimum_distance = Math.Min(dist_1, Math.Min(dist_2, Math.Min(dist_3, Math.Min(dist_4, dist_5))));
            }
            else if (segment_1.Get_segment_type() == Segment.segment_types.circular_arc)
            {
                double dist_1 = Calculate_distance(segment_1.Get_start_point(), segment_2);
                double dist_2 = Calculate_distance(segment_1.Get_end_point(), segment_2);
                double dist_3 = Calculate_distance(segment_2.Get_start_point(), segment_1);
                double dist_4 = Calculate_distance(segment_2.Get_end_point(), segment_1);
                // segment_1 is the circular arc here, so the facing point is taken on segment_2,
                // toward segment_1's centre, in segment_2's frame.
                double epsilon = Calculate_angle(segment_2.Inverse_transform_point(segment_1.Get_center_point()), segment_2.Inverse_transform_point(segment_2.Get_center_point()));

                double dist_5 = Calculate_distance(segment_2.Get_point_at_unit_angle(epsilon), segment_1);

                minimum_distance = Math.Min(dist_1, Math.Min(dist_2, Math.Min(dist_3, Math.Min(dist_4, dist_5))));
            }
            else //calculation for an elliptical arc and an elliptical arc
            {
                // Both arcs are elliptical: search segment_1's proportional positions 0 to 1 for
                // the position closest to segment_2, starting from both ends and the middle.
                double low_position = 0; //position of segment's start point, is zero on a proporational position scale
                double medium_position = .5;
                double high_position = 1;

                double low_distance = Calculate_distance(segment_1.Get_proportional_point(low_position), segment_2);
                double high_distance = Calculate_distance(segment_1.Get_proportional_point(high_position), segment_2);
                double medium_distance = Calculate_distance(segment_1.Get_proportional_point(medium_position), segment_2);


                int iteration_count = 0;

                // Because the test is <=, the loop runs ellipse_approximation_points + 1 times,
                // and each pass halves the search interval.
                while (iteration_count <= segment_1.ellipse_approximation_points)
                {
                    // The half whose end is closer is kept. Example: distances 4, 3 and 1 at
                    // positions 0, 0.5 and 1. Since 4 < 1 is false, the low end moves to 0.5
                    // (distance 3) and the next midpoint is 0.75.
                    if (low_distance < high_distance)
                    {
                        high_distance = medium_distance;
                        high_position = medium_position;
                    }
                    else
                    {
                        low_distance = medium_distance;
                        low_position = medium_position;
                    }


                    medium_position = (low_position + high_position) / 2;
                    medium_distance = Calculate_distance(segment_1.Get_proportional_point(medium_position), segment_2);

                    iteration_count++;
                }

                // The minimum of the final three samples is the result.
                minimum_distance = Math.Min(Math.Min(low_distance, medium_distance), high_distance);

                return minimum_distance;
            }
            return minimum_distance;
        }

        /// <summary>
        /// Scans every segment of the shape and keeps the nearest. A shape with no segments returns
        /// double.MaxValue.
        /// </summary>
        public static double Calculate_distance(Shape shape, PointD point)
        {
            double temp_distance;

            double point_distance = double.MaxValue;

            foreach (Segment segment in shape.segment_list.Values)
            {
                temp_distance = Calculate_distance(point, segment);

                if (temp_distance < point_distance)
                {
                    point_distance = temp_distance;
                }
            }
            return point_distance;
        }

        public static double Calculate_distance(PointD point, Shape shape)//returns minimum distance from shape to PointD passed in
        {
            return (Calculate_distance(shape, point));
        }

        /// <summary>
        /// Same scan as the point case, with segment-to-segment distance per member. An empty shape
        /// returns double.MaxValue.
        /// </summary>
        public static double Calculate_distance(Shape shape, Segment segment)//calculates distance from segment to shape
        {
            double distance_to_shape;

            double segment_distance = double.MaxValue;

            foreach (Segment shape_segment in shape.segment_list.Values)
            {
                distance_to_shape = Calculate_distance(segment, shape_segment);

                if (distance_to_shape < segment_distance)
                {
                    segment_distance = distance_to_shape;
                }
            }
            return segment_distance;
        }

        public static double Calculate_distance(Segment segment, Shape shape)
        {
            return (Calculate_distance(shape, segment));
        }

        /// <summary>
        /// Compares every segment of one shape with every segment of the other, so the cost grows
        /// with the product of the two segment counts. Either shape being empty returns
        /// double.MaxValue.
        /// </summary>
        public static double Calculate_distance(Shape shape_1, Shape shape_2)
        {
            double distance;
            double minimum_distance = double.MaxValue;
            foreach (Segment segment_1 in shape_1.segment_list.Values)
            {
                foreach (Segment segment_2 in shape_2.segment_list.Values)
                {
                    distance = Calculate_distance(segment_1, segment_2);
                    if (distance < minimum_distance)
                    {
                        minimum_distance = distance;
                    }
                }
            }
            return minimum_distance;
        }

        /// <summary>
        /// Builds an offset vector where X takes the sine and Y the cosine, so angle 0 points along
        /// +Y. Example: angle π/2 and distance 2 give about (2, 0). The result is the vector
        /// itself; the point argument is not added.
        /// </summary>
        public static PointD Adjust_point(PointD point, double angle, double distance) //moves a point away from another point at a certain angle to a specific distance
        {
            PointD new_point = new PointD();
            new_point.X = Math.Sin(angle) * distance;
            new_point.Y = Math.Cos(angle) * distance;

            return new_point;
        }

        /// <summary>
        /// Direction angle from point_1 to point_2 in [0, 2π), counterclockwise from +X.
        /// Axis-aligned cases are handled explicitly so Atan never divides by zero.
        /// </summary>
        public static double Calculate_angle(PointD point_1, PointD point_2)  //calculates angle of a line past through 2 points passed in
        {
            //atan(rise/run)
            double run = point_2.X - point_1.X;
            double rise = point_2.Y - point_1.Y;
            double angle = 0;

            // Coincident points have no direction and return 0.
            if (run == 0)
            {
                if (rise == 0)
                {
                    angle = 0;
                }
                else
                {
                    if (rise > 0)
                    {   //Pi/2
                        angle = (Math.PI / 2);
                    }
                    else
                    {   //3Pi/2
                        angle = ((3 * Math.PI) / 2);
                    }
                }
            }
            else if (rise == 0)
            {
                if (run > 0)
                {
                    angle = (0);
                }
                else
                {
                    angle = (Math.PI);
                }
            }
            else if (run < 0)
            {
                // Left half-plane: Atan only covers (-π/2, π/2), so π is added. Example: run -1,
                // rise 1 gives -π/4 + π = 3π/4.
                angle = Math.Atan(rise / run) + Math.PI;
            }
            else if (rise < 0)
            {
                // Lower-right quadrant: adding 2π lifts the negative Atan into range. Example: run
                // 1, rise -1 gives 7π/4.
                angle = Math.Atan(rise / run) + 2 * Math.PI;
            }
            else
            {
                angle = Math.Atan(rise / run);
            }
            return angle;
        }

        /// <summary>
        /// Normalises the angle first, then takes the tangent except at exactly π/2 and 3π/2, which
        /// return NaN. Angles above 3π/2 take the reciprocal of the tangent.
        /// </summary>
        public static double Calculate_slope(double angle) //calculates slope where XAxis is the "independent" axis
        {
            double slope = 0;
            double normalized_angle = Normalize_angle(angle);
            // & binds tighter than |, so this reads as "below π/2, or strictly between π/2 and
            // 3π/2".
            if ((normalized_angle < (Math.PI / 2) | (Math.PI / 2) < normalized_angle & normalized_angle < ((3 * Math.PI) / 2)))
            {
                slope = Math.Tan(normalized_angle);
            }
            else if (normalized_angle == Math.PI / 2 | normalized_angle == (3 * Math.PI / 2))
            {
                slope = double.NaN;
            }
            else
            {
                slope = 1 / Math.Tan(normalized_angle);
            }
            return slope;
        }

        /// <summary>
        /// Rise over run between the two points. Equal X values give ±Infinity, and identical
        /// points give NaN, following double division.
        /// </summary>
        public static double Calculate_slope(PointD point_1, PointD point_2)
        {
            double slope = (point_1.Y - point_2.Y) / (point_1.X - point_2.X);
            return slope;
        }

        /// <summary>
        /// Intercept b from y = mx + b, solved at point_1. It inherits Infinity or NaN from a
        /// vertical slope.
        /// </summary>
        public static double Calculate_y_intercept(PointD point_1, PointD point_2)
        {
            double slope = Calculate_slope(point_1, point_2);
            double y_intercept = point_1.Y - (point_1.X * slope);
            return y_intercept;
        }

        /// <summary>
        /// Lines return their constant direction, start to end, and ignore the position. Arcs take
        /// the radial angle at the proportional position and turn it by +π/2.
        /// </summary>
        public static double Calculate_tangent_angle_at_point(Segment segment, double segment_postition)
        {
            double tangent_angle = 0;
            if (segment.Get_segment_type() == Segment.segment_types.line)
            {
                // A new PointD built from the start coordinates, so the angle is taken from start
                // to end.
                PointD leftMost = new PointD(segment.Get_start_point().X, segment.Get_start_point().Y);
                PointD rightMost = segment.Get_end_point();


                tangent_angle = Calculate_angle(leftMost, rightMost);
            }

            else
            {
                // translate point to center of system
                PointD new_point = new PointD();
                // The point at the requested proportional position, mapped into the segment's own
                // frame to match the mapped centre below.
                new_point = segment.Inverse_transform_point(segment.Get_proportional_point(segment_postition));

                tangent_angle = Calculate_angle(segment.Inverse_transform_point(segment.Get_center_point()), new_point);
                // The result is not normalised and can exceed 2π by up to π/2.
                tangent_angle = Calculate_perpendicular_angle(tangent_angle);
            }
            return tangent_angle;
        }

        /// <summary>
        /// Adds a quarter turn with no normalisation, so inputs near 2π give results above 2π.
        /// </summary>
        public static double Calculate_perpendicular_angle(double angle)
        {
            return angle + (Math.PI / 2);
        }

        public static double Normalize_angle(double angle)  //returns the angle in radians converted to where angle stays between 0, 2Pi
        {

            // The cast truncates toward zero, so one formula cannot serve both signs. Examples: 7
            // gives divisor 1 and 7 − 2π ≈ 0.717; −1 gives divisor 0 and −1 + 2π ≈ 5.283; −7 gives
            // divisor −1 and −7 + 4π ≈ 5.566.
            int divisor = (int)(angle / ((Math.PI)*2));
            if (angle < 0)
            {
                return angle + ((Math.PI) * 2) * (1 - divisor);
            }
            else
            {
                return angle - ((Math.PI) * 2) * divisor;
            }
        }

        /// <summary>
        /// Same rise-over-run formula as Calculate_slope(PointD, PointD), with the same Infinity
        /// and NaN outcomes.
        /// </summary>
        public static double Get_slope(PointD point_1, PointD point_2)
        {
            double slope = (point_1.Y - point_2.Y) / (point_1.X - point_2.X);
            return slope;
        }
        
        /// <summary>
        /// Returns the whole point, not just the coordinate. With no points, points[0] throws
        /// IndexOutOfRangeException. On ties, the strict &gt; keeps the earliest point.
        /// </summary>
        public static PointD Greatest_x(params PointD[] points)       //returns the greatest x value from a point array
        {
            PointD greatest_x_point = points[0];
            foreach(PointD point in points)
            {
                if(point.X > greatest_x_point.X)
                {
                    greatest_x_point = point;
                }
            }
            return greatest_x_point;
        }
        
        /// <summary>
        /// Same scan on Y: ties keep the earliest point, and an empty argument list throws on
        /// points[0].
        /// </summary>
        public static PointD Greatest_y(params PointD[] points)       //returns the greatest y value from a point array
        {
            PointD greatest_y_point = points[0];
            foreach (PointD point in points)
            {
                if (point.Y > greatest_y_point.Y)
                {
                    greatest_y_point = point;
                }
            }
            return greatest_y_point;
        }
        
        /// <summary>
        /// Same scan with &lt;, so the first of several equal smallest X values wins.
        /// </summary>
        public static PointD Least_x(params PointD[] points)       //returns the smallest x value from a point array
        {
            PointD least_x_point = points[0];
            foreach (PointD point in points)
            {
                if (point.X < least_x_point.X)
                {
                    least_x_point = point;
                }
            }
            return least_x_point;
        }
        
        /// <summary>
        /// Same scan with &lt; on Y, and it has the same empty-array behaviour.
        /// </summary>
        public static PointD Least_y(params PointD[] points)       //returns the smallest y value from a point array
        {
            PointD least_y_point = points[0];
            foreach (PointD point in points)
            {
                if (point.Y < least_y_point.Y)
                {
                    least_y_point = point;
                }
            }
            return least_y_point;
        }

        /// <summary>
        /// Intersects two infinite lines, each shifted by its own offset. Each offset is converted
        /// into a vertical shift of y = mx + b, or into a horizontal shift for vertical lines, and
        /// signed by the line's direction. Example: lines through (0,0)-(1,1) and (0,2)-(2,0) with
        /// zero offsets give x = −(0 − 2)/(1 + 1) = 1 and y = 1.
        /// </summary>
        public static PointD Calculate_intersection_of_lines_with_offsets(PointD line_1_point_1, PointD line_1_point_2, PointD line_2_point_1, PointD line_2_point_2, double offset_1, double offset_2)
        {
            double line_1_slope = 0;
            double temp_distance = line_1_point_1.X - line_1_point_2.X;
            
            // Rounding the run to 7 decimals treats nearly vertical lines as vertical, and the
            // slope is then NaN instead of a huge value.
            if((double)(Math.Round(temp_distance, 7)) == 0)
            {
                line_1_slope = double.NaN;
            }

            else
            {
                line_1_slope = (line_1_point_1.Y - line_1_point_2.Y) / temp_distance;
            }
            
            double line_2_slope = 0;
            temp_distance = line_2_point_1.X - line_2_point_2.X;
            

            if((double)(Math.Round(temp_distance, 7)) == 0)
            {
                line_2_slope = double.NaN;
            }

            else
            {
                line_2_slope = (line_2_point_1.Y - line_2_point_2.Y) / temp_distance;
            }

            // For a vertical line the intercept becomes NaN; the vertical branches below never
            // read that line's own intercept.
            double line_1_y_intercept = line_1_point_1.Y - (line_1_slope * line_1_point_1.X);
            double line_2_y_intercept = line_2_point_1.Y - (line_2_slope * line_2_point_1.X);

            //offset logic
            double line_1_offset = 0;
            // Vertical and horizontal lines use the offset unchanged. For horizontal lines the
            // perpendicular and vertical shifts are equal; for vertical lines it is applied to X
            // below.
            if (double.IsNaN(line_1_slope) | (Math.Round(line_1_slope,7)== 0))
            {
                line_1_offset = offset_1;
            }
            else
            {
                // Converts a perpendicular offset into the equivalent vertical shift. Example: on
                // a 45° line an offset of 1 becomes 1.414.
                line_1_offset = Calculate_vertical_offset(line_1_point_1, line_1_point_2, (Math.Abs(offset_1)));
                // a single vertical offset is the same as a verticle offsets of all points along that line (while the horizontal offsets on all points would be different)
                if (offset_1 < 0)
                {
                    line_1_offset = -1 * line_1_offset;
                }
            }
            double line_2_offset = 0;
            if (double.IsNaN(line_2_slope) | (Math.Round(line_2_slope,7) == 0))
            {
                line_2_offset = offset_2;
            }
            else
            {
                line_2_offset = Calculate_vertical_offset(line_2_point_1, line_2_point_2, (Math.Abs(offset_2)));
                // a single vertical offset is the same as a verticle offsets of all points along that line (while the horizontal offsets on all points would be different)
                if (offset_2 < 0)
                {
                    line_2_offset = -1 * line_2_offset;
                }
            }

            // Direction is +1 for left-to-right lines (or upward vertical lines) and −1 for the
            // reverse, so swapping a line's endpoints flips which side its offset moves to.
            // Coincident endpoints give 0 and cancel the offset.
            int line_1_offset_dirrection = Determine_offset_dirrection(line_1_point_1, line_1_point_2);
            int line_2_offset_dirrection = Determine_offset_dirrection(line_2_point_1, line_2_point_2);
            line_1_offset = line_1_offset_dirrection * line_1_offset;
            line_2_offset = line_2_offset_dirrection * line_2_offset;

            PointD intersection_point = new PointD();

            // Two vertical lines are rejected. Two parallel non-vertical lines reach the general
            // formula with a zero denominator and produce Infinity or NaN.
            if (Double.IsNaN(line_1_slope) & double.IsNaN(line_2_slope))
            {
                throw(new ArgumentException("The segments are both verticle, so they do not intersect."));
            }
            if (Double.IsNaN(line_1_slope))
            {

                // three incrimental changes from the original point for the vertical line: one for the slope, on for the y intercept, and one for the offset
                intersection_point.Y = ((line_2_y_intercept) - ((line_2_slope * line_1_offset)) + (line_2_offset)) + (line_2_slope * (line_1_point_1.X));
                intersection_point.X = line_1_point_1.X - line_1_offset;
                
                return intersection_point;

            }

            if (Double.IsNaN(line_2_slope))
            {
                // three incrimental changes from the original point for the vertical line: one for the slope, on for the y intercept, and one for the offset
                intersection_point.Y = (line_1_y_intercept - (line_1_slope * (line_2_offset)) + (line_1_offset) + (line_1_slope * (line_2_point_1.X)));
                intersection_point.X = line_2_point_1.X - (line_2_offset);

                return intersection_point;
              
            }

            // Solves m1·x + b1 + o1 = m2·x + b2 + o2, so x = −(b1 − b2 + o1 − o2)/(m1 − m2), and y
            // follows from substitution.
            intersection_point.Y = -((-line_2_y_intercept * line_1_slope + line_1_y_intercept * line_2_slope + line_2_slope * line_1_offset - line_1_slope * line_2_offset) / (line_1_slope - line_2_slope));
            intersection_point.X = -((line_1_y_intercept - line_2_y_intercept + line_1_offset - line_2_offset) / (line_1_slope - line_2_slope));


            return intersection_point;

            
        }

        /// <summary>
        /// Returns offset / sin(angle between the line and vertical), which equals offset / |cos θ|
        /// for a line at angle θ. Example: a horizontal line keeps the offset. A vertical line
        /// would divide by sin 0, and the caller routes vertical lines elsewhere.
        /// </summary>
        public static double Calculate_vertical_offset(PointD point_1, PointD point_2, double offset)
        {
            double angle = 0;

            // Measuring from the lower point to the higher one keeps the angle in [0, π], so the
            // two cases below cover every direction.
            if (point_1.Y <= point_2.Y)
            {
                angle = Calculate_angle(point_1, point_2);
            }
            else
            {
                angle = Calculate_angle(point_2, point_1);
            }

            double vertical_angle = 0;

            // Both branches yield |π/2 − angle|: a line at π/4 or at 3π/4 gives π/4.
            if (angle < (Math.PI / 2))
            {
                vertical_angle = (Math.PI / 2) - angle;
            }
            else
            {
                vertical_angle = angle - (Math.PI / 2);
            }

            double x = (offset/(Math.Sin(vertical_angle)));
            return x;
        }
        
        public static int Determine_offset_dirrection(PointD point_1, PointD point_2)
        {
            int dirrection = 0;
            // The X values are compared after rounding to 7 decimals, matching the vertical test
            // in the intersection method. Vertical lines then take their sign from the Y order,
            // and identical points return 0.
            if(Math.Round(point_1.X,7) == Math.Round(point_2.X,7))
            {
                if(point_1.Y > point_2.Y)
                {
                    dirrection = -1;
                }
                else if (point_1.Y < point_2.Y)
                {
                    dirrection = 1;
                }
            }
            
            else if(point_1.X > point_2.X)
            {
                dirrection = -1;
            }
            
            else if (point_1.X < point_2.X)
            {
                dirrection = 1;
            }
            
            return dirrection;
        }

        //returns an array of the points where the segments intersect
        public static PointD[] Find_intersection_points(Segment segment_1, Segment segment_2)
        {
            // Two slots: line pairs fill only the first, and circle cases fill both. Slots left
            // null, or holding NaN, are removed by Validate_solutions.
            PointD[] intersection_points = new PointD[2];

            if (segment_1.Get_segment_type() == Segment.segment_types.line & segment_2.Get_segment_type() == Segment.segment_types.line)
            {
                // Intersection of the two infinite lines through the segments, found by the
                // determinant formula. Example: (0,0)-(2,2) and (0,2)-(2,0) give a denominator of
                // 8 and the point (1,1).
                double x1 = segment_1.Get_start_point().X;
                double y1 = segment_1.Get_start_point().Y;
                double x2 = segment_1.Get_end_point().X;
                double y2 = segment_1.Get_end_point().Y;
                double x3 = segment_2.Get_start_point().X;
                double y3 = segment_2.Get_start_point().Y;
                double x4 = segment_2.Get_end_point().X;
                double y4 = segment_2.Get_end_point().Y;
                
                intersection_points[0] = new PointD();
                // Parallel lines make the shared denominator zero.
                intersection_points[0].Y = -((-((x2*y1)*y3) + x4*y1*y3 + x1*y2*y3 - x4*y2*y3 + (x2*y1)*y4 - x3*y1*y4 - x1*y2*y4 + x3*y2*y4) / ((x3 - x4)*y1 - (x1 - x2)*y3 + (-x3 + x4)*y2 + (x1 - x2)*y4));
                intersection_points[0].X = -((-(x2*x3*y1) + x2*x4*y1 + x1*x3*y2 - x1*x4*y2 + x1*x4*y3 - x2*x4*y3 - x1*x3*y4 + x2*x3*y4) / ((x3 - x4)*y1 - (x1 - x2)*y3 + (-x3 + x4)*y2 + (x1 - x2)*y4));
            }
            else if(segment_1.Get_segment_type() == Segment.segment_types.circular_arc & segment_2.Get_segment_type() == Segment.segment_types.circular_arc)
            {
                // Each circular arc is treated as a full circle of its horizontal radius about its
                // centre.
                double h1 = segment_1.Get_center_point().X;
                double k1 = segment_1.Get_center_point().Y;
                double r1 = segment_1.Get_horizontal_radius();

                double h2 = segment_2.Get_center_point().X;
                double k2 = segment_2.Get_center_point().Y;
                double r2 = segment_2.Get_horizontal_radius();

                intersection_points[0] = new PointD();
                intersection_points[1] = new PointD();

                // The two solutions differ only in the sign of the square-root term. When the
                // expression under the root is negative, Math.Sqrt returns NaN and validation
                // drops that candidate. The X formulas divide by h1 − h2.
                intersection_points[0].X = ((Math.Pow(h1,4) - 2*Math.Pow(h1,3)*h2 - Math.Pow(h2,4) + 2*h1*h2*(Math.Pow(h2,2) + Math.Pow(r1,2) - Math.Pow(r2,2)) + Math.Pow(h1,2)*(Math.Pow(k1 - k2,2) - Math.Pow(r1,2) + Math.Pow(r2,2)) - Math.Pow(h2,2)*(Math.Pow(k1 - k2,2) + (r1 - r2)*(r1 + r2)) + (k1 - k2)*Math.Sqrt(-(Math.Pow(h1 - h2,2)*(Math.Pow(h1 - h2,2) + (k1 - k2 + r1 - r2)*(k1 - k2 - r1 + r2))*(Math.Pow(h1 - h2,2) + (k1 - k2 - r1 - r2)*(k1 - k2 + r1 + r2))))))/(2*(h1 - h2)*(Math.Pow(h1 - h2,2) + Math.Pow(k1 - k2,2)));
                intersection_points[0].Y = ((Math.Pow(h1,2)*(k1 + k2) - 2*h1*h2*(k1 + k2) + Math.Pow(h2,2)*(k1 + k2) + (k1 - k2)*(Math.Pow(k1,2) - Math.Pow(k2,2) - Math.Pow(r1,2) + Math.Pow(r2,2)) - Math.Sqrt(-(Math.Pow(h1 - h2,2)*(Math.Pow(h1 - h2,2) + (k1 - k2 + r1 - r2)*(k1 - k2 - r1 + r2))*(Math.Pow(h1 - h2,2) + (k1 - k2 - r1 - r2)*(k1 - k2 + r1 + r2))))))/(2*(Math.Pow(h1 - h2,2) + Math.Pow(k1 - k2,2)));

                intersection_points[1].X = ((Math.Pow(h1,4) - 2*Math.Pow(h1,3)*h2 - Math.Pow(h2,4) + 2*h1*h2*(Math.Pow(h2,2) + Math.Pow(r1,2) - Math.Pow(r2,2)) + Math.Pow(h1,2)*(Math.Pow(k1 - k2,2) - Math.Pow(r1,2) + Math.Pow(r2,2)) - Math.Pow(h2,2)*(Math.Pow(k1 - k2,2) + (r1 - r2)*(r1 + r2)) + (-k1 + k2)*Math.Sqrt(-(Math.Pow(h1 - h2,2)*(Math.Pow(h1 - h2,2) + (k1 - k2 + r1 - r2)*(k1 - k2 - r1 + r2))*(Math.Pow(h1 - h2,2) + (k1 - k2 - r1 - r2)*(k1 - k2 + r1 + r2))))))/(2*(h1 - h2)*(Math.Pow(h1 - h2,2) + Math.Pow(k1 - k2,2)));
                intersection_points[1].Y = ((Math.Pow(h1,2)*(k1 + k2) - 2*h1*h2*(k1 + k2) + Math.Pow(h2,2)*(k1 + k2) + (k1 - k2)*(Math.Pow(k1,2) - Math.Pow(k2,2) - Math.Pow(r1,2) + Math.Pow(r2,2)) + Math.Sqrt(-(Math.Pow(h1 - h2,2)*(Math.Pow(h1 - h2,2) + (k1 - k2 + r1 - r2)*(k1 - k2 - r1 + r2))*(Math.Pow(h1 - h2,2) + (k1 - k2 - r1 - r2)*(k1 - k2 + r1 + r2))))))/(2*(Math.Pow(h1 - h2,2) + Math.Pow(k1 - k2,2)));
            }
            else if(segment_1.Get_segment_type() == Segment.segment_types.line & segment_2.Get_segment_type() == Segment.segment_types.circular_arc)
            {
                // The line through the segment's endpoints is intersected with the full circle of
                // the second segment.
                double x1 = segment_1.Get_start_point().X;
                double y1 = segment_1.Get_start_point().Y;
                double x2 = segment_1.Get_end_point().X;
                double y2 = segment_1.Get_end_point().Y;

                double h1 = segment_2.Get_center_point().X;
                double k1 = segment_2.Get_center_point().Y;
                double r1 = segment_2.Get_horizontal_radius();

                intersection_points[0] = new PointD();
                intersection_points[1] = new PointD();

                // Again the paired solutions differ by the root's sign. The X formulas divide by
                // y1 − y2, and the Y formulas divide by the squared length.
                intersection_points[0].X = ((h1*Math.Pow(x1 - x2,2)*(y1 - y2) + Math.Pow(y1 - y2,2)*(k1*(x1 - x2) + x2*y1 - x1*y2) + x1*Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2)))) - x2*Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2))))))/((Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2))*(y1 - y2));
                intersection_points[0].Y = (y1*((h1 - x2)*(x1 - x2) + k1*y1) - ((h1 - x1)*(x1 - x2) + 2*k1*y1)*y2 + k1*Math.Pow(y2,2) + Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2)))))/(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2));

                intersection_points[1].X = ((h1*Math.Pow(x1 - x2,2)*(y1 - y2) + Math.Pow(y1 - y2,2)*(k1*(x1 - x2) + x2*y1 - x1*y2) - x1*Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2)))) + x2*Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2))))))/((Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2))*(y1 - y2));
                intersection_points[1].Y = (y1*((h1 - x2)*(x1 - x2) + k1*y1) - ((h1 - x1)*(x1 - x2) + 2*k1*y1)*y2 + k1*Math.Pow(y2,2) - Math.Sqrt(-(Math.Pow(y1 - y2,2)*(Math.Pow(k1,2)*Math.Pow(x1 - x2,2) - Math.Pow(r1,2)*(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2)) - 2*k1*(x1 - x2)*(-(x2*y1) + h1*(y1 - y2) + x1*y2) + Math.Pow(h1*y1 - x2*y1 - h1*y2 + x1*y2,2)))))/(Math.Pow(x1 - x2,2) + Math.Pow(y1 - y2,2));
            }
            else if(!(segment_1.Get_segment_type() == Segment.segment_types.line & segment_2.Get_segment_type() == Segment.segment_types.elliptical_arc) &&
                !(segment_1.Get_segment_type() == Segment.segment_types.elliptical_arc & segment_2.Get_segment_type() == Segment.segment_types.circular_arc) &&
                !(segment_1.Get_segment_type() == Segment.segment_types.elliptical_arc & segment_2.Get_segment_type() == Segment.segment_types.elliptical_arc))
            {
                // A circular arc with a line, or a circular arc with an elliptical arc, is retried
                // with swapped arguments. The first pair then matches the line-and-circle branch.
                // The three excluded pairs have no formula, so their slots stay null and the
                // result is empty.
                intersection_points = Find_intersection_points(segment_2, segment_1);

            }
            // Whatever branch ran, only candidates lying on both segments are kept.
            intersection_points = Validate_solutions(segment_1, segment_2, intersection_points);
            return intersection_points;
        }

        /// <summary>
        /// Keeps candidates that are non-null, have no NaN coordinate, and lie on both segments,
        /// then compacts them in their original order. Example: [p, null] with p on both segments
        /// gives [p].
        /// </summary>
        public static PointD[] Validate_solutions(Segment segment_1, Segment segment_2, PointD[] intersection_point_array)
        {
            PointD[] valid_solutions = new PointD[intersection_point_array.Length];
            int count = 0;
            for (int i = 0; i < intersection_point_array.Length; i++)
            {
                // The null test short-circuits before any coordinate is read. The & operators bind
                // tighter than &&, so both NaN checks and both on-segment checks are always
                // evaluated together.
                if(intersection_point_array[i] != null && !double.IsNaN(intersection_point_array[i].X) & !double.IsNaN(intersection_point_array[i].Y) 
                    && segment_1.Is_point_on_segment(intersection_point_array[i]) & segment_2.Is_point_on_segment(intersection_point_array[i]))
                {
                    valid_solutions[i] = intersection_point_array[i];
                    count++;
                }
            }

            // The output is sized to exactly the number of survivors, so a caller gets an empty
            // array, not nulls, when nothing intersects.
            PointD[] out_solutions = new PointD[count];

            int index = 0;

            for (int i = 0; i < valid_solutions.Length; i++)
            {
                if (valid_solutions[i] != null)
                {
                    out_solutions[index] = valid_solutions[i];
                    index++;
                }
            }
            
            return out_solutions;
        }

        public static double[,] Matrix_multiply(double[,] A, double[,] B)
        {
                // Composes two 3×2 affine transforms for row vectors [x y 1]. Rows 0 and 1 hold
                // the linear part and row 2 the translation, so the result applies A first, then
                // B. Arrays smaller than 3×2 throw IndexOutOfRangeException.
                double[,] result = new double[3, 2];
                
                
                result[0, 0] = A[0, 0] * B[0, 0] + A[0, 1] * B[1, 0];
                result[0, 1] = A[0, 0] * B[0, 1] + A[0, 1] * B[1, 1];
                
                
                result[1, 0] = A[1, 0] * B[0, 0] + A[1, 1] * B[1, 0];
                result[1, 1] = A[1, 0] * B[0, 1] + A[1, 1] * B[1, 1];

                // A's translation is carried through B's linear part, then B's translation is
                // added. Example: A moves by (1,0), and B scales by 2 with no shift, giving a
                // translation of (2,0).
                result[2, 0] = A[2, 0] * B[0, 0] + A[2, 1] * B[1, 0] + B[2, 0];
                result[2, 1] = A[2, 0] * B[0, 1] + A[2, 1] * B[1, 1] + B[2, 1];
                
                return result;
        }
    }
}
