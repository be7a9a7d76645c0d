namespace WeltaRia
{
    /// <summary>A segment of a unit's outline: a line or an arc.</summary>
    public partial interface ISegment
    {
        SegmentTypes SegmentType { get; }
        System.Drawing.PointF GetStartPoint();
        System.Drawing.PointF GetEndPoint();
        float Length { get; }
        ISegment CloneMe();
    }
}
