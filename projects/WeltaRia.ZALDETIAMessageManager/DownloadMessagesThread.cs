using System;
using ZALDETIA.ApplicationObject;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Each interval brings the user's waiting messages
    /// from the server into the local database (DownloadMessagesForQuote), where the message
    /// processing thread finds them.
    /// </summary>
    public class DownloadMessagesThread : MessageManagerThread
    {
        public DownloadMessagesThread(int Interval, clsApplicationObject AppObject, string AppPath)
            : base(Interval, AppObject, AppPath)
        {
        }

        protected override void DoWork()
        {
            DownloadMessagesForQuote oDownload = new DownloadMessagesForQuote(Guid.Empty, m_oAppObject);
            if (!oDownload.DownloadMessages())
                PostError(string.Join(Environment.NewLine, oDownload.ErrorMessages));
        }
    }
}
