namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>
    /// Where a quote note shows. QuoteNoteConfiguration reads every value from
    /// QuoteAndVerificationTabs through AllLocations as shown on the verification tab.
    /// </summary>
    public enum QuoteNoteVisibility
    {
        QuoteAndLineItem,
        Quote,
        LineItem,
        QuoteAndVerificationTabs,
        LineItemAndVerificationTab,
        AllLocations
    }
}
