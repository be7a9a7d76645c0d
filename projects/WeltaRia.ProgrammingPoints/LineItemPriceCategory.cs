namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Which of a line item's prices is shown.</summary>
    public enum LineItemPriceCategory
    {
        Extended
    }
}
