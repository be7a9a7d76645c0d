using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ExtraPricing;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;
using ZALDETIA.HelperClasses;

namespace ZALDETIA.QuoteManagement
{
    /// <summary>What a copy of a quote takes over; unset values keep the copy's defaults (every line, the source's names).</summary>
    public class QuoteCopyOptions
    {
        /// <summary>The copy's quote name; null keeps the source's.</summary>
        public string QuotationName { get; set; }
        /// <summary>The IDs of the lines copied; null copies every line.</summary>
        public List<Guid> LineItemMastersToCopy { get; set; }
    }
}

namespace ZALDETIA.QuoteManagement.CopyQuote
{
    /// <summary>The steps of Form1's copy of a quote (and of its alternate, CreateAlternateStatic).</summary>
    public static class CopyQuoteHelper
    {
        /// <summary>
        /// Why the quote can't be copied; null when it can. Lines without their PK version are
        /// reported only when reportWrongPK (the PK check changed the quote's data).
        /// </summary>
        public static string QuoteCanBeCopiedReactive(clsQuotation quote, clsApplicationObject appObject, bool reportWrongPK)
        {
            if (quote.Status == QuoteStatus.eDeleted || quote.Status == QuoteStatus.Deleted)
                return "The quote has been deleted and can't be copied.";
            if (reportWrongPK && quote.LineItemMasters.Exists(line => line.MissingPK))
                return "The quote has lines whose PK version is missing.";
            return null;
        }

        /// <summary>
        /// The copy of the quote before the new-quote form names it: a new open quote of the user
        /// with copies of the chosen lines (new IDs, each pointing at the line it came from), no
        /// child quotes, no parent and no quote number yet (the server draws one where it is empty).
        /// </summary>
        public static clsQuotation CreateCloneBeforeNewQuoteForm(clsQuotation quote, clsApplicationObject appObject, QuoteCopyOptions options)
        {
            clsQuotation copy = quote.CreateChildQuote(ChildQuoteTypes.Copy, true);
            copy.ParentQuotes = new QuoteRelationShipList();
            copy.Status = QuoteStatus.Open;
            copy.ReadOnly = false;
            copy.PIT = new PersonalInfoTag { gUserID = appObject.User.UserID, gMachineID = appObject.User.MachineID };
            copy.CreationDate = DateTime.Now;
            if (options != null)
            {
                if (options.LineItemMastersToCopy != null)
                    copy.LineItemMasters.RemoveAll(line => !options.LineItemMastersToCopy.Contains(line.SourceLineItemMaster));
                if (options.QuotationName != null)
                    copy.QuotationName = options.QuotationName;
            }
            return copy;
        }

        /// <summary>Once the copy is named: its lines are readied to be saved as new ones (locks cleared; the special order approval and BOM removed when asked, prices kept).</summary>
        public static void ProcessCopyAfterNewQuoteForm(clsQuotation oldQuote, clsQuotation newQuote, clsApplicationObject appObject, bool removeSpecialOrderApproval,
            bool resetSpecialOrderBOM, bool useExactComponentMasters, AProgrammingPoints programmingPoints)
        {
            newQuote.ResetLIMFieldsForCopy(removeSpecialOrderApproval, true, true, resetSpecialOrderBOM);
        }

        /// <summary>After the lines are updated: the copy is priced at the customer discount, its extra pricing copied, then the programming points' AfterQuoteCopy decides.</summary>
        public static bool ProcessCopyAfterUpdateLines(clsQuotation oldQuote, clsQuotation newQuote, clsApplicationObject appObject, AProgrammingPoints programmingPoints,
            AExtraPricing extraPricing, float customerDiscount, bool removeSpecialOrderApproval, bool resetSpecialOrderBOM, bool keepOverridePrices)
        {
            PricingHelper.UpdateQuotePricing(newQuote, customerDiscount, appObject, programmingPoints);
            CopyExtraPricingData(newQuote, appObject, programmingPoints, extraPricing, customerDiscount);
            return programmingPoints.AfterQuoteCopy(new AfterQuoteCopyOrAlternateInfo(appObject, oldQuote, newQuote, keepOverridePrices));
        }

        /// <summary>The source's extra pricing (none when there is no processor) goes to the target quote.</summary>
        public static void CopyExtraPricingData(clsQuotation targetQuote, clsApplicationObject appObject, AProgrammingPoints programmingPoints, AExtraPricing extraPricing,
            float customerDiscount)
        {
            if (extraPricing != null)
                extraPricing.CopyTo(targetQuote, customerDiscount);
        }

        /// <summary>The copied template (newTemplate) becomes the copy's: its parent is the copy, not the source.</summary>
        public static clsQuotation CopyContractTemplate(clsQuotation parentQuote, clsQuotation copyQuote, clsQuotation oldTemplate, clsQuotation newTemplate,
            clsApplicationObject appObject, AProgrammingPoints programmingPoints)
        {
            newTemplate.ParentQuotes = new QuoteRelationShipList();
            newTemplate.ParentQuotes.Add(new QuoteRelationShip { ParentID = copyQuote.QuotationID, ChildID = newTemplate.QuotationID, ParentQuoteNumber = copyQuote.QuoteNumber, ChildType = ChildQuoteTypes.Template });
            return newTemplate;
        }
    }
}
