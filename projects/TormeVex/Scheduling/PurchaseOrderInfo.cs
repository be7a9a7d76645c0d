namespace TormeVex.Scheduling
{
    public class PurchaseOrderInfo
    {
    }
}
