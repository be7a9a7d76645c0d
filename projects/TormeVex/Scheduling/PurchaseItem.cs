namespace TormeVex.Scheduling
{
    /// <summary>A part bought for a work order, on a purchase order.</summary>
    public class PurchaseItem
    {
        public string Name { get; set; } = string.Empty;

        public string PONumber { get; set; } = string.Empty;
    }
}
