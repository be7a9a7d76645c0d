using System.Collections.Generic;
using System;
namespace TormeVex
{
    /// <summary>A promotional price the customer gets for an item on a quote.</summary>
    public partial class CustomerPriceItem
    {
        /// <summary>What a tiered price's thresholds count.</summary>
        public enum TieredThresholdTypes
        {
            Quantity,
            Amount
        }

        public enum Types
        {
            Price,
            Discount
        }

        public string ItemName { get; set; }
        public double Price { get; set; }

        /// <summary>How a tiered promotion's discount grows with the quantity.</summary>
        public enum TieredDiscountTypes
        {
            Scaled
        }
    }
}
