namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Two adjustment targets: OnHandQuantity is 0 and ScrapQuantity is 1.
    /// </summary>
    public enum QuantityAdjustType
    {
        OnHandQuantity,
        ScrapQuantity
    }
}
