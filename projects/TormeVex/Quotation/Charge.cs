namespace TormeVex.Quotation
{
    /// <summary>
    /// An installation charge on a line item: its dealer price for one unit and how many it takes per
    /// unit of the line; the totals are set by InstallationChargeList.ComputePricing.
    /// </summary>
    public class Charge
    {
        public string ChargeName { get; set; }
        public decimal DealerPrice { get; set; }
        public decimal Quantity { get; set; } = 1;
        public int CustomerChargeType { get; set; }
        public int DealerTaxSelection { get; set; }

        /// <summary>The dealer price of the charge for one unit of the line.</summary>
        public decimal TotalDealerPrice { get; set; }
        /// <summary>The dealer price of the charge for the line's whole quantity.</summary>
        public decimal DealerExtendedPrice { get; set; }
        public decimal TotalCustomerPrice { get; set; }
        public decimal CustomerExtendedPrice { get; set; }
    }
}
