namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>How a dimension line's text and extension lines are laid out.</summary>
    public enum DimensionOrientation
    {
        Null,
        Horizontal,
        Vertical,
        Aligned,
        Perpendicular,
        AutoAutoSmart,
        DimensionHorizontal,
        DimensionVertical,
        DimensionAligned
    }
}
