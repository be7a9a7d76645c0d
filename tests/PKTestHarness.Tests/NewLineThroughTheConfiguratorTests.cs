/*
 * Builds a client folder over a brand prepared by another test assembly and runs the harness's new
 * line and version list through the configurator of PK version 101. MakeClientFolderOverABrand
 * starts a local sign-in service, writes the configuration file pointing at it, lets the other
 * assembly write the brand and PK101 files, and copies its local database beside the program.
 * HarnessOverVersion101 adds the quick code tables a new line needs, signs in and opens the
 * harness with version 101 selected. LoadConfiguredPart then adds a line, and LineActionsTests
 * reuses both methods through reflection. Dispose deletes what the setup wrote beside the program
 * and stops the service.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SQLite;
using System.IO;
using System.Linq;
using System.Net;
using System.Reflection;
using System.Windows.Forms;
using TormeVex.Quotation;
using WeltaRia;
using WeltaRia.PKTestHarness;
using WeltaRiaEditor;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;

namespace PKTestHarness.Tests
{
    /// <summary>
    /// The harness's My Build line through the configurator, over the brand of tests/ZALDETIA.CallOldParadigm.Tests
    /// (its ConfiguratorOverABrand: a local database of the window and door configurator's version 101, and the
    /// version's brand database and PK scripts in PK101, where the harness looks: beside the program).
    /// </summary>
    public class NewLineThroughTheConfiguratorTests : IDisposable
    {
        /// <summary>
        /// The run folder without a trailing separator; the configuration file and local database
        /// are written there.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        /// <summary>
        /// A new folder under the temp path for each instance, with a trailing separator so file
        /// names can be appended directly.
        /// </summary>
        private readonly string m_sFixture = Path.Combine(Path.GetTempPath(), "harnessbrand" + Guid.NewGuid().ToString("N")) + Path.DirectorySeparatorChar;
        /// <summary>
        /// The folder the harness searches for version 101's PK files; it is created by the brand
        /// setup and deleted in Dispose.
        /// </summary>
        private readonly string m_sPKRoot = Path.Combine(Application.StartupPath, "PK101");
        private HttpListener m_oService;

        public void Dispose()
        {
            // Pooled SQLite connections are released first so the database files below can be
            // deleted.
            SQLiteConnection.ClearAllPools();
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            if (Directory.Exists(m_sFixture)) Directory.Delete(m_sFixture, true);
            if (Directory.Exists(m_sPKRoot)) Directory.Delete(m_sPKRoot, true);
            m_oService?.Stop();
            // Removes the entry ThreadExceptionHandlers keeps for PKToolsStartupHelper, which is
            // registered by the BeforeMainForm calls in these tests.
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        /// <summary>This test's folder as a client folder over the fixture's brand, its secure service signing the user in.</summary>
        private void MakeClientFolderOverABrand()
        {
            // The service answers the sign-in call with success, a new user ID and session s1; its
            // port is what the configuration file points at.
            int port = SoapService.Start(new List<string>(), "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true"
                + "</AuthenticateUserSimpleResult><userID>" + Guid.NewGuid() + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            Directory.CreateDirectory(m_sFixture);
            // The other test assembly's build is found relative to this run folder and loaded from
            // there.
            Assembly fixture = Assembly.LoadFrom(Path.GetFullPath(Path.Combine(m_sApp, "..", "..", "..", "ZALDETIA.CallOldParadigm.Tests", "bin", "Debug", "ZALDETIA.CallOldParadigm.Tests.dll")));
            // ConfiguratorOverABrand is private and static, so it is invoked through reflection
            // with the fixture folder and the PK root to fill.
            fixture.GetType("ZALDETIA.CallOldParadigm.Tests.CallConfiguratorTests").GetMethod("ConfiguratorOverABrand", BindingFlags.NonPublic | BindingFlags.Static)
                .Invoke(null, new object[] { m_sFixture, m_sPKRoot });
            // Releases the fixture's pooled connections so its database file can be copied.
            SQLiteConnection.ClearAllPools();
            // The fixture's local database is the client folder's, its configurator the one the harness lists.
            File.Copy(m_sFixture + "BrabeRen.db3", Path.Combine(m_sApp, "Braberen.sdf"), true);
            using (var connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sApp, "Braberen.sdf")))
            using (var command = connection.CreateCommand())
            {
                connection.Open();
                // With no WHERE clause, every configurator and version row takes the window and
                // door configurator's ID; PKDLLList is created empty.
                command.CommandText = "UPDATE Configurators SET ConfiguratorID = @id; UPDATE Versions SET ConfiguratorID = @id;" +
                    "CREATE TABLE PKDLLList (ConfiguratorType INT, PKVersion INT, DLLListXML TEXT)";
                command.Parameters.AddWithValue("@id", UnitTestHelperRoutines.WindowAndDoorConfiguratorID.ToString());
                command.ExecuteNonQuery();
            }
        }

        private static List<string> Click(Form form, string item, Func<Form, DialogResult> answer)
        {
            // Shared by the tests here: finds a private menu item by field name, clicks it and
            // answers each window opened.
            var menuItem = (ToolStripItem)form.GetType().GetField(item, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            return MessageBoxCloser.Answer(() => menuItem.PerformClick(), answer);
        }

        [Fact]
        public void TheLocalVersionIsListedWithTheCompiledPKTypeTheAutoloaderKeeps()
        {
            MakeClientFolderOverABrand();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // After the test version, version 101, whose PK the configurator loads as VB.NET (not as the refused VSA).
                var version = (ConfiguratorStructPP)((ComboBox)form.Controls.Find("comboBoxPKVersion", true)[0]).Items[1];
                Assert.Equal(101, version.PKVersion);
                Assert.Equal((int)CompiledPKDLLTypes.VBNET, version.CompiledPKDLLType);
            }
        }

        /// <summary>The harness over the brand with version 101 selected; a quick code of the brand's QuickCode table names its window set.</summary>
        private FormNewTestHarness HarnessOverVersion101(string quickCode)
        {
            MakeClientFolderOverABrand();
            // The brand's PK database under PK101, which gets the quick code tables.
            using (var connection = new SQLiteConnection("Data Source=" + Path.Combine(m_sPKRoot, "pk101", "ParadigmPlus.db3")))
            using (var command = connection.CreateCommand())
            {
                connection.Open();
                // The two window set standard tables stay empty; the one QuickCode row maps the
                // given code to window set 7, one unit wide.
                command.CommandText = "CREATE TABLE WindowsetStandards (standardid text, quickcode text, WSID int);" +
                    "CREATE TABLE WindowsetStandards2 (standardid text, quickcode text, WSID int, Height real, Width real, numberwide int);" +
                    "CREATE TABLE QuickCode (id text, code text, stopatlayout int, Windowsetid int, numberwide int);" +
                    "INSERT INTO QuickCode VALUES (@id, @code, 0, 7, 1)";
                command.Parameters.AddWithValue("@id", Guid.NewGuid().ToString());
                command.Parameters.AddWithValue("@code", quickCode);
                command.ExecuteNonQuery();
            }
            // Releases the PK database before the harness opens it.
            SQLiteConnection.ClearAllPools();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            var form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null);
            form.Show();
            ((ComboBox)form.Controls.Find("comboBoxPKVersion", true)[0]).SelectedIndex = 1;
            return form;
        }

        /// <summary>The Load Configured Part item: the part number given in its prompt is the quick code Part#number of a new line.</summary>
        private static List<string> LoadConfiguredPart(FormNewTestHarness form, string partNumber)
        {
            return Click(form, "menuItemLoadPartConfig", f =>
            {
                // Covers only text boxes one level down, inside the prompt's direct children, and
                // gives each one the part number.
                foreach (TextBox box in f.Controls.Cast<Control>().SelectMany(c => c.Controls.OfType<TextBox>())) box.Text = partNumber;
                return DialogResult.OK;
            });
        }

        [Fact]
        public void AConfiguredPartIsANewLineThroughTheDataMethodTheHarnessOffersFirst()
        {
            using (FormNewTestHarness form = HarnessOverVersion101("Part#DH1"))
            {
                // The data access method list's first entry, Direct, as the harness selects it at the start.
                Assert.Equal(new[] { "Load Configured Part" }, LoadConfiguredPart(form, "DH1"));
                var quote = (clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                Assert.Equal("Double Hung, White", quote.LineItemMasters.Cast<clsLineItemMaster>().Single().LineItems[0].Description);
            }
        }

        [Fact]
        public void TheNewLinesSpecialOrderTypeAndDiscountOpenOnItsLineItem()
        {
            using (FormNewTestHarness form = HarnessOverVersion101("Part#DH1"))
            {
                LoadConfiguredPart(form, "DH1");
                // The new line is selected: its one line item's special order data and discounts.
                Assert.Equal(new[] { "Special Order Unit Type" }, Click(form, "menuItemUnitType", f =>
                {
                    // The unit type window's single text box, directly on the form, receives the
                    // extra data.
                    f.Controls.OfType<TextBox>().Single().Text = "<SpecialOrder />";
                    return DialogResult.OK;
                }));
                var quote = (clsQuotation)typeof(FormNewTestHarness).GetField("oQuote", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
                clsLineItem line = quote.LineItemMasters.Cast<clsLineItemMaster>().Single().LineItems[0];
                Assert.Equal("<SpecialOrder />", line.ExtraData);
                Assert.Equal(new[] { "Discount" }, Click(form, "DiscountButton", f => DialogResult.OK));
            }
        }

        [Fact]
        public void EnterInTheSpecialOrderDataIsTypedIntoItAndPressesNoOk()
        {
            // The harness's unit type item takes the window's text as the line item's extra data once it answers OK.
            using (var form = new SpecialOrderUnitTypes(null, "<SpecialOrder>"))
            {
                form.Show();
                TextBox data = form.Controls.OfType<TextBox>().Single();
                data.Focus();
                // An Enter key message addressed to the text box, passed through its preprocessing
                // as the message loop would.
                Message enter = Message.Create(data.Handle, 0x100, (IntPtr)Keys.Enter, IntPtr.Zero);
                // False means the key was not taken as a dialog key, so it does not press OK.
                Assert.False(data.PreProcessMessage(ref enter));
                // The window stays open with no result.
                Assert.Equal(DialogResult.None, form.DialogResult);
            }
        }

        [Fact]
        public void MyBuildOverTheTestVersionSaysItsLocalTestDatabaseIsMissing()
        {
            MakeClientFolderOverABrand();
            PKToolsConfig config;
            clsApplicationObject appObject;
            Assert.True(PKToolsStartupHelper.BeforeMainForm(new[] { "demo", "secret" }, PKToolsConfig.PKTools.PKTestHarness, null, "", "", "", "", "", out config, out appObject));
            using (FormNewTestHarness form = new FormNewTestHarness(config, appObject, null, default(ZALDETIA.PKTesting.TestHarnessExecutionMode), null))
            {
                form.Show();
                // The test version is selected at the start; no test PK stands beside the program.
                List<string> said = Click(form, "toolStripButtonMyBuild", f => DialogResult.OK);
                Assert.Equal("My Build", said[0]);
                // The missing path is the test version's pk-1 folder under Configurators\PP\PP1
                // beside the program.
                Assert.Equal("The local test database " + Path.Combine(Application.StartupPath, "Configurators\\PP\\PP1", "pk-1") + " is missing.", said[1]);
            }
        }
    }
}
