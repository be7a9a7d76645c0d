using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.HelperClasses
{
    public static partial class QuotePreferencesHelper
    {
        /// <summary>
        /// A new quote takes the client's quoting preferences (margin, taxes, freight, labor, disclaimer, discount and list price
        /// codes, markup type, configurator preferences) and the user's two-step markup. No preferences leave the quote as it is
        /// but for the two-step markup.
        /// </summary>
        public static void CopyUserPreferencesToQuote(clsQuotation quote, float twoStepMarkupAmt, float twoStepMarkupPct, QuotingPreferences preferences, clsApplicationObject appObject)
        {
            quote.TwoStepMarginAmtPreference = twoStepMarkupAmt;
            quote.TwoStepMarginPctPreference = twoStepMarkupPct;
            if (preferences == null)
                return;
            quote.MarginAmtPreference = preferences.MarginAmt;
            quote.MarginPctPreference = preferences.MarginPct;
            quote.Tax1Preference = preferences.Tax1;
            quote.Tax2Preference = preferences.Tax2;
            quote.FreightAmtPreference = preferences.FreightAmt;
            quote.FreightPctPreference = preferences.FreightPct;
            quote.FreightTaxablePreference = preferences.FreightTaxable;
            quote.LaborAmtPreference = preferences.LaborAmt;
            quote.LaborPctPreference = preferences.LaborPct;
            quote.LaborTaxablePreference = preferences.LaborTaxable;
            quote.DisclaimerPreference = preferences.Disclaimer;
            quote.CPCMarginAmtPreference = preferences.CPCMarkupAmt;
            quote.CPCMarginPctPreference = preferences.CPCMarkupPct;
            quote.MarkupType = preferences.MarkupType;
            if (preferences.DiscountCodes != null)
                quote.DiscountCodePreferences = preferences.DiscountCodes;
            if (preferences.CustomerListPriceCodes != null)
                quote.CustomerListPriceCodePreferences = preferences.CustomerListPriceCodes;
            if (preferences.ConfiguratorPreferences?.Count > 0)
                quote.ConfiguratorPreferences = preferences.ConfiguratorPreferences;
        }
    }
}
