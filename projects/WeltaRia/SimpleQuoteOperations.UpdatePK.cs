using System;
using TormeVex.Quotation;

namespace WeltaRia
{
    public partial class SimpleQuoteOperations
    {
        /// <summary>The quote with this ID as LoadQuote(Guid, ref clsQuotation, ...) loads it; null when it can't be loaded (UpdatePK's EditItemShared calls this form).</summary>
        public clsQuotation LoadQuote(Guid gQuoteID, bool CheckLocking, bool UseThread, string AppName, bool LoadUnitConfigurationsForAllLines)
        {
            clsQuotation quote = new clsQuotation();
            return LoadQuote(gQuoteID, ref quote, CheckLocking, UseThread, AppName, LoadUnitConfigurationsForAllLines) ? quote : null;
        }
    }
}
