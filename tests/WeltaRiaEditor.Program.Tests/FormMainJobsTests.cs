/*
 * Clicks FormMain's menu items and tool strip buttons over an editor app object whose data access
 * lives in memory. Open builds that editor and lets a test adjust it. It fills the configuration's
 * client names, injects the editor into FormMain's private field, shows the form and seeds the
 * window set list with set 7 (Casement). Click flattens the menus through Items, clicks the named
 * item and answers each form or message the click raises. Close clears the field before closing.
 * Each test checks the screens that opened, what was said and the data access calls recorded with
 * their arguments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using WeltaRia;
using WeltaRiaEditor.Tests;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace WeltaRiaEditor.Program.Tests
{
    /// <summary>FormMain's jobs that the tests beside it do not click, over the editor's app object with its data access in memory.</summary>
    public class FormMainJobsTests
    {
        /// <summary>
        /// Looked up once and shared by Open, Close and the tests that read or replace the form's
        /// editor.
        /// </summary>
        private static readonly FieldInfo EditorField = typeof(FormMain).GetField("m_oEditorAppObject", BindingFlags.NonPublic | BindingFlags.Instance);

        private static FormMain Open(EditorMemory.MemoryDataAccess dataAccess, Action<EditorAppObject> setup = null)
        {
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // The setup runs before FormMain receives the editor, so any configuration or user it
            // sets is already in place while the form loads.
            setup?.Invoke(editor);
            // The names a configuration gives the clients when it names none.
            PKToolsConfig config = editor.Config;
            // Both fields are private, so they are written by reflection on the editor's own
            // configuration, not on the one passed to FormMain below.
            typeof(PKToolsConfig).GetField("m_sClientOverrideNamePlural", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(config, "Clients");
            typeof(PKToolsConfig).GetField("m_sClientOverrideNameSingular", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(config, "Client");
            string app = AppDomain.CurrentDomain.BaseDirectory;
            // FormMain gets a fresh editor configuration and an application object for user demo
            // with a new user ID, rooted at the test's base directory.
            FormMain form = new FormMain(new PKToolsConfig(PKToolsConfig.PKTools.PKToolsEditor), new clsApplicationObject { AppPath = app, AppConfig = new clsApplicationConfiguration(app), User = new clsUser { UserID = Guid.NewGuid(), UserName = "demo" } });
            EditorField.SetValue(form, editor);
            // Any message raised while the form shows is answered OK, so Open returns only once
            // the load has finished.
            MessageBoxCloser.Answer(() => form.Show(), f => DialogResult.OK);
            ((ListBox)form.Controls.Find("lstWindowSets", true)[0]).DataSource = new List<WindowSet> { new WindowSet { WindowSetID = 7, stext = "Casement" } };
            return form;
        }

        private static void Close(FormMain form)
        {
            // The in-memory app object has no preferences to save when FormMain closes.
            EditorField.SetValue(form, null);
            form.Close();
        }

        /// <summary>
        /// Returns what MessageBoxCloser.Answer collected while the click ran; First throws if no
        /// item of that name exists at any depth.
        /// </summary>
        private static List<string> Click(FormMain form, string item, Func<Form, DialogResult> answer)
        {
            return MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == item).PerformClick(), answer);
        }

        private static IEnumerable<ToolStripMenuItem> Items(ToolStripItemCollection items)
        {
            // Depth-first: each menu item is followed by all of its descendants, so names at any
            // depth are found; entries that are not ToolStripMenuItems, such as separators, are
            // skipped.
            return items.OfType<ToolStripMenuItem>().SelectMany(i => new[] { i }.Concat(i.HasDropDownItems ? Items(i.DropDownItems) : new ToolStripMenuItem[0]));
        }

        [Fact]
        public void ItemsOverTheDataAccessOpenTheirScreens()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            FormMain form = Open(dataAccess);
            var opened = new List<string>();
            // Each item's screen is recorded by type name and cancelled, so the expected list
            // follows the order of the item names here.
            foreach (string item in new[] { "mnuTemplatesMullAssignment", "mnuSettingsNomenclature", "mnuLooksSetup", "productFilteringToolStripMenuItem" })
                Click(form, item, f => { opened.Add(f.GetType().Name); return DialogResult.Cancel; });
            Assert.Equal(new[] { "frmMullGeneral", "FormNomenclatureEntryPoint", "frmLooksSetup", "FormAddEditProductFilters" }, opened);
            Close(form);
        }

        [Fact]
        public void MullOptionsOpensOverTheSelectedWindowSetAndWithoutOneAsksForIt()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            FormMain form = Open(dataAccess);
            var opened = new List<string>();
            Click(form, "mnuTemplatesMullOptions", f => { opened.Add(f.GetType().Name); return DialogResult.Cancel; });
            Assert.Equal(new[] { "frmWindowSetMulls" }, opened);
            // The screen is opened for set 7, the seeded list's selected set.
            Assert.Equal(7, dataAccess.Calls.Single(c => c.MethodName == "GetMullOptionsForWindowSet").Args[0]);
            ((ListBox)form.Controls.Find("lstWindowSets", true)[0]).DataSource = null;
            // With the list's data source removed there is no selection, and the item only says so
            // instead of opening the screen.
            Assert.Equal(new[] { "Select a window set first." }, Click(form, "mnuTemplatesMullOptions", f => DialogResult.OK));
            Close(form);
        }

        [Fact]
        public void ScreensThatReadTheCatalogAsTheyOpenSayItsErrorAndTheWindowStays()
        {
            FormMain form = Open(new EditorMemory.MemoryDataAccess());
            // Each of these screens reads the catalog while it opens; the first thing said must
            // contain error: 40.
            foreach (string item in new[] { "menuItemLibrary", "menuItemManageTree", "menuItemLeadTimeCodes", "menuItemGCS", "mnuPKBrandToPartsMapping", "mnuItmMoveAttrToWSIDToWID", "mnuItmProductGroups", "mnuSettingsAlternateDescriptions" })
                Assert.Contains("error: 40", Click(form, item, f => DialogResult.OK).First());
            // This one is a button on the main form, not a menu item, but it fails the same way.
            List<string> said = MessageBoxCloser.Answer(() => ((Button)form.Controls.Find("btnMapWSIDsToWIDs", true)[0]).PerformClick(), f => DialogResult.OK);
            Assert.Contains("error: 40", said.First());
            Assert.False(form.IsDisposed);
            Close(form);
        }

        [Fact]
        public void ScreensOverTheLoadsAppObjectMakeItWhereTheLoadCouldNot()
        {
            // The load could not make the editor's app object (no catalog): these items make it as the others do, and say the catalog's error.
            FormMain form = Open(new EditorMemory.MemoryDataAccess());
            // With no editor in the field, these two items build their own app object, which fails
            // at the catalog connection with exactly one message.
            EditorField.SetValue(form, null);
            foreach (string item in new[] { "mnuTemplatesEntryDoorSetupQuestions", "menuItemTransformationWindowSets" })
                Assert.Equal("The ConnectionString property has not been initialized.", Click(form, item, f => DialogResult.OK).Single());
            Close(form);
        }

        [Fact]
        public void DeleteWindowSetDeletesTheSelectedSetOnceTheUserAgreesAndListsTheSetsAgain()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            FormMain form = Open(dataAccess);
            // The tool strip's items are looked up by name.
            ToolStripItem delete = ((ToolStrip)form.Controls.Find("tsWindowSets", true)[0]).Items["tsbtnDeleteWindowSet"];
            // Yes answers the confirmation; the deletion targets set 7, the list's selected set.
            MessageBoxCloser.Answer(() => delete.PerformClick(), f => DialogResult.Yes);
            Assert.Equal(7, dataAccess.Calls.Single(c => c.MethodName == "DeleteWindowSet").Args[0]);
            // After the delete the list is refreshed from the data access.
            Assert.Contains(dataAccess.Calls, c => c.MethodName == "GetAllWindowSets");
            Close(form);
        }

        [Fact]
        public void TheConfiguredCustomLogicsMenuOptionsAreOnTheToolsMenu()
        {
            FormMain form = Open(new EditorMemory.MemoryDataAccess(), editor =>
            {
                // Reflection names a custom logic assembly and class on the configuration, and
                // gives the user security XML with CNR_AccessToDiscountWindow set to 1, all before
                // FormMain loads.
                typeof(PKToolsConfig).GetProperty("PKToolsCustomLogicAssembly").SetValue(editor.Config, "LorvoTra");
                typeof(PKToolsConfig).GetProperty("PKToolsCustomLogicClass").SetValue(editor.Config, "LorvoTra.LorvoTra");
                typeof(EditorAppObject).GetProperty("User").SetValue(editor, new clsUser { SecurityXML = "<ZALDETIASecurity><CNR_AccessToDiscountWindow value=\"1\" /></ZALDETIASecurity>" });
            });
            ToolStripMenuItem tools = Items(form.MainMenuStrip.Items).First(i => i.Name == "mnuTools");
            // The custom logic's option is expected as the last entry of the Tools menu.
            Assert.Equal("Edit Discounts...", tools.DropDownItems[tools.DropDownItems.Count - 1].Text);
            Close(form);
        }

        [Fact]
        public void CancellingANewOffsetGroupsTypeLeavesTheOffsetsScreenAsItWas()
        {
            // A change control at level 1 is put on the editor, since the offsets screen's Add
            // runs through it.
            FormMain form = Open(new EditorMemory.MemoryDataAccess(), editor => typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess)));
            Exception thrown = null;
            Click(form, "mnuTemplatesEntryDoorOffsets", f =>
            {
                // Every form other than the offsets screen is cancelled.
                if (!(f is ZALDETIA.ZalnoTix.DrawingDiscovery.UI.DrawingOffsetsForm))
                    return DialogResult.Cancel;
                // BeginInvoke queues the Add click to run once the modal offsets screen's message
                // loop is running; returning None leaves the screen open until the queued work
                // sets Cancel.
                f.BeginInvoke((Action)(() =>
                {
                    ToolStripItem add = FindItem(f, "tsbAdd");
                    try { add.PerformClick(); }
                    catch (Exception ex) { thrown = ex; }
                    f.DialogResult = DialogResult.Cancel;
                }));
                return DialogResult.None;
            });
            // Any exception from Add is caught inside the queued work, so a null here means the
            // cancelled add threw nothing.
            Assert.Null(thrown);
            Close(form);
        }

        private static ToolStripItem FindItem(Control control, string name)
        {
            // Searches the control tree depth-first for a tool strip that holds the named item and
            // returns null when none does.
            return control is ToolStrip strip && strip.Items.ContainsKey(name) ? strip.Items[name]
                : control.Controls.Cast<Control>().Select(c => FindItem(c, name)).FirstOrDefault(i => i != null);
        }

        [Fact]
        public void ALockAnotherUserHoldsIsNamedWhenTheWindowGroupsDimensionsOpen()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // AddLock answers with a failed lock on Layout_Window 12 held by jane, so the
            // dimensions button's lock attempt fails.
            dataAccess.Answers["AddLock"] = new LockResult(false, 12, LockTypes.Layout_Window, Guid.NewGuid(), "jane", DateTime.Now);
            FormMain form = Open(dataAccess);
            Exception thrown = null;
            List<string> said = Click(form, "menuItemWindowGroup", f =>
            {
                // Messages and any form other than the window group screen are answered OK; the
                // last message said is checked below.
                if (!(f is frmWindowGroup))
                    return DialogResult.OK;
                f.BeginInvoke((Action)(() =>
                {
                    try { ((Button)f.Controls.Find("butDimensions", true)[0]).PerformClick(); }
                    catch (Exception ex) { thrown = ex; }
                    f.DialogResult = DialogResult.Cancel;
                }));
                return DialogResult.None;
            });
            // The lock's failure names its type, holder and ID; the dimensions stay closed.
            Assert.Null(thrown);
            // The failure message names the lock type and ID first; the holder's name follows
            // further on.
            Assert.StartsWith("The record could not be locked. The Layout_Window (ID 12) is locked by user ", said.Last());
            Assert.Contains("(jane)", said.Last());
            Close(form);
        }

        [Fact]
        public void AboutShowsTheNameAndVersion()
        {
            FormMain form = Open(new EditorMemory.MemoryDataAccess());
            // The About box is a single message made of the product name and
            // Application.ProductVersion.
            Assert.Equal(new[] { "PK Tools Editor " + Application.ProductVersion }, Click(form, "miAbout", f => DialogResult.OK));
            Close(form);
        }

        [Fact]
        public void ChoosingABrandMakesItTheEditorsAndReadsItsWindowSets()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            FormMain form = Open(dataAccess);
            // Brand 2 is the only brand in the editor's list, and the HF list is empty.
            var brand = new TormeVex.Brands.Brand { BrandID = 2 };
            EditorAppObject editor = (EditorAppObject)EditorField.GetValue(form);
            editor.Brands = new TormeVex.Brands.BrandList { brand };
            editor.HFBrands = new TormeVex.Brands.BrandList();
            // Choosing a brand goes through the change control, so one is set on the editor first.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            ComboBox brands = (ComboBox)form.Controls.Find("cboBrandFilter", true)[0];
            brands.Items.Add(brand);
            // Setting SelectedItem raises the combo box's selection change, the same path as a
            // user's choice; any message it raises is answered OK.
            List<string> said = MessageBoxCloser.Answer(() => brands.SelectedItem = brand, f => DialogResult.OK);
            // The brand's data access is the server's, over the brand's catalog, which reads its window sets.
            Assert.Contains("error: 40", said.Single());
            // The editor's current brand has already changed even though reading the brand's
            // window sets failed.
            Assert.Same(brand, editor.CurrentBrand);
            Close(form);
        }
    }
}
