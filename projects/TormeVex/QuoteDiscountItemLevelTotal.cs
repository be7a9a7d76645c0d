/*
 * Holds discount totals for one item as strings, split into customer and dealer amounts for price,
 * charge calculation, freight, labor and dealer charges. HasValue hands the whole object to
 * ModelData.HasData.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class QuoteDiscountItemLevelTotal
    {
        public bool HasValue()
        {
            return ModelData.HasData(this);
        }

        public Guid ItemID { get; set; }
        /// <summary>
        /// LineItem is the only declared member and equals 0, so this property defaults to
        /// LineItem.
        /// </summary>
        public QuoteDiscountItemLevelTotalTypes QuoteDiscountItemLevelTotalType { get; set; }
        public string CustomerPriceDiscount { get; set; }
        public string CustomerPriceDiscountForChargeCalculation { get; set; }
        public string CustomerFreightAmountDiscount { get; set; }
        public string CustomerLaborAmountDiscount { get; set; }
        public string DealerPriceDiscount { get; set; }
        public string DealerPriceDiscountForChargeCalculation { get; set; }
        public string DealerShippingChargeDiscount { get; set; }
        public string DealerHandlingChargeDiscount { get; set; }
        public string DealerMiscChargeDiscount { get; set; }
        public string DealerPackingChargeDiscount { get; set; }

    }
}
