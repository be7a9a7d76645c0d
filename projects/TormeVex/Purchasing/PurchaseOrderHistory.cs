using System;

namespace TormeVex.Purchasing
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's editor and PO report). One entry of a purchase order's history, newest first.</summary>
    public class PurchaseOrderHistory
    {
        public DateTime EntryDate { get; set; }
        public string UserName { get; set; } = string.Empty;
        public string Action { get; set; } = string.Empty;
        public string Status { get; set; } = string.Empty;
        public string Message { get; set; } = string.Empty;
    }
}
