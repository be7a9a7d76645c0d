/*
 * Carries one product builder record, tied to a quote by QuoteID and to a line item master by
 * LineItemMasterID, with every value settable after construction.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ProductBuilderRecord
    {
        public string SKU { get; set; }
        public string Description { get; set; }
        public Guid LineItemMasterID { get; set; }
        /// <summary>
        /// Null when the record has no customer price.
        /// </summary>
        public double? CustomerPrice { get; set; }
        public Guid QuoteID { get; set; }

        public ProductBuilderRecord(string sku, string description, Guid lineItemMasterID, double? customerPrice, Guid quoteID)
        {
            SKU = sku;
            Description = description;
            LineItemMasterID = lineItemMasterID;
            CustomerPrice = customerPrice;
            QuoteID = quoteID;
        }

    }
}
