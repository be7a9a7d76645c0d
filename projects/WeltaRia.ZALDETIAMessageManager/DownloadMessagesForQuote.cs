using System;
using System.Collections.Generic;
using TormeVex;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Brings the user's waiting messages from the server (the quote web service hands them out
    /// one at a time) into the local database, where ProcessMessagesForQuote finds the quote's.
    /// </summary>
    public class DownloadMessagesForQuote
    {
        private readonly Guid m_gQuoteID;
        private readonly clsApplicationObject m_oAppObject;

        public DownloadMessagesForQuote(Guid QuoteID, clsApplicationObject AppObject)
        {
            m_gQuoteID = QuoteID;
            m_oAppObject = AppObject;
            ErrorMessages = new List<string>();
        }

        public List<string> ErrorMessages { get; private set; }

        /// <summary>False, with the reason in ErrorMessages, when the server could not be asked or the messages not kept.</summary>
        public bool DownloadMessages()
        {
            try
            {
                List<Message> lMessages = new List<Message>();
                string sMessage = string.Empty;
                while (m_oAppObject.RemoteDataAccess.DoGetCurrentMessage(m_oAppObject.User.MachineID, m_oAppObject.User.UserID, ref sMessage) == ReturnCodes.ReturnCodesComplete)
                {
                    lMessages.Add(new Message
                    {
                        MessageID = Guid.NewGuid(),
                        UserID = m_oAppObject.User.UserID,
                        MessageName = ZALDETIA.MessageManagement.MessageManager.CreateFriendlyString(sMessage),
                        MessageText = sMessage,
                        MessageDate = DateTime.Now,
                        BackGroundProcessing = true
                    });
                    sMessage = string.Empty;
                }
                if (lMessages.Count > 0 && !new WeltaRia.DaltaRix.LocalDataAccess(m_oAppObject.LocalDataAccess).SaveMessages(lMessages))
                {
                    ErrorMessages.Add("The messages for quote " + m_gQuoteID + " could not be saved.");
                    return false;
                }
                return true;
            }
            catch (Exception e)
            {
                ErrorMessages.Add("The messages for quote " + m_gQuoteID + " could not be downloaded: " + e.Message);
                return false;
            }
        }
    }
}
