namespace WeltaRia
{
    /// <summary>How a drawing fills a window.</summary>
    public enum WindowFillOptions
    {
        WhiteWithShading,
        ColorBothSidesDouble
    }
}
