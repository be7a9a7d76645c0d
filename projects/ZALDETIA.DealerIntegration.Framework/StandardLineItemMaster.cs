/*
 * Groups line items under one master with its brand and totals. LineItems holds the top-level
 * StandardLineItem objects, and each of them may carry children. The unit configuration and
 * drawing bytes are serialized as base64 with the quote.
 */
using System;

namespace ZALDETIA.DealerIntegration.Framework
{
    /// <summary>A line item master of the standard quote: its totals, brand and line items.</summary>
    public class StandardLineItemMaster
    {
        /// <summary>The extra fields the server data access adds for the dealer.</summary>
        public AdditionalFieldList AdditionalFields { get; set; } = new AdditionalFieldList();

        public Guid LineItemMasterID { get; set; }
        public int LineNumber { get; set; }
        public int ItemID { get; set; }
        public bool Canceled { get; set; }
        public bool Deleted { get; set; }
        public double Quantity { get; set; }
        public byte[] SerializedDrawingPrimesNative { get; set; }
        public byte[] UnitConfigurationNative { get; set; }
        public double TotalDealerPrice { get; set; }
        public double TotalExtendedDealerPrice { get; set; }
        public double TotalCustomerPrice { get; set; }
        public double TotalExtendedCustomerPrice { get; set; }
        public double TotalListPrice { get; set; }
        /// <summary>
        /// These two totals are decimal, matching StandardInstallationCharge, while the other
        /// totals here are double. Combining them in arithmetic needs an explicit cast.
        /// </summary>
        public decimal InstallationChargeDealerTotal { get; set; }
        public decimal InstallationChargeCustomerTotal { get; set; }
        public int BrandID { get; set; }
        public string BrandBackendName { get; set; }
        public string BrandDisplayName { get; set; }
        public StandardLineItemList LineItems { get; set; } = new StandardLineItemList();
    }
}
