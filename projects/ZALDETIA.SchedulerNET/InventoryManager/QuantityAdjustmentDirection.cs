namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Direction of a quantity change: Add is 0 and Subtract is 1.
    /// </summary>
    public enum QuantityAdjustmentDirection
    {
        Add,
        Subtract
    }
}
