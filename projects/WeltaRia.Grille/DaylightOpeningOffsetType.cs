namespace WeltaRia
{
    /// <summary>The kinds of daylight opening offset.</summary>
    public enum DaylightOpeningOffsetType
    {
    }
}
