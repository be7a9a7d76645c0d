namespace TormeVex.StockUnits
{
    /// <summary>What a price mod action does with its amount, stored as an int (StockUnitPriceModActions.Action).</summary>
    public enum StockUnitPriceModActions
    {
    }
}
