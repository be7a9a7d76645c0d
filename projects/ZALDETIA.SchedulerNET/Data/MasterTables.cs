namespace ZALDETIA.SchedulerNET.Data
{

    /// <summary>Enum to represent the different master tables</summary>
    public enum MasterTables : int
    {
        /// <summary>
        /// Values follow declaration order from 0, so reordering changes them.
        /// </summary>
        PurchaseOrder,
        AssemblySequence,
        PurchasedPart
    }
}
