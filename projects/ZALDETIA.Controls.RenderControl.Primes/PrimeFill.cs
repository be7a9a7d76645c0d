namespace ZALDETIA.Controls.RenderControl.Primes
{
    /// <summary>
    /// How the inside of a DrawRegion is filled.
    /// </summary>
    public enum PrimeFill
    {
        None,
        Solid,
        Fill,
        Hollow,
        HollowFill,
        BackSlash,
        RightDiagonal,
        FillDiagForward,
        HorizontalBrick,
        Empty,
        FILL_INVISIBLE
    }
}
