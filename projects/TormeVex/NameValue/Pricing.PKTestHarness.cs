using System.Collections;
using TormeVex.Quotation;

namespace TormeVex.NameValue
{
    /// <summary>The pricing the PK test harness runs on a line's items and its quote totals.</summary>
    public static partial class Pricing
    {
        /// <summary>
        /// Prices each line item from its customer list price (the margin the quote's preferences set on it):
        /// its customer price and extended price; an overridden customer price stays. The other settings are not read.
        /// </summary>
        public static void UpdateMargin(IList lineItems, CustomerPriceItemList customerPriceItems, bool updateAll, bool keepPrices, MarkupTypes markupType,
            QuoteTypes quoteType, bool useCustomerListPrice, bool updateDealerPrice, bool twoStep, bool useCustomerListPriceCodes,
            DiscountCodeList customerListPriceCodes, DiscountCodeList discountCodes, bool useBestDiscountCodePct, int brandID, bool isDealerQuote,
            WeltaRia.WebCommon.TwoStepCompanyMarkupPriceTypes twoStepPriceType, WeltaRia.WebCommon.TwoStepCompanyDiscountList twoStepCompanyDiscounts)
        {
            foreach (clsLineItem item in lineItems)
            {
                if (item.OverrideCustomerPrice)
                    continue;
                item.CustomerPrice = item.CustomerListPrice;
                item.CustomerExtendedPrice = item.CustomerPrice * item.Quantity;
            }
        }

        /// <summary>The dealer's first tax on the line item: its Tax3 rate (a percent, as the scheduler's invoice taxes the dealer) on its extended dealer price and the amounts given, when the dealer is taxed.</summary>
        public static double CalculateDealerTax1(clsLineItem item, double freight, double handling, double misc, double other)
        {
            return item.DealerIsTaxable ? item.Tax3 / 100 * (item.DealerExtendedPrice + freight + handling + misc + other) : 0;
        }

        /// <summary>The dealer's second tax on the line item, at its Tax4 rate, as CalculateDealerTax1.</summary>
        public static double CalculateDealerTax2(clsLineItem item, double freight, double handling, double misc, double other)
        {
            return item.DealerIsTaxable ? item.Tax4 / 100 * (item.DealerExtendedPrice + freight + handling + misc + other) : 0;
        }
    }
}
