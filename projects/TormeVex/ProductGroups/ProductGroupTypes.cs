namespace TormeVex.ProductGroups
{
    /// <summary>The kind of a product group; only Normal groups have dates and decide visibility.</summary>
    public enum ProductGroupTypes
    {
        Normal = 0,
        DateRange,
        BuiltProduct,
        ProductGroup = Normal,
        Pricing = DateRange,
        AssetPriceIncreases = BuiltProduct + 1,
        All,
        AllProducts,
        Null,
        Product,
        ByName,
        Installation,
        HardwareProductGroup,
        ProductGroupTypeBuildCodesOnly,
        QuestionLanes,
        Model,
    }
}
