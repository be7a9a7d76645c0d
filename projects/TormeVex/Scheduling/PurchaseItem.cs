namespace TormeVex.Scheduling
{
    /// <summary>A part bought for a work order, on a purchase order.</summary>
    public class PurchaseItem
    {
        public string Name { get; set; } = string.Empty;

        public string PONumber { get; set; } = string.Empty;

        public object LineItemID { get; set; }
        public OrderItemStatus Status { get; set; }
        public System.DateTime OrderDate { get; set; }
        public System.DateTime EstReceiveDate { get; set; }
        public string VendorName { get; set; } = string.Empty;
    }
}

namespace TormeVex.Scheduling
{
    /// <summary>Where a line item's part order stands.</summary>
    public enum OrderItemStatus
    {
        NotSubmitted,
        Submitted
    }
}
