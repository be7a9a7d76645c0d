/*
 * Starts the scheduler through Program.Start against a temporary client folder and a local
 * web-services server, then checks the error text returned and the main window. xUnit builds a new
 * StartTests for each fact, so each test gets its own folders, its own free port and its own
 * server, which reads the user list from the data folder. The constructor writes that list, the
 * server-address config and an encrypted scheduler config; tests overwrite these before calling
 * Start when they need other settings. Dispose closes the server, restores the working directory
 * and deletes both folders.
 */
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using TormeVex.Security;
using Xunit;

namespace ZALDETIA.SchedulerNET.Tests
{
    /// <summary>
    /// Scheduler.exe's start on a client folder whose BraberenIP.config points at the web services'
    /// stand-in, where planner (password secret) may sign in.
    /// </summary>
    public class StartTests : IDisposable
    {
        /// <summary>
        /// The 32-digit GUID in the name keeps each instance's folder apart from those of other
        /// instances and earlier runs.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "scheduler-start-" + Guid.NewGuid().ToString("N"));
        private readonly string m_sData = Path.Combine(Path.GetTempPath(), "scheduler-webservices-" + Guid.NewGuid().ToString("N"));
        private readonly HttpListener m_oServer;
        /// <summary>
        /// Saved so that Dispose can put the working directory back for the next test.
        /// </summary>
        private readonly string m_sCurrent = Environment.CurrentDirectory;

        public StartTests()
        {
            // The port is chosen first because both the server's prefix and BraberenIP.config need
            // it.
            int port = SoapService.FreePort();
            Directory.CreateDirectory(m_sFolder);
            Directory.CreateDirectory(m_sData);
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"planner\" Password=\"secret\" ID=\"" + Guid.NewGuid() + "\" /></Users>");
            // The server reads its users from m_sData, so Users.xml is written before it starts;
            // TheUserSignsInWithTheRightsOfItsGroup rewrites that file after the server has
            // started.
            m_oServer = new BaseCampWebServices.Program(m_sData).Start("http://127.0.0.1:" + port + "/");
            // RemoteServer1 points the client at the local server's port.
            File.WriteAllText(Path.Combine(m_sFolder, "BraberenIP.config"),
                "<config><servers RemoteServer1=\"http://127.0.0.1:" + port + "\" QuoteService=\"/QuoteService.asmx\" /></config>");
            new Encryption().Encrypt("<scheduler><config ProgrammingPointAssembly=\"ZALDETIA.SchedulerNET\" /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
        }

        public void Dispose()
        {
            m_oServer.Close();
            Environment.CurrentDirectory = m_sCurrent;
            Directory.Delete(m_sFolder, true);
            Directory.Delete(m_sData, true);
        }

        [Fact]
        public void WithSkipAutoloaderTheUserSignsInAndTheMainWindowOffersTheScreens()
        {
            FormScheduler window;
            // The arguments are the user, the password, a third value and the SkipAutoloader flag,
            // which starts without running an Autoloader.exe from the folder.
            string error = Program.Start(new[] { "planner", "secret", "_", "SkipAutoloader" }, m_sFolder, out window);

            Assert.Null(error);
            using (window)
                Assert.Contains("Schedules/Work Calendar", window.Screens);
            // Started from another folder, the bin logic reads the Milenix settings of the client folder by name (ScheduleBinLogic).
            new Encryption().Encrypt("<CONFIGURATION><GlobalSettings /><Applications><Application Key=\"FensaZa\"><Settings Debug=\"true\" /></Application></Applications></CONFIGURATION>",
                Path.Combine(m_sFolder, "MilenixSettings.config.enc"));
            // loadConfig reads the settings file just written, whose application entry sets Debug
            // to true.
            FensaZa.loadConfig();
            Assert.True(FensaZa.getDebugFlag());
        }

        [Fact]
        public void TheShippedConfigurationNamesTheMainWindow()
        {
            // The configuration copied from the test output replaces the constructor's; passing
            // true lets the copy overwrite the existing file.
            File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "scheduler.config.enc"), Path.Combine(m_sFolder, "scheduler.config.enc"), true);
            FormScheduler window;
            string error = Program.Start(new[] { "planner", "secret", "_", "SkipAutoloader" }, m_sFolder, out window);

