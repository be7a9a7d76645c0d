/*
 * Describes one installation charge of a category: two parallel sets of settings, Dealer and
 * Customer, with the same names and types, plus lists of material and labor price ranges. The
 * range lists start empty rather than null, so callers can add to them directly. Nothing here
 * chooses between a price, a percent or a range, or applies the quantity or tax settings; the
 * fields are only stored.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class InstallationCharge
    {
        /// <summary>
        /// Each list holds InstallationRange items, and nothing checks that an item's Type matches
        /// the list it is in.
        /// </summary>
        public List<TormeVex.InstallationRange> MaterialRanges { get; set; } = new List<TormeVex.InstallationRange>();
        public List<TormeVex.InstallationRange> LaborRanges { get; set; } = new List<TormeVex.InstallationRange>();

        public int ChargeID { get; set; }
        public string ChargeName { get; set; }
        public int CategoryID { get; set; }
        /// <summary>
        /// Every Dealer field from here on has a Customer twin below, so the two sides can be set
        /// differently.
        /// </summary>
        public InstallationChargeTypes DealerChargeType { get; set; }
        public TormeVex.InstallationMaterialTypes DealerMaterialType { get; set; }
        public decimal DealerMaterialPrice { get; set; }
        public decimal DealerMaterialPercent { get; set; }
        public bool DealerMaterialUsesChargeQty { get; set; }
        public TormeVex.InstallationLaborTypes DealerLaborType { get; set; }
        public decimal DealerLaborPrice { get; set; }
        public decimal DealerLaborPercent { get; set; }
        public bool DealerLaborUsesChargeQty { get; set; }
        public TormeVex.InstallationQuantityTypes DealerQuantityType { get; set; }
        public decimal DealerChargeQuantity { get; set; }
        public bool DealerApplyMarkupsDiscounts { get; set; }
        public TormeVex.InstallationTaxSelections DealerTaxSelection { get; set; }
        public InstallationChargeTypes CustomerChargeType { get; set; }
        public TormeVex.InstallationMaterialTypes CustomerMaterialType { get; set; }
        public decimal CustomerMaterialPrice { get; set; }
        public decimal CustomerMaterialPercent { get; set; }
        public bool CustomerMaterialUsesChargeQty { get; set; }
        public TormeVex.InstallationLaborTypes CustomerLaborType { get; set; }
        public decimal CustomerLaborPrice { get; set; }
        public decimal CustomerLaborPercent { get; set; }
        public bool CustomerLaborUsesChargeQty { get; set; }
        public TormeVex.InstallationQuantityTypes CustomerQuantityType { get; set; }
        public decimal CustomerChargeQuantity { get; set; }
        public bool CustomerApplyMarkupsDiscounts { get; set; }
        public TormeVex.InstallationTaxSelections CustomerTaxSelection { get; set; }

    }
}
