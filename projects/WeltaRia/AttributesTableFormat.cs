namespace WeltaRia
{
    /// <summary>The layout of a product group's attribute table.</summary>
    public enum AttributesTableFormat
    {
        Normalized,
        Version1,
        Dimensional,
        FixedColumnName,
        NTable,
        Standard,
        TraditionalTable,
        Simple,
        VerticalList,
        HorizontalTable,
        // the N tables (AttributesN, AttrPricingN) under the names the lookups and the editor's new group use
        New = Normalized,
        Version2 = Normalized,
        NewFormat = Normalized,
        NDimensional = Normalized,
        // the traditional tables (Attributes, AttrPricing)
        OldFormat = Version1,
    }
}
