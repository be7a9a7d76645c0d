namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Three history states, numbered 0 to 2 in declaration order.
    /// </summary>
    public enum LastHistory
    {
        None,
        NotVariance,
        Variance
    }
}
