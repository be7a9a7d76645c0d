namespace WeltaRia
{
    /// <summary>What a template (series family) entry matches a window set by: the Type of a Templates row, as the editor (WeltaRiaEditor) numbers it.</summary>
    public enum TemplateTypes
    {
        NotSpecified,
        Series,
        ProductType,
        Shape,
        ProductConfiguration,
        BaseProductType,
        SubUnitType,
        SeriesFamily,
        Product = 14,
        // WeltaRia.Data's names of the types WeltaRia.Data's TemplateTypes name Series, ProductType, ShapeType, Configuration, BaseProductType, SubUnitType
        WindowSeries = Series,
        ProductTypes = ProductType,
        ShapeIDs = Shape,
        ProductConfigurationIDs = ProductConfiguration,
        BaseProductTypes = BaseProductType,
        SubUnitTypes = SubUnitType
    }
}
