namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Stored as a byte. Reordering the members changes the meaning of saved values.
    /// </summary>
    public enum CostMethods : byte
    {
        Manual,
        FIFO,
        LIFO,
        Average,
        BOM,
        ItemMasterBom = 10
    }
}
