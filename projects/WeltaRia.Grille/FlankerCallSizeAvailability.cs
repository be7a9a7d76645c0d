namespace WeltaRia
{
    /// <summary>Which call sizes a window set's flanker units offer.</summary>
    public enum FlankerCallSizeAvailability
    {
        NoSizes,
        OneOrMoreSizes,
        Independent,
        CanCallSize,
        NotSpecified,
    }
}
