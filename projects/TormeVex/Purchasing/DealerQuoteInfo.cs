namespace TormeVex.Purchasing
{
    /// <summary>The dealer's quote a purchase order is placed for, as the PO file shows it.</summary>
    public class DealerQuoteInfo
    {
        public string QuoteNumber { get; set; } = string.Empty;
        public string QuoteName { get; set; } = string.Empty;
        public string ProjectName { get; set; } = string.Empty;
        public string ClientName { get; set; } = string.Empty;
        public string ClientTerms { get; set; } = string.Empty;
        public string SalesPerson { get; set; } = string.Empty;
    }
}
