using System;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.DaltaRix;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;
using ZALDETIA.LocalDataAccess;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Keeps the quote cache (the local copies of the
    /// user's quotes) up to date: each minute, a local quote that the server changed since the cache
    /// got it, and that the user has neither open nor changed here, is downloaded again, under the
    /// local database's processing lock.
    /// </summary>
    public class CacheQuoteThread : MessageManagerThread
    {
        private const int CacheThreadTime = 60000; // 1 minute

        private readonly clsDataAccess m_oLocalDataAccess;

        public CacheQuoteThread(clsApplicationObject AppObject, clsDataAccess LocalDataAccess)
            : base(CacheThreadTime, AppObject, AppObject.AppPath)
        {
            m_oLocalDataAccess = LocalDataAccess;
        }

        protected override void DoWork()
        {
            ListLocalQuotes(m_oLocalDataAccess, null);
            Guid gQuoteID;
            while (NextQuote(out gQuoteID))
            {
                DateTime dtServer = DateTime.MinValue;
                if (IsOpenQuote(gQuoteID) || m_oLocalDataAccess.GetQuoteDirtyBit(gQuoteID) == LocalQuoteDirtyBit.Changed
                    || m_oAppObject.RemoteDataAccess.GetQuoteLastUpdated(gQuoteID, ref dtServer) != ReturnCodes.Success_QueryFound
                    || dtServer <= m_oLocalDataAccess.GetLastUpdateTime(gQuoteID))
                    continue;
                Guid gLock = clsDataAccess.ObtainProcessingLockID(m_oLocalDataAccess);
                try
                {
                    bool bTwoStep;
                    if (!new QuoteDownloadBusinessLogic(m_oAppObject.AppConfig, m_oAppObject.User, m_oLocalDataAccess, gLock).DownloadQuote(gQuoteID, out bTwoStep, true, false, false, false, true, false))
                        PostError("Quote " + gQuoteID + " could not be downloaded into the cache.");
                }
                finally
                {
                    clsDataAccess.RemoveProcessingLockID(gLock, m_oLocalDataAccess);
                }
            }
        }
    }
}
