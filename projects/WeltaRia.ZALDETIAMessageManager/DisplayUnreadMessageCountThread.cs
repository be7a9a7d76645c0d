using System.Globalization;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;

namespace WeltaRia.ZALDETIAMessageManager
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. Each interval counts the user's unread messages
    /// and raises MessageCount with the number, for the client's status bar.
    /// </summary>
    public class DisplayUnreadMessageCountThread : MessageManagerThread
    {
        public delegate void OnMessageCount(int MessageCount);
        public event OnMessageCount MessageCount;

        private readonly IMessagesDataAccess m_oMessages;

        public DisplayUnreadMessageCountThread(int Interval, IMessagesDataAccess Messages, clsApplicationObject AppObject, string AppPath, CultureInfo Culture)
            : base(Interval, AppObject, AppPath)
        {
            m_oMessages = Messages;
            ThreadCulture = Culture;
        }

        protected override void DoWork()
        {
            int iCount = m_oMessages.GetUnreadMessageCount();
            OnMessageCount oHandler = MessageCount;
            if (oHandler != null)
                oHandler(iCount);
        }
    }
}
