namespace TormeVex.Quotation
{
    /// <summary>What the quote's totals are priced with: the client's tax code (null for none) and whether list prices are the customer's list price codes.</summary>
    public class QuotePricingParams
    {
        public ClientTaxCode TaxCode { get; set; }
        public bool UseCustomerListPriceCodes { get; set; }
    }
}
