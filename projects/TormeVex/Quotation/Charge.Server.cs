/*
 * Adds pricing, markup, tax, range and bookkeeping members to the Charge declared in the other
 * part of the class. ComputePricing in ChargeList reads none of these: it prices both sides from
 * the dealer labor and material prices, the charge types and the dealer charge quantity, and gets
 * the customer markup from the line item rather than from the markup members here.
 */
using System;
using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class Charge
    {
        /// <summary>
        /// Both range lists start empty, not null, unlike every string member here, which is null
        /// until set.
        /// </summary>
        public List<InstallationRange> MaterialRanges { get; set; } = new List<InstallationRange>();
        public List<InstallationRange> LaborRanges { get; set; } = new List<InstallationRange>();

        /// <summary>
        /// The customer tax selection sits in this part while DealerTaxSelection sits in the other.
        /// </summary>
        public InstallationTaxSelections CustomerTaxSelection { get; set; }
        public InstallationMaterialTypes DealerMaterialType { get; set; }
        public InstallationLaborTypes DealerLaborType { get; set; }
        public InstallationQuantityTypes DealerQuantityType { get; set; }
        public InstallationMaterialTypes CustomerMaterialType { get; set; }
        public InstallationLaborTypes CustomerLaborType { get; set; }
        public InstallationQuantityTypes CustomerQuantityType { get; set; }


        public bool ChargeUsesImperialUnits { get; set; }

        public int ChargeID { get; set; }
        public UserContexts UserContext { get; set; }
        public ChargePriceType PriceType { get; set; }
        public bool IsOverrideCharge { get; set; }
        public bool Discountable { get; set; }
        public double ListPrice { get; set; }
        public double DealerPrice { get; set; }
        public double CustomerPrice { get; set; }
        public double MarkupPct { get; set; }
        public double MarkupAmt { get; set; }
        public double DealerMarkupPct { get; set; }
        public double DealerMarkupAmt { get; set; }
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        public double Tax3 { get; set; }
        public double Tax4 { get; set; }
        public bool CustomerIsTaxable { get; set; }
        public bool DealerIsTaxable { get; set; }
        /// <summary>
        /// Starts at zero, whereas DealerChargeQuantity starts at 1. ComputePricing multiplies only
        /// by the dealer quantity, including for the customer price.
        /// </summary>
        public decimal CustomerChargeQuantity { get; set; }
        public DateTime CreateDate { get; set; }
        public DateTime LastEditDate { get; set; }
        public bool ApplyMarkups { get; set; }
        public bool ApplyDealerMarkups { get; set; }
        public bool Invoiceable { get; set; }
        public bool NeedsIntegration { get; set; }
        public bool Deleted { get; set; }
        public string CategoryName { get; set; }
        public decimal DealerMaterialPercent { get; set; }
        public bool DealerMaterialUsesChargeQty { get; set; }
        public decimal DealerLaborPercent { get; set; }
        public bool DealerLaborUsesChargeQty { get; set; }
        /// <summary>
        /// Customer labor and material prices are separate from TotalCustomerPrice, which
        /// ComputePricing derives from the dealer prices.
        /// </summary>
        public decimal CustomerMaterialPrice { get; set; }
        public decimal CustomerMaterialPercent { get; set; }
        public bool CustomerMaterialUsesChargeQty { get; set; }
        public decimal CustomerLaborPrice { get; set; }
        public decimal CustomerLaborPercent { get; set; }
        public bool CustomerLaborUsesChargeQty { get; set; }
        public string OriginalChargeName { get; set; }
        public string OriginalCategoryName { get; set; }
        public bool Dirty { get; set; }
    }
}
