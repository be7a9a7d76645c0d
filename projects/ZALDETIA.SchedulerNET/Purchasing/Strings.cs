namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (285's discount and landed cost controls); in no part. The purchasing screens' message texts.</summary>
    internal static class Strings
    {
        internal const string PurchaseOrder = "Purchase Order";
        internal const string PleaseCheckTheOverrideCheckBoxToApplyFilters = "Please check the Override check box to apply filters.";
    }
}
