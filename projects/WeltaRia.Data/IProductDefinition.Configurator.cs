namespace WeltaRia.Data
{
    /// <summary>What the configurator's data broker (WeltaRia.Client) reads of a product: the model's window set and window hold the same properties.</summary>
    public partial interface IProductDefinition
    {
        int SeriesID { get; }
        string SeriesName { get; }
        ProductTypes ProductType { get; }
        int ProductTypeID { get; }
        WindowTypes Shape { get; }
        int ShapeID { get; }
        ProductTypes BaseProductType { get; }
        int BaseProductTypeID { get; }
        ProductConfigurations ProductConfiguration { get; }
        int ProductConfigurationID { get; }
    }
}
