using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.GlobalChanges;
using ZALDETIA.HelperClasses;
using ZALDETIA.QuoteManagement;
using ZALDETIA.QuoteManagement.CopyQuote;
using ZALDETIA.UpdatePK;

namespace WeltaRia.ClientApplication
{
    /// <summary>How an alternate of a quote is made: the copy's options, and the changes run on its lines.</summary>
    public class CreateAlternateOptions : QuoteCopyOptions
    {
        public enum AlternateChangeTypes
        {
            None,
            GlobalChanges,
            GlobalChangesSeries,
        }

        public AlternateChangeTypes ChangeType { get; set; }
        /// <summary>The alternate's comment (TorraTo's suggestions give one; nothing reads it).</summary>
        public string Comment { get; set; }
        /// <summary>The answers changed, by brand (GlobalChanges).</summary>
        public GlobalChangeOptions GlobalChangeOptions { get; set; }
        /// <summary>The series the lines move to (GlobalChangesSeries).</summary>
        public GlobalSeriesChangeOptions SeriesChangeOptions { get; set; }
    }
}

namespace WeltaRia.ClientApplication.HelperClasses
{
    /// <summary>The steps of Form1's alternate of a quote.</summary>
    public static class CreateAlternateStatic
    {
        /// <summary>Throws when the alternate can't be made (as the copy refuses a quote: CopyQuoteHelper.QuoteCanBeCopiedReactive).</summary>
        public static void AlternateCanBeCreatedReactive(clsQuotation quote, clsApplicationObject appObject, bool pkVersionUpdateRequired)
        {
            string error = CopyQuoteHelper.QuoteCanBeCopiedReactive(quote, appObject, pkVersionUpdateRequired);
            if (error != null)
                throw new InvalidOperationException(error);
        }

        /// <summary>
        /// The alternate: a copy of the quote (the options' lines, name and comment) in its project,
        /// a child quote of it (OPTION_QUOTE) recorded among its child quotes.
        /// </summary>
        public static clsQuotation CloneQuoteForAlternate(clsApplicationObject appObject, clsQuotation quote, CreateAlternateOptions options,
            bool removeSpecialOrderApproval, bool removeBOM, AProgrammingPoints programmingPoints)
        {
            clsQuotation alternate = CopyQuoteHelper.CreateCloneBeforeNewQuoteForm(quote, appObject, options);
            alternate.ChildType = ChildQuoteTypes.OPTION_QUOTE;
            alternate.ParentQuotes.Add(new QuoteRelationShip { ParentID = quote.QuotationID, ChildID = alternate.QuotationID, ParentQuoteNumber = quote.QuoteNumber, ChildType = alternate.ChildType });
            quote.ChildQuotes.Add(new QuoteRelationShip { ParentID = quote.QuotationID, ChildID = alternate.QuotationID, ParentQuoteNumber = quote.QuoteNumber, ChildType = alternate.ChildType });
            return alternate;
        }
    }
}

namespace WeltaRia.ClientApplication.GlobalChanges
{
    /// <summary>An alternate's answer changes, by brand.</summary>
    public static class GlobalChangesStatic
    {
        /// <summary>
        /// Each brand's changes become the quote's preferences of the brand, and the brand's lines
        /// (those of the options, or all) run again through their configurators with them; the
        /// changed lines are listed. False when a line fails.
        /// </summary>
        public static bool RunGlobalChangesForAlternate(ref List<Guid> changedLIMIDList, AProgrammingPoints programmingPoints, clsQuotation quote,
            clsApplicationObject appObject, IWin32Window owner, KeepOverridePricesQuoteAnswer keepOverridePrices, GlobalChangeOptions options)
        {
            changedLIMIDList = new List<Guid>();
            if (quote.ConfiguratorPreferences == null)
                quote.ConfiguratorPreferences = new clsPreferencesList();
            foreach (KeyValuePair<int, GlobalChangeList> brandChanges in options.Changes)
            {
                foreach (GlobalChange change in brandChanges.Value)
                {
                    quote.ConfiguratorPreferences.RemoveAll(old => old.BrandID == brandChanges.Key && old.Name == change.Name);
                    quote.ConfiguratorPreferences.Add(new clsPreferences { BrandID = brandChanges.Key, Name = change.Name, AnswerName = change.ReplacementValue });
                }
                // The quote is saved with its preferences' XML (as ZALDETIA.UpdatePK's preference update keeps it).
                QuotePreferencesHelper.RegenerateQuotePreferencesXml(quote);
                // The listed lines are the caller's: on an alternate, the lines they were copied from (as the copy's LineItemMastersToCopy).
                changedLIMIDList.AddRange(quote.LineItemMasters.Where(line => line.BrandID == brandChanges.Key && (options.LineItemMastersToChange == null
                    || options.LineItemMastersToChange.Contains(line.LineItemMasterID) || options.LineItemMastersToChange.Contains(line.SourceLineItemMaster))).Select(line => line.LineItemMasterID));
            }
            return changedLIMIDList.Count == 0 || UpdatePKStatic.RunUpdatePK(quote, changedLIMIDList, appObject, programmingPoints,
                keepOverridePrices.KeepDealerPricing, keepOverridePrices.KeepCustomerPricing, false, false, owner);
        }
    }

    /// <summary>An alternate's lines moved to another series.</summary>
    public static class SeriesChangesStatic
    {
        /// <summary>The series change is a global change of the brand's Series answer (RunGlobalChangesForAlternate).</summary>
        public static bool RunSeriesChangesForAlternate(ref List<Guid> changedLIMIDList, AProgrammingPoints programmingPoints, clsQuotation quote,
            clsApplicationObject appObject, IWin32Window owner, GlobalSeriesChangeOptions options)
        {
            GlobalChangeOptions changes = new GlobalChangeOptions { LineItemMastersToChange = options.LineItemMastersToChange };
            changes.Changes.Add(options.BrandID, new GlobalChangeList { new GlobalChange { Name = "Series", ReplacementValue = options.NewSeries, BrandID = options.BrandID } });
            return GlobalChangesStatic.RunGlobalChangesForAlternate(ref changedLIMIDList, programmingPoints, quote, appObject, owner,
                new KeepOverridePricesQuoteAnswer { KeepDealerPricing = true, KeepCustomerPricing = true }, changes);
        }
    }
}
