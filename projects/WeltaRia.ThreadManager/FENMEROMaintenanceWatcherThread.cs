using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration;

namespace WeltaRia.FENMEROMaintenanceWatcher
{
    /// <summary>
    /// Written from WeltaRia.ThreadManager's ThreadManager. In a terminal server session that runs the
    /// shared application folder, watches the client's program file there each minute: when a
    /// maintenance release replaces it, the client is closed (Application.Exit), so that the user
    /// starts the new release.
    /// </summary>
    public class FENMEROMaintenanceWatcherThread : IDisposable
    {
        private const int WatchInterval = 60000; // 1 minute

        private readonly clsApplicationConfiguration m_oAppConfig;
        private readonly string m_sProgramFile;
        private DateTime m_dtRelease;
        private System.Threading.Timer m_oTimer;

        public FENMEROMaintenanceWatcherThread(clsApplicationConfiguration AppConfig)
        {
            m_oAppConfig = AppConfig;
            m_sProgramFile = Application.ExecutablePath;
        }

        public void Start()
        {
            m_dtRelease = File.GetLastWriteTimeUtc(m_sProgramFile);
            m_oTimer = new System.Threading.Timer(Watch, null, WatchInterval, WatchInterval);
        }

        public void Stop()
        {
            if (m_oTimer != null)
            {
                using (ManualResetEvent oDone = new ManualResetEvent(false))
                {
                    m_oTimer.Dispose(oDone);
                    oDone.WaitOne();
                }
                m_oTimer = null;
            }
        }

        public void Abort()
        {
            if (m_oTimer != null)
            {
                m_oTimer.Dispose();
                m_oTimer = null;
            }
        }

        public void Dispose()
        {
            Abort();
        }

        private void Watch(object state)
        {
            if (File.GetLastWriteTimeUtc(m_sProgramFile) != m_dtRelease)
                Application.Exit();
        }
    }
}
