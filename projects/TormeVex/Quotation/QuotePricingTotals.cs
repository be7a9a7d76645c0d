using System;

namespace TormeVex.Quotation
{
    /// <summary>The grand totals of a quote (Pricing.GetQuoteTotals) and the totals of one line item master.</summary>
    public class QuotePricingTotals
    {
        /// <summary>The dealer extended prices of the quote's lines and setup charges with the dealer's taxes and charges.</summary>
        public double DealerGrandTotal { get; set; }
        /// <summary>The customer extended prices of the quote's lines and setup charges with the labor, sales tax, surtax and freight.</summary>
        public double CustomerGrandTotal { get; set; }
        public double TotalListPrice { get; set; }
        /// <summary>The grand totals before the quote's discounts, which GetQuoteTotals does not apply: the same as the totals.</summary>
        public double DealerGrandTotalWithoutDiscount { get; set; }
        public double CustomerGrandTotalWithoutDiscount { get; set; }

        /// <summary>
        /// The totals of a line item master's top-level lines that are not canceled or deleted: list price times
        /// quantity, customer extended prices, two-step extended prices (the extended dealer prices of a
        /// two-step user, who is the dealer on such a line); then dealer extended (A), dealer (B), list
        /// (C), customer (D) and two-step (E) unit prices. HasExceptionPricing tells whether a line's
        /// dealer price was overridden. Unless SpecialOrderTBD is Disabled, special-order units whose
        /// dealer price is not set yet stay out of the totals.
        /// </summary>
        public static void CalculateTotalPricesForLIM(clsLineItemMaster LIM, out double TotalListPrice, out double TotalExtendedCustomerPrice,
            out double TotalExtendedDealerPrice, out double TotalExtendedDealerPriceA, out double TotalDealerPriceB, out double TotalListPriceC,
            out double TotalCustomerPriceD, out double TotalTwoStepPriceE, out bool HasExceptionPricing, SpecialOrderBeforePricingSetDisplayTBD SpecialOrderTBD)
        {
            TotalListPrice = TotalExtendedCustomerPrice = TotalExtendedDealerPrice = 0;
            TotalExtendedDealerPriceA = TotalDealerPriceB = TotalListPriceC = TotalCustomerPriceD = TotalTwoStepPriceE = 0;
            HasExceptionPricing = false;
            foreach (clsLineItem oLineItem in LIM.LineItems)
            {
                if (oLineItem.Canceled == CanceledStatus.Canceled || oLineItem.Deleted
                    || (SpecialOrderTBD != SpecialOrderBeforePricingSetDisplayTBD.Disabled && oLineItem.SpecialOrderUnit && oLineItem.DealerPrice == 0))
                {
                    continue;
                }
                TotalListPrice += oLineItem.ListPrice * oLineItem.Quantity;
                TotalExtendedCustomerPrice += oLineItem.CustomerExtendedPrice;
                TotalExtendedDealerPrice += oLineItem.TwoStepExtendedPrice;
                TotalExtendedDealerPriceA += oLineItem.DealerExtendedPrice;
                TotalDealerPriceB += oLineItem.DealerPrice;
                TotalListPriceC += oLineItem.ListPrice;
                TotalCustomerPriceD += oLineItem.CustomerPrice;
                TotalTwoStepPriceE += oLineItem.TwoStepPrice;
                HasExceptionPricing |= oLineItem.OverrideDealerPrice;
            }
        }
    }
}
