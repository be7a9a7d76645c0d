/*
 * Starts the harness the way its program does and checks sign-in, restart, and several of its
 * windows, layouts and line loaders. MakeClientFolder turns the run folder into a client folder:
 * it writes a configuration file pointing at a local sign-in service, whose request bodies collect
 * in m_lRequests, and a local database listing version 101. Most tests then sign in through
 * PKToolsStartupHelper.BeforeMainForm and open FormNewTestHarness, clicking private menu items
 * found by name and answering each window through MessageBoxCloser. Dispose removes the files
 * written beside the runner and stops the service.
 */
using System;
using System.Collections.Generic;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using WeltaRia;
using WeltaRia.PKTestHarness;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace PKTestHarness.Tests
{
    /// <summary>The PK Test Harness as its program starts it: WeltaRia.PKTestHarness's PKTestHarnessMain.Main through the PK tools' start.</summary>
    public class PKTestHarnessMainTests : IDisposable
    {
        /// <summary>
        /// The run folder without a trailing separator; the configuration file and local database
        /// are written there.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        /// <summary>
        /// The service adds each request it receives, so index 0 is the first sign-in of a test.
        /// </summary>
        private readonly List<string> m_lRequests = new List<string>();
        private HttpListener m_oService;

        public void Dispose()
        {
            SQLiteConnection.ClearAllPools();
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            m_oService?.Stop();
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        [Fact]
        public void MainOutsideAClientFolderOnlySaysSo()
        {
            // With no client folder set up, Main shows a single message, the one Run returns.
            Assert.Equal("This program must be run from the client folder.", MessageBoxCloser.Run(() => PKTestHarnessMain.Main(new[] { "demo", "secret" })));
        }

        /// <summary>
        /// Makes this test's folder a client folder: its local Braberen database (SQLite, as the
        /// SQL Server Compact stand-in keeps it) with the window and door configurator's version,
        /// and its secure service a local stand-in that signs the user in.
        /// </summary>
        private void MakeClientFolder()
        {
            // Sign-in succeeds with a new user ID and session s1; the returned port goes into the
            // configuration file.
            int port = SoapService.Start(m_lRequests, "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true"
                + "</AuthenticateUserSimpleResult><userID>" + Guid.NewGuid() + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            // Beside the runner, shared by every run: one stopped mid-test (test.sh runs a stopped assembly again) left its own.
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            // Opening the connection creates the empty database file, which the commands below
            // fill.
            using (var connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sApp, "Braberen.sdf")))
            {
                connection.Open();
                using (var command = connection.CreateCommand())
                {
                    Guid configuratorID = WeltaRia.UnitTestHelperRoutines.WindowAndDoorConfiguratorID;
                    // One configurator row and one version row sharing the window and door
                    // configurator ID: version 101 with working path PK101.
                    command.CommandText = "CREATE TABLE Configurators (ConfiguratorID TEXT, ConfiguratorType INT, ConfiguratorName TEXT, AssemblyName TEXT, ClassName TEXT);" +
                        "CREATE TABLE Versions (VersionID TEXT, ConfiguratorID TEXT, PKVersion INT, IncrementalPKType INT, WorkingPath TEXT);" +
                        "INSERT INTO Configurators VALUES (@ConfiguratorID, 0, 'Windows', 'WeltaRia.Client.dll', 'WeltaRia.WindowAndDoorConfigurator');" +
                        "INSERT INTO Versions VALUES (@VersionID, @ConfiguratorID, 101, 2, 'PK101');";
                    command.Parameters.AddWithValue("@ConfiguratorID", configuratorID.ToString());
                    command.Parameters.AddWithValue("@VersionID", Guid.NewGuid().ToString());
                    command.ExecuteNonQuery();
                }
            }
        }

        [Fact]
        public void MainInAClientFolderSignsInAndOpensTheHarnessOverTheLocalDatabase()
        {
            MakeClientFolder();
            List<string> versions = null, locations = null;
            List<string> said;
            // Main runs its own message loop and returns only when the harness closes, so this
            // timer reads the harness's lists from inside that loop and then closes it.
            using (Timer closer = new Timer { Interval = 50 })
            {
                closer.Tick += (s, e) =>
                {
                    FormNewTestHarness main = Application.OpenForms.OfType<FormNewTestHarness>().FirstOrDefault(f => f.Visible);
                    // Waits until the harness is visible and no modal window, such as a message
                    // box, is still open.
                    if (main != null && !Application.OpenForms.Cast<Form>().Any(f => f.Modal))
                    {
                        // Stopped first so a later tick cannot read or close the form again.
                        closer.Stop();
                        versions = ((ComboBox)main.Controls.Find("comboBoxPKVersion", true)[0]).Items.Cast<object>().Select(v => v.ToString()).ToList();
                        locations = ((ComboBox)main.Controls.Find("comboBoxDatabaseLocation", true)[0]).Items.Cast<object>().Select(v => v.ToString()).ToList();
                        main.Close();
                    }
                };
                closer.Start();
                // Any window opened during start-up is answered OK, and its text is collected.
                said = MessageBoxCloser.Answer(() => PKTestHarnessMain.Main(new[] { "demo", "secret" }), f => DialogResult.OK);
            }
            // A clean start shows no message.
            Assert.Equal(new string[0], said);
            // The first request is the sign-in, carrying the password given to Main.
            Assert.Contains("<password>secret</password>", m_lRequests[0]);
            // The local database's version of the window and door configurator follows the test version.
            Assert.Equal(2, versions.Count);
            Assert.Contains("101", versions[1]);
            // Without a server database the user works on the local one only.
            Assert.Equal(1, locations.Count);
        }

        [Fact]
        public void RestartStartsTheHarnessAgainSignedInAsTheUser()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            // The password holds a space, to check it reaches the restarted instance whole.
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "my secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            string harness = Path.Combine(m_sApp, "PKTestHarness.exe");
            // Process IDs taken before the restart, so only processes started afterwards are
            // candidates for the kill below.
            var running = new HashSet<int>(System.Diagnostics.Process.GetProcesses().Select(p => p.Id));
            try
            {
                using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
                {
                    form.Show();
                    Click(form, "miRestart", f => DialogResult.OK);
                }
                // Waits up to 600 × 100 ms, 60 seconds, for the restarted instance's sign-in to
                // arrive as the second request.
                for (int i = 0; i < 600 && m_lRequests.Count < 2; i++)
                    System.Threading.Thread.Sleep(100);
            }
            finally
            {
                // The restarted harness, which runs until it is closed.
                foreach (System.Diagnostics.Process started in System.Diagnostics.Process.GetProcesses().Where(p => !running.Contains(p.Id)))
                    if (File.Exists("/proc/" + started.Id + "/cmdline") && File.ReadAllText("/proc/" + started.Id + "/cmdline").Contains(harness))
                        started.Kill();
            }
            // The new instance signs in with the whole password, though it holds a space.
            lock (m_lRequests) Assert.Contains("<password>my secret</password>", m_lRequests[1]);
        }

        /// <summary>Clicks the form's menu item of that name (in its menus or the toolbar's drop-downs) and returns what it showed.</summary>
        private static List<string> Click(Form form, string item, Func<Form, DialogResult> answer)
        {
            // Finds a private menu item by field name, clicks it and returns what MessageBoxCloser
            // collected from the windows it answered.
            var menuItem = (ToolStripItem)form.GetType().GetField(item, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            return MessageBoxCloser.Answer(() => menuItem.PerformClick(), answer);
        }

        [Fact]
        public void TheUnitTestTemplatesWindowIsLaidOutAndReadsItsTemplatesFromThePKDatabase()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            // The private connection string is replaced with one for a local server on port 1 with
            // a one-second connect timeout.
            typeof(PKToolsConfig).GetField("m_sMainPPlusConnectionString", BindingFlags.NonPublic | BindingFlags.Instance)
                .SetValue(config, "Server=127.0.0.1,1;Database=PKPlus;User ID=pk;Password=pk;Connect Timeout=1");
            // As the harness's Unit Test Templates item opens it: past its layout, at the PK database on SQL Server.
            Assert.Throws<System.Data.SqlClient.SqlException>(() => new FormUnitTestTemplates(appObject, true, null, config));
        }

        private static IEnumerable<Control> AllControls(Control parent)
        {
            // Each child followed by all its descendants, depth first, without the parent itself.
            return parent.Controls.Cast<Control>().SelectMany(c => new[] { c }.Concat(AllControls(c)));
        }

        /// <summary>Chooses the file in an open dialog: its file name box, then Open.</summary>
        private static void ChooseFile(Form dialog, string file)
        {
            // The file name box is the dialog's first drop-down combo box; pressing the accept
            // button submits it.
            AllControls(dialog).OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = file;
            ((Button)dialog.AcceptButton).PerformClick();
        }

        [Fact]
        public void CompareUnitTestMarksTheLinesOfTwoSavedResultsThatDiffer()
        {
            MakeClientFolder();
            string first = Path.Combine(m_sApp, "resultA.xml"), second = Path.Combine(m_sApp, "resultB.xml");
            File.WriteAllLines(first, new[] { "<Test>", "<Price>10</Price>" });
            File.WriteAllLines(second, new[] { "<Test>", "<Price>12</Price>", "</Test>" });
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            var marked = new List<string>();
            const string secondTitle = "Select the second file to compare";
            // Guards chooseSecond so that the timer and the dialog handler do not both fill the
            // second dialog.
            bool secondChosen = false;
            // The harness asks again in the same open dialog, for the second file: whether the dialog
            // closer below or this timer finds it first, it is answered once.
            Action<Form> chooseSecond = dialog =>
            {
                if (!secondChosen)
                {
                    secondChosen = true;
                    ChooseFile(dialog, second);
                }
            };
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            using (Timer secondFile = new Timer { Interval = 20 })
            {
                form.Show();
                // Polls every 20 ms for a visible window with the second title, since it may open
                // without passing through the answer callback.
                secondFile.Tick += (s, e) =>
                {
                    Form dialog = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && f.Text == secondTitle);
                    if (dialog != null)
                    {
                        secondFile.Stop();
                        chooseSecond(dialog);
                    }
                };
                secondFile.Start();
                // The handler tells the windows apart: the results window is read, the
                // second-title dialog gets the second file, and any other window gets the first
                // file.
                Click(form, "menuItemCompareUnitTest", f =>
                {
                    if (f is FormCompareTestResults)
                    {
                        ListView rows = f.Controls.OfType<ListView>().Single();
                        // Marked rows are those whose back colour differs from the list's; each
                        // row's text is its line number.
                        marked.AddRange(rows.Items.Cast<ListViewItem>().Where(i => i.BackColor != rows.BackColor).Select(i => i.Text));
                    }
                    else if (f.Text == secondTitle)
                    {
                        chooseSecond(f);
                    }
                    else
                    {
                        ChooseFile(f, first);
                    }
                    return DialogResult.OK;
                });
            }
            // Deleted after the form and timer are disposed.
            File.Delete(first);
            File.Delete(second);
            // The second line differs and the third stands in one file only.
            Assert.Equal(new[] { "2", "3" }, marked);
        }

        [Fact]
        public void TheHarnessOptionsAllShowInTheirPanel()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // Searches nested controls for the options table by name.
                Control options = form.Controls.Find("tableLayoutPanelMainOptions", true)[0];
                // The seven rows of options (user, client, price book, brand, PK, database, data access) fit the top panel.
                Assert.Equal(new string[0], options.Controls.Cast<Control>().Where(c => c.Bottom > options.ClientSize.Height).Select(c => c.Name).ToArray());
                // The client's list and its search button lie apart in their cell.
                Control client = options.Controls["panelClientBoxAndButton"], list = client.Controls["comboBoxClient"], search = client.Controls["buttonClientSearch"];
                Assert.False(list.Bounds.IntersectsWith(search.Bounds));
                // Both controls lie inside their panel, and the table's second column is at least
                // as wide as the panel.
                Assert.True(client.ClientRectangle.Contains(list.Bounds) && client.ClientRectangle.Contains(search.Bounds) && ((TableLayoutPanel)options).GetColumnWidths()[1] >= client.Width);
            }
        }

        [Fact]
        public void TheTakeoffDataWindowShowsEachFieldApartWithItsLabel()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                Control[] fields = null;
                // New Line > Touch Quote Line: the takeoff data asked for the line (cancelled here).
                Click(form, "touchQuoteLineToolStripMenuItem", f =>
                {
                    // Only the window's direct controls are collected.
                    fields = f.Controls.Cast<Control>().ToArray();
                    return DialogResult.Cancel;
                });
                Assert.NotEmpty(fields);
                // Names of controls whose bounds overlap another's; none is expected.
                Assert.Equal(new string[0], fields.Where(a => fields.Any(b => a != b && a.Bounds.IntersectsWith(b.Bounds))).Select(c => c.Name).ToArray());
                // Labels, buttons and check boxes without text; none is expected.
                Assert.Equal(new string[0], fields.Where(c => (c is Label || c is Button || c is CheckBox) && string.IsNullOrEmpty(c.Text)).Select(c => c.Name).ToArray());
            }
        }

        [Fact]
        public void ALineFromATestCaseIsRefusedOverTheLocalDatabase()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // The test cases are the server's: a local user's number is asked for, then refused.
                Assert.Equal(new[] { "Load Test Case", "Test case 42 could not be loaded." }, Click(form, "mnuLoadLineFromTestCase", f =>
                {
                    // The number is given with spaces around it; the refusal shows it as 42.
                    foreach (TextBox box in AllControls(f).OfType<TextBox>()) box.Text = " 42 ";
                    return DialogResult.OK;
                }));
            }
        }

        [Fact]
        public void ALineFromATestCaseKeepsTheDrawingTheTestTookFromItsQuoteLine()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // ZALDETIA.PKTesting takes a quote line's drawing into its test as text, and WeltaRia.PKTestHarness hands the test's drawing to the line it loads.
                var drawing = new ZALDETIA.Controls.RenderControl.Primes.PrimeContainer();
                // Fractional end points, so the check below shows they come through exactly.
                drawing.AddPrime(new ZALDETIA.Controls.RenderControl.Primes.DrawLine(0, 0, 900.5f, 1500.25f));
                // A one-line quote with a single DH unit item, the input
                // CreatePKTestsFromLineItemMaster turns into a test.
                var quoteLine = new TormeVex.Quotation.clsLineItemMaster { NumberForDisplay = 1 };
                quoteLine.LineItems.Add(new TormeVex.Quotation.clsLineItem { ConfiguratorType = TormeVex.ConfiguratorTypes.Unit, ProductCode = "DH" });
                quoteLine.SerializedDrawingPrimes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertPrimeToStream(new System.Collections.ArrayList { drawing });
                TormeVex.PKTest test = ZALDETIA.PKTesting.CommonFunctions.CreatePKTestsFromLineItemMaster(
                    new List<ZALDETIA.PKTesting.LineItemMasterWrapper> { new ZALDETIA.PKTesting.LineItemMasterWrapper(quoteLine, "Q1") }, 1, false, true, false)[0];
                // LoadLineFromPPX is private: it gets the unit XML, false, the test whose drawing
                // the line takes, and a title.
                typeof(FormNewTestHarness).GetMethod("LoadLineFromPPX", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(form,
                    new object[] { "<windowgroup PKVersion=\"101\"><wsid Value=\"7\" /></windowgroup>", false, test, "From the test" });
                var quote = (TormeVex.Quotation.clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                var line = (TormeVex.Quotation.clsLineItemMaster)quote.LineItemMasters[0];
                var primes = new ZALDETIA.Controls.RenderControl.PrimeConverter().ConvertStreamToPrimes(line.SerializedDrawingPrimes);
                // The first prime container's first prime is the line drawn above.
                var drawn = (ZALDETIA.Controls.RenderControl.Primes.DrawLine)((ZALDETIA.Controls.RenderControl.Primes.PrimeContainer)primes[0]).oPrimes[0];
                // Both fractional coordinates must match exactly after passing through the test.
                Assert.Equal(new[] { 900.5f, 1500.25f }, new[] { drawn.X2, drawn.Y2 });
            }
        }

        [Fact]
        public void ALineLoadedFromTheClipboardShowsItsUnitXml()
        {
            MakeClientFolder();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // Without a line the view asks for one.
                Assert.Equal(new[] { "Select a line first." }, Click(form, "menuItemViewUnitXML", f => DialogResult.OK));
                // An empty clipboard is refused as no unit configuration, and no line is added.
                Clipboard.Clear();
                // One message refusing the empty clipboard; the following view shows that no line
                // was added.
                Assert.Single(Click(form, "mnuLoadLineFromPpxClipboard", f => DialogResult.OK));
                Assert.Equal(new[] { "Select a line first." }, Click(form, "menuItemViewUnitXML", f => DialogResult.OK));
                string unit = "<windowgroup PKVersion=\"101\"><wsid Value=\"7\" /></windowgroup>";
                Clipboard.SetText(unit);
                // Loaded from the clipboard text, this adds the line the next view shows.
                Click(form, "mnuLoadLineFromPpxClipboard", f => DialogResult.OK);
                string shown = null;
                Click(form, "menuItemViewUnitXML", f =>
                {
                    shown = f.Controls.Find("richTextBox1", true).Single().Text;
                    return DialogResult.OK;
                });
                // The unit XML is shown unchanged.
                Assert.Equal(unit, shown);
            }
        }
    }
}
