using System;
using TormeVex.Quotation;
using TormeVex;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace WeltaRia.DaltaRix
{
    /// <summary>
    /// Brings a quote from the server into the local store, under the processing lock its caller
    /// holds: the quote web service's copy replaces the local one, which the server's sync is then
    /// recorded as having changed. Only the members its callers use are here.
    /// </summary>
    public class QuoteDownloadBusinessLogic
    {
        private readonly clsApplicationConfiguration m_oAppConfig;
        private readonly clsUser m_oUser;
        private readonly ZALDETIA.LocalDataAccess.clsDataAccess m_oLocalDataAccess;
        private readonly Guid m_gProcessingLockID;

        public QuoteDownloadBusinessLogic(clsApplicationConfiguration appConfig, clsUser user, ZALDETIA.LocalDataAccess.clsDataAccess localDataAccess, Guid processingLockID)
        {
            m_oAppConfig = appConfig;
            m_oUser = user;
            m_oLocalDataAccess = localDataAccess;
            m_gProcessingLockID = processingLockID;
        }

        /// <summary>
        /// Downloads the quote, with its lines when loadLineItems, and saves it locally (deleting the
        /// local lines the server's copy no longer holds when deleteMissingLines). Returns false when
        /// the server does not give it; downloadAsTwoStep tells whether it came as a two-step quote.
        /// The other flags choose what else the server may leave out (drawings, unit configurations,
        /// attachments) and whether the quote is marked changed by the user rather than the server.
        /// </summary>
        public bool DownloadQuote(Guid quoteID, out bool downloadAsTwoStep, bool loadLineItems, bool skipDrawings, bool skipUnitConfigurations,
            bool skipAttachments, bool deleteMissingLines, bool markChanged)
        {
            downloadAsTwoStep = false;
            clsQuotation oQuote = new clsQuotation { QuotationID = quoteID };
            string sLog = null;
            ReturnCodes eResult = new ZALDETIA.RemoteDataAccess.RemoteDataAccess(m_oAppConfig, m_oUser).GetQuoteFromServerUpdatesOnly(quoteID, ref oQuote, ref sLog,
                loadLineItems, null, string.Empty, string.Empty, new AttachmentHashCodeList());
            if (eResult != ReturnCodes.Success || oQuote == null)
            {
                return false;
            }
            downloadAsTwoStep = oQuote.QuoteType == QuoteTypes.TwoStep;
            return m_oLocalDataAccess.AddSmartQuote(oQuote, m_oUser.UserID, deleteMissingLines,
                markChanged ? LocalQuoteDirtyBit.Changed : LocalQuoteDirtyBit.ZALDETIASync);
        }
    }
}
