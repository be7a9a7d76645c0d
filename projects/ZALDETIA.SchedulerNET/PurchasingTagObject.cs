/*
 * Pairs a work order with a purchase item so both can travel as one value.
 */
namespace ZALDETIA.SchedulerNET
{
    public struct PurchasingTagObject
	{
        public CommonLibrary.Scheduling.WorkOrder WorkOrderObj;
        public CommonLibrary.Scheduling.PurchaseItem PurchaseItemObj;
	}
}
