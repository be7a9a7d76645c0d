/*
 * Holds discount amounts for one line item's install charge, as customer and dealer strings.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteDiscountInstallChargeTotal
    {
        /// <summary>
        /// Hands this whole object to ModelData.HasData and returns its answer.
        /// </summary>
        public bool HasValue()
        {
            return ModelData.HasData(this);
        }

        public Guid LineItemID { get; set; }
        public Guid ItemID { get; set; }
        public string CustomerPriceDiscount { get; set; }
        public string DealerPriceDiscount { get; set; }

    }
}
