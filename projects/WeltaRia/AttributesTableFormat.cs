namespace WeltaRia
{
    /// <summary>The layout of a product group's attribute table.</summary>
    public enum AttributesTableFormat
    {
        Normalized,
        New,
        Version1,
        Version2,
        OldFormat,
        NewFormat,
        Dimensional,
        FixedColumnName,
        NDimensional,
        NTable,
        Standard,
        TraditionalTable,
        Simple,
        VerticalList,
        HorizontalTable,
    }
}
