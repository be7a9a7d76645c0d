/*
 * Walks each ready fixed drive, and each network drive when that is enabled, depth first. It
 * records the full path of the client executable in every folder that also holds the version file.
 * Stop may be called from another thread, and the volatile flag is checked before each drive and
 * each folder, so the walk ends soon after. WasStopped then tells the caller that ClientFiles may
 * be incomplete. ClientFiles returns the same list that Run fills, not a copy.
 */
using System;
using System.Collections.Generic;
using System.IO;

namespace BaseCampCommon
{
    /// <summary>
    /// Searches the fixed drives (and the network drives when asked) for client installs: ParadigmPlus.exe
    /// beside a FENMERO_App.ver. Run is the search thread; Stop ends it early.
    /// </summary>
    public class DirSearch
    {
        private const string CLIENT_EXE = "ParadigmPlus.exe";

        private bool m_bIncludeNetworkDrives;
        private LogFile m_oErrorLog;
        private string m_sAppPath;
        private volatile bool m_bStop = false;
        private List<string> m_oClientFiles = new List<string>();

        public DirSearch(bool IncludeNetworkDrives, LogFile ErrorLog, BaseCampAppInfo BCInfo, string AppPath)
        {
            m_bIncludeNetworkDrives = IncludeNetworkDrives;
            m_oErrorLog = ErrorLog;
            m_sAppPath = AppPath;
        }

        public bool WasStopped
        {
            get { return m_bStop; }
        }

        public List<string> ClientFiles
        {
            get { return m_oClientFiles; }
        }

        public void Run()
        {
            foreach (DriveInfo oDrive in DriveInfo.GetDrives())
            {
                if (m_bStop) return;
                // Drives that are not ready are skipped.
                if (oDrive.IsReady && (oDrive.DriveType == DriveType.Fixed || (m_bIncludeNetworkDrives && oDrive.DriveType == DriveType.Network)))
                    Search(oDrive.RootDirectory.FullName);
            }
        }

        public void Stop()
        {
            m_bStop = true;
        }

        private void Search(string Folder)
        {
            if (m_bStop) return;
            // An access or IO error ends the search of this folder, including its remaining
            // subfolders, but the parent folder goes on with its other subfolders.
            try
            {
                string sExe = Path.Combine(Folder, CLIENT_EXE);
                if (File.Exists(sExe) && File.Exists(Path.Combine(Folder, "FENMERO_App.ver")))
                    m_oClientFiles.Add(sExe.Replace('/', '\\')); // MainService splits a found path at its backslashes

                foreach (string sSubFolder in Directory.GetDirectories(Folder))
                {
                    // Reparse points such as junctions are not followed, which keeps the walk from
                    // looping or visiting a folder twice.
                    if ((File.GetAttributes(sSubFolder) & FileAttributes.ReparsePoint) == 0)
                        Search(sSubFolder);
                }
            }
            catch (UnauthorizedAccessException)
            {
            }
            catch (IOException)
            {
            }
        }
    }
}
