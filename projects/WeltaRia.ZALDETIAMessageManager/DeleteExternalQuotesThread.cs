using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Keeps an external user's downloaded quotes in
    /// step with the server: each interval, a local quote that the server changed since, and that
    /// the user has neither open nor changed here, is handed to the client to download again
    /// (DownloadQuote); once each clean-up interval (and at the start, when asked), the local quotes
    /// that came from the server (they have its time) and that it no longer has are deleted here, the client told of each (RecieveMessage) and of
    /// the changed contacts, and the message download is run.
    /// </summary>
    public class DeleteExternalQuotesThread : MessageManagerThread
    {
        public delegate void OnRecieveMessageHandler(bool RefreshLineItemControl, Guid QuoteID);
        public delegate void OnContactChanged(object sender, EventArgs e);
        public delegate void OnDownloadQuote(Guid gQuoteID, bool SuppressMessage, bool LoadAllLines, bool UseQuoteCache, bool suppressErrorMessage);

        public event OnRecieveMessageHandler RecieveMessage;
        public event OnContactChanged ContactChanged;
        public event OnDownloadQuote DownloadQuote;

        private readonly int m_iCleanupInterval;
        private readonly DownloadMessagesThread m_oDownloadMessages;
        private DateTime m_dtLastCleanup;

        public DeleteExternalQuotesThread(int Interval, string AppPath, bool CleanupAtStart, clsApplicationObject AppObject, int CleanupInterval, DownloadMessagesThread DownloadMessages)
            : base(Interval, AppObject, AppPath)
        {
            m_iCleanupInterval = CleanupInterval;
            m_oDownloadMessages = DownloadMessages;
            m_dtLastCleanup = CleanupAtStart ? DateTime.MinValue : DateTime.UtcNow;
        }

        protected override void DoWork()
        {
            bool bCleanup = (DateTime.UtcNow - m_dtLastCleanup).TotalMilliseconds >= m_iCleanupInterval;
            ListLocalQuotes(m_oAppObject.LocalDataAccess, null);
            List<Guid> lDeleted = new List<Guid>();
            Guid gQuoteID;
            while (NextQuote(out gQuoteID))
            {
                if (IsOpenQuote(gQuoteID) || m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(gQuoteID) == LocalQuoteDirtyBit.Changed)
                    continue;
                DateTime dtServer = DateTime.MinValue;
                DateTime dtLocal = m_oAppObject.LocalDataAccess.GetLastUpdateTime(gQuoteID);
                ReturnCodes eResult = m_oAppObject.RemoteDataAccess.GetQuoteLastUpdated(gQuoteID, ref dtServer);
                if (eResult == ReturnCodes.NoRecordsFound && bCleanup && dtLocal > DateTime.MinValue)
                {
                    if (m_oAppObject.LocalDataAccess.DeleteQuote(gQuoteID))
                        lDeleted.Add(gQuoteID);
                }
                else if (eResult == ReturnCodes.Success_QueryFound && dtServer > dtLocal && DownloadQuote != null)
                    DownloadQuote(gQuoteID, true, true, true, true);
                else if (eResult != ReturnCodes.Success_QueryFound && eResult != ReturnCodes.NoRecordsFound)
                    PostError("The server could not say when quote " + gQuoteID + " was updated: " + eResult);
            }
            if (!bCleanup)
                return;
            m_dtLastCleanup = DateTime.UtcNow;
            foreach (Guid gDeleted in lDeleted)
                if (RecieveMessage != null)
                    RecieveMessage(false, gDeleted);
            if (lDeleted.Count > 0 && ContactChanged != null)
                ContactChanged(this, EventArgs.Empty);
            if (m_oDownloadMessages != null)
                m_oDownloadMessages.ForceRun();
        }
    }
}
