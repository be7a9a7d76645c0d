namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// A column of the resource scheduling search that a view setup (ResourceSchedulingViewSetup's
    /// SearchColumn) applies to; the configuration gives it by number.
    /// </summary>
    public enum ResourceSchedulingSearchColumn
    {
        QuoteNote1,
        QuoteNote2,
        QuoteNote3,
        QuoteNote4,
        QuoteNote5,
        QuoteNote6,
        PurchasedParts
    }
}
