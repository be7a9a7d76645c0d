namespace TormeVex.StockUnits
{
    /// <summary>The configurator a stock unit belongs to, stored as an int (StockUnits.ConfiguratorType).</summary>
    public enum StockUnitConfiguratorTypes
    {
        LineItem,
    }
}
