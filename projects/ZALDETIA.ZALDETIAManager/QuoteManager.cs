using System;
using System.Windows.Forms;
using TormeVex.Quotation;
using ZALDETIA.IDataAccess;
using ZALDETIA.LocalDataAccess;

namespace ZALDETIA.ZALDETIAManager
{
    /// <summary>
    /// Loads quotes and keeps their server flags for SimpleQuoteOperations, over the application's
    /// data access: the local store (the client runs locally) or the server database. Only the
    /// members its callers use are here.
    /// </summary>
    public class QuoteManager
    {
        /// <summary>How a load ended; a lock held elsewhere leaves the quote unloaded (the server tells who holds it).</summary>
        public enum LoadQuoteStatus
        {
            Success,
            Error,
            LockedForProcessing,
            LockedByThisUser,
            LockedByAnotherUser
        }

        private IDataAccess.IDataAccess oDA;

        public QuoteManager(IDataAccess.IDataAccess oDA)
        {
            this.oDA = oDA;
        }

        /// <summary>Whether the quotes are the local store's rather than the server database's.</summary>
        public bool IsRunningLocally
        {
            get { return oDA is clsDataAccess; }
        }

        private ARemoteDataAccessSQL Remote
        {
            get { return (ARemoteDataAccessSQL)oDA; }
        }

        /// <summary>
        /// Loads the quote of quote.QuotationID, after locking it for this user when the options
        /// ask for it. Locally the quote file is read with its lines unless LoadQuoteWithoutLines;
        /// on the server the quote is read without its lines (LoadAllLineItemMasters reads them).
        /// fileNotFound tells a missing local quote file from another failure. A load that fails or
        /// throws gives the lock back.
        /// </summary>
        public LoadQuoteStatus Load(ref clsQuotation quote, LineLoadingOptions loadingOptions, out bool fileNotFound)
        {
            fileNotFound = false;
            if (loadingOptions.CheckLocking)
            {
                if (!oDA.LockQuoteExclusive(quote.QuotationID, oDA.UserID))
                {
                    LockReason reason = IsRunningLocally ? LockReason.Locked : Remote.QuoteLocked(quote.QuotationID);
                    return reason == LockReason.ServerProcessing ? LoadQuoteStatus.LockedForProcessing
                        : reason == LockReason.ForMe ? LoadQuoteStatus.LockedByThisUser : LoadQuoteStatus.LockedByAnotherUser;
                }
            }
            bool loaded = false;
            try
            {
                if (IsRunningLocally)
                    loaded = ((clsDataAccess)oDA).LoadQuote(ref quote, !loadingOptions.LoadQuoteWithoutLines, loadingOptions.LoadUnitConfigurations, ref fileNotFound);
                else
                    loaded = Remote.LoadQuoteWithoutLineInformation(ref quote);
            }
            finally
            {
                if (!loaded && loadingOptions.CheckLocking)
                    oDA.UnlockQuote(quote.QuotationID, oDA.UserID);
            }
            return loaded ? LoadQuoteStatus.Success : LoadQuoteStatus.Error;
        }

        /// <summary>Reads the lines of a quote loaded from the server without them.</summary>
        public void LoadAllLineItemMasters(ref clsQuotation quote, LineLoadingOptions loadingOptions)
        {
            clsQuotation withLines = new clsQuotation { QuotationID = quote.QuotationID };
            if (Remote.LoadQuote(ref withLines))
            {
                quote.LineItemMasters.Clear();
                foreach (clsLineItemMaster lim in withLines.LineItemMasters)
                    quote.AddLineItemMaster(lim);
            }
            quote.SetLoadedLineItemMasters(true);
        }

        public string GetLockedUserName(Guid quoteID)
        {
            return oDA.GetLockUserName(quoteID);
        }

        public DateTime GetLockedTime(Guid quoteID)
        {
            return oDA.GetLockTime(quoteID);
        }

        public void QuoteHasNoManufacturerLines(Guid quoteID)
        {
            Remote.QuoteHasNoManufacturerLines(quoteID);
        }

        public void SetQuoteChangedFlag(Guid quoteID, bool changed)
        {
            Remote.SetQuoteChangedFlag(quoteID, changed);
        }

        /// <summary>Records on the server whether the quote has child quotes; the local store keeps the links with the quote.</summary>
        public void UpdateChildQuoteFlag(clsQuotation quote)
        {
            if (!IsRunningLocally)
                Remote.UpdateChildQuoteFlag(quote.QuotationID, quote.ChildQuotes.Count);
        }

        /// <summary>Shows the error the save left on the quote, unless the caller has no user to show it to.</summary>
        public static void HandleOutputErrorsAfterSave(clsQuotation quote, IDataAccess.IDataAccess dataAccess, bool suppressUI)
        {
            if (!suppressUI && !string.IsNullOrEmpty(quote.QuoteErrorMessage))
                MessageBox.Show(quote.QuoteErrorMessage, quote.QuotationName ?? string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
