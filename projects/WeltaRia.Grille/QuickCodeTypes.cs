namespace WeltaRia
{
    /// <summary>The kinds of quick code.</summary>
    public enum QuickCodeTypes
    {
        Assembly,
        Full,
        Full2,
        Standard,
        FullyConfigured,
        QuickCodeDropDown,
        WindowSetStandards1,
        WindowSetStandards2,
        QuickCode,
        FullyConfigured1,
        MyPreset,
        SerializedWindow,
        Simple,
        Windowset,
        WindowSetStandard2 = WindowSetStandards2,
    }
}
