namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Pairs a work order with a purchase item so both can travel together, for example in one
    /// control Tag.
    /// </summary>
    public struct PurchasingTagObject
	{
        public TormeVex.Scheduling.WorkOrder WorkOrderObj;
        public TormeVex.Scheduling.PurchaseItem PurchaseItemObj;
	}
}
