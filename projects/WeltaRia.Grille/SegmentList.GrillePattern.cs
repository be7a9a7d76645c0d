/*
 * Typed overloads that append the given segment object itself, not a copy, to the outline.
 */
namespace WeltaRia
{
    public partial class SegmentList
    {
        public void AddLineSegment(LineSegment Segment)
        {
            Add(Segment);
        }

        public void AddRadiusSegment(RadiusSegment Segment)
        {
            Add(Segment);
        }
    }
}
