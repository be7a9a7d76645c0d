namespace TormeVex.Quotation
{
    /// <summary>What the quote's totals are priced with: the client's tax code (null for none) and whether list prices are the customer's list price codes.</summary>
    public class QuotePricingParams
    {
        public ClientTaxCode TaxCode { get; set; }
        public bool UseCustomerListPriceCodes { get; set; }
        /// <summary>
        /// Two-step pricing: TwoStep totals a two-step user's lines at their two-step prices (the
        /// user is the dealer of such a line); UseTwoStepPrice and TwoStepUser say whose prices the
        /// quote shows.
        /// </summary>
        public bool TwoStep { get; set; }
        public bool UseTwoStepPrice { get; set; }
        public bool TwoStepUser { get; set; }
    }
}
