using System;
using System.IO;

namespace WeltaRia.Log
{
    /// <summary>Appends timestamped messages to a log file in a given folder, which it makes when missing.</summary>
    public class LogUtility
    {
        private static readonly object s_oLock = new object();
        private readonly string m_sLogFilePath;
        private readonly bool m_bUseBlockLock;
        private readonly string m_sLevel = string.Empty;

        /// <summary>The level a line is posted at; the log's default level is written on each line.</summary>
        public enum LogLevel
        {
            DEBUG
        }

        /// <summary>The lowest severity a log writes, as the server data access names it.</summary>
        public enum ErrorSeverityLevel
        {
            Debug
        }

        public LogUtility(string logDirectory, string logFileName, bool useBlockLock, ErrorSeverityLevel defaultLevel) : this(logDirectory, logFileName, useBlockLock)
        {
        }

        public LogUtility(string logDirectory, string logFileName) : this(logDirectory, logFileName, false)
        {
        }

        public LogUtility(string logDirectory, string logFileName, bool useBlockLock)
        {
            // The folder is made when missing (a new user's profile folder, a relative DebugLogs).
            Directory.CreateDirectory(logDirectory);
            m_sLogFilePath = Path.Combine(logDirectory, logFileName);
            m_bUseBlockLock = useBlockLock;
        }

        /// <summary>The thread manager's logs: daysToKeep is how many days a log keeps (not used here).</summary>
        public LogUtility(string logDirectory, string logFileName, bool useBlockLock, int daysToKeep) : this(logDirectory, logFileName, useBlockLock)
        {
        }

        public LogUtility(string logDirectory, string logFileName, bool useBlockLock, LogLevel defaultLogLevel) : this(logDirectory, logFileName, useBlockLock)
        {
            m_sLevel = defaultLogLevel + " ";
        }

        public void PostMessage(string message)
        {
            string line = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") + " " + m_sLevel + message + Environment.NewLine;
            if (m_bUseBlockLock)
            {
                lock (s_oLock)
                    File.AppendAllText(m_sLogFilePath, line);
            }
            else
                File.AppendAllText(m_sLogFilePath, line);
        }

        public void PostMessage(Exception ex)
        {
            PostMessage(GetMessageFromException(ex));
        }

        /// <summary>An error's message, source and stack trace, one to a line.</summary>
        public void PostMessage(string message, string source, string stackTrace)
        {
            PostMessage(message + Environment.NewLine + source + Environment.NewLine + stackTrace);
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
