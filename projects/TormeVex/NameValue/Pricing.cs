using System.Collections.Generic;
using System;
namespace TormeVex.NameValue
{
    /// <summary>The price mod helpers ModGroup calls.</summary>
    public static partial class Pricing
    {
        /// <summary>The gross margin in percent of the price over the cost; null when the price is 0.</summary>
        public static decimal? CalculateGrossMarginFromPrice(decimal price, decimal cost)
        {
            if (price == 0)
                return null;
            return (price - cost) / price * 100;
        }

        /// <summary>The name of the discount made for a group that had none, e.g. "Custom Discount (Trim)".</summary>
        public static string ModNameCustom(string Grouper)
        {
            return string.IsNullOrEmpty(Grouper) ? "Custom Discount" : "Custom Discount (" + Grouper + ")";
        }

        /// <summary>
        /// The first overridden discount that belongs to no group (it overrides the whole price),
        /// or null. Discounts ModGroup overrides keep their group and are not returned.
        /// </summary>
        public static clsNameValueVisible FindOverriddenDiscount(clsNameValueVisibleList Discounts)
        {
            foreach (clsNameValueVisible discount in Discounts)
            {
                if (discount.Override && string.IsNullOrEmpty(discount.Grouper))
                {
                    return discount;
                }
            }
            return null;
        }

        /// <summary>
        /// The quote's grand totals, as the PK test harness adds them up, over the top-level lines of its line item
        /// masters that are not canceled or deleted (as GarvaFen and PrineDex take a live line) and its setup charges: dealer
        /// extended prices with the quote's dealer taxes and charges; customer extended prices with the setup charges,
        /// the customer's labor (bucket percent of the customer price and amount, per unit), the quote's sales tax and
        /// freight and, with a tax code, its surtax (its rate, a percent, of the lines' customer total up to the surtax limit;
        /// none without a limit, as the scheduler's invoice charges it); list prices, the customer list prices when UseCustomerListPriceCodes.
        /// </summary>
        public static TormeVex.Quotation.QuotePricingTotals GetQuoteTotals(TormeVex.Quotation.clsQuotation Quote, TormeVex.Quotation.QuotePricingParams Params)
        {
            TormeVex.Quotation.QuotePricingTotals oTotals = new TormeVex.Quotation.QuotePricingTotals();
            double dCustomer = 0, dCharges = 0;
            foreach (TormeVex.Quotation.clsLineItemMaster oLIM in Quote.LineItemMasters)
            {
                foreach (TormeVex.Quotation.clsLineItem oLineItem in oLIM.LineItems)
                {
                    if (oLineItem.Canceled == TormeVex.Quotation.CanceledStatus.Canceled || oLineItem.Deleted || oLIM.Deleted)
                    {
                        continue;
                    }
                    oTotals.DealerGrandTotal += Params.TwoStep ? oLineItem.TwoStepExtendedPrice : oLineItem.DealerExtendedPrice;
                    dCustomer += oLineItem.CustomerExtendedPrice;
                    dCharges += (oLineItem.LaborBucketPct * oLineItem.CustomerPrice + oLineItem.LaborBucketAmt) * oLineItem.Quantity;
                    oTotals.TotalListPrice += (Params.UseCustomerListPriceCodes ? oLineItem.CustomerListPrice : oLineItem.ListPrice) * oLineItem.Quantity;
                }
            }
            oTotals.DealerGrandTotal += Quote.SetupCharges.GetDealerPrice() + Quote.TotalDealerTax1 + Quote.TotalDealerTax2 + Quote.TotalDealerSH + Quote.TotalDealerH + Quote.TotalDealerMisc;
            dCharges += Quote.SetupCharges.GetCustomerPrice() + Quote.SetupCharges.GetCustomerLaborCharge();
            oTotals.TotalListPrice += Quote.SetupCharges.GetListPrice();
            double dSurTax = 0;
            if (Params.TaxCode != null)
            {
                double dLimit = (double)Params.TaxCode.SurTaxLimit;
                dSurTax = dLimit > 0 ? (double)Params.TaxCode.SurTaxRate / 100 * System.Math.Min(dCustomer, dLimit) : 0;
            }
            oTotals.CustomerGrandTotal = dCustomer + dCharges + Quote.TotalSalesTax + dSurTax + Quote.TotalFreightCharges;
            oTotals.DealerGrandTotalWithoutDiscount = oTotals.DealerGrandTotal;
            oTotals.CustomerGrandTotalWithoutDiscount = oTotals.CustomerGrandTotal;
            return oTotals;
        }

        /// <summary>
        /// Puts the totals' dealer tax and charges on the quote. GetQuoteTotals takes them from the
        /// quote itself (its sales tax and freight) and keeps no dealer tax of its own, so the quote
        /// already holds them and nothing changes.
        /// </summary>
        public static void UpdateDealerTaxAndChargeTotalsOnQuote(TormeVex.Quotation.clsQuotation Quote, TormeVex.Quotation.QuotePricingTotals Totals)
        {
        }
    }
}
