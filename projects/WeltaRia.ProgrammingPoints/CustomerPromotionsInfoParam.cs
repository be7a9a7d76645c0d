using TormeVex.Quotation;

namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// A line's customer promotions and prices, handed to TranslateCustomerPromotionText, which
    /// writes the text to show into PromotionDescription.
    /// </summary>
    public class CustomerPromotionsInfoParam
    {
        public double CustomerListPriceExt { get; set; }
        public double CalcListPrice { get; set; }
        public string CustomerPriceExt { get; set; }
        public AppliedCustomerPromotionList Promotions { get; set; }
        public double Quantity { get; set; }
        public string PromotionDescription { get; set; }
    }
}
