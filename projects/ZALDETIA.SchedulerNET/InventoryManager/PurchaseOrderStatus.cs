namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Four order states, numbered 0 to 3 as the trailing comments show.
    /// </summary>
    public enum PurchaseOrderStatus
    {
        NotOrdered,  //0
        Ordered,  //1
        PartiallyFilled,  //2
        Closed  //3
    }
}
