namespace WeltaRia
{
    /// <summary>A segment of a unit's outline: a line or an arc.</summary>
    public partial interface ISegment
    {
        SegmentTypes SegmentType { get; }
        Point GetStartPoint();
        Point GetEndPoint();
        float Length { get; }
        ISegment CloneMe();
    }
}
