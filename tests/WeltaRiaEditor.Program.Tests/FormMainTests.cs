/*
 * Runs the editor from its entry point and through FormMain against files in the test's output
 * folder. The test that starts Main writes an IP configuration pointing at a local HttpListener
 * that answers the sign-in call, plus an empty Braberen.sdf. Dispose deletes both files, stops the
 * listener and removes what ThreadExceptionHandlers holds for the startup helper. Open shows
 * FormMain over a loaded configuration and returns what its load said. OpenInMemory instead puts
 * an in-memory editor app object into the form's private field before Show. Most tests click menu
 * items or buttons, answer the screens through MessageBoxCloser callbacks and check the data
 * access calls recorded.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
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
    /// <summary>
    /// The PK Tools Editor as its program joins it: ZalnoTixMain.Main in this test's folder
    /// (a client folder once it holds a local Braberen database; its secure service a local
    /// stand-in of the SOAP service), and FormMain's menus. No SQL Server is here: the editor's app
    /// object and every screen built over the catalog stop at its connection.
    /// </summary>
    public class FormMainTests : IDisposable
    {
        /// <summary>
        /// The message every catalog access is expected to give, since no connection string is
        /// configured here.
        /// </summary>
        private const string NoCatalog = "The ConnectionString property has not been initialized.";
        /// <summary>
        /// The base directory without its trailing separator, used as the app path and as the
        /// folder for the files the tests write.
        /// </summary>
        private readonly string m_sApp = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar);
        /// <summary>
        /// Each request body the local service receives, in order; the first is the sign-in.
        /// </summary>
        private readonly List<string> m_lRequests = new List<string>();
        /// <summary>
        /// Null unless a test started the service, which is why Dispose stops it through ?.
        /// </summary>
        private HttpListener m_oService;

        public void Dispose()
        {
            // File.Delete does not throw for a missing file, so this cleanup holds for tests that
            // never wrote these files.
            File.Delete(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName));
            File.Delete(Path.Combine(m_sApp, "Braberen.sdf"));
            m_oService?.Stop();
            ThreadExceptionHandlers.Remove(typeof(WeltaRiaEditor.PKToolsStartupHelper));
        }

        /// <summary>FormMain over the editor's configuration and a signed-in user, shown; what its load said comes back.</summary>
        private FormMain Open(out List<string> said)
        {
            PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.PKToolsEditor);
            // The configuration is loaded before FormMain sees it; OpenInMemory skips this step.
            config.LoadConfiguration();
            clsApplicationObject appObject = new clsApplicationObject { AppPath = m_sApp, AppConfig = new clsApplicationConfiguration(m_sApp), User = new clsUser { UserID = Guid.NewGuid(), UserName = "demo" } };
            FormMain form = null;
            // The form is built inside the action, so messages raised by the constructor as well
            // as by Show are collected and answered OK.
            said = MessageBoxCloser.Answer(() => { form = new FormMain(config, appObject); form.Show(); }, f => DialogResult.OK);
            return form;
        }

        /// <summary>Clicks the menu item of that name (Mono's Find does not search the drop-downs) and returns what it said.</summary>
        private static List<string> Click(FormMain form, string item)
        {
            // Every form or message the click raises is answered OK, and the collected messages
            // are returned.
            return MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == item).PerformClick(), f => DialogResult.OK);
        }

        private static IEnumerable<ToolStripMenuItem> Items(ToolStripItemCollection items)
        {
            // Same depth-first flattening as in the jobs tests: each item is followed by all its
            // descendants.
            return items.OfType<ToolStripMenuItem>().SelectMany(i => new[] { i }.Concat(i.HasDropDownItems ? Items(i.DropDownItems) : new ToolStripMenuItem[0]));
        }

        [Fact]
        public void MainOutsideAClientFolderOnlySaysSo()
        {
            // With no Braberen.sdf in the folder, Main shows only this message and returns.
            Assert.Equal("This program must be run from the client folder.", MessageBoxCloser.Run(() => ZalnoTixMain.Main(new[] { "demo", "secret" })));
        }

        [Fact]
        public void MainInAClientFolderSignsInAndOpensFormMainWithItsMenus()
        {
            // The service answers every request with a successful sign-in for a new user ID and
            // session s1; the listener comes back through out so Dispose can stop it.
            int port = SoapService.Start(m_lRequests, "<AuthenticateUserSimpleResponse xmlns=\"http://tempuri.org/\"><AuthenticateUserSimpleResult>true"
                + "</AuthenticateUserSimpleResult><userID>" + Guid.NewGuid() + "</userID><sessionID>s1</sessionID></AuthenticateUserSimpleResponse>", out m_oService);
            // RemoteServer1 points at the local listener's port, and SecureService is the path the
            // sign-in call is posted to.
            File.WriteAllText(Path.Combine(m_sApp, clsApplicationConfiguration.IPConfigFileName),
                "<Configuration RemoteServer1=\"http://127.0.0.1:" + port + "\" SecureService=\"/SecureServices.asmx\" />");
            // An empty file is enough for Main to treat the folder as a client folder.
            File.WriteAllText(Path.Combine(m_sApp, "Braberen.sdf"), string.Empty);
            List<string> menus = null;
            // A WinForms timer ticks on the UI thread while Main's message loop runs, so the tick
            // can read and close FormMain, which ends Main.
            using (Timer closer = new Timer { Interval = 50 })
            {
                closer.Tick += (s, e) =>
                {
                    FormMain main = Application.OpenForms.OfType<FormMain>().FirstOrDefault(f => f.Visible);
                    // The tick waits until FormMain is visible and no modal form is open, so the
                    // menus are read after the load's messages have been answered.
                    if (main != null && !Application.OpenForms.Cast<Form>().Any(f => f.Modal))
                    {
                        closer.Stop();
                        menus = main.MainMenuStrip.Items.Cast<ToolStripItem>().Select(i => i.Text).ToList();
                        main.Close();
                    }
                };
                closer.Start();
                // Main blocks until the timer closes FormMain; the only thing its load says is the
                // missing catalog.
                List<string> said = MessageBoxCloser.Answer(() => ZalnoTixMain.Main(new[] { "demo", "secret" }), f => DialogResult.OK);
                // The load makes the editor's app object, which opens the catalog database.
                Assert.Equal(new[] { NoCatalog }, said);
            }
            // The sign-in request carries the password given to Main as its second argument.
            Assert.Contains("<password>secret</password>", m_lRequests[0]);
            // The top-level menu texts, in their order on the strip.
            Assert.Equal(new[] { "File", "Settings", "Tools", "External Tools", "Templates", "Help" }, menus);
        }

        [Fact]
        public void AScreenOverTheEditorsAppObjectReportsTheCatalogAndTheWindowStays()
        {
            FormMain form = Open(out _);
            // Each item's screen fails as it opens with exactly one catalog message, and FormMain
            // stays open.
            Assert.Equal(new[] { NoCatalog }, Click(form, "mnuCommon"));
            // The stacking breakout reads its window sets from the catalog as it loads.
            Assert.Equal(new[] { NoCatalog }, Click(form, "mnuStackingBreakout"));
            // So do the quick codes, as they open.
            Assert.Equal(new[] { NoCatalog }, Click(form, "menuItemQuickCodes"));
            // And the preference screen its preference XML.
            Assert.Equal(new[] { NoCatalog }, Click(form, "mnuPreferences"));
            // And the EDI integration its standards, from the integration database.
            Assert.Equal(new[] { NoCatalog }, Click(form, "mnuEDIIntegration"));
            // None of these failures closed or disposed the main form.
            Assert.False(form.IsDisposed);
            form.Close();
        }

        [Fact]
        public void AMenuItemWhoseScreenNoPartHoldsSaysSoOnce()
        {
            FormMain form = Open(out _);
            // The list holds exactly one entry, so the item says this once and opens nothing.
            Assert.Equal(new[] { "The screen \"Edit Preset Discounts\" is not available." }, Click(form, "mnuEditPresetDiscounts"));
            form.Close();
        }

        [Fact]
        public void AnExternalToolMissingFromTheClientFolderIsNamed()
        {
            FormMain form = Open(out _);
            // The item looks for PKTestHarness.exe in the client folder and names it when it is
            // absent.
            Assert.Equal(new[] { "PKTestHarness.exe was not found in the client folder." }, Click(form, "miRunTestHarness"));
            form.Close();
        }

        /// <summary>
        /// FormMain over the editor's app object with its data access in memory, shown; its load
        /// still reads the brands from the catalog, which is not here.
        /// </summary>
        private FormMain OpenInMemory(EditorAppObject editor)
        {
            // Unlike Open, the configuration is not loaded here.
            PKToolsConfig config = new PKToolsConfig(PKToolsConfig.PKTools.PKToolsEditor);
            clsApplicationObject appObject = new clsApplicationObject { AppPath = m_sApp, AppConfig = new clsApplicationConfiguration(m_sApp), User = new clsUser { UserID = Guid.NewGuid(), UserName = "demo" } };
            FormMain form = new FormMain(config, appObject);
            // Injected before Show, so the load and every menu item work over the given editor.
            EditorField.SetValue(form, editor);
            MessageBoxCloser.Answer(() => form.Show(), f => DialogResult.OK);
            return form;
        }

        /// <summary>
        /// FormMain's private editor field, set before Show and cleared before Close by the tests
        /// that use OpenInMemory.
        /// </summary>
        private static readonly FieldInfo EditorField = typeof(FormMain).GetField("m_oEditorAppObject", BindingFlags.NonPublic | BindingFlags.Instance);

        [Fact]
        public void HandlersOfSixMenusAndTheGrilleNFRCChangeControlAndPricingProfileItemsOpenTheirScreensOverTheEditorsAppObject()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // A level-1 change control, which the pricing, grille and change control screens work
            // through.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(1, Guid.NewGuid(), "demo", editor.DataAccess));
            // One empty brand and no HF brands give the screens that read the brand lists
            // something to show.
            editor.Brands = new TormeVex.Brands.BrandList { new TormeVex.Brands.Brand() };
            editor.HFBrands = new TormeVex.Brands.BrandList();
            // The screens that take no app object read the one FormMain's load made.
            FieldInfo instance = typeof(EditorAppObject).GetField("_EditorAppObject", BindingFlags.NonPublic | BindingFlags.Static);
            // The static instance must be cleared again, which happens after the call checks
            // below, so later tests do not see this editor.
            instance.SetValue(null, editor);
            Guid sidelite = Guid.NewGuid();
            // One question group with a binary question named Sidelite; its ID is checked against
            // the saved entry door assignment.
            dataAccess.Answers["LoadAllQuestionGroups"] = new FullQuestionGroupList { new FullQuestionGroup { Questions = new FullQuestionList { new FullQuestion { QuestionID = sidelite, BackendName = "Sidelite", QuestionType = QuestionTypes.Binary } } } };
            // Tree node 5, Windows, and a marketing text for that node, Best seller, make up the
            // first row the marketing text grid is expected to show.
            dataAccess.Answers["GetAllTreeNodes"] = new ProductTreeNodeList { new ProductTreeNode { ID = 5, Name = "Windows" } };
            dataAccess.Answers["GetMarketingText"] = new List<ProductTreeMarketingText> { new ProductTreeMarketingText(5, TormeVex.InTreeTypes.ProductTreeNode, 0, "Best seller") };
            // A conformance rule whose class is no rule: its run fails with the code's message.
            dataAccess.Answers["GetPKConformanceRules"] = new TormeVex.PKConformanceRules.PKConformanceRuleList { new TormeVex.PKConformanceRules.PKConformanceRule { ID = 3, Assembly = "WeltaRiaEditor.dll", Class = "WeltaRiaEditor.NoRule" } };
            // The editor's application path is the base directory.
            typeof(EditorAppObject).GetProperty("ApplicationPath").SetValue(editor, AppDomain.CurrentDomain.BaseDirectory);
            // Both XML screens read through this one call, so each shows the same text; the call's
            // first argument tells them apart.
            dataAccess.Answers["GetPreferencesOrGlobalChangesXml"] = "<Preferences />";
            FormMain form = OpenInMemory(editor);
            // On the main database, as the load's brand left it where the catalog answers: Pricing Profiles' closing puts that brand back, and
            // a brand change here opens SQL Server, whose exception in a modal form's closing leaves Mono's thread on the disposed form.
            typeof(EditorAppObject).GetField("m_oCurrentBrand", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(editor, null);
            ((ListBox)form.Controls.Find("lstWindowSets", true)[0]).DataSource = new List<WindowSet> { new WindowSet { WindowSetID = 7, stext = "Casement" } };
            // Type names of every form answered, in order; some items raise more than one form,
            // for example Pricing Attributes opens PricingByGroup and then PricingCodes.
            var opened = new List<string>();
            string[] marketingRow = null;
            object[] ruleRun = null, translator = null;
            var xmlEditors = new List<string>();
            // The order of these names fixes the order of the expected list of opened forms.
            foreach (string item in new[] { "mnuSettingsRoom", "mnuClientDiscounts", "mnuEditDiscounts", "productsToolStripMenuItem", "menuItemWindowGroup", "mnuTemplatesMullValues", "mnuTemplatesDimensionCallSizeGroups", "mnuTemplatesEntryDoorOffsets", "menuItemGrilleApps", "menuItemGrillePatterns", "menuItemGrillesGeneral", "mnuNFRCConfiguration", "menuItemPricingAttributes", "mnuTemplatesEntryDoorSetupQuestions", "mnuChangeControlComments", "mnuViewChangesHistory", "marketingTextToolStripMenuItem", "mnuRunConformanceRules", "mnuTranslator", "mnuPricingProfilesManagement", "mnuPreferencesXml", "mnuGCXml" })
                MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == item).PerformClick(), f =>
                {
                    // The marketing text screen's progress box closes once its load has read the tree and texts.
                    if (f is TormeVex.ZALDETIAThreadBox4)
                        return DialogResult.None;
                    // Progress boxes return before this line, so they never appear in the opened
                    // list.
                    opened.Add(f.GetType().Name);
                    // Run Conformance Rules: the rule ticked and run; the run's window shows its result once the run ends.
                    if (f is FormSelectPKConformanceRulesToRun)
                    {
                        // Queued with BeginInvoke so the tick and the run happen once the modal
                        // selection form's loop is running; the form then closes itself with
                        // Cancel.
                        f.BeginInvoke((Action)(() =>
                        {
                            ((TormeVex.CheckListWithCheckAll)f.Controls.Find("chklstConformanceRules", true)[0]).CheckedListBox.SetItemChecked(0, true);
                            ((Button)f.Controls.Find("btnRun", true)[0]).PerformClick();
                            f.DialogResult = DialogResult.Cancel;
                        }));
                        return DialogResult.None;
                    }
                    if (f is FormRunPKConformanceRulesAgainstDB)
                    {
                        var run = (Button)f.Controls.Find("btnRun", true)[0];
                        // Pumps messages for up to 30 seconds until the run button is enabled
                        // again, which is when the run has ended and its result is in the grid.
                        for (DateTime until = DateTime.Now.AddSeconds(30); !run.Enabled && DateTime.Now < until; )
                        {
                            Application.DoEvents();
                            System.Threading.Thread.Sleep(10);
                        }
                        var result = ((DataGridView)f.Controls.Find("dgvRules", true)[0]).Rows[0];
                        // Cell 1 holds the run status and cell 3 its message.
                        ruleRun = new[] { result.Cells[1].Value, result.Cells[3].Value };
                    }
                    // The translator lists the translator's tables (the editor's and WeltaRia's, one enum); with no cultures configured it then says so.
                    if (f is FormEditTranslations)
                    {
                        var tables = ((ComboBox)f.Controls.Find("cboTable", true)[0]).Items;
                        // The table combo is expected to hold values of both kinds, Attribute and
                        // MullValues.
                        translator = new object[] { tables.Contains(TranslationTables.Attribute), tables.Contains(TranslationTables.MullValues) };
                    }
                    // Preferences Xml and GC Xml: the stored XML shown in the editor, titled by its kind.
                    if (f is frmXmlEditor)
                        xmlEditors.Add(f.Text + ": " + f.Controls.OfType<TextBox>().Single().Text);
                    if (f is FormMarketingText)
                    {
                        // The answer may come while the load's progress box is still up: wait for the load.
                        for (DateTime until = DateTime.Now.AddSeconds(30); Application.OpenForms.OfType<TormeVex.ZALDETIAThreadBox4>().Any(b => b.Visible) && DateTime.Now < until; )
                        {
                            // DoEvents keeps the progress box's load moving while this callback
                            // waits on the UI thread.
                            Application.DoEvents();
                            System.Threading.Thread.Sleep(10);
                        }
                        // Cell 0 is the node's name and cell 2 its marketing text.
                        var row = ((TenTec.Windows.iGridLib.iGrid)f.Controls.Find("igMarketingText", true)[0]).Rows[0];
                        marketingRow = new[] { (string)row.Cells[0].Value, (string)row.Cells[2].Value };
                    }
                    // Entry door questions: the tree's question assigned to the slab, first in order, and saved.
                    if (f is FormEntryDoorQuestionAssignment)
                    {
                        f.BeginInvoke((Action)(() =>
                        {
                            TreeView questions = (TreeView)f.Controls.Find("trvQuestions", true)[0];
                            // The first child of the first root node, the Sidelite question under
                            // its group.
                            questions.SelectedNode = questions.Nodes[0].Nodes[0];
                            ((Button)f.Controls.Find("btnRight", true)[0]).PerformClick();
                            var grid = (TenTec.Windows.iGridLib.iGrid)f.Controls.Find("iGrid1", true)[0];
                            // Column keys ct and or hold the category and the definition order;
                            // Slab and 1 are what the saved assignment must carry.
                            grid.Rows[0].Cells["ct"].Value = EntryDoorQuestionCategories.Slab;
                            grid.Rows[0].Cells["or"].Value = 1;
                            ((Button)f.Controls.Find("btnSave", true)[0]).PerformClick();
                            f.DialogResult = DialogResult.Cancel;
                        }));
                        return DialogResult.None;
                    }
                    // Pricing Attributes' Add opens a new table, saved once it has a name.
                    if (f is PricingByGroup)
                    {
                        f.BeginInvoke((Action)(() =>
                        {
                            ((ToolStrip)f.Controls.Find("toolStripMain", true)[0]).Items["toolStripButtonAdd"].PerformClick();
                            f.DialogResult = DialogResult.Cancel;
                        }));
                        return DialogResult.None;
                    }
                    // Reached for the PricingCodes dialog that Pricing Attributes' Add opens.
                    if (f is PricingCodes)
                    {
                        // OK only saves a table that has a name; the form's own DialogResult is
                        // returned, as OK set it.
                        f.Controls.Find("textBoxName", true)[0].Text = "Colors";
                        ((Button)f.Controls.Find("butOK", true)[0]).PerformClick();
                        return f.DialogResult;
                    }
                    // The comments form closes only once its project and comment are saved.
                    if (!(f is WeltaRiaEditor.RuleBuilder.UI.Forms.FormChangeControlComments))
                        return DialogResult.Cancel;
                    // Only the change control comments form reaches this point; it needs a project
                    // and a comment before Save closes it.
                    f.Controls.Find("txtProjectID", true)[0].Text = "P7";
                    f.Controls.Find("txtComments", true)[0].Text = "Grille apps";
                    ((Button)f.Controls.Find("btnSave", true)[0]).PerformClick();
                    return DialogResult.OK;
                });
            // MessageBoxForm appears twice, each time a message raised during the items before it,
            // and each was answered with Cancel by the last branch above.
            Assert.Equal(new[] { "FormRoomEditor", "Discounts", "Discounts", "FormTouchquoteProducts", "frmWindowGroup", "frmMullList", "FormCallSizeGroups", "DrawingOffsetsForm", "GrilleApps", "GrillePatterns", "frmGrilleGeneral", "FormNFRCConfiguration", "PricingByGroup", "PricingCodes", "FormEntryDoorQuestionAssignment", "MessageBoxForm", "FormChangeControlComments", "FormChangeControlViewHistory", "FormMarketingText", "FormSelectPKConformanceRulesToRun", "FormRunPKConformanceRulesAgainstDB", "FormEditTranslations", "MessageBoxForm", "FormPricingProfileManagement", "frmXmlEditor", "frmXmlEditor" }, opened);
            Assert.Equal(new object[] { true, true }, translator);
            // The rule names a class that is not a rule, so its run fails with that message.
            Assert.Equal(new object[] { TormeVex.PKConformanceRules.RuleRunStatuses.Failed, "Could not create interface using assembly WeltaRiaEditor.dll and class WeltaRiaEditor.NoRule." }, ruleRun);
            Assert.Equal(new[] { "Windows", "Best seller" }, marketingRow);
            Assert.Equal(new[] { "Preferences XML: <Preferences />", "Global Changes XML: <Preferences />" }, xmlEditors);
            // The Preferences XML call passes true and the GC XML call passes false, in that
            // order.
            Assert.Equal(new object[] { true, false }, dataAccess.Calls.Where(c => c.MethodName == "GetPreferencesOrGlobalChangesXml").Select(c => c.Args[0]).ToArray());
            var assigned = (EntryDoorQuestionAssignmentList)dataAccess.Calls.Single(c => c.MethodName == "SaveEntryDoorQuestionAssignments").Args[0];
            // The single assignment saved is the Sidelite question in the Slab category at order
            // 1.
            Assert.Equal((sidelite, EntryDoorQuestionCategories.Slab, 1), (assigned.Single().QuestionID, assigned.Single().Category, assigned.Single().DefinitionOrder));
            // Clears the static instance set at the start of the test.
            instance.SetValue(null, null);
            Assert.Equal("Colors", ((AttributesGroup)dataAccess.Calls.Single(c => c.MethodName == "SaveAttributeGroup").Args[0]).Name);
            Assert.Contains(dataAccess.Calls, c => c.MethodName == "UpdateAttributeRecords");
            // The comment's project and text follow its first three arguments; Last takes the
            // newest, since more than one save may have been recorded.
            Assert.Equal(new object[] { "P7", "Grille apps" }, dataAccess.Calls.Last(c => c.MethodName == "SaveChangeControlComment").Args.Skip(3).ToArray());
            // The in-memory app object has no preferences to save when FormMain closes.
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void AtChangeControlLogLevelThreeANewPricingTableAsksForTheChangesProjectAndComment()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // Log level 3 is passed as the change control's first argument; at this level a new
            // pricing table asks for a project and comment.
            typeof(EditorAppObject).GetProperty("ChangeControl").SetValue(editor, new WeltaRiaEditor.TemplatesLogicCore.PKChangeControl(3, Guid.NewGuid(), "demo", editor.DataAccess));
            FormMain form = OpenInMemory(editor);
            var opened = new List<string>();
            MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == "menuItemPricingAttributes").PerformClick(), f =>
            {
                opened.Add(f.GetType().Name);
                if (f is PricingByGroup)
                {
                    f.BeginInvoke((Action)(() =>
                    {
                        ((ToolStrip)f.Controls.Find("toolStripMain", true)[0]).Items["toolStripButtonAdd"].PerformClick();
                        f.DialogResult = DialogResult.Cancel;
                    }));
                    return DialogResult.None;
                }
                // Its OK asks for the comment on a dialog of its own, which the next tick answers.
                if (f is PricingCodes)
                {
                    // OK opens its own modal comments dialog, so the click is queued; run
                    // directly, it would block this callback until that dialog closed.
                    f.BeginInvoke((Action)(() =>
                    {
                        f.Controls.Find("textBoxName", true)[0].Text = "Colors";
                        ((Button)f.Controls.Find("butOK", true)[0]).PerformClick();
                    }));
                    return DialogResult.None;
                }
                // The third form, the comments dialog raised by OK.
                f.Controls.Find("txtProjectID", true)[0].Text = "P8";
                f.Controls.Find("txtComments", true)[0].Text = "Color table";
                ((Button)f.Controls.Find("btnSave", true)[0]).PerformClick();
                return DialogResult.OK;
            });
            // The comments dialog opens from inside the pricing codes dialog, after it.
            Assert.Equal(new[] { "PricingByGroup", "PricingCodes", "FormChangeControlComments" }, opened);
            Assert.Equal(new object[] { "P8", "Color table" }, dataAccess.Calls.Last(c => c.MethodName == "SaveChangeControlComment").Args.Skip(3).ToArray());
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void DeleteWindowAsksThenDeletesTheSelectedWindowThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            FormMain form = OpenInMemory(EditorMemory.Editor(dataAccess));
            ((ListBox)form.Controls.Find("lstWindows", true)[0]).DataSource = new List<Window> { new Window { WindowID = 5, stext = "Picture" } };
            ToolStripItem delete = ((ToolStrip)form.Controls.Find("tsWindows", true)[0]).Items["tsbtnDeleteWindow"];
            // Answering No leaves the data access untouched.
            MessageBoxCloser.Answer(() => delete.PerformClick(), f => DialogResult.No);
            Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "DeleteWindow");
            MessageBoxCloser.Answer(() => delete.PerformClick(), f => DialogResult.Yes);
            // Yes deletes window 5, the list's selected window.
            Assert.Equal(5, dataAccess.Calls.Single(c => c.MethodName == "DeleteWindow").Args[0]);
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void RunCreateLocalShowsTheSourceServersRefusalInItsProgressBoxAndKeepsNoLocalDatabase()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            // The in-memory data access reports SQLite as enabled, so the local database creation
            // goes ahead.
            dataAccess.Answers["IsSqlLiteEnabled"] = true;
            EditorAppObject editor = EditorMemory.Editor(dataAccess);
            // UserFilesPath has only a compiler-made backing field, written by reflection so the
            // local database folder falls under the test's base directory.
            typeof(EditorAppObject).GetField("<UserFilesPath>k__BackingField", BindingFlags.NonPublic | BindingFlags.Instance).SetValue(editor, m_sApp);
            FormMain form = OpenInMemory(editor);
            // The local database goes to the editor's test PK folder, where RunUnitTestTemplate and the harness read it.
            string pk = Path.Combine(m_sApp, "Configurators", "PP", "PP1", "pk-1");
            // Removed first, so the existence check below only holds if this run created the
            // folder.
            if (Directory.Exists(pk))
                Directory.Delete(pk, true);
            var log = new List<string>();
            MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == "miRunCreateLocal").PerformClick(), box =>
            {
                // The box waits for its worker to end before it is answered.
                FieldInfo worker = box.GetType().GetField("targetThread", BindingFlags.NonPublic | BindingFlags.Instance);
                // Waits, pumping messages, until the box's worker thread has been set and has
                // ended, so its log is complete.
                while (!(worker.GetValue(box) is System.Threading.Thread thread) || thread.IsAlive)
                {
                    Application.DoEvents();
                    System.Threading.Thread.Sleep(10);
                }
                // Lines the progress box wrote while creating the database.
                log.AddRange(((ListBox)box.Controls.Find("listBox1", true)[0]).Items.Cast<string>());
                return DialogResult.Cancel;
            });
            // The run logs its start, a blank line, then the source server's catalog refusal.
            Assert.Equal(new[] { "Begin creating local database", "", NoCatalog }, log);
            // The folder is created, but no database file is left in it after the refusal.
            Assert.True(Directory.Exists(pk));
            Assert.False(File.Exists(Path.Combine(pk, "ParadigmPlus.db3")));
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void EditWindowSetSavesTheSelectedSetThroughTheDataAccessAndListsTheSetsAgain()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var casement = new FullWindowSet { ID = 7, FullName = "Casement" };
            dataAccess.Answers["GetFullWindowSet"] = casement;
            FormMain form = OpenInMemory(EditorMemory.Editor(dataAccess));
            ((ListBox)form.Controls.Find("lstWindowSets", true)[0]).DataSource = new List<WindowSet> { new WindowSet { WindowSetID = 7, stext = "Casement" } };
            ToolStrip windowSets = (ToolStrip)form.Controls.Find("tsWindowSets", true)[0];
            // Add opens a new window set, which Cancel leaves unsaved.
            MessageBoxCloser.Answer(() => windowSets.Items["tsbtnAddWindowSet"].PerformClick(), f => DialogResult.Cancel);
            Assert.DoesNotContain(dataAccess.Calls, c => c.MethodName == "SaveFullWindowSet");
            // The count before the edit, so the check below counts only the refresh that follows
            // the save.
            int listed = dataAccess.Calls.Count(c => c.MethodName == "GetAllWindowSets");
            MessageBoxCloser.Answer(() => windowSets.Items["tsbtnEditWindowSet"].PerformClick(), f =>
            {
                // The property grid edits the very object the data access returned, so changing it
                // changes what Save hands back.
                Assert.Same(casement, ((PropertyGrid)f.Controls[0]).SelectedObject);
                casement.FullName = "Casement Deluxe";
                ((Button)f.Controls.Find("butSave", true)[0]).PerformClick();
                return DialogResult.OK;
            });
            Assert.Equal(7, dataAccess.Calls.Single(c => c.MethodName == "GetFullWindowSet").Args[0]);
            // The saved set carries the name changed in the grid.
            Assert.Equal("Casement Deluxe", ((FullWindowSet)dataAccess.Calls.Single(c => c.MethodName == "SaveFullWindowSet").Args[0]).FullName);
            // Saving refreshes the window set list once.
            Assert.Equal(listed + 1, dataAccess.Calls.Count(c => c.MethodName == "GetAllWindowSets"));
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void OnceTheWindowSetEditorSavesTheListsReadAgainKeepTheEditedSetSelected()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            dataAccess.Answers["GetFullWindowSet"] = new FullWindowSet { ID = 7, FullName = "Casement" };
            // After the save the list is read again and returns both sets.
            dataAccess.Answers["GetAllWindowSets"] = new WindowSetList { new WindowSet { WindowSetID = 5, stext = "Awning" }, new WindowSet { WindowSetID = 7, stext = "Casement" } };
            FormMain form = OpenInMemory(EditorMemory.Editor(dataAccess));
            ListBox windowSets = (ListBox)form.Controls.Find("lstWindowSets", true)[0];
            windowSets.DataSource = new List<WindowSet> { new WindowSet { WindowSetID = 5, stext = "Awning" }, new WindowSet { WindowSetID = 7, stext = "Casement" } };
            // Index 1 is set 7, Casement.
            windowSets.SelectedIndex = 1;
            ToolStrip tools = (ToolStrip)form.Controls.Find("tsWindowSets", true)[0];
            MessageBoxCloser.Answer(() => tools.Items["tsbtnEditWindowSet"].PerformClick(), f =>
            {
                ((Button)f.Controls.Find("butSave", true)[0]).PerformClick();
                return DialogResult.OK;
            });
            // The next Edit or Delete Window Set acts on the set just edited, not on the list's first.
            Assert.Equal(7, ((WindowSet)windowSets.SelectedItem).WindowSetID);
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void AddAndEditWindowOpenTheWindowEditorWhichReadsTheWrapIDsFromTheCatalog()
        {
            // Editor() without a data access.
            FormMain form = OpenInMemory(EditorMemory.Editor());
            ((ListBox)form.Controls.Find("lstWindows", true)[0]).DataSource = new List<Window> { new Window { WindowID = 5, stext = "Picture" } };
            ToolStrip windows = (ToolStrip)form.Controls.Find("tsWindows", true)[0];
            foreach (string button in new[] { "tsbtnAddWindow", "tsbtnEditWindow" })
            {
                // frmWindow reads the wrap IDs over the brand's catalog connection as it opens; no server listens here.
                List<string> said = MessageBoxCloser.Answer(() => windows.Items[button].PerformClick(), f => DialogResult.OK);
                // Both Add and Edit Window fail with exactly one message containing error: 40.
                Assert.Contains("error: 40", said.Single());
            }
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void ManageNFRCDataShowsTheProductLinesRatingsAndDeletesTheTickedOnesThroughTheDataAccess()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var ratings = new System.Data.DataTable();
            // Column X is the tick box read by the delete; NFRCID identifies each rating.
            ratings.Columns.Add("X", typeof(bool));
            ratings.Columns.Add("NFRCID", typeof(string));
            foreach (string id in new[] { "A-1", "A-2", "A-3" })
                ratings.Rows.Add(false, id);
            dataAccess.Answers["GetAllCPDValues"] = new List<string> { "Line A" };
            dataAccess.Answers["GetNFRCRatingsForProductLine"] = ratings;
            FormMain form = OpenInMemory(EditorMemory.Editor(dataAccess));
            int shown = 0;
            MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == "manageNFRCDataToolStripMenuItem").PerformClick(), f =>
            {
                // Every rating of the product line is expected in the grid.
                shown = ((TenTec.Windows.iGridLib.iGrid)f.Controls.Find("igNFRCRatings", true)[0]).Rows.Count;
                ((Button)f.Controls.Find("btnSelectAllRatings", true)[0]).PerformClick();
                ((Button)f.Controls.Find("btnDelete", true)[0]).PerformClick();
                return DialogResult.Cancel;
            });
            Assert.Equal(3, shown);
            // The ratings are read for Line A, the first value GetAllCPDValues returns.
            Assert.Equal("Line A", dataAccess.Calls.First(c => c.MethodName == "GetNFRCRatingsForProductLine").Args[0]);
            var delete = dataAccess.Calls.Single(c => c.MethodName == "DeleteOrUndeleteNFRCRecords");
            // The fourth argument of the call is expected to be true.
            Assert.True((bool)delete.Args[3]);
            // Select All ticks every row, so all three are passed as ticked.
            Assert.Equal(3, ((System.Data.DataTable)delete.Args[0]).Select("X=true").Length);
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void ARatingTickedInTheGridIsTheOneDeleted()
        {
            var dataAccess = new EditorMemory.MemoryDataAccess();
            var ratings = new System.Data.DataTable();
            ratings.Columns.Add("X", typeof(bool));
            ratings.Columns.Add("NFRCID", typeof(string));
            foreach (string id in new[] { "A-1", "A-2", "A-3" })
                ratings.Rows.Add(false, id);
            dataAccess.Answers["GetAllCPDValues"] = new List<string> { "Line A" };
            dataAccess.Answers["GetNFRCRatingsForProductLine"] = ratings;
            FormMain form = OpenInMemory(EditorMemory.Editor(dataAccess));
            MessageBoxCloser.Answer(() => Items(form.MainMenuStrip.Items).First(i => i.Name == "manageNFRCDataToolStripMenuItem").PerformClick(), f =>
            {
                // The user's tick: the grid's check box cell of the second rating committed.
                ((DataGridView)f.Controls.Find("igNFRCRatings", true)[0].Controls[0]).Rows[1].Cells[0].Value = true;
                ((Button)f.Controls.Find("btnDelete", true)[0]).PerformClick();
                return DialogResult.Cancel;
            });
            var delete = dataAccess.Calls.Single(c => c.MethodName == "DeleteOrUndeleteNFRCRecords");
            // Only the row ticked in the grid is marked in the table passed to the delete.
            Assert.Equal(new[] { "A-2" }, ((System.Data.DataTable)delete.Args[0]).Select("X=true").Select(r => (string)r["NFRCID"]));
            EditorField.SetValue(form, null);
            form.Close();
        }

        [Fact]
        public void DoneClosesTheEditor()
        {
            FormMain form = Open(out _);
            ((Button)form.Controls.Find("butDone", true)[0]).PerformClick();
            Assert.True(form.IsDisposed);
        }
    }
}
