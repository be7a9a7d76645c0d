/*
 * Builds one PerformanceData XML document about this machine, the service process and every client
 * not marked removed, then submits it through DataAccess under the install GUID. The constructor
 * only stores the logs, paths, client list and app info. Run does all the work and builds a fresh
 * document on each call, so it can be run repeatedly. Only a Success result is written to the
 * debug log, and other outcomes write nothing here.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Xml;

namespace BaseCampCommon
{
    /// <summary>Gathers this machine's and its client installs' performance data and submits it to the web services.</summary>
    public class clsPerformanceData
    {
        private LogFile m_oErrorLog;
        private LogFile m_oPTSLog;
        private LogFile m_oDebugLog;
        private string m_sAppPath;
        private Guid m_gInstallGuid;
        private ClientConfigList m_oCCList;
        private string m_sWebServices;
        private BaseCampAppInfo m_oBCInfo;

        public clsPerformanceData(LogFile ErrorLog, LogFile PTSLog, LogFile DebugLog, string AppPath, Guid InstallGuid,
            ClientConfigList List, string WebServices, BaseCampAppInfo BCInfo)
        {
            m_oErrorLog = ErrorLog;
            m_oPTSLog = PTSLog;
            m_oDebugLog = DebugLog;
            m_sAppPath = AppPath;
            m_gInstallGuid = InstallGuid;
            m_oCCList = List;
            m_sWebServices = WebServices;
            m_oBCInfo = BCInfo;
        }

        public void Run()
        {
            XmlDocument oDoc = new XmlDocument();
            XmlElement oRoot = oDoc.CreateElement("PerformanceData");
            oDoc.AppendChild(oRoot);
            ClientConfigList.Add(oRoot, "Machine", Environment.MachineName);
            ClientConfigList.Add(oRoot, "OSVersion", Environment.OSVersion.ToString());
            ClientConfigList.Add(oRoot, "ProcessorCount", Environment.ProcessorCount.ToString());
            ClientConfigList.Add(oRoot, "ServiceWorkingSet", Process.GetCurrentProcess().WorkingSet64.ToString());
            // The app path is made absolute first, so GetPathRoot yields a drive root even when
            // AppPath is relative. The free space is counted in bytes.
            ClientConfigList.Add(oRoot, "AppDriveFreeSpace", new DriveInfo(Path.GetPathRoot(Path.GetFullPath(m_sAppPath))).AvailableFreeSpace.ToString());
            // The round-trip "o" format keeps these times exact and independent of the machine's
            // culture.
            ClientConfigList.Add(oRoot, "LastAutoload", m_oBCInfo.LastAutoload.ToString("o"));
            ClientConfigList.Add(oRoot, "LastAutoFind", m_oBCInfo.LastAutoFind.ToString("o"));

            foreach (ClientConfig oRec in m_oCCList)
            {
                // Removed clients are left out of the data that is sent, though they stay in the
                // list.
                if (oRec.IsRemoved) continue;
                XmlElement oClient = oDoc.CreateElement("Client");
                oRoot.AppendChild(oClient);
                ClientConfigList.Add(oClient, "ClientName", oRec.ClientName);
                ClientConfigList.Add(oClient, "Version", oRec.Version);
            }

            if (DataAccess.SubmitPerformanceData(m_gInstallGuid, oDoc.OuterXml, m_oErrorLog, m_sWebServices) == ReturnCodes.Success)
                m_oDebugLog.Write("Performance data submitted");
        }
    }
}
