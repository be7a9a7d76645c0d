namespace WeltaRia.Data
{
    /// <summary>
    /// The price book (catalog) a dimensional price lookup reads, by its number: the wrapping
    /// prices read book 3 as NewThreeCatalog, 4 as NewFourCatalog, 6 as NewsixteenCatalog and
    /// 7 and 8 as NewSeventeenCatalog, the 2011 and older books as NewCatalog and OldCatalog.
    /// </summary>
    public enum CatalogType
    {
        OldCatalog = 1,
        NewCatalog = 2,
        NewThreeCatalog = 3,
        NewFourCatalog = 4,
        NewsixteenCatalog = 6,
        NewSeventeenCatalog = 7
    }
}
