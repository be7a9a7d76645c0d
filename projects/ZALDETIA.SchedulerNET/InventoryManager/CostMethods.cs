namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Byte-backed cost methods numbered 0 to 10, so each value fits in one byte.
    /// </summary>
    public enum CostMethods : byte
    {
        Manual,
        FIFO,
        LIFO,
        Average,
        BOM,
        /// <summary>
        /// The explicit 5 matches the value Standard would get anyway after BOM at 4.
        /// </summary>
        Standard = 5,
        MultilevelBOM = 6,
        PurchaseLotAverageCost = 7,
        PurchaseLotFIFO = 8,
        PurchaseLotLIFO = 9,
        ItemMasterBom = 10
    }
}
