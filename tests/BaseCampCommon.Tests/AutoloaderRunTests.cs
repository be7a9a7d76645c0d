/*
 * Runs one client's Autoloader job against a local web services server on a free loopback port, in
 * a fresh temporary app folder for each test. The constructor lays out the folders and files the
 * job reads, WriteProgram puts executable shell scripts in place of the client's programs, and
 * RunAutoloaders builds the job by reflection, runs it and returns the history log. Each test
 * stages its files, calls RunAutoloaders, then checks the logs and the .args files the scripts
 * leave; Dispose stops the server and deletes the folder.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Net;
using System.Reflection;
using BaseCampCommon;
using BaseCampService;
using Xunit;

namespace BaseCampCommon.Tests
{
    /// <summary>
    /// A client's Autoloader run as the service's Autoloader timer runs it (MainService.clsProcessAutoloaders),
    /// against the web services' stand-in: the throttling, the Autoloader files and the logs go through BaseCampCommon.
    /// </summary>
    public class AutoloaderRunTests : IDisposable
    {
        readonly string m_sAppPath = Path.Combine(Path.GetTempPath(), "BaseCampCommonTest" + Guid.NewGuid().ToString("N"));
        readonly string m_sData;
        readonly string m_sClient;
        readonly HttpListener m_oServer;
        readonly string m_sWebServices;

        public AutoloaderRunTests()
        {
            m_sData = Path.Combine(m_sAppPath, "WebServicesData");
            m_sClient = Path.Combine(m_sAppPath, "Client1");
            Directory.CreateDirectory(Path.Combine(m_sAppPath, "ServiceLogs"));
            Directory.CreateDirectory(m_sData);
            Directory.CreateDirectory(m_sClient);
            int iPort = SoapService.FreePort();
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + iPort + "/");
            m_sWebServices = "http://127.0.0.1:" + iPort + "/BaseCampServices.asmx";
            // Written in the constructor, so every RunAutoloaders call finds this file list in the
            // server's data folder.
            File.WriteAllText(Path.Combine(m_sData, "AutoloaderFiles.txt"), "\\Autoloader.exe\n");
            File.WriteAllText(Path.Combine(m_sClient, "FENMERO_App.ver"), "3.5.3027.100");
        }

        /// <summary>A client program: a script that writes its arguments beside itself and ends with the exit code.</summary>
        void WriteProgram(string sName, int iExitCode)
        {
            string sProgram = Path.Combine(m_sClient, sName);
            File.WriteAllText(sProgram, "#!/bin/sh\necho \"$@\" > \"$(dirname \"$0\")/" + sName + ".args\"\nexit " + iExitCode + "\n");
            // The job starts the scripts as programs, so they need the execute bit, and waiting
            // for chmod makes sure it is set first; this needs /bin/sh and chmod on the machine.
            Process.Start("chmod", "+x " + sProgram).WaitForExit();
        }

        /// <summary>Runs the Autoloader timer's job for the one client; returns the PTS (history) log.</summary>
        string RunAutoloaders()
        {
            ClientConfigList oList = new ClientConfigList();
            // Location is joined with a backslash, and the history entries asserted below spell it
            // the same way.
            oList.Add(new ClientConfig { Location = m_sClient + "\\ParadigmPlus.exe", ClientName = "Client1", UserName = "demo", Password = "secret", Version = "3.5.3027.100" });
            LogFile oPTSLog = new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "history.log"));
            LogFile oRecentLog = new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "recent.log"));
            // The nested type is not public, so it is looked up by name, and CreateInstance
            // matches these arguments to its constructor by position; a change to that constructor
            // fails here only at run time.
            Type tProcess = typeof(MainService).GetNestedType("clsProcessAutoloaders", BindingFlags.NonPublic);
            object oProcess = Activator.CreateInstance(tProcess, new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "error.log")), oPTSLog,
                new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "debug.log")), oRecentLog, m_sAppPath,
                new LogFile(Path.Combine(m_sAppPath, "ServiceLogs", "updater.log")), m_sWebServices, oList, true, false, null, true);
            // Run is invoked synchronously, so the logs are complete when it returns; if no
            // history entry was written, the empty string is returned.
            tProcess.GetMethod("Run").Invoke(oProcess, null);
            return File.Exists(oPTSLog.Path) ? File.ReadAllText(oPTSLog.Path) : string.Empty;
        }

        [Fact]
        public void TheClientsAutoloaderRunsFromItsCopyAndItsExitCodeIsLoggedInTheHistory()
        {
            WriteProgram("AutoloaderUpdater.exe", 0);
            WriteProgram("Autoloader.exe", 5);
            // an entry older than the 90 days the history keeps, in the log's own format
            File.WriteAllText(Path.Combine(m_sAppPath, "ServiceLogs", "history.log"), DateTime.Now.AddDays(-91).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "|Client1|demo|old|ErrorOccurred\n");
            // and one older than the 60 minutes the recent log keeps
            File.WriteAllText(Path.Combine(m_sAppPath, "ServiceLogs", "recent.log"), DateTime.Now.AddMinutes(-61).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) + "|Client1|demo|old|ErrorOccurred\n");

            string sHistory = RunAutoloaders();

            // The test expects Autoloader.exe's exit code 5 to be recorded as NoUpdatesNeeded, and
            // both "old" entries, 91 days and 61 minutes back, to have been pruned.
            Assert.Contains("|Client1|demo|" + m_sClient + "\\ParadigmPlus.exe|NoUpdatesNeeded", sHistory);
            Assert.DoesNotContain("|old|", sHistory);
            string sRecent = File.ReadAllText(Path.Combine(m_sAppPath, "ServiceLogs", "recent.log"));
            Assert.Contains("|NoUpdatesNeeded", sRecent);
            Assert.DoesNotContain("|old|", sRecent);
            // The args file is the only trace that AutoloaderUpdater.exe was started.
            Assert.True(File.Exists(Path.Combine(m_sClient, "AutoloaderUpdater.exe.args")));
        }

        [Fact]
        public void AClientOverTheThrottlingLimitIsNotRun()
        {
            WriteProgram("AutoloaderUpdater.exe", 0);
            WriteProgram("Autoloader.exe", 5);
            // A throttling maximum of 0 in the server's data folder gets the client denied, so the
            // updater script must not start.
            File.WriteAllText(Path.Combine(m_sData, "ThrottlingMax.txt"), "0");

            string sHistory = RunAutoloaders();

            Assert.Contains("|Client1|demo|" + m_sClient + "\\ParadigmPlus.exe|BaseCampThrottlingDenial", sHistory);
            Assert.False(File.Exists(Path.Combine(m_sClient, "AutoloaderUpdater.exe.args")));
        }

        public void Dispose()
        {
            m_oServer.Close();
            // An IOException from the delete is swallowed, leaving the temporary folder in place
            // rather than failing the test.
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
