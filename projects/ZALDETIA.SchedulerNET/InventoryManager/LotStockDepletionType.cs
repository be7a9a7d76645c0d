namespace ZALDETIA.InventoryManager
{
    public enum LotStockDepletionType : byte
    {
        /// <summary>
        /// Stored as a byte. None, 0, is the default and means no depletion order.
        /// </summary>
        None,
        /// <summary>
        /// First In First Out Stock Depletion Method
        /// </summary>
        FIFO,
        /// <summary>
        /// Last In First Out Stock Depletion Method
        /// </summary>
        LIFO
    }
}
