namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (in no part): the screens that show a purchase order (082's search and inventory warning,
    /// 012's schedule and capacity screens, 226's inventory, 229's item master) raise it with the order to show; the
    /// handler opens 117's FormEditPurchaseOrder on it and hands the form back.
    /// </summary>
    public delegate FormEditPurchaseOrder DisplayPurchaseOrderHandler(TormeVex.Purchasing.DisplayPurchaseOrderEventInfo purchaseOrderInfo);
}
