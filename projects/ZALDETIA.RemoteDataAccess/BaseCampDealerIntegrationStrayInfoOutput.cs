namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>
    /// The names the quote holds only as IDs (client, currency, user, tax code, shipping), the tax
    /// code's surtax, the client's price list setting and the client's 25 extra fields.
    /// </summary>
    public class BaseCampDealerIntegrationStrayInfoOutput
    {
        public string ClientName { get; set; }
        public string CurrencyName { get; set; }
        public string UserName { get; set; }
        public string TaxCodeName { get; set; }
        public decimal TaxCodeSurtaxRate { get; set; }
        public decimal TaxCodeSurtaxLimit { get; set; }
        public string ShippingBranchName { get; set; }
        public string ShippingMethodName { get; set; }
        public string ShippingZoneName { get; set; }
        public bool UseCustomerListPriceCodes { get; set; }
        public string[] ClientExtraFields { get; set; }
    }
}
