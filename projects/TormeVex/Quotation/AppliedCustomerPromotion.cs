namespace TormeVex.Quotation
{
    /// <summary>A customer promotion applied to a line item.</summary>
    public partial class AppliedCustomerPromotion
    {
        public bool IsTieredPromotion { get; set; }
        public CustomerPriceItem.TieredDiscountTypes TieredDiscountType { get; set; }
        public double TieredDiscountValue { get; set; }
    }
}
