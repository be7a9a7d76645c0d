namespace ZALDETIA.SchedulerNET
{
    /// <summary>Asks the program to show a purchase order; it answers with the form it shows, or null.</summary>
    public delegate FormEditPurchaseOrder DisplayPurchaseOrderHandler(TormeVex.Purchasing.DisplayPurchaseOrderEventInfo PurchaseOrderInfo);
}
