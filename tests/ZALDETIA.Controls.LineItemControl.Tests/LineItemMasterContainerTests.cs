/*
 * Opens the PK Test Harness window and drives the line-item container's context menu. Harness
 * starts a local HTTP listener that sends back a successful authentication reply. It writes the IP
 * config file pointing at the listener's port, creates a SQLite file with two empty tables, signs
 * in through PKToolsStartupHelper.BeforeMainForm and shows the form. Dispose undoes each of these
 * steps, so the folder and handlers are clear for the next test.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Windows.Forms;
using WeltaRia;
using WeltaRia.PKTestHarness;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.Controls.LineItemControl.Tests
{
    /// <summary>The line list with its totals, in the PK Test Harness's window, which sets it up and answers its menu.</summary>
    public class LineItemMasterContainerTests : IDisposable
    {
        /// <summary>
        /// The application's base folder without a trailing separator; the config file and the
        /// database are written here and deleted here.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        /// <summary>
        /// Set through SoapService.Start's out parameter and still null if Harness never ran, which
        /// is why Stop is called with the null-conditional operator.
        /// </summary>
        private HttpListener m_oService;

        public void Dispose()
        {
            // Pooled SQLite connections can keep Braberen.sdf open, so the pools are cleared
            // before the file is deleted.
            SQLiteConnection.ClearAllPools();
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            m_oService?.Stop();
            // Drops any thread-exception handler kept under PKToolsStartupHelper's type, so a
            // later test does not inherit it.
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        /// <summary>The harness's window in a client folder: its local database, and a secure service that signs the user in.</summary>
        private FormNewTestHarness Harness()
        {
            // The canned reply reports AuthenticateUserSimple as successful, with a new user ID
            // and session "s1". The returned port goes into the config file written next.
            int port = SoapService.Start(new List<string>(), "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true"
                + "</AuthenticateUserSimpleResult><userID>" + Guid.NewGuid() + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            using (var connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sApp, "Braberen.sdf")))
            {
                connection.Open();
                using (var command = connection.CreateCommand())
                {
                    // The file gets only these two tables, created empty; no configurator or
                    // version rows are inserted.
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);";
                    command.ExecuteNonQuery();
                }
            }
            PKToolsConfig config;
            clsApplicationObject appObject;
            // "demo" and "secret" are the sign-in arguments. The assertion requires startup to
            // succeed, and that yields the config and application object the form is built from.
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            var form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null);
            form.Show();
            return form;
        }

        [Fact]
        public void ItsMenuShowsTheDealerTotalAndSwitchesToTheLiteView()
        {
            using (FormNewTestHarness form = Harness())
            {
                // Find searches nested controls too, and Single fails unless exactly one container
                // is present.
                var container = (LineItemMasterContainer)form.Controls.Find("LineItemMasterContainer", true).Single();
                Control totals = container.Controls["Totals"];
                // With default settings the totals show only the customer figure. Clicking Dealer
                // Price turns on DealerPriceVisible and adds the dealer figure.
                Assert.DoesNotContain("Dealer:", totals.Text);
                Assert.Contains("Customer: ", totals.Text);

                container.ContextMenu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Dealer Price").PerformClick();
                Assert.True(container.LineItemControl.LineItemContainer.Settings.DealerPriceVisible);
                Assert.Contains("Dealer: ", totals.Text);

                container.ContextMenu.MenuItems.Cast<MenuItem>().Single(m => m.Text == "Lite View").PerformClick();
                Assert.Equal(LineItemControlViews.Lite, container.LineItemControl.LineItemContainer.Settings.LineItemControlView);
            }
        }
    }
}
