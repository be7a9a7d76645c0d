namespace WeltaRia
{
    /// <summary>What a template (series family) entry matches a window set by.</summary>
    public enum TemplateTypes
    {
        WindowSeries,
        ProductTypes,
        ShapeIDs,
        ProductConfigurationIDs,
        BaseProductTypes,
        SubUnitTypes,
        NotSpecified,
        Series,
        ProductType,
        Shape,
        ProductConfiguration,
        BaseProductType,
        SubUnitType,
        SeriesFamily,
        Product
    }
}
