using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// The forms in which RemoteDataAccessSQL's saves and the history tests call the history without a connection of their
    /// own: the names are then read on the data access's own connection.
    /// </summary>
    public partial class HistoryXMLCreation
    {
        public LineItemMasterHistory CreateLineItemMasterHistoryXML(clsLineItemMaster lineItemMaster)
        {
            return CreateLineItemMasterHistoryXML(lineItemMaster, null, null);
        }

        public QuoteHistory CreateQuoteHistoryXML(clsQuotation quote)
        {
            return CreateQuoteHistoryXML(quote, null, null);
        }

        public HistoryEntryList GenerateDeletedLineItemMasterHistory(clsQuotation newQuote, Guid quoteHistoryID)
        {
            return GenerateDeletedLineItemMasterHistory(newQuote, quoteHistoryID, null, null);
        }

        public HistoryEntry GenerateQuoteHistory(clsQuotation newQuote, QuoteHistory newQuoteHistory, string oldQuoteHistoryXML, HistoryAction? overrideHistoryAction)
        {
            return GenerateQuoteHistory(newQuote, newQuoteHistory, oldQuoteHistoryXML, overrideHistoryAction, null, null);
        }

        public HistoryEntry GenerateQuoteHistory(clsQuotation newQuote, QuoteHistory newQuoteHistory, QuoteHistory oldQuoteHistory, HistoryAction? overrideHistoryAction)
        {
            return GenerateQuoteHistory(newQuote, newQuoteHistory, oldQuoteHistory, overrideHistoryAction, null, null);
        }
    }
}
