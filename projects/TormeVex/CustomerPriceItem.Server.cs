/*
 * The customer price item's data members as auto-properties. TieredThresholdTypes, Types and
 * TieredDiscountTypes are declared in the other part of this partial class.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class CustomerPriceItem
    {
        /// <summary>
        /// Quantity or Amount; Quantity is the default, value 0.
        /// </summary>
        public TieredThresholdTypes TieredThresholdType { get; set; }
        /// <summary>
        /// Price or Discount; Price is the default.
        /// </summary>
        public Types Type { get; set; }

        public int ID { get; set; }
        public bool ManuallyApplied { get; set; }
        public DateTime StartDate { get; set; }
        public DateTime EndDate { get; set; }
        public string Description { get; set; }
        public bool Promotional { get; set; }
        public bool Exclusive { get; set; }
        public double TieredThresholdValue { get; set; }
        public double TieredDiscountValue { get; set; }
        /// <summary>
        /// Scaled is the enum's only member and its default.
        /// </summary>
        public CustomerPriceItem.TieredDiscountTypes TieredDiscountType { get; set; }
        public bool AutoApply { get; set; }
        public int BrandID { get; set; }
        public ClientsList Clients { get; set; }
        public NameValue.DiscountCodeList DiscountCodes { get; set; }
        public Dictionary<int, string> TranslatedDescriptions { get; set; }
    }
}
