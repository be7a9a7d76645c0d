using System;
using System.Collections.Generic;

namespace ZALDETIA.WCF
{
    /// <summary>
    /// Stand-in for the sign-in server's session table, which no project holds: the sign-in (not
    /// rebuilt) opens a session here for a time, and the web services accept a call only while
    /// its session is open.
    /// </summary>
    public static class CommonLibraryWCF
    {
        private static readonly Dictionary<string, KeyValuePair<DateTime, TimeSpan>> m_oSessions = new Dictionary<string, KeyValuePair<DateTime, TimeSpan>>();

        /// <summary>What the sign-in does once it has checked the user: the session stays open for the time given.</summary>
        public static void OpenSession(string SessionID, TimeSpan Lifetime)
        {
            lock (m_oSessions)
            {
                m_oSessions[SessionID] = new KeyValuePair<DateTime, TimeSpan>(DateTime.UtcNow + Lifetime, Lifetime);
            }
        }

        /// <summary>
        /// Whether the session is open; an expired one is closed. With RenewSession an open session
        /// stays open as long again from now.
        /// </summary>
        public static bool ValidSessionID(string SessionID, bool RenewSession)
        {
            if (string.IsNullOrEmpty(SessionID))
            {
                return false;
            }
            lock (m_oSessions)
            {
                KeyValuePair<DateTime, TimeSpan> session;
                if (!m_oSessions.TryGetValue(SessionID, out session))
                {
                    return false;
                }
                DateTime now = DateTime.UtcNow;
                if (session.Key <= now)
                {
                    m_oSessions.Remove(SessionID);
                    return false;
                }
                if (RenewSession)
                {
                    m_oSessions[SessionID] = new KeyValuePair<DateTime, TimeSpan>(now + session.Value, session.Value);
                }
                return true;
            }
        }
    }
}
