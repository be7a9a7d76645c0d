using System;
using System.IO;
using WeltaRia.Log;

namespace ZALDETIA.ApplicationObject
{
    public partial class clsApplicationObject
    {
        private LogUtility m_oErrorLog;

        /// <summary>The client's error log: ErrorLog.txt in the Logs folder beside the program, unless one is set.</summary>
        public LogUtility ErrorLog
        {
            get { return m_oErrorLog ?? (m_oErrorLog = new LogUtility(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs"), "ErrorLog.txt")); }
            set { m_oErrorLog = value; }
        }
    }
}
