namespace WeltaRia
{
    /// <summary>
    /// The kind of a segment of an outline: Line (the default) or Radius first, as the editor numbers
    /// them, then the other kinds. The PK libraries name a line and a radius also by other names
    /// (LineSeg, eLine, stLine..., RadSeg, eRadius, stRadius...): those are the same two kinds. Line and
    /// Radius stand where Mono's ToString finds them (WeltaRia.PKLibrary's limitations compare a segment's kind with "Line").
    /// </summary>
    public enum SegmentTypes
    {
        stLine,
        ArcSegmentType,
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
        Line = stLine,
        eRadius = Radius,
        RadiusSegment = Radius,
        RadiusSegmentType = Radius,
        RadSeg = Radius,
        Segment_Radius = Radius,
        stRadius = Radius,
        Radius = ArcSegmentType,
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
