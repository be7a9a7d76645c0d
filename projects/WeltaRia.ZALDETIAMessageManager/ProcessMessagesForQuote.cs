using System;
using System.Collections.Generic;
using System.Xml;
using TormeVex;
using ZALDETIA.ApplicationObject;
using ZALDETIA.MessageManagement;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Applies the quote's messages not yet processed to the local quote: each message's "Quote"
    /// object (a Quote element whose children are the changed fields) updates the quote's fields.
    /// </summary>
    public class ProcessMessagesForQuote
    {
        private readonly Guid m_gQuoteID;
        private readonly clsApplicationObject m_oAppObject;

        public ProcessMessagesForQuote(Guid QuoteID, clsApplicationObject AppObject)
        {
            m_gQuoteID = QuoteID;
            m_oAppObject = AppObject;
            ErrorMessages = new List<string>();
        }

        public List<string> ErrorMessages { get; private set; }

        /// <summary>
        /// True when a message changed the quote. A message the server marked failed is kept
        /// processed with its info as its error; a failure here is put in ErrorMessages.
        /// </summary>
        public bool ProcessMessages()
        {
            bool bChanged = false;
            WeltaRia.DaltaRix.LocalDataAccess oMessages = new WeltaRia.DaltaRix.LocalDataAccess(m_oAppObject.LocalDataAccess);
            foreach (Message oMessage in oMessages.GetMessagesForQuote(m_gQuoteID))
            {
                if (oMessage.ProcessingFinished)
                    continue;
                try
                {
                    string sQuote = null;
                    IFormatProvider oFormat;
                    MessagingReturnStatus oStatus = MessageManager.AcquireObject(oMessage.MessageText, "Quote", ref sQuote, out oFormat);
                    if (oStatus.fReturn)
                    {
                        XmlDocument oQuote = new XmlDocument();
                        oQuote.XmlResolver = null;
                        oQuote.LoadXml(sQuote);
                        bChanged |= oMessages.UpdateQuoteFields(oQuote.DocumentElement, m_gQuoteID, oFormat ?? System.Globalization.CultureInfo.InvariantCulture);
                    }
                    else
                    {
                        oMessage.ErrorOccurred = true;
                        oMessage.ErrorMessage = oStatus.sAdditionalInfo;
                    }
                    oMessage.ProcessingFinished = true;
                    oMessages.UpdateMessage(oMessage);
                }
                catch (Exception e)
                {
                    ErrorMessages.Add("A message for quote " + m_gQuoteID + " could not be processed: " + e.Message);
                    return false;
                }
            }
            return bChanged;
        }
    }
}
