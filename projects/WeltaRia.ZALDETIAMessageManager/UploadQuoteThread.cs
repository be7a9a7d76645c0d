using System;
using System.Collections.Generic;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Sends the user's changed local quotes to the server: one quote when asked (DoProcessQuote,
    /// the vendor host's and the copy's), and, as the client's thread (WeltaRia.ThreadManager's ThreadManager), each
    /// interval every local quote the user changed but the one open, telling the client of each
    /// (RecieveMessage). The upload runs through the quote web service.
    /// </summary>
    public class UploadQuoteThread : MessageManagerThread
    {
        public delegate void OnRecieveMessageHandler(bool RefreshLineItemControl, Guid QuoteID);
        public event OnRecieveMessageHandler RecieveMessage;

        private readonly AProgrammingPoints m_oProgrammingPoints;

        public UploadQuoteThread(clsApplicationObject AppObject, AProgrammingPoints ProgrammingPoints)
            : this(0, AppObject, null, ProgrammingPoints)
        {
        }

        public UploadQuoteThread(int Interval, clsApplicationObject AppObject, string AppPath, AProgrammingPoints ProgrammingPoints)
            : base(Interval, AppObject, AppPath)
        {
            m_oProgrammingPoints = ProgrammingPoints;
            ErrorMessages = new List<string>();
        }

        /// <summary>When set, the client's contacts are synchronized before each cycle's uploads.</summary>
        public IContactSyncable ContactSyncObject { get; set; }

        /// <summary>One last cycle, on the closing client's own thread.</summary>
        public void ForceRunOnClosing()
        {
            try
            {
                DoWork();
            }
            catch (Exception e)
            {
                PostError(e.Message);
            }
        }

        protected override void DoWork()
        {
            ListLocalQuotes(m_oAppObject.LocalDataAccess, gQuote => !IsOpenQuote(gQuote) && m_oAppObject.LocalDataAccess.GetQuoteDirtyBit(gQuote) == LocalQuoteDirtyBit.Changed);
            if (m_lQuotes.Count > 0 && ContactSyncObject != null)
                ContactSyncObject.PerformContactSync();
            Guid gQuoteID;
            while (NextQuote(out gQuoteID))
            {
                ErrorMessages.Clear();
                if (DoProcessQuote(gQuoteID, false))
                {
                    if (RecieveMessage != null)
                        RecieveMessage(false, gQuoteID);
                }
                else
                    PostError(string.Join(Environment.NewLine, ErrorMessages));
            }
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
    }
}
