namespace TormeVex
{
    /// <summary>A promotional price the customer gets for an item on a quote.</summary>
    public partial class CustomerPriceItem
    {
        public string ItemName { get; set; }
        public double Price { get; set; }

        /// <summary>How a tiered promotion's discount grows with the quantity.</summary>
        public enum TieredDiscountTypes
        {
            Scaled
        }
    }
}
