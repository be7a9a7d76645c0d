using System;
using System.Collections.Generic;
using System.Xml;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Applies the quote's messages not yet processed to the local quote: a message that carries
    /// messagedata/updatedatabase/quote (the server's updatequote, pendingverification and
    /// verificationcomplete messages, written in the invariant culture) updates the quote's fields.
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
        /// True when a message changed the quote; a failure here is put in ErrorMessages.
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
                    XmlDocument oText = new XmlDocument();
                    oText.XmlResolver = null;
                    oText.LoadXml(oMessage.MessageText);
                    XmlNode oQuote = oText.SelectSingleNode("//messagedata/updatedatabase/quote");
                    if (oQuote != null)
                        bChanged |= oMessages.UpdateQuoteFields(oQuote, m_gQuoteID, System.Globalization.CultureInfo.InvariantCulture);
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
