namespace WeltaRia.ProgrammingPoints
{
    /// <summary>Whose price a line item shows.</summary>
    public enum LineItemPriceType
    {
        Customer,
        Dealer,
        Manufacturer
    }
}
