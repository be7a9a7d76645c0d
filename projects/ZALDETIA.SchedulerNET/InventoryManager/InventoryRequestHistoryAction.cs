namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Stored as a byte. Add new actions at the end so existing history keeps its meaning.
    /// </summary>
    public enum InventoryRequestHistoryAction: byte
    {
        AddedFromScanForm,
        AddedFromAutoKanBan,
        Completed,
        Canceled,
        /// <summary>
        /// Quantity and/or UOM has been editted
        /// </summary>
        QuantityUOMEdited
    }
}
