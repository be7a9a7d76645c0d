namespace WeltaRia
{
    /// <summary>
    /// Where a custom inclusion or image sits on a window set. The stacking screens store top,
    /// side, both and neither as 0 to 3 and read them back by a cast, so those four come first.
    /// </summary>
    public enum CustomLocation
    {
        top,
        side,
        both,
        neither,
        Both,
        LOCATION_BOTH,
        LOCATION_INSIDE,
        LOCATION_OUTSIDE,
        Library,
        NonLibrary,
        Opposite,
        Inline
    }
}
