namespace WeltaRia.ProgrammingPoints
{
    /// <summary>How a line item's price is shown, as a LineItemControlPriceDisplayOverride hook returns it.</summary>
    public enum LineItemPricingDisplayType
    {
    }
}