            Assert.Null(error);
            using (window)
                Assert.Equal("Scheduler - planner", window.Text);
        }

        [Fact]
        public void TheUserSignsInWithTheRightsOfItsGroup()
        {
            // The user now belongs to a group whose security entry grants mass maintenance, and
            // the config below turns the feature on. With both in place the screen is offered.
            File.WriteAllText(Path.Combine(m_sData, "Users.xml"), "<Users><User Name=\"planner\" Password=\"secret\" ID=\"" + Guid.NewGuid()
                + "\"><Group Name=\"Inventory\"><ZALDETIASecurity><MPTrackPointMassMaintenance value=\"1\" /></ZALDETIASecurity></Group></User></Users>");
            new Encryption().Encrypt("<scheduler><config ProgrammingPointAssembly=\"ZALDETIA.SchedulerNET\" TrackPointMassMaintenance=\"true\" /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            FormScheduler window;
            string error = Program.Start(new[] { "planner", "secret", "_", "SkipAutoloader" }, m_sFolder, out window);

            Assert.Null(error);
            using (window)
                Assert.Contains("Inventory/TrackPoint Mass Maintenance", window.Screens);
        }

        [Fact]
        public void WithReceivingThresholdsConfiguredTheirSecurityScreenIsOnThePurchasingMenu()
        {
            new Encryption().Encrypt("<scheduler><config ProgrammingPointAssembly=\"ZALDETIA.SchedulerNET\" EnablePurchaseOrderReceivingThresholds=\"true\" /></scheduler>", Path.Combine(m_sFolder, "scheduler.config.enc"));
            FormScheduler window;
            string error = Program.Start(new[] { "planner", "secret", "_", "SkipAutoloader" }, m_sFolder, out window);

            Assert.Null(error);
            using (window)
                Assert.Contains("Purchasing/Receiving Thresholds Security", window.Screens);
        }

        [Fact]
        public void AWrongPasswordStopsTheStart()
        {
            FormScheduler window;
            string error = Program.Start(new[] { "planner", "guess", "_", "SkipAutoloader" }, m_sFolder, out window);

            // A refused sign-in returns the error and no window.
            Assert.StartsWith("The user name or password is not valid", error);
            Assert.Null(window);
        }

        [Fact]
        public void WithoutSkipAutoloaderTheFoldersAutoloaderMustBeThere()
        {
            FormScheduler window;
            string error = Program.Start(new[] { "planner", "secret", "_" }, m_sFolder, out window);

            // Without the flag, and with no Autoloader.exe in the folder, the start stops with
            // this error.
            Assert.Contains("Autoloader is missing", error);
        }

        /// <summary>Without SkipAutoloader the folder's Autoloader runs first with the user and password as they are.</summary>
        [Fact]
        public void TheFoldersAutoloaderRunsFirstWithTheUserAndPassword()
        {
            string autoloader = Path.Combine(m_sFolder, "Autoloader.exe");
            // A shell script that writes its arguments, separated by spaces, to args.txt beside
            // itself. chmod makes it executable, so this test needs a Unix-like system.
            File.WriteAllText(autoloader, "#!/bin/sh\necho \"$@\" > \"$(dirname \"$0\")/args.txt\"\n");
            System.Diagnostics.Process.Start("chmod", "+x " + autoloader).WaitForExit();
            FormScheduler window;
            // The password contains a double quote and a trailing backslash.
            Program.Start(new[] { "planner", "se\"cret\\", "_" }, m_sFolder, out window);

            // The file holds only the user and the password, unchanged. So the autoloader received
            // them as two separate arguments and did not receive the third value.
            Assert.Equal("planner se\"cret\\", File.ReadAllText(Path.Combine(m_sFolder, "args.txt")).Trim());
        }

        [Fact]
        public void ACredentialsServerThatDoesNotAnswerStopsTheStart()
        {
            FormScheduler window;
            // The credentials-server argument replaces the user and password, which are given as
            // underscores; no server named NoSuchPipe is running.
            string error = Program.Start(new[] { "_", "_", "_", "SkipAutoloader", "CredentialsServer:NoSuchPipe" }, m_sFolder, out window);

            // The error names the server in lower case.
            Assert.StartsWith("The credentials server nosuchpipe did not answer", error);
        }

        [Fact]
        public void ACredentialsServerHandsTheUserAndPasswordItSignsInWith()
        {
            string serverID = "Scheduler" + Guid.NewGuid().ToString("N");
            // The server task hands over planner and secret under a fresh name while Start is
            // asking for them.
            var server = System.Threading.Tasks.Task.Run(() => new TormeVex.Credentials.NamedPipesCredentialsExchangeServer()
                .WriteData(serverID, new TormeVex.Credentials.UserInfo { UserName = "planner", Password = "secret" }, 10000));
            FormScheduler window;
            string error = Program.Start(new[] { "_", "_", "_", "SkipAutoloader", "CredentialsServer:" + serverID }, m_sFolder, out window);
            // Waiting after Start rethrows any failure of the server task.
            server.Wait();

            Assert.Null(error);
            using (window)
                Assert.Contains("planner", window.Text);
        }
    }
}
