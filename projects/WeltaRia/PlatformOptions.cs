namespace WeltaRia
{
    /// <summary>
    /// Which integration objects a host loads: all of them, or by the bitness they are enabled for.
    /// </summary>
    public enum PlatformOptions
    {
        LoadEverything,
        Load32BitOnly,
        Load64BitOnly
    }
}
