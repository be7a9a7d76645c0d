/*
 * An ArrayList outline whose helpers build a new line or radius segment from raw values and append
 * it, keeping drawing order.
 */
using System.Collections;

namespace WeltaRia
{
    /// <summary>An outline, as line and radius segments in drawing order.</summary>
    public partial class SegmentList : ArrayList
    {
        public void AddLineSegment(float StartX, float StartY, float EndX, float EndY)
        {
            Add(new LineSegment(StartX, StartY, EndX, EndY));
        }

        public void AddRadiusSegment(float Radius, float CenterX, float CenterY, float StartAngle, float EndAngle)
        {
            // StartAngle is in radians and EndAngle is the sweep from it, as RadiusSegment reads
            // them.
            Add(new RadiusSegment(Radius, CenterX, CenterY, StartAngle, EndAngle));
        }
    }
}
