namespace ZALDETIA.BraberenUI
{
    /// <summary>
    /// The kinds of report option that a report's options XML lists, each category node naming
    /// one by number (ReportOptionEnumeration). Dimensions and LineItemsByDate have their own
    /// groups in the report options dialog; every other kind is a check box.
    /// </summary>
    public enum ReportOptionTypes
    {
        Dimensions = 0,
        LineItemsByDate = 1,
        CoverPage = 2,
        Pictures = 3,
        ImageDimensions = 4,
        ShowQuestion = 5,
        LineItemPrices = 6,
        Totals = 7,
        GenerateCost = 8,
        LineItemTitleDrawings = 9,
        LineItemLinkedTitleDrawings = 10
    }
}
