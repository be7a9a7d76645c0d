/*
 * Holds one quote line item together with its discount flags and the percentage of custom
 * discounts already on it. The constructor sets all four, and public setters leave each open to
 * change.
 */
using TormeVex.Quotation;

namespace CydeTro
{
    public class LineItemEligibleForQ22017Discount
    {
        public LineItemEligibleForQ22017Discount(clsLineItem LineItem, bool HasQ22017Discount, bool EligibleForDiscount, double ExistingCustomDiscountsPercent)
        {
            this.LineItem = LineItem;
            this.HasQ22017Discount = HasQ22017Discount;
            this.EligibleForDiscount = EligibleForDiscount;
            this.ExistingCustomDiscountsPercent = ExistingCustomDiscountsPercent;
        }

        public clsLineItem LineItem { get; set; }
        public bool HasQ22017Discount { get; set; }
        public bool EligibleForDiscount { get; set; }
        public double ExistingCustomDiscountsPercent { get; set; }
    }
}
