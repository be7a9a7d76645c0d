namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Transfer states 0 to 3, with Pending as a second name for 0.
    /// </summary>
    public enum InventoryTransferStatus
    {
        New,
        Transfered,
        Received,
        Cancelled,
        Pending = New
    }
}
