namespace WeltaRia
{
    /// <summary>
    /// Versions of the brand and product database schema, oldest first; code reads the columns a
    /// version added only when the database is at that version or later.
    /// </summary>
    public enum DBSchemaVersions
    {
        ProductSelectionQuickCodesAndImages = 1,
        WrapperPKFramework = 2,
        ShortSideAndRadiusDimensionFiltering = 3,
        PGandBSPricing = 4
    }
}
