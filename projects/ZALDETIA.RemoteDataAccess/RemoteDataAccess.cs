using System;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;

namespace ZALDETIA.RemoteDataAccess
{
    /// <summary>
    /// The client's data access through the quote web service at RemoteServer1 + QuoteService of
    /// the application's configuration, for the signed-in user. Only the members the built files
    /// call are here.
    /// </summary>
    public class RemoteDataAccess
    {
        private clsApplicationConfiguration m_oAppConfig;
        private clsUser m_oUser;

        public RemoteDataAccess(clsApplicationConfiguration oAppConfig, clsUser oUser)
        {
            m_oAppConfig = oAppConfig;
            m_oUser = oUser;
        }

        private sQuoteService.QuoteService CreateQuoteService()
        {
            return new sQuoteService.QuoteService(m_oAppConfig.RemoteServer1 + m_oAppConfig.QuoteService);
        }

        /// <summary>
        /// Asks the server for the message waiting for this machine and user.
        /// </summary>
        public ReturnCodes DoGetCurrentMessage(Guid gMachineID, Guid gUserID, ref string sMessage)
        {
            using (sQuoteService.QuoteService oService = CreateQuoteService())
            {
                return oService.GetCurrentMessage(gMachineID, gUserID, ref sMessage);
            }
        }
    }
}
