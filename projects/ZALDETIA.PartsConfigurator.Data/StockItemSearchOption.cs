namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>Which of a client's parts a search returns.</summary>
    public enum StockItemSearchOption
    {
        All,
        Stock,
        NonStock,
    }
}
