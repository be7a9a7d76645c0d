namespace WeltaRia
{
    /// <summary>
    /// The kind of a segment of an outline: Line (the default) or Radius first, as the editor numbers
    /// them, then the other kinds. The PK libraries name a line and a radius also by other names
    /// (LineSeg, eLine, stLine..., RadSeg, eRadius, stRadius...): those are the same two kinds.
    /// </summary>
    public enum SegmentTypes
    {
        Line,
        Radius,
        Arc,
        Circle,
        Coped,
        Middle,
        Frame,
        eRake,
        eLine = Line,
        LineSeg = Line,
        LineSegment = Line,
        LineSegmentType = Line,
        stLine = Line,
        eRadius = Radius,
        RadiusSegment = Radius,
        RadiusSegmentType = Radius,
        RadSeg = Radius,
        Segment_Radius = Radius,
        stRadius = Radius,
        ArcSegmentType = Radius,
        SegmentRadius = Radius,
        knArcSegment = Radius,
        knLineSegment = Line,
        lsoArcSegment = Radius,
        wpSegRadius = Radius,
        Circular = Radius,
        kLineSegmentType = Line,
        kRadiusSegmentType = Radius
    }
}
