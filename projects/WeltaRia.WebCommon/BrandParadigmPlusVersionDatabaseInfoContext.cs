namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Where a BrandParadigmPlusVersionDatabaseInfo is used: in the web service, whose parsed
    /// entries are collected in a flat list, or locally, where they key an existing dictionary.
    /// </summary>
    public enum BrandParadigmPlusVersionDatabaseInfoContext
    {
        WebService = 0,
        AllTablesLocal,
        /// <summary>A client without the tables: the lookups are collected and the web service fills them in.</summary>
        Local
    }
}
