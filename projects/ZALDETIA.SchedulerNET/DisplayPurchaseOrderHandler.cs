namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers: the screens that show a purchase order (ZALDETIA.SchedulerNET's search and inventory warning,
    /// ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedule and capacity screens, ZALDETIA.InventoryManager's inventory, ZALDETIA.SchedulerNET's item master) raise it with the order to show; the
    /// handler opens ZALDETIA.SchedulerNET's FormEditPurchaseOrder on it and hands the form back.
    /// </summary>
    public delegate FormEditPurchaseOrder DisplayPurchaseOrderHandler(TormeVex.Purchasing.DisplayPurchaseOrderEventInfo purchaseOrderInfo);
}
