namespace WeltaRia
{
    /// <summary>Where a custom inclusion or image sits on a window set.</summary>
    public enum CustomLocation
    {
        Both,
        LOCATION_BOTH,
        LOCATION_INSIDE,
        LOCATION_OUTSIDE,
        Library,
        NonLibrary,
        Opposite,
        Inline,
        both,
        neither,
        side,
        top
    }
}
