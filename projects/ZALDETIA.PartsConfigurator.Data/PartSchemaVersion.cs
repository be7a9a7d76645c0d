namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>
    /// Schema levels of a parts database, oldest first: each level holds everything of the levels
    /// before it, so a database has a feature when its level is at least that feature's.
    /// </summary>
    public enum PartSchemaVersion
    {
        Initial,
        TokensAndTags,
        StockUnitColumns,
        PKBrandsToBrands,
        DiscountName,
        CutLengthUnit,
        ReplacementItemMasterCode,
        AdditionalPartsDBs,
        DiscountCodeName,
        TreeImages,
        PartTreeFiltering,
        LeadTime,
        PartClientGroups,
        FractionalQuantityAvailable,
    }
}
