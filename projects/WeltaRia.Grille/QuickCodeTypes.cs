namespace WeltaRia
{
    /// <summary>The kinds of quick code.</summary>
    public enum QuickCodeTypes
    {
        Assembly,
        Full,
        Standard,
        QuickCodeDropDown,
        WindowSetStandards1,
        WindowSetStandards2,
        QuickCode,
        FullyConfigured1,
        MyPreset,
        // WeltaRia.Data's local quick codes (by their tables: a fully configured window, a window set standard, a
        // standard of the second kind, a window set at a number wide) under the names that WeltaRia.Client's configurator and
        // the local GetQuickCodeXML read them by.
        FullyConfigured = Assembly,
        SerializedWindow = Assembly,
        Windowset = Full,
        Full2 = WindowSetStandards2,
        WindowSetStandard2 = WindowSetStandards2,
        Simple = Standard,
    }
}
