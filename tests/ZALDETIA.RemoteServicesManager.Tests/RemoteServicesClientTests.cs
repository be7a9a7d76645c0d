/*
 * Tests for the remote services client and the form that hosts its panels. Each test builds a
 * services config from Service or Panel elements. Load encrypts that config beside the client
 * library, constructs the client, which reads the file, and then deletes the file. Every
 * configured class is TestServicePanel, so the tests can read back the properties the client
 * assigned and count the RefreshData calls. Permissions come from the user's SecurityXML, whose
 * elements carry a value attribute for each setting.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;
using Xunit;

namespace ZALDETIA.RemoteServicesManager.Tests
{
    /// <summary>
    /// The control each config entry names. Its AppObject setter discards the value, and Refreshed
    /// records how often the form refreshed this panel.
    /// </summary>
    public class TestServicePanel : UserControl, IRemoteServiceClientControl
    {
        public clsApplicationObject AppObject { set { } }
        public string DisplayName { get; set; }
        public string IPAddress { get; set; }
        public int TCPPort { get; set; }
        public string ServerName { get; set; }
        public string VisibleSecuritySetting { get; set; }
        public int Refreshed;
        public void RefreshData() { Refreshed++; }
    }

    // One class: each test writes the encrypted config beside the library, which the client reads.
    public class RemoteServicesClientTests
    {
        private static string Service(string name, string assemblyLocation, string className, string setting = "ViewRemoteServices")
        {
            return "<Service><DisplayName>" + name + "</DisplayName><Assembly>ZALDETIA.RemoteServicesManager.Tests</Assembly>"
                + "<AssemblyLocation>" + assemblyLocation + "</AssemblyLocation><Class>" + className + "</Class>"
                + "<IPAddress>127.0.0.1</IPAddress><TCPPort>8085</TCPPort><ServerName>LocalHost</ServerName>"
                + "<VisibleSecuritySetting>" + setting + "</VisibleSecuritySetting></Service>";
        }

        /// <summary>
        /// A service whose class is TestServicePanel in this test assembly, located by its full
        /// type name and guarded by the given security setting.
        /// </summary>
        private static string Panel(string name, string setting)
        {
            return Service(name, typeof(TestServicePanel).Assembly.Location, typeof(TestServicePanel).FullName, setting);
        }

        /// <summary>
        /// The file has to exist while the constructor runs. The finally block deletes it even if
        /// construction throws, so a later client, such as the empty one in the first test, finds
        /// no config.
        /// </summary>
        private static RemoteServicesClient Load(clsApplicationObject appObject, params string[] services)
        {
            string folder = Path.GetDirectoryName(typeof(RemoteServicesClient).Assembly.Location);
            string config = Path.Combine(folder, "RemoteServices.config.enc");
            // Services are concatenated in the order given, and the tests rely on that order for
            // panel and tab order.
            new TormeVex.Security.Encryption().Encrypt("<RemoteServices><Services>" + string.Concat(services) + "</Services></RemoteServices>", config);
            try
            {
                return new RemoteServicesClient(appObject);
            }
            finally
            {
                File.Delete(config);
            }
        }

        private static clsApplicationObject AppObjectFor(string securityXML)
        {
            return new clsApplicationObject { User = new clsUser { SecurityXML = securityXML } };
        }

        [Fact]
        public void LoadConfig_CreatesEachServicePanelOfTheEncryptedConfigAndSkipsOnesThatFail()
        {
            // The first entry has no location and names a class that does not exist, so it should
            // be skipped. The second spells the class in lower case, and the test expects it to be
            // created anyway.
            var client = Load(null,
                Service("Missing", "", "ZALDETIA.RemoteServicesManager.Tests.NoSuchPanel"),
                Service("Scheduler", typeof(TestServicePanel).Assembly.Location, "zaldetia.remoteservicesmanager.tests.testservicepanel"));

            var panel = Assert.IsType<TestServicePanel>(Assert.Single(client.RemoteServiceObjects));
            Assert.Equal("Scheduler", panel.DisplayName);
            Assert.Equal("127.0.0.1", panel.IPAddress);
            Assert.Equal(8085, panel.TCPPort);
            Assert.Equal("LocalHost", panel.ServerName);
            Assert.Equal("ViewRemoteServices", panel.VisibleSecuritySetting);

            // With the config file already deleted, construction is expected to give an empty list
            // rather than throw.
            Assert.Empty(new RemoteServicesClient(null).RemoteServiceObjects);
        }

        [Fact]
        public void LoadConfig_AnIncompleteServiceEndsTheWholeLoadAndIsLoggedBesideTheLibrary()
        {
            string log = Path.Combine(Path.GetDirectoryName(typeof(RemoteServicesClient).Assembly.Location), "RemoteS.log");
            // Deleting the log first means the assertion below reads only what this load wrote.
            File.Delete(log);

            // The middle service has only a DisplayName. Only "First" is expected to be created,
            // so loading stops there and "Last" is never reached.
            var client = Load(null, Panel("First", "A"), "<Service><DisplayName>Broken</DisplayName></Service>", Panel("Last", "A"));

            Assert.Single(client.RemoteServiceObjects);
            Assert.Contains("LoadConfig", File.ReadAllText(log));
            File.Delete(log);
        }

        [Fact]
        public void HasVisibleControls_OnlyWhenTheUserHoldsAPanelsSettingSetToOne()
        {
            string[] panels = { Panel("Scheduler", "ViewScheduler"), Panel("Inventory", "ViewInventory") };

            // True because ViewInventory, a setting one of the panels names, has the value 1.
            Assert.True(Load(AppObjectFor("<ZALDETIASecurity><ViewInventory value=\"1\" /></ZALDETIASecurity>"), panels).HasVisibleControls);
            // False: the only setting with value 1 is ViewOther, which no panel names, and
            // ViewScheduler is 0.
            Assert.False(Load(AppObjectFor("<ZALDETIASecurity><ViewScheduler value=\"0\" /><ViewOther value=\"1\" /></ZALDETIASecurity>"), panels).HasVisibleControls);
        }

        [Fact]
        public void FormManager_GivesOnlyPermittedPanelsATabAndShowsTheFirst()
        {
            // Scheduler and Shipping are permitted and Inventory is denied, so the expected tabs
            // are the first and third panels.
            var appObject = AppObjectFor("<ZALDETIASecurity><ViewScheduler value=\"1\" /><ViewInventory value=\"0\" /><ViewShipping value=\"1\" /></ZALDETIASecurity>");
            var client = Load(appObject, Panel("Scheduler", "ViewScheduler"), Panel("Inventory", "ViewInventory"), Panel("Shipping", "ViewShipping"));
            var panels = client.RemoteServiceObjects.Cast<TestServicePanel>().ToArray();

            using (var form = new FormManager(null, client, appObject))
            {
                form.Show();
                var tabs = form.Controls.OfType<ActiproSoftware.Controls.TabStripPanel>().Single().Items.Cast<ToolStripItem>();

                Assert.Equal(new[] { "Scheduler", "Shipping" }, tabs.Select(t => t.Text));
                // Counts are in config order: each permitted panel is refreshed once and the
                // denied panel not at all.
                Assert.Equal(new[] { 1, 0, 1 }, panels.Select(p => p.Refreshed));
                Assert.True(panels[0].Visible);
                Assert.False(panels[2].Visible);
                // The denied panel is never added to the form, so it has no parent.
                Assert.Null(panels[1].Parent);
            }
        }
    }
}
