namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// Defines the search form types that are targeted by scanner events
    /// </summary>
    public enum ScanPreferenceSearchFormType
    {
        /// <summary>
        /// The numeric value follows declaration order, so append new members at the end.
        /// </summary>
        InventoryItem,
        PurchaseOrder,
        Default = 2
    }
}
