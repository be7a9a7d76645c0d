namespace WeltaRia
{
    /// <summary>The kinds of PK object a window set or window is.</summary>
    public enum WindowObjectTypes
    {
        VSA,
        Windowset,
        ParadigmWindow,
        ParadigmDefaults,
        Catalog,
        Wrap
    }
}
