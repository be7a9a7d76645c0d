using System;
using System.IO;

namespace WeltaRia.Log
{
    /// <summary>Appends timestamped messages to a log file in a given folder.</summary>
    public class LogUtility
    {
        private static readonly object s_oLock = new object();
        private readonly string m_sLogFilePath;
        private readonly bool m_bUseBlockLock;

        public LogUtility(string logDirectory, string logFileName) : this(logDirectory, logFileName, false)
        {
        }

        public LogUtility(string logDirectory, string logFileName, bool useBlockLock)
        {
            m_sLogFilePath = Path.Combine(logDirectory, logFileName);
            m_bUseBlockLock = useBlockLock;
        }

        public void PostMessage(string message)
        {
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + message + Environment.NewLine;
            if (m_bUseBlockLock)
            {
                lock (s_oLock)
                    File.AppendAllText(m_sLogFilePath, line);
            }
            else
                File.AppendAllText(m_sLogFilePath, line);
        }

        /// <summary>The exception's message followed by those of its inner exceptions, and its stack trace.</summary>
        public static string GetMessageFromException(Exception ex)
        {
            string message = ex.Message;
            for (Exception inner = ex.InnerException; inner != null; inner = inner.InnerException)
                message += " --> " + inner.Message;
            return message + Environment.NewLine + ex.StackTrace;
        }
    }
}
