using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using System.Xml;
using BaseCampService;
using Xunit;

namespace BaseCampCommon.Tests
{
    /// <summary>The service started as Program starts it from a console, with the web services' stand-in up (DevConfig).</summary>
    public class ServiceStartTests : IDisposable
    {
        readonly string m_sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampCommonTest" + Guid.NewGuid().ToString("N"));
        readonly string m_sData;
        readonly HttpListener m_oServer;

        public ServiceStartTests()
        {
            m_sData = Path.Combine(m_sAppPath, "WebServicesData");
            Directory.CreateDirectory(Path.Combine(m_sAppPath, "ServiceLogs"));
            Directory.CreateDirectory(m_sData);
            int iPort = SoapService.FreePort();
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + iPort + "/");
            File.WriteAllText(Path.Combine(m_sAppPath, "DevConfig.xml"), "<DevConfig><WebServices>http://127.0.0.1:" + iPort + "/BaseCampServices.asmx</WebServices></DevConfig>");
        }

        /// <summary>Starts the service with these advanced options and the one client; stops it once Done holds (60 s at most: on a loaded 2-core machine the service was seen to pause over 15 s between its calls).</summary>
        void RunService(string sMoreOptions, Func<bool> Done)
        {
            File.WriteAllText(Path.Combine(m_sAppPath, "BaseCampAdvancedOptions.xml"), "<BaseCampAdvancedOptions><StartupDelayMinutes>0</StartupDelayMinutes>"
                + "<DisableAutoloaderProcess>true</DisableAutoloaderProcess><DisableAutoFindProcess>true</DisableAutoFindProcess>" + sMoreOptions + "</BaseCampAdvancedOptions>");
            ClientConfigList oClients = new ClientConfigList();
            oClients.Add(new ClientConfig { Location = m_sAppPath + "\\Client1\\ParadigmPlus.exe", ClientName = "Client1", Version = "3.5.3027.100" });
            oClients.WriteConfig(Path.Combine(m_sAppPath, "ClientConfig.config.enc"));

            MainService oService = new MainService(new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "error.log")), m_sAppPath);
            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { new string[0] });
            for (int i = 0; i < 600; i++)
            {
                Thread.Sleep(100);
                try
                {
                    if (Done()) break;
                }
                catch (Exception)
                {
                    // being written
                }
            }
            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);
            // a timer's run that had begun ends on its own; its folder must outlast it
            Thread.Sleep(1000);
        }

        string RemoteLog()
        {
            string sRemoteLog = Path.Combine(m_sData, "Remote.log");
            return File.Exists(sRemoteLog) ? File.ReadAllText(sRemoteLog) : string.Empty;
        }

        /// <summary>
        /// The service finds the web services alive, downloads the files of its own that changed (the upgrade itself
        /// sets Windows file permissions, which Mono lacks) and then submits this machine's performance data with
        /// its clients under the install's GUID.
        /// </summary>
        [Fact]
        public void WithTheWebServicesUpTheServiceDownloadsItsChangedFilesAndSubmitsItsPerformanceData()
        {
            Directory.CreateDirectory(Path.Combine(m_sAppPath, "Client1"));
            // the web services hold a newer tray version file than the install's
            Directory.CreateDirectory(Path.Combine(m_sData, "Updates"));
            File.WriteAllText(Path.Combine(m_sData, "Updates", "BaseCampTray.ver"), "2.0");
            File.WriteAllText(Path.Combine(m_sAppPath, "BaseCampTray.ver"), "1.0");
            Guid gInstall = Guid.NewGuid();
            File.WriteAllText(Path.Combine(m_sAppPath, "InstallGUID"), gInstall.ToString());

            RunService(string.Empty, () => RemoteLog().Contains("SubmitPerformanceData"));

            string sSubmitted = RemoteLog();
            Assert.Contains("SubmitPerformanceData InstallGuid=" + gInstall, sSubmitted);
            Assert.Equal("2.0", File.ReadAllText(Path.Combine(m_sAppPath, "Updates", "BaseCampTray.ver")));
            Assert.Contains("<Client><ClientName>Client1</ClientName><Version>3.5.3027.100</Version></Client>", sSubmitted);
        }

        /// <summary>
        /// An error of the service (here the client folder it can't watch) is queued as e-mail to the addresses of the
        /// advanced options; the e-mail timer tries to send it and, with no mail server configured, keeps it for another attempt.
        /// </summary>
        [Fact]
        public void ErrorsAreQueuedAsEmailToTheAdvancedOptionsAddressesAndTriedAgainLater()
        {
            string sQueue = Path.Combine(m_sAppPath, "EmailQueue");
            Func<string> Email = () => Array.Find(Directory.GetFiles(sQueue), f => File.ReadAllText(f).Contains("Client1"));

            RunService("<EmailAddressesToSendError>ops@example.com</EmailAddressesToSendError>", () => File.ReadAllText(Email()).Contains("Attempts=\"1\""));

            XmlDocument oEmail = new XmlDocument();
            oEmail.Load(Email());
            Assert.Equal("1", oEmail.DocumentElement.GetAttribute("Attempts"));
            Assert.Equal("ops@example.com", oEmail.SelectSingleNode("/Email/To").InnerText);
        }

        public void Dispose()
        {
            m_oServer.Close();
            try
            {
                Directory.Delete(m_sAppPath, true);
            }
            catch (IOException)
            {
            }
        }
    }
}
