using System;
using System.IO;
using System.Reflection;
using System.ServiceProcess;
using System.Threading;
using BaseCampCommon;
using BaseCampService;
using Xunit;

namespace BaseCampService.Tests
{
    public class MainServiceTests
    {
        /// <summary>
        /// Starts the service as Program does from a console, for a new Base Camp folder whose advanced options
        /// set the Autoloader window; the web services are down (a closed port) and the options let the Autoloader run anyway.
        /// </summary>
        /// <returns>The last Autoloader run that the service wrote to BaseCampInfo.enc.</returns>
        private static DateTime RunServiceWithAutoloaderWindow(DateTime StartTime, DateTime EndTime, int WaitMS, DateTime LastAutoload = default(DateTime))
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sAppPath, "ServiceLogs"));
            new BaseCampAppInfo { LastAutoload = LastAutoload }.WriteConfig(sAppPath + "\\BaseCampInfo.enc");
            File.WriteAllText(Path.Combine(sAppPath, "BaseCampAdvancedOptions.xml"),
                "<BaseCampAdvancedOptions><StartupDelayMinutes>0</StartupDelayMinutes><RunAutoloaderEvenIfWebServicesDown>true</RunAutoloaderEvenIfWebServicesDown>"
                + "<AutoloaderStartTime>" + StartTime.ToString("HH:mm:ss") + "</AutoloaderStartTime><AutoloaderEndTime>" + EndTime.ToString("HH:mm:ss")
                + "</AutoloaderEndTime><DisableAutoFindProcess>true</DisableAutoFindProcess></BaseCampAdvancedOptions>");

            // the web services: a closed port of this machine
            File.WriteAllText(Path.Combine(sAppPath, "DevConfig.xml"), "<DevConfig><WebServices>http://127.0.0.1:9/BaseCampServices.asmx</WebServices></DevConfig>");

            MainService oService = new MainService(new LogFile(Path.Combine(Path.Combine(sAppPath, "ServiceLogs"), "error.log")), sAppPath);
            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { new string[0] });

            BaseCampAppInfo oInfo = new BaseCampAppInfo { LastAutoload = LastAutoload };
            for (int i = 0; i < WaitMS / 100 && oInfo.LastAutoload == LastAutoload; i++)
            {
                Thread.Sleep(100);
                try
                {
                    oInfo.LoadFromConfig(sAppPath + "\\BaseCampInfo.enc");
                }
                catch (Exception)
                {
                    // being written
                }
            }

            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);
            try
            {
                Directory.Delete(sAppPath, true);
            }
            catch (IOException)
            {
            }
            return oInfo.LastAutoload;
        }

        [Fact]
        public void AutoloaderTimerRunsInsideItsWindow()
        {
            DateTime dtNow = DateTime.Now;
            Assert.NotEqual(DateTime.MinValue, RunServiceWithAutoloaderWindow(dtNow.AddHours(-1), dtNow.AddHours(1), 10000));
        }

        [Fact]
        public void AutoloaderTimerRunsInsideAWindowThatWrapsPastMidnight()
        {
            // from an hour ago until two hours ago, the next day
            DateTime dtNow = DateTime.Now;
            Assert.NotEqual(DateTime.MinValue, RunServiceWithAutoloaderWindow(dtNow.AddHours(-1), dtNow.AddHours(-2), 10000));
        }

        [Fact]
        public void AutoloaderTimerWaitsOutsideItsWindow()
        {
            DateTime dtNow = DateTime.Now;
            Assert.Equal(DateTime.MinValue, RunServiceWithAutoloaderWindow(dtNow.AddHours(2), dtNow.AddHours(3), 3000));
        }

        [Fact]
        public void AutoloaderWaitsItsFrequencyHoursAfterItsLastRun()
        {
            // the default frequency: every 3 hours; the last run an hour ago
            DateTime dtNow = DateTime.Now;
            DateTime dtLast = dtNow.AddHours(-1);
            Assert.Equal(dtLast, RunServiceWithAutoloaderWindow(dtNow.AddHours(-1), dtNow.AddHours(1), 3000, dtLast));
        }

        /// <summary>
        /// Once started, the service cold starts each client of ClientConfig.config.enc whose version
        /// allows it: its ParadigmPlus.exe run with the client's user, password and "CS" (a user name
        /// with an apostrophe, which Mono's command line reads as a quote, and a password with a double
        /// quote and a closing backslash, as they are).
        /// </summary>
        [Fact]
        public void ServiceStartColdStartsEachClient()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            string sClient = Path.Combine(sAppPath, "Client");
            Directory.CreateDirectory(Path.Combine(sAppPath, "ServiceLogs"));
            Directory.CreateDirectory(sClient);
            File.WriteAllText(Path.Combine(sAppPath, "DevConfig.xml"), "<DevConfig><WebServices>http://127.0.0.1:9/BaseCampServices.asmx</WebServices></DevConfig>");
            File.WriteAllText(Path.Combine(sClient, "FENMERO_App.ver"), "3.5.3027.100");
            // the client program: a script that writes its arguments
            string sProgram = Path.Combine(sClient, "ParadigmPlus.exe");
            File.WriteAllText(sProgram, "#!/bin/sh\necho \"$@\" > \"$(dirname \"$0\")/args.txt\"\n");
            System.Diagnostics.Process.Start("chmod", "+x " + sProgram).WaitForExit();
            ClientConfigList oClients = new ClientConfigList();
            oClients.Add(new ClientConfig { Location = sClient + "\\ParadigmPlus.exe", ClientName = "Demo", UserName = "o'brien", Password = "se\"cret\\" });
            oClients.WriteConfig(Path.Combine(sAppPath, "ClientConfig.config.enc"));

            MainService oService = new MainService(new LogFile(Path.Combine(Path.Combine(sAppPath, "ServiceLogs"), "error.log")), sAppPath);
            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { new string[0] });
            string sArgs = Path.Combine(sClient, "args.txt");
            for (int i = 0; i < 100 && !File.Exists(sArgs); i++)
                Thread.Sleep(100);
            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);

            Assert.Equal("o'brien se\"cret\\ CS", File.Exists(sArgs) ? File.ReadAllText(sArgs).Trim() : null);
            Directory.Delete(sAppPath, true);
        }

        /// <summary>
        /// The web services at that port of this machine: they answer 503 (down) until Back holds, then that they are alive.
        /// They listen from the first: a connection that comes in while Mono's HttpListener starts (here the service's
        /// checks every 200 ms) meets its connection list not yet made, and the exception ends the whole process.
        /// </summary>
        private static System.Net.HttpListener WebServices(int iPort, Func<bool> Back)
        {
            System.Net.HttpListener oServer = new System.Net.HttpListener();
            oServer.Prefixes.Add("http://127.0.0.1:" + iPort + "/");
            oServer.Start();
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        System.Net.HttpListenerContext oContext = oServer.GetContext();
                        if (Back())
                        {
                            byte[] bReply = System.Text.Encoding.UTF8.GetBytes("<IsAliveResponse><IsAlive>true</IsAlive></IsAliveResponse>");
                            oContext.Response.OutputStream.Write(bReply, 0, bReply.Length);
                        }
                        else
                            oContext.Response.StatusCode = 503;
                        oContext.Response.Close();
                    }
                }
                catch (Exception)
                {
                    // stopped
                }
            }) { IsBackground = true }.Start();
            return oServer;
        }

        /// <summary>
        /// A service that can't reach the web services in its ten start attempts (every 30 seconds; run here in turn)
        /// checks the connection from then on, and once the web services answer it starts BaseCampServiceRestarter.exe.
        /// </summary>
        [Fact]
        public void AfterTenFailedStartsTheServiceChecksTheConnectionAndRestartsOnceItIsBack()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sAppPath, "ServiceLogs"));
            File.WriteAllText(Path.Combine(sAppPath, "BaseCampAdvancedOptions.xml"), "<BaseCampAdvancedOptions><StartupDelayMinutes>60</StartupDelayMinutes></BaseCampAdvancedOptions>");
            System.Net.Sockets.TcpListener oFree = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            oFree.Start();
            int iPort = ((System.Net.IPEndPoint)oFree.LocalEndpoint).Port;
            oFree.Stop();
            File.WriteAllText(Path.Combine(sAppPath, "DevConfig.xml"), "<DevConfig><WebServices>http://127.0.0.1:" + iPort + "/BaseCampServices.asmx</WebServices>"
                + "<TicksCheckConnected>200</TicksCheckConnected><SuppressAutoUpdate>true</SuppressAutoUpdate></DevConfig>");
            string sRestarter = Path.Combine(sAppPath, "BaseCampServiceRestarter.exe");
            File.WriteAllText(sRestarter, "#!/bin/sh\ntouch \"$(dirname \"$0\")/restarted\"\n");
            System.Diagnostics.Process.Start("chmod", "+x " + sRestarter).WaitForExit();

            bool bBack = false;
            System.Net.HttpListener oServer = WebServices(iPort, () => bBack);
            MainService oService = new MainService(new LogFile(Path.Combine(Path.Combine(sAppPath, "ServiceLogs"), "error.log")), sAppPath);
            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { new string[0] });
            MethodInfo oStartupEvents = typeof(MainService).GetMethod("ProcessStartupEvents", BindingFlags.Instance | BindingFlags.NonPublic);
            for (int i = 0; i < 10; i++)
                oStartupEvents.Invoke(oService, new object[] { null });

            // the web services are back
            bBack = true;
            string sRestarted = Path.Combine(sAppPath, "restarted");
            for (int i = 0; i < 100 && !File.Exists(sRestarted); i++)
                Thread.Sleep(100);
            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);
            oServer.Stop();

            Assert.True(File.Exists(sRestarted));
            Directory.Delete(sAppPath, true);
        }

        /// <summary>
        /// Each start attempt while the web services are down (every 30 seconds; run here in turn) starts the
        /// e-mail timer again: one timer stays, so once the web services answer a queued e-mail is tried once
        /// each TicksEmailQueue (each attempt's timer tried it once more).
        /// </summary>
        [Fact]
        public void StartAttemptsWhileTheWebServicesAreDownLeaveOneEmailTimer()
        {
            string sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampTest" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Path.Combine(sAppPath, "ServiceLogs"));
            File.WriteAllText(Path.Combine(sAppPath, "BaseCampAdvancedOptions.xml"), "<BaseCampAdvancedOptions><StartupDelayMinutes>60</StartupDelayMinutes>"
                + "<EmailQueueMaxSendAttempts>100</EmailQueueMaxSendAttempts></BaseCampAdvancedOptions>");
            System.Net.Sockets.TcpListener oFree = new System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0);
            oFree.Start();
            int iPort = ((System.Net.IPEndPoint)oFree.LocalEndpoint).Port;
            oFree.Stop();
            File.WriteAllText(Path.Combine(sAppPath, "DevConfig.xml"), "<DevConfig><WebServices>http://127.0.0.1:" + iPort + "/BaseCampServices.asmx</WebServices>"
                + "<TicksEmailQueue>6000</TicksEmailQueue><SuppressAutoUpdate>true</SuppressAutoUpdate></DevConfig>");
            // no mail server is configured: each try fails and counts an attempt
            EmailQueue.Enqueue(sAppPath, "ops@example.com", "Subject", "Body");
            string sEmail = Directory.GetFiles(Path.Combine(sAppPath, "EmailQueue"))[0];

            bool bBack = false;
            System.Net.HttpListener oServer = WebServices(iPort, () => bBack);
            MainService oService = new MainService(new LogFile(Path.Combine(Path.Combine(sAppPath, "ServiceLogs"), "error.log")), sAppPath);
            typeof(ServiceBase).GetMethod("OnStart", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, new object[] { new string[0] });
            MethodInfo oStartupEvents = typeof(MainService).GetMethod("ProcessStartupEvents", BindingFlags.Instance | BindingFlags.NonPublic);
            for (int i = 0; i < 3; i++)
            {
                oStartupEvents.Invoke(oService, new object[] { null });
                Thread.Sleep(i < 2 ? 1000 : 2000);
            }

            // the web services are back 2 s after the last attempt's own tick, for 6 s: one tick of the one timer
            bBack = true;
            Thread.Sleep(6000);
            typeof(ServiceBase).GetMethod("OnStop", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(oService, null);
            Thread.Sleep(500);
            oServer.Stop();

            System.Xml.XmlDocument oEmail = new System.Xml.XmlDocument();
            oEmail.Load(sEmail);
            Assert.Equal("1", oEmail.DocumentElement.GetAttribute("Attempts"));
            Directory.Delete(sAppPath, true);
        }

        [Fact]
        public void AutoloaderArgumentsForCurrentClientOnTerminalServer()
        {
            ClientConfig oRec = new ClientConfig();
            oRec.UserName = "demo";
            oRec.Password = "secret";
            oRec.Version = "3.5.3027.100";
            BaseCampAdvancedOptions oOptions = new BaseCampAdvancedOptions();
            oOptions.RunningOnTerminalServer = true;

            FENMEROLaunchProcessParams oParams = MainService.ReturnArgsForAutoloader(oRec, oOptions, false, AutoloaderProcessType.Autoloader);

            Assert.Equal(FENMEROProcess.Application.Autoloader, oParams.TargetApp);
            Assert.Equal("demo", oParams.UserName);
            Assert.Equal("secret", oParams.Password);
            Assert.Equal(new[] { "BC", "1", "skipuserinteractionui", "terminalserver" }, oParams.AdditionalParamaters.ToArray());
        }

        [Fact]
        public void AutoloaderUpdaterArgumentsForOldClient()
        {
            ClientConfig oRec = new ClientConfig();
            oRec.Version = "3019.101";

            FENMEROLaunchProcessParams oParams = MainService.ReturnArgsForAutoloader(oRec, null, true, AutoloaderProcessType.AutoloaderUpdater);

            Assert.Equal(FENMEROProcess.Application.AutoloaderUpdater, oParams.TargetApp);
            Assert.Equal(new[] { "Me", "1", "\"\"" }, oParams.AdditionalParamaters.ToArray());
        }

        [Fact]
        public void IntegrationLicenceRefusedWithoutLicence()
        {
            string sFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".config.enc");
            BaseCampIntegrationLicense oLicence = new BaseCampIntegrationLicense();
            oLicence.LoadFromConfig(sFile);
            Assert.False(oLicence.Licensed);

            // a licence for an integration but no users is no licence
            oLicence.IntegrationName = "Dealer";
            oLicence.WriteConfig(sFile);
            BaseCampIntegrationLicense oLoaded = new BaseCampIntegrationLicense();
            oLoaded.LoadFromConfig(sFile);
            Assert.Equal("Dealer", oLoaded.IntegrationName);
            Assert.False(oLoaded.Licensed);
            File.Delete(sFile);
        }

        [Fact]
        public void IntegrationRunsHourlyUnlessItsSettingsNameAnInterval()
        {
            string sFile = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".config.enc");
            File.WriteAllBytes(sFile, new Encryption().Encrypt("<IntegrationSettings />"));
            BaseCampIntegrationSettings oSettings = new BaseCampIntegrationSettings();
            oSettings.LoadFromConfig(sFile);
            Assert.Equal(3600000, oSettings.RunInterval);

            File.WriteAllBytes(sFile, new Encryption().Encrypt("<IntegrationSettings><RunInterval>60000</RunInterval></IntegrationSettings>"));
            oSettings.LoadFromConfig(sFile);
            Assert.Equal(60000, oSettings.RunInterval);
            File.Delete(sFile);
        }
    }
}
