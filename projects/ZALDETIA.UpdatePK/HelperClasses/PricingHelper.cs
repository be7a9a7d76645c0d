using TormeVex.NameValue;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.HelperClasses
{
    /// <summary>The quote repricing EditItemShared runs after its line changes.</summary>
    public static class PricingHelper
    {
        /// <summary>
        /// A customer discount is applied to the quote's lines unless none is known (negative, as the client's header gives it),
        /// the quote is read-only or it is reordered by a user who may not.
        /// </summary>
        public static bool CanUpdateQuoteDiscount(float customerDiscount, clsQuotation quote, clsApplicationObject appObject, bool reOrderQuote = true)
        {
            return customerDiscount >= 0 && quote != null && !quote.ReadOnly && reOrderQuote;
        }

        /// <summary>Reprices the brand's lines at the quote's margin, each between the margin hooks.</summary>
        public static void UpdateMarginWithTieredPromotion(AProgrammingPoints programmingPoints, clsQuotation quote, clsApplicationObject appObject, bool useCustomerListPriceCodes,
            LineItemMasterList lines, int brandID, bool updateAll = false, LineItemMasterList linesNotToReprice = null)
        {
            foreach (clsLineItemMaster line in lines)
            {
                if (line.BrandID != brandID || (linesNotToReprice != null && linesNotToReprice.Contains(line)))
                    continue;
                programmingPoints.BeforeUpdateMargin(new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItemMaster, quote, line, null, appObject));
                appObject.UpdateMarginFromQuote(line, quote, updateAll, useCustomerListPriceCodes);
                programmingPoints.AfterUpdateMargin(new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItemMaster, quote, line, null, appObject));
            }
        }

        /// <summary>Reprices the quote at the customer discount; a negative discount (none known) leaves its prices.</summary>
        public static void UpdateQuotePricing(clsQuotation quote, float customerDiscount, clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            if (customerDiscount >= 0)
                UpdateQuoteAfterLineChanges(quote, customerDiscount, appObject, programmingPoints);
        }

        /// <summary>Applies the customer discount to every line of the quote.</summary>
        public static void UpdateQuoteAfterLineChanges(clsQuotation quote, float customerDiscount, clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            if (!CanUpdateQuoteDiscount(customerDiscount, quote, appObject))
                return;
            foreach (clsLineItemMaster line in quote.LineItemMasters)
                Pricing.UpdatePricing(line, customerDiscount, appObject.AppConfig.DiscountUserEnteredParts);
        }
    }
}
