using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.HelperClasses
{
    /// <summary>Saving quotes made from other quotes (BrataTec's service orders).</summary>
    public static class QuoteHelper
    {
        /// <summary>
        /// Saves the child quote and records it among the parent's child quotes (the parent is saved
        /// too); false when either save fails.
        /// </summary>
        public static bool SaveChildQuote(clsQuotation parentQuote, clsQuotation childQuote, clsApplicationObject appObject, SimpleQuoteOperations simpleQuoteOperations, AProgrammingPoints programmingPoints)
        {
            if ((childQuote.ChildType == ChildQuoteTypes.ServiceOrder || childQuote.ChildType == ChildQuoteTypes.ServiceOrderWithOpenQuantities) && !programmingPoints.BeforeServiceOrderSave(new CreateServiceOrderInfo(appObject, childQuote) { ParentQuote = parentQuote })) return false;
            if (!simpleQuoteOperations.SaveQuote(childQuote, true, false, true))
                return false;
            parentQuote.ChildQuotes.RemoveAll(relation => relation.ChildID == childQuote.QuotationID);
            parentQuote.ChildQuotes.Add(new QuoteRelationShip
            {
                ParentID = parentQuote.QuotationID,
                ChildID = childQuote.QuotationID,
                ParentQuoteNumber = parentQuote.QuoteNumber,
                ChildQuoteNumber = childQuote.QuoteNumber,
                ChildType = childQuote.ChildType
            });
            return simpleQuoteOperations.SaveQuote(parentQuote, true, false, true);
        }
    }
}
