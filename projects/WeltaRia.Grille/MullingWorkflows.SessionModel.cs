namespace WeltaRia
{
    /// <summary>How a group's units are mulled together.</summary>
    public enum MullingWorkflows
    {
        Standard,
        NoMulls,
        SideBySideStacking,
        StainedGlass,
        OnlyStainedGlass = StainedGlass,
        DecStepsMode,
    }
}
