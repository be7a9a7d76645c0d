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
        Wrap,
        // WeltaRia.BusinessLogic's session start names a window set so; the value is never shown or stored by name.
        WindowSet = Windowset
    }
}
