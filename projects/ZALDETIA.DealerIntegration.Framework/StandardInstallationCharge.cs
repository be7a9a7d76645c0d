/*
 * Prices one installation charge as decimal, unlike StandardLineItem's double prices. The charge
 * type and tax selection are plain integer codes.
 */
namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>An installation charge of a line item, priced.</summary>
    public class StandardInstallationCharge
    {
        public string Name { get; set; }
        public decimal TotalDealerPrice { get; set; }
        public decimal DealerExtendedPrice { get; set; }
        public decimal TotalCustomerPrice { get; set; }
        public decimal CustomerExtendedPrice { get; set; }
        public int CustomerChargeType { get; set; }
        public int DealerTaxSelection { get; set; }
    }
}
