namespace ZALDETIA.InventoryManager
{
    public enum InventoryTransferStatus
    {
        /// <summary>
        /// The numeric value follows declaration order, so the default is New.
        /// </summary>
        New,
        Transfered,
        Received,
        Cancelled,
        Pending = New,
        Building = 4,
        Canceled = 5,
        Closed = 6,
        Completed = 7,
        Sent = 8
    }
}
