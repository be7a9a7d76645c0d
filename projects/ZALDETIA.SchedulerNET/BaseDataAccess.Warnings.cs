namespace ZALDETIA.SchedulerNET
{
    public partial class BaseDataAccess
    {
        /// <summary>A part the released assemblies use, with what is on hand, available and on order.</summary>
        public class InventoryReleaseWarningContent
        {
            public string Code { get; set; }
            public int ItemMasterId { get; set; }
            public double QtyUsed { get; set; }
            public double QtyAvailable { get; set; }
            public double QtyOnHand { get; set; }
            public double QtyOrdered { get; set; }
            public string OutstandingPurchaseOrderInfoString { get; set; }
        }
    }
}
