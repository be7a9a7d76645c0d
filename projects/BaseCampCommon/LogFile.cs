using System;
using System.Globalization;
using System.IO;

namespace BaseCampCommon
{
    /// <summary>
    /// A Base Camp log: one line per entry, "time|text...", the time year first (yyyy-MM-dd HH:mm:ss), which both of
    /// the service's purges read back: one in the invariant culture, the history's in the machine's. Errors are also queued as e-mail to EmailAddresses when it is set.
    /// </summary>
    public class LogFile
    {
        private static readonly object m_oLocker = new object();
        private string m_sPath;

        public LogFile(string FilePath)
        {
            m_sPath = FilePath;
        }

        public string Path
        {
            get { return m_sPath; }
        }

        /// <summary>Addresses (separated by ';' or ',') that errors are e-mailed to.</summary>
        public string EmailAddresses { get; set; }

        public void Write(string Text)
        {
            lock (m_oLocker)
            {
                File.AppendAllText(m_sPath, DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "|" + (Text ?? string.Empty).Replace("\r", "").Replace("\n", " ") + Environment.NewLine);
            }
        }

        public void Write(string Message, string Source, string StackTrace)
        {
            Write(Message + "|" + Source + "|" + StackTrace);
            QueueEmail(Message + Environment.NewLine + Source + Environment.NewLine + StackTrace);
        }

        public void Write(Exception ex)
        {
            Write(ex.Message, ex.Source, ex.StackTrace);
        }

        public void Write(AutoloaderExitCodes Code, ClientConfig Rec)
        {
            Write(Rec.ClientName + "|" + Rec.UserName + "|" + Rec.Location + "|" + Code);
        }

        public void Write(SyncAllInternalUsersExitCodes Code, ClientConfig Rec)
        {
            Write(Rec.ClientName + "|" + Rec.UserName + "|" + Rec.Location + "|" + Code);
        }

        private void QueueEmail(string Body)
        {
            if (string.IsNullOrEmpty(EmailAddresses)) return;

            // the log lives in <AppPath>\ServiceLogs
            string sAppPath = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(m_sPath.Replace('\\', '/')));
            EmailQueue.Enqueue(sAppPath, EmailAddresses, "Base Camp error on " + Environment.MachineName, Body);
        }
    }
}
