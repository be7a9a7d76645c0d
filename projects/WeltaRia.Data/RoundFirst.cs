namespace WeltaRia.Data
{
    /// <summary>Which dimension a dimensional lookup rounds first.</summary>
    public enum RoundFirst
    {
        Width,
        Height,
        HeightBothWidth,
        WidthBothHeight,
        WIDTH,
        FIT
    }
}
