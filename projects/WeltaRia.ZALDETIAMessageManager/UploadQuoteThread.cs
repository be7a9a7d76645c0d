using System;
using System.Collections.Generic;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Sends the user's changed local quotes to the server. Here it uploads one quote when asked
    /// (DoProcessQuote); the upload runs through the quote web service.
    /// </summary>
    public class UploadQuoteThread : IDisposable
    {
        private readonly clsApplicationObject m_oAppObject;
        private readonly AProgrammingPoints m_oProgrammingPoints;

        public UploadQuoteThread(clsApplicationObject AppObject, AProgrammingPoints ProgrammingPoints)
        {
            m_oAppObject = AppObject;
            m_oProgrammingPoints = ProgrammingPoints;
            ErrorMessages = new List<string>();
        }

        public List<string> ErrorMessages { get; private set; }

        /// <summary>
        /// Uploads the local quote when the user changed it (or always, with Force), then records
        /// the server's time of it and that the copies agree. False, with the reason in
        /// ErrorMessages, when it is not here or the server refuses it.
        /// </summary>
        public bool DoProcessQuote(Guid QuoteID, bool Force)
        {
            try
            {
                if (!Force && m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(QuoteID) != LocalQuoteDirtyBit.Changed)
                    return true;
                clsQuotation oQuote = new clsQuotation { QuotationID = QuoteID };
                if (!m_oAppObject.LocalDataAccess.LoadQuote(ref oQuote))
                {
                    ErrorMessages.Add("Quote " + QuoteID + " is not on this machine.");
                    return false;
                }
                DateTime dtServerUpdate = DateTime.MinValue;
                ReturnCodes eResult = m_oAppObject.RemoteDataAccess.UploadQuote(oQuote, ref dtServerUpdate);
                if (eResult != ReturnCodes.Success)
                {
                    ErrorMessages.Add("The server refused quote " + QuoteID + ": " + eResult);
                    return false;
                }
                oQuote.LastServerUpdate = dtServerUpdate;
                m_oAppObject.LocalDataAccess.AddSmartQuote(oQuote, m_oAppObject.User.UserID, false, LocalQuoteDirtyBit.ZALDETIASync);
                return true;
            }
            catch (Exception e)
            {
                ErrorMessages.Add("Quote " + QuoteID + " could not be uploaded: " + e.Message);
                return false;
            }
        }

        public void Dispose()
        {
        }
    }
}
