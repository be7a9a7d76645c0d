/*
 * Holds a setup charge's prices, markups, freight, labor, taxes and dealer-side amounts.
 * SetupChargeList sums these over a quote's charges, so the units noted below matter there.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class SetupCharge
    {
        public double DealerPrice { get; set; }
        public string Description { get; set; }
        public double ListPrice { get; set; }
        public string Name { get; set; }
        public Guid SetupChargeID { get; set; }
        public bool Custom { get; set; }
        public double CustomerPrice { get; set; }
        /// <summary>
        /// Flat freight. SetupChargeList's freight is FreightPct times CustomerPrice plus this
        /// amount, for example 0.05 × 200 + 10 = 20.
        /// </summary>
        public float FreightCharge { get; set; }
        public float FreightPct { get; set; }
        /// <summary>
        /// When true, SetupChargeList taxes this charge's freight at Tax1 + Tax2.
        /// </summary>
        public bool FreightTaxable { get; set; }
        /// <summary>
        /// Labor is LaborBucketPct times CustomerPrice plus this flat amount.
        /// </summary>
        public float LaborBucketAmt { get; set; }
        public float LaborBucketPct { get; set; }
        public bool LaborTaxable { get; set; }
        public float MarkupAmt { get; set; }
        public float MarkupPct { get; set; }
        public float DealerMarkupAmt { get; set; }
        public float DealerMarkupPct { get; set; }
        public float OriginalDealerPrice { get; set; }
        public bool OverrideDealerPrice { get; set; }
        /// <summary>
        /// Tax1 and Tax2 are fractions that are multiplied directly, so 0.05 + 0.02 on a price of
        /// 100 gives 7.
        /// </summary>
        public double Tax1 { get; set; }
        public double Tax2 { get; set; }
        /// <summary>
        /// Tax3 and Tax4 are percents divided by 100, so a Tax3 of 6 on a dealer price of 500 gives
        /// 30.
        /// </summary>
        public double Tax3 { get; set; }
        public double Tax4 { get; set; }
        public float TwoStepMarkupAmt { get; set; }
        public float TwoStepMarkupPct { get; set; }
        public float TwoStepPrice { get; set; }
        public float DealerFreight { get; set; }
        public float DealerHandling { get; set; }
        public float DealerMisc { get; set; }
        public int CustomSetupChargeID { get; set; }
        public Quotation.CustomSetupChargeType CustomSetupChargeType { get; set; }
        public bool CustomSetupChargeEdited { get; set; }
        public TaxCalculationTypes DealerFreightTaxable { get; set; }
        public TaxCalculationTypes DealerHandlingTaxable { get; set; }
        public TaxCalculationTypes DealerMiscTaxable { get; set; }
        /// <summary>
        /// Both applies Tax3 and Tax4, Tax1 applies only Tax3, and Tax2 applies only Tax4.
        /// </summary>
        public TaxCalculationTypes DealerTaxable { get; set; }
        public decimal TotalSurtaxAmt { get; set; }
        public int BrandID { get; set; }
        public string ProductCode { get; set; }
        public Guid DealerVendorID { get; set; }
        public SetupChargeLineItemList LineItems { get; set; }
    }
}
