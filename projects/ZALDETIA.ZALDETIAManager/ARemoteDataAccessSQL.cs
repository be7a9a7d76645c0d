using System;
using CommonLibrary.Quotation;
using TormeVex.Quotation;
using WeltaRia.WebCommon;

namespace ZALDETIA.IDataAccess
{
    /// <summary>The server database data access, which saves line item masters one by one.</summary>
    public abstract class ARemoteDataAccessSQL : IDataAccess
    {
        public abstract bool LoadQuote(ref clsQuotation oQD);

        public abstract bool AddSmartQuote(clsQuotation quote, Guid userID, out Guid quoteHistoryID);

        public abstract bool DeleteLineItemMaster(Guid oIMid, Guid QuoteID);

        /// <summary>Sends the fields of the master and its lines that changed.</summary>
        public abstract bool AddSmartLineItemMaster(Guid QuoteID, clsLineItemMaster oIM, Guid quoteHistoryID, bool ForceSaveAllLines, DateTime? quoteLastModified, HistoryAction? overrideHistoryAction, QuoteHashCodeTypeVersion? quoteHashCodeTypeVersion);
    }
}
