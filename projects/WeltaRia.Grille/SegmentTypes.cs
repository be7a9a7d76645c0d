namespace WeltaRia
{
    /// <summary>The kind of a segment of an outline: Line (the default) or Radius first, as the editor numbers them, then the other names the PK libraries use.</summary>
    public enum SegmentTypes
    {
        Line,
        Radius,
        Arc,
        Circle,
        Coped,
        eLine,
        eRadius,
        LineSeg,
        LineSegment,
        LineSegmentType,
        Middle,
        RadiusSegment,
        RadiusSegmentType,
        RadSeg,
        Segment_Radius,
        stLine,
        stRadius
    }
}
