/*
 * Runs Program.Main in the test's base folder and captures the message box it ends with.
 * MakeClientFolder starts a local HTTP service whose requests collect in m_lRequests and whose
 * reply is a fixed AuthenticateUserSimple response. It also writes the IP configuration file
 * pointing at that service and an empty Braberen.sdf. Dispose deletes both files, stops the
 * listener if one was started and removes the thread exception handler registered under
 * PKToolsStartupHelper.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.BOMGenerator.GUI;

namespace ZALDETIA.BOMGenerator.GUI.Tests
{
    /// <summary>
    /// The BOM Generator's start (Program.Main) in this test's folder: a client folder once
    /// it holds a local Braberen database; its secure service is a local stand-in of the SOAP service.
    /// </summary>
    public class ProgramTests : IDisposable
    {
        /// <summary>
        /// Base folder without a trailing separator; every file the tests create or delete lives
        /// here.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        private readonly List<string> m_lRequests = new List<string>();
        /// <summary>
        /// Stays null unless MakeClientFolder runs, hence the null-conditional Stop in Dispose.
        /// </summary>
        private HttpListener m_oService;

        public void Dispose()
        {
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            m_oService?.Stop();
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        private void MakeClientFolder(string signInResult)
        {
            // The sign-in result ("true" or "false") is spliced into the reply along with a fresh
            // user ID and session s1. The listener's port comes back and goes into the
            // configuration below.
            int port = SoapService.Start(m_lRequests, "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>" + signInResult
                + "</AuthenticateUserSimpleResult><userID>" + Guid.NewGuid() + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            File.WriteAllText(Path.Combine(m_sApp, "Braberen.sdf"), string.Empty);
        }

        [Fact]
        public void MainOutsideAClientFolderOnlySaysSo()
        {
            // Neither file exists in this test, and Main shows this message and nothing more.
            Assert.Equal("This program must be run from the client folder.", MessageBoxCloser.Run(() => Program.Main(new[] { "demo", "secret" })));
        }

        [Fact]
        public void MainReportsARefusedSignIn()
        {
            MakeClientFolder("false");
            string message = MessageBoxCloser.Run(() => Program.Main(new[] { "demo", "wrong" }));
            // The first request must carry the password given as Main's second argument.
            Assert.Contains("<password>wrong</password>", m_lRequests[0]);
            Assert.NotNull(message);
            Assert.NotEqual("This program must be run from the client folder.", message);
        }

        [Fact]
        public void MainSignsInThenReadsTheBrandsFromTheCatalogServer()
        {
            // The tool's configuration here names no catalog server: the brands can't be read.
            MakeClientFolder("true");
            string message = MessageBoxCloser.Run(() => Program.Main(new[] { "demo", "secret" }));
            Assert.Contains("<password>secret</password>", m_lRequests[0]);
            // The message names ConnectionString because the brands cannot be read.
            Assert.Contains("ConnectionString", message);
        }
    }
}
