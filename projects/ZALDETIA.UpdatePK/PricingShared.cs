using System;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace WeltaRia
{
    /// <summary>The per-line pricing defaults a new or edited line takes from its quote.</summary>
    public static class PricingShared
    {
        /// <summary>The line item takes the quote's margin (once; again when forced).</summary>
        public static void SetMarginPreferences(clsQuotation quote, clsLineItem line, bool force, clsApplicationObject appObject, int brandID)
        {
            if (line.MarginPreferencesSet && !force)
                return;
            if (quote.MarginPctPreference > 0 && quote.MarginPctPreference < 100 && !line.OverrideCustomerPrice)
                line.CustomerListPrice = line.DealerPrice / (1 - quote.MarginPctPreference / 100.0);
            line.MarginPreferencesSet = true;
        }

        /// <summary>The line's items are taxed for the customer when the quote has a tax rate; an item whose taxable flag its user locked keeps it.</summary>
        public static void SetDefaultTaxes(clsApplicationObject appObject, clsQuotation quote, Guid lineItemMasterID)
        {
            clsLineItemMaster line = quote.GetLineItemMaster(lineItemMasterID);
            if (line == null)
                return;
            foreach (clsLineItem item in line.GetAllLineItems())
                if (!item.CustomerTaxableLocked)
                    item.CustomerIsTaxable = quote.TaxRatePercent > 0;
        }
    }
}
