using System;
using System.Globalization;
using System.Xml;
using TormeVex;
using WeltaRia.DaltaRix.Messages;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Each interval works through the user's messages
    /// still to be processed, oldest first, as ProcessMessagesForQuote does for one quote: a message
    /// that carries messagedata/updatedatabase/quote updates that quote's fields, and the client is
    /// told (RecieveMessage; RecieveCertifiedMessage for the server's verificationcomplete). Several
    /// messages in one cycle are framed by SetMessageBatchMode. A message that cannot be read is
    /// marked finished with its error, so that it is not taken again.
    /// </summary>
    public class ProcessMessageThread : MessageManagerThread
    {
        public delegate void OnSetMessageBatchMode(bool BatchOn);
        public delegate void OnFinishProjectFolderUpdate(int ModeCode);
        public delegate void OnRecieveMessageHandler(bool RefreshLineItemControl, Guid QuoteID);
        public delegate void OnRecieveCertifiedMessage(Guid QuoteID);
        public delegate void OnRecieveOrderAck(Guid QuoteID);

        public event RetrievesDownloadProgressCallback RetrieveDownloadProgressCallback;
        public event OnSetMessageBatchMode SetMessageBatchMode;
        public event OnFinishProjectFolderUpdate FinishProjectFolderUpdate;
        public event OnRecieveMessageHandler RecieveMessage;
        public event OnRecieveCertifiedMessage RecieveCertifiedMessage;
        public event OnRecieveOrderAck RecieveOrderAckMessage;
        public event UpdateArchiveRestoreError UpdateArchiveRestoreQuoteError;

        private readonly IMessagesDataAccess m_oMessages;

        public ProcessMessageThread(int Interval, IMessagesDataAccess Messages, IDataAccess DataAccess, clsApplicationObject AppObject, string AppPath)
            : base(Interval, AppObject, AppPath)
        {
            m_oMessages = Messages;
        }

        protected override void DoWork()
        {
            bool bBatch = false;
            Message oMessage;
            while (!Stopping && (oMessage = m_oMessages.GetNextMessage()) != null)
            {
                if (!bBatch && SetMessageBatchMode != null)
                    SetMessageBatchMode(true);
                bBatch = true;
                ProcessMessage(oMessage);
            }
            if (bBatch && SetMessageBatchMode != null)
                SetMessageBatchMode(false);
        }

        private void ProcessMessage(Message oMessage)
        {
            Guid gQuoteID = Guid.Empty;
            string sType = string.Empty;
            try
            {
                XmlDocument oText = new XmlDocument();
                oText.XmlResolver = null;
                oText.LoadXml(oMessage.MessageText);
                sType = oText.DocumentElement.GetAttribute("type");
                XmlNode oQuote = oText.SelectSingleNode("//messagedata/updatedatabase/quote");
                if (oQuote != null)
                {
                    gQuoteID = new Guid(oQuote["quoteid"].InnerText);
                    m_oMessages.UpdateQuoteFields(oQuote, gQuoteID, CultureInfo.InvariantCulture);
                }
            }
            catch (Exception e)
            {
                oMessage.ErrorOccurred = true;
                oMessage.ErrorMessage = e.Message;
                PostError("Message " + oMessage.MessageID + " could not be processed: " + e.Message);
            }
            oMessage.ProcessingFinished = true;
            m_oMessages.UpdateMessage(oMessage);
            if (gQuoteID == Guid.Empty)
                return;
            if (RecieveMessage != null)
                RecieveMessage(IsOpenQuote(gQuoteID), gQuoteID);
            if (sType == "verificationcomplete" && RecieveCertifiedMessage != null)
                RecieveCertifiedMessage(gQuoteID);
        }
    }
}
