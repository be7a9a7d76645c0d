namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Four chart quantities, numbered 0 to 3 in declaration order.
    /// </summary>
    public enum ChartTypes
    {
        QtyOnHand,
        QtyOnOrder,
        QtyCommitted,
        QtyAvailable
    }
}
