// Written from its caller (ZALDETIA.InventoryManager's MasterControlInventory, the committed inventory reports).
namespace ZALDETIA.InventoryManager
{
    public static class Enumerations
    {
        /// <summary>Committed inventory whose delivery is due now or later (the report's parameter).</summary>
        public enum CommittedDelPending : byte { Present = 0, Future = 1 }
    }
}
