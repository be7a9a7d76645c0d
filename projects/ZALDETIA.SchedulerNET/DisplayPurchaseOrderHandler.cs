namespace ZALDETIA.SchedulerNET
{
    public delegate void DisplayPurchaseOrderHandler(object sender, System.EventArgs e);
}
