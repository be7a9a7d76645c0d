namespace TormeVex.Quotation
{
    /// <summary>
    /// An installation charge on a line item: its dealer labor and material prices and how many it
    /// takes per unit of the line; the charge types pick the parts the dealer and the customer pay.
    /// The totals are set by ChargeList.ComputePricing.
    /// </summary>
    public partial class Charge
    {
        public string ChargeName { get; set; }
        public InstallationChargeTypes DealerChargeType { get; set; }
        public InstallationChargeTypes CustomerChargeType { get; set; }
        public decimal DealerLaborPrice { get; set; }
        public decimal DealerMaterialPrice { get; set; }
        public decimal DealerChargeQuantity { get; set; } = 1;
        public InstallationTaxSelections DealerTaxSelection { get; set; }

        /// <summary>The dealer price of the charge for one unit of the line.</summary>
        public decimal TotalDealerPrice { get; set; }
        /// <summary>The dealer price of the charge for the line's whole quantity.</summary>
        public decimal DealerExtendedPrice { get; set; }
        public decimal TotalCustomerPrice { get; set; }
        public decimal CustomerExtendedPrice { get; set; }

        /// <summary>The labor price, the material price or both, as the charge type picks, times the charge quantity.</summary>
        internal decimal PriceFor(InstallationChargeTypes ChargeType)
        {
            decimal mPrice = ChargeType == InstallationChargeTypes.Material ? 0 : DealerLaborPrice;
            if (ChargeType != InstallationChargeTypes.Labor)
            {
                mPrice += DealerMaterialPrice;
            }
            return mPrice * DealerChargeQuantity;
        }
    }
}
