using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.GlobalChanges
{
    /// <summary>An alternate's answer changes: each brand's changes, on the listed lines (null: every line of the brand).</summary>
    public class GlobalChangeOptions
    {
        public Dictionary<int, GlobalChangeList> Changes { get; set; } = new Dictionary<int, GlobalChangeList>();
        public List<Guid> LineItemMastersToChange { get; set; }

        /// <summary>Whether some answer change is chosen (the test harness's global change windows ask).</summary>
        public bool HasWorkToDo => Changes.Values.Any(changes => changes.Count > 0);
    }

    /// <summary>An alternate's series change: the brand's lines (the listed ones, null: all) move to NewSeries.</summary>
    public class GlobalSeriesChangeOptions
    {
        public string NewSeries { get; set; }
        public List<Guid> LineItemMastersToChange { get; set; }
        public int BrandID { get; set; }

        /// <summary>Whether a series to move lines to is chosen.</summary>
        public bool HasWorkToDo => !string.IsNullOrEmpty(NewSeries);
    }
}

namespace ZALDETIA.QuoteManagement
{
    /// <summary>Whether a quote's overridden dealer and customer prices stay (the price override form's answer).</summary>
    public class KeepOverridePricesQuoteAnswer
    {
        public bool KeepDealerPricing { get; set; }
        public bool KeepCustomerPricing { get; set; }
    }

    /// <summary>A copy given to another client.</summary>
    public static class ChangeClientNewPreferences
    {
        /// <summary>The copy takes its new client's quoting preferences from the server (offline it keeps the source's).</summary>
        public static void ChangeClientAndCheckPreferences(clsApplicationObject appObject, ref clsQuotation quote)
        {
            if (appObject.RemoteDataAccessSQL != null)
            {
                var preferences = appObject.RemoteDataAccessSQL.GetClientPreferences(quote.ClientID)?.ConfiguratorPreferences;
                quote.ConfiguratorPreferences = preferences?.Count > 0 ? preferences : null;
                ZALDETIA.HelperClasses.QuotePreferencesHelper.RegenerateQuotePreferencesXml(quote);
            }
        }
    }
}
