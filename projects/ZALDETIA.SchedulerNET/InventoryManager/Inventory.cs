namespace ZALDETIA.InventoryManager
{
    /// <summary>Codes of the inventory documents a transaction records.</summary>
    public static class Inventory
    {
        /// <summary>An internal inventory transaction (an express internal requisition's adjustment).</summary>
        public const string IIT = "IIT";
    }
}
