/*
 * Lists the window sets and windows of the brand chosen in a brand combo box, and turns each menu
 * click into a modal dialog built over one editor app object. The constructor only stores the
 * configuration and the signed-in user's app object. The load creates the editor app object
 * through the AppObject property, adds custom Tools items, builds the brand list and selects its
 * first entry, and that selection raises the handler that sets the brand and fills both lists.
 * Most menu handlers pass a factory to ShowScreen, which disposes the dialog afterwards and shows
 * any exception as a message. Items without a screen report that through ScreenNotAvailable, and
 * closing the window disposes the editor app object only if it was ever made.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows.Forms;
using TormeVex.Brands;
using TormeVex.Credentials;
using WeltaRiaEditor.ClientDiscounts;
using WeltaRiaEditor.Parts;
using WeltaRiaEditor.ProductGroups;
using WeltaRiaEditor.RuleBuilder.UI.Forms;
using ZALDETIA.ApplicationObject;
using ZALDETIA.CreateLocalDatabase;
using ZALDETIA.ZalnoTix.DrawingDiscovery.UI;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The PK Tools Editor's main window (its designer is WeltaRiaEditor's; the constructor, the load and the
    /// handlers are written here): the brand's window sets and windows, and the menus that open the
    /// editor's screens over the editor's app object. A menu item whose screen is missing says
    /// so (README, "WeltaRiaEditor.Program").
    /// </summary>
    public partial class FormMain : Form
    {
        /// <summary>
        /// The tool's configuration as the constructor received it; it supplies the connection
        /// strings, the database name, the brand flags and the application path read throughout the
        /// window.
        /// </summary>
        private readonly PKToolsConfig m_oConfig;
        /// <summary>
        /// The signed-in user and the application configuration; its User supplies the name shown
        /// in the status bar, the brand IDs used for filtering, and the credentials RunTool passes
        /// on.
        /// </summary>
        private readonly clsApplicationObject m_oAppObject;
        /// <summary>
        /// Backing field of the AppObject property; it stays null until EditorAppObject.Instance
        /// first succeeds, so FormMain_FormClosing can tell whether there is anything to dispose.
        /// </summary>
        private EditorAppObject m_oEditorAppObject;

        /// <summary>
        /// The two lists are bound through DataSource in LoadWindowSets; their items are WindowSet
        /// and Window objects, which the handlers below pattern-match before acting on a selection.
        /// </summary>
        private System.Windows.Forms.ListBox lstWindowSets;
        private System.Windows.Forms.ListBox lstWindows;
        private System.Windows.Forms.Button butDone;
        private System.Windows.Forms.MenuStrip mainMenu1;
        private System.Windows.Forms.ToolStripMenuItem mnuFile;
        private System.Windows.Forms.ToolStripMenuItem mnuEditorSettings;
        private System.Windows.Forms.ToolStripMenuItem mnuExit;
        private System.Windows.Forms.ToolStripMenuItem mnuSettings;
        private System.Windows.Forms.ToolStripMenuItem mnuSettingsAlternateDescriptions;
        private System.Windows.Forms.ToolStripMenuItem mnuAttributes;
        private System.Windows.Forms.ToolStripMenuItem mnuBrands;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemClientGroupings;
        private System.Windows.Forms.ToolStripMenuItem mnuCommon;
        private System.Windows.Forms.ToolStripMenuItem tsmnuSetupConformanceRules;
        private System.Windows.Forms.ToolStripMenuItem mnuConformanceTemplates;
        private System.Windows.Forms.ToolStripMenuItem mnuDimensionAttributes;
        private System.Windows.Forms.ToolStripMenuItem mnuDiscountingSubmenu;
        private System.Windows.Forms.ToolStripMenuItem mnuClientDiscounts;
        private System.Windows.Forms.ToolStripMenuItem mnuEditDiscounts;
        private System.Windows.Forms.ToolStripMenuItem mnuEditPresetDiscounts;
        private System.Windows.Forms.ToolStripMenuItem mnuEDIIntegration;
        private System.Windows.Forms.ToolStripMenuItem menuItemEmailQueue;
        private System.Windows.Forms.ToolStripMenuItem mnuGlobalChangesSubmenu;
        private System.Windows.Forms.ToolStripMenuItem mnuGlobalChanges;
        private System.Windows.Forms.ToolStripMenuItem mnuGCXml;
        private System.Windows.Forms.ToolStripMenuItem menuItemGCS;
        private System.Windows.Forms.ToolStripMenuItem menuItemGlobalSystemSettings;
        private System.Windows.Forms.ToolStripMenuItem menuItemGrilles;
        private System.Windows.Forms.ToolStripMenuItem menuItemGrilleApps;
        private System.Windows.Forms.ToolStripMenuItem menuItemGrillePatterns;
        private System.Windows.Forms.ToolStripMenuItem menuItemGrillesGeneral;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemImportMapping;
        private System.Windows.Forms.ToolStripMenuItem menuItemLeadTimeCodes;
        private System.Windows.Forms.ToolStripMenuItem menuItemLibraryMenu;
        private System.Windows.Forms.ToolStripMenuItem menuItemLibrary;
        private System.Windows.Forms.ToolStripMenuItem menuItemPKLibrary;
        private System.Windows.Forms.ToolStripMenuItem menuItemManageTree;
        private System.Windows.Forms.ToolStripMenuItem mnuSettingsManufacturerBrands;
        private System.Windows.Forms.ToolStripMenuItem mnuSettingsNomenclature;
        private System.Windows.Forms.ToolStripMenuItem menuItemNonConfiguredParts;
        private System.Windows.Forms.ToolStripMenuItem tsmnuMeasurementType;
        private System.Windows.Forms.ToolStripMenuItem menuItemQuickCodes;
        private System.Windows.Forms.ToolStripMenuItem menuItemParametrics;
        private System.Windows.Forms.ToolStripMenuItem menuItemParts;
        private System.Windows.Forms.ToolStripMenuItem menuItemEditParts;
        private System.Windows.Forms.ToolStripMenuItem menuItemPartEditBrands;
        private System.Windows.Forms.ToolStripMenuItem menuItemRebuildPartTree;
        private System.Windows.Forms.ToolStripMenuItem menuItemPartsTreeMapping;
        private System.Windows.Forms.ToolStripMenuItem menuItemClientToBrandMapping;
        private System.Windows.Forms.ToolStripMenuItem clientGroupingToPartBrandMappingToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuPKBrandToPartsMapping;
        private System.Windows.Forms.ToolStripMenuItem partClientGroupingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuPreferencesOptions;
        private System.Windows.Forms.ToolStripMenuItem mnuPreferences;
        private System.Windows.Forms.ToolStripMenuItem mnuPreferencesXml;
        private System.Windows.Forms.ToolStripMenuItem menuItemPriceBooks;
        private System.Windows.Forms.ToolStripMenuItem mnuSettingsPricing;
        private System.Windows.Forms.ToolStripMenuItem menuItemPricingNonDimensions;
        private System.Windows.Forms.ToolStripMenuItem menuItemPricingDimensions;
        private System.Windows.Forms.ToolStripMenuItem menuItemPricingAttributes;
        private System.Windows.Forms.ToolStripMenuItem mnuPricingProfilesManagement;
        private System.Windows.Forms.ToolStripMenuItem mnuItmProductGroups;
        private System.Windows.Forms.ToolStripMenuItem menuQuestionExtraFields;
        private System.Windows.Forms.ToolStripMenuItem menuItemQuestionGroup;
        private System.Windows.Forms.ToolStripMenuItem mnuSettingsRoom;
        private System.Windows.Forms.ToolStripMenuItem setLocalDBPasswordToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem menuItemSetupCharges;
        private System.Windows.Forms.ToolStripMenuItem menuItemMaintainSetupCharges;
        private System.Windows.Forms.ToolStripMenuItem menuItemCreateFileSetupCharges;
        private System.Windows.Forms.ToolStripMenuItem menuItemCreateFileCopyClipboardSetupCharges;
        private System.Windows.Forms.ToolStripMenuItem menuItemCreateFileSaveFileSetupCharges;
        private System.Windows.Forms.ToolStripMenuItem menuItemTokenNodes;
        private System.Windows.Forms.ToolStripMenuItem toolStripMenuItemTouchQuote;
        private System.Windows.Forms.ToolStripMenuItem productsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem menuItemTransformation;
        private System.Windows.Forms.ToolStripMenuItem menuItemTransformationWindowSets;
        private System.Windows.Forms.ToolStripMenuItem menuItemWrappings;
        private System.Windows.Forms.ToolStripMenuItem menuItemWindowGroup;
        private System.Windows.Forms.ToolStripMenuItem mnuTools;
        private System.Windows.Forms.ToolStripMenuItem menuItemCompileAll;
        private System.Windows.Forms.ToolStripMenuItem menuItemImport;
        private System.Windows.Forms.ToolStripMenuItem menuItemExport;
        private System.Windows.Forms.ToolStripMenuItem mnuItmMoveAttrToWSIDToWID;
        private System.Windows.Forms.ToolStripMenuItem menuItemSourceCodeMangement;
        private System.Windows.Forms.ToolStripMenuItem menuItemGenScript;
        private System.Windows.Forms.ToolStripMenuItem mnuTranslator;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsImportTrackPoint;
        private System.Windows.Forms.ToolStripMenuItem compileAndTestToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuRunConformanceRules;
        private System.Windows.Forms.ToolStripMenuItem mnuViewConformanceRuleResults;
        private System.Windows.Forms.ToolStripMenuItem mnuChangeControlComments;
        private System.Windows.Forms.ToolStripMenuItem mnuImageViewer;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsGenerateDiscountCodes;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsGenerateDiscountCodesForSeries;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsGenerateDiscountCodesForPriceMods;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsGenerateDiscountCodesForProfileSeries;
        private System.Windows.Forms.ToolStripMenuItem mnuToolsGenerateDiscountCodesForProfileCategories;
        private System.Windows.Forms.ToolStripMenuItem mnuExternalToolsMenuItem;
        private System.Windows.Forms.ToolStripMenuItem miRunTestHarness;
        private System.Windows.Forms.ToolStripMenuItem miRunCreateLocal;
        private System.Windows.Forms.ToolStripMenuItem miRunBomGen;
        private System.Windows.Forms.ToolStripMenuItem miRunEDMLDesigner;
        private System.Windows.Forms.ToolStripSeparator miExtToolsSeparator1;
        private System.Windows.Forms.ToolStripMenuItem mnuManageExternalToolsMenuItem;
        private System.Windows.Forms.ToolStripSeparator miExtToolsSeparator2;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplates;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesDefintions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesDimensionCallSizes;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesDimensionCallSizeGroups;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesDimensionCallSizeGridHeaders;
        private System.Windows.Forms.ToolStripMenuItem menuTemplatesDoorModels;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesDrawing;
        private System.Windows.Forms.ToolStripMenuItem mmuSimpleDrawingRules;
        private System.Windows.Forms.ToolStripMenuItem mnuDrawingParameterLookups;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoor;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorSetup;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorGroups;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorSetupCallSizeGroups;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorSetupQuestions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorGlassDefinitions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorSlabDefinitions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesEntryDoorOffsets;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesGrilles;
        private System.Windows.Forms.ToolStripMenuItem mnuTempaltesLimitations;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplateMulls;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesMullAssignment;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesMullValues;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesMullOptions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesMullQuestions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesExtensibleMullQuestions;
        private System.Windows.Forms.ToolStripMenuItem lookupsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesLookupTemplate;
        private System.Windows.Forms.ToolStripMenuItem customCalculationsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesLooksTemplate;
        private System.Windows.Forms.ToolStripMenuItem mnuLooksSetup;
        private System.Windows.Forms.ToolStripMenuItem mnuSizeRecommendationAwardsSetup;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesPerformanceNFRC;
        private System.Windows.Forms.ToolStripMenuItem mnuNFRCGroups;
        private System.Windows.Forms.ToolStripMenuItem mnuImportNFRCData;
        private System.Windows.Forms.ToolStripMenuItem mnuReprocessNFRCData;
        private System.Windows.Forms.ToolStripMenuItem manageNFRCDataToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuNFRCConfiguration;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesPricing;
        private System.Windows.Forms.ToolStripMenuItem productListToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem productListsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem productListQAMappingToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem productListQuestionsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem productListTilesToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplateProductTree;
        private System.Windows.Forms.ToolStripMenuItem productTreeToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem productFilteringToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem marketingTextToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesQuestions;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplateRules;
        private System.Windows.Forms.ToolStripMenuItem mnuAnswerDisplayPropertyOverrides;
        private System.Windows.Forms.ToolStripMenuItem mnuBomRules;
        private System.Windows.Forms.ToolStripMenuItem mnuDrawingRules;
        private System.Windows.Forms.ToolStripMenuItem parametricDrawingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem switchParametricToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem detailDrawingsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuEntryDoorRules;
        private System.Windows.Forms.ToolStripMenuItem mnuGrilleAppPatternFilterRules;
        private System.Windows.Forms.ToolStripMenuItem mnuLimitationRules;
        private System.Windows.Forms.ToolStripMenuItem mnuNFRC;
        private System.Windows.Forms.ToolStripMenuItem mnuPricingRules;
        private System.Windows.Forms.ToolStripMenuItem mnuQnADefaultingRules;
        private System.Windows.Forms.ToolStripMenuItem mnuQnAFilteringRules;
        private System.Windows.Forms.ToolStripMenuItem mnuQnASettingRules;
        private System.Windows.Forms.ToolStripMenuItem mnuStepsRules;
        private System.Windows.Forms.ToolStripMenuItem mnuWindowTransformRules;
        private System.Windows.Forms.ToolStripMenuItem mnuTemplatesStacking;
        private System.Windows.Forms.ToolStripMenuItem mnuStackingRelationships;
        private System.Windows.Forms.ToolStripMenuItem mnuStackingBreakout;
        private System.Windows.Forms.ToolStripMenuItem mnuRecalculateStandardStackingBreakout;
        private System.Windows.Forms.ToolStripMenuItem stepsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mnuViewChangesHistory;
        private System.Windows.Forms.ToolStripMenuItem miHelp;
        private System.Windows.Forms.ToolStripMenuItem miAbout;
        private System.Windows.Forms.GroupBox groupBoxWindowSets;
        private System.Windows.Forms.ToolStrip tsWindowSets;
        private System.Windows.Forms.ToolStripButton tsbtnAddWindowSet;
        private System.Windows.Forms.ToolStripButton tsbtnEditWindowSet;
        private System.Windows.Forms.ToolStripButton tsbtnDeleteWindowSet;
        private System.Windows.Forms.ToolStripButton tsbtnCopyWindowSet;
        private System.Windows.Forms.GroupBox groupBoxWindows;
        private System.Windows.Forms.ToolStrip tsWindows;
        private System.Windows.Forms.ToolStripButton tsbtnAddWindow;
        private System.Windows.Forms.ToolStripButton tsbtnEditWindow;
        private System.Windows.Forms.ToolStripButton tsbtnDeleteWindow;
        private System.Windows.Forms.ToolStripButton tsbtnCopyWindow;
        private System.Windows.Forms.StatusBar sBarMain;
        private System.Windows.Forms.StatusBarPanel bPnlUserName;
        private System.Windows.Forms.StatusBarPanel bPnlCurrentDB;
        private System.Windows.Forms.StatusBarPanel bPnlCurrentSourcePath;
        private System.Windows.Forms.Button btnMapWSIDsToWIDs;
        /// <summary>
        /// Holds only Brand objects, with the default brand at index 0; miRunCreateLocal depends on
        /// that position to tell the default brand from the others.
        /// </summary>
        private System.Windows.Forms.ComboBox cboBrandFilter;
        private System.Windows.Forms.Label lblBrandFilter;
        private System.Windows.Forms.Panel pnlCenter;
        private System.Windows.Forms.SplitContainer splitContainerWindowSetsAndWindows;
        private System.Windows.Forms.TableLayoutPanel pnlTop;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.ToolStripMenuItem productListTileOrderToolStripMenuItem;

        /// <summary>The main window over the signed-in user and the tool's configuration, as Main hands them.</summary>
        public FormMain(PKToolsConfig config, clsApplicationObject appObject)
        {
            // The constructor only stores both objects and builds the controls; the editor app
            // object is not touched here, so a catalog failure first appears in FormMain_Load, not
            // while the window is constructed.
            m_oConfig = config;
            m_oAppObject = appObject;
            InitializeComponent();
        }

        /// <summary>
        /// The editor's app object over the user, the client's icon and the tool's configuration,
        /// made at its first use (it opens the catalog database); a failure is thrown to the caller
        /// each time until it is made.
        /// </summary>
        private EditorAppObject AppObject
        {
            // If Instance throws, the ?? assignment never runs and the field stays null, so the
            // next read tries again; once it succeeds, every later read returns the same object.
            get { return m_oEditorAppObject ?? (m_oEditorAppObject = EditorAppObject.Instance(m_oAppObject.User, m_oAppObject.AppConfig.ApplicationIconActual, m_oConfig)); }
        }

        /// <summary>
        /// Makes the editor's app object, shows the user and database, then reads the brands (the
        /// default brand first, filtered by the user's brands where configured) into the brand
        /// filter, whose first brand loads the window sets; a failure is shown and the window stays
        /// with its lists empty.
        /// </summary>
        private void FormMain_Load(object sender, EventArgs e)
        {
            // Set before the try, so the user name and database name still show when creating the
            // app object or reading the brands fails below.
            bPnlUserName.Text = m_oAppObject.User.UserName;
            bPnlCurrentDB.Text = m_oConfig.ParadigmPlusDBName;
            try
            {
                // This is the first read of AppObject, so it creates the editor app object; if
                // that throws, the catch shows the message and no brand is added, which leaves the
                // combo box and both lists empty.
                if (AppObject.AppIcon != null)
                    Icon = AppObject.AppIcon;
                // Runs inside the same try, so a custom logic assembly or class that fails to load
                // or cast also stops the brand list from being built.
                AddCustomMenuOptions();
                // Attaches the comment callback to the change control that exists before any brand
                // is chosen; cboBrandFilter_SelectedIndexChanged attaches it again after each
                // brand switch.
                HookChangeControlComment();
                BrandList brands = new BrandList();
                // The default brand is given the main catalog connection string and added first,
                // which places it at combo index 0.
                Brand defaultBrand = BrandsHelper.GetDefaultBrand(m_oConfig.ParadigmPlusDBName);
                defaultBrand.SqlConnectionString = m_oConfig.ParadigmPlusConnectionString;
                brands.Add(defaultBrand);
                // Appends the active brands from the same connection after the default brand, so
                // the default brand stays at index 0 whatever this returns.
                brands.AddRange(BrandsHelper.GetBrands(m_oConfig.ParadigmPlusConnectionString, true, BrandStatus.Active, null, false, null));
                // Filtering runs only when both the brands flag and the filtering flag are on;
                // with either one off, the user sees every brand read above.
                if (m_oConfig.EnableBrands && m_oConfig.EnableBrandFiltering)
                    brands.FilterBrands(m_oAppObject.User.BrandIDs);
                // The list is handed to the app object before SelectedIndex is set, so the handler
                // that the next lines raise already runs with the brand list assigned.
                AppObject.Brands = brands;
                cboBrandFilter.Items.AddRange(brands.ToArray());
                // Setting index 0 raises cboBrandFilter_SelectedIndexChanged, which loads the
                // first brand's lists; if filtering left the list empty, this throws
                // ArgumentOutOfRangeException and the catch below shows it.
                cboBrandFilter.SelectedIndex = 0;
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>
        /// The custom logic's menu options (LorvoTra: its discount screens) on the Tools menu:
        /// the assembly and class the configuration names, loaded as NFRCHelper loads them.
        /// </summary>
        private void AddCustomMenuOptions()
        {
            // Both the assembly name and the class name must be set; if either is null or empty,
            // no custom items are added and the method returns quietly.
            if (string.IsNullOrEmpty(AppObject.Config.PKToolsCustomLogicAssembly) || string.IsNullOrEmpty(AppObject.Config.PKToolsCustomLogicClass))
                return;
            // CreateInstance returns null when the class is not found in the assembly, which the
            // next check handles; an object of another type makes the cast throw, and the
            // exception reaches FormMain_Load's catch.
            var customLogic = (PKToolsCustomLogic)Assembly.Load(AppObject.Config.PKToolsCustomLogicAssembly).CreateInstance(AppObject.Config.PKToolsCustomLogicClass);
            if (customLogic == null)
                return;
            // Initialize with the configuration, then AfterInitialization, both before the options
            // are requested, so the options come from fully initialized logic.
            customLogic.Initialize(AppObject.Config);
            customLogic.AfterInitialization();
            // Each option is appended to the end of the Tools drop-down with its Name as text and
            // no image, and its ClickEvent is wrapped in an EventHandler so a click runs the
            // custom code directly.
            foreach (CustomPKToolMenuOption option in customLogic.GetPKToolCustomMenuOptions(new GetCustomPKToolMenuOptionsParameters { AppObject = AppObject }))
                mnuTools.DropDownItems.Add(option.Name, null, new EventHandler(option.ClickEvent));
        }

        /// <summary>
        /// WeltaRiaEditor.TemplatesLogicCore's change control asks for the comment of its logged changes (after each at log level 3,
        /// and of those not yet commented before another brand is chosen) on the Tools menu's comment
        /// screen; a brand's change control is made anew, so each is handed it.
        /// </summary>
        private void HookChangeControlComment()
        {
            // The callback goes through the menu click handler, so a comment request from the
            // change control opens the same modal dialog as the menu does and has its errors shown
            // by ShowScreen.
            AppObject.ChangeControl.EditChangeComment = () => mnuChangeControlComments_Click(this, EventArgs.Empty);
        }

        /// <summary>The chosen brand becomes the editor's, and its window sets and windows are listed.</summary>
        private void cboBrandFilter_SelectedIndexChanged(object sender, EventArgs e)
        {
            try
            {
                // The combo box holds only Brand objects, so the cast holds; if
                // SetBrandInformation throws, the catch shows the message and the lists keep the
                // previous brand's contents.
                AppObject.SetBrandInformation((Brand)cboBrandFilter.SelectedItem);
                // Attached again because the brand just set may carry a different change control
                // than the one hooked in FormMain_Load.
                HookChangeControlComment();
                LoadWindowSets();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>Lists the window sets and windows; the set and window selected stay selected where the lists still hold them.</summary>
        private void LoadWindowSets()
        {
            // IDs are captured before rebinding because assigning DataSource resets the selection;
            // -1 stands for no selection, which no Find below matches.
            int windowSetID = (lstWindowSets.SelectedItem as WindowSet)?.WindowSetID ?? -1;
            int windowID = (lstWindows.SelectedItem as Window)?.WindowID ?? -1;
            WindowSetList windowSets = AppObject.DataAccess.GetAllWindowSets(false);
            WindowList windows = AppObject.DataAccess.GetAllWindows(false);
            // Both lists are rebound on every call, whether after a brand switch, an edit or a
            // delete.
            lstWindowSets.DataSource = windowSets;
            lstWindows.DataSource = windows;
            // Restores the earlier selection by ID. If that item is gone, for example window set
            // 12 after it was deleted, Find returns null and the ?? keeps whatever the list
            // selected when it was rebound.
            lstWindowSets.SelectedItem = windowSets?.Find(w => w.WindowSetID == windowSetID) ?? lstWindowSets.SelectedItem;
            lstWindows.SelectedItem = windows?.Find(w => w.WindowID == windowID) ?? lstWindows.SelectedItem;
        }

        private void FormMain_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Uses the field, not the property, so closing a window whose app object was never
            // created does not create one just to dispose it.
            m_oEditorAppObject?.Dispose();
        }

        /// <summary>Shows a screen as a dialog over the main window; an error it meets is shown.</summary>
        private void ShowScreen(Func<Form> create)
        {
            try
            {
                // The factory runs inside the try, so exceptions from a screen's constructor or
                // Initialize are shown the same way as errors raised while it is open; the using
                // disposes the screen once ShowDialog returns.
                using (Form screen = create())
                    screen.ShowDialog(this);
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>Shows a screen over the window set selected in the list; without one, says so.</summary>
        private void ShowWindowSetScreen(Func<int, Form> create)
        {
            // With no window set selected, or an item that is not a WindowSet, only the message
            // appears; otherwise the set's ID is captured and passed to the factory when
            // ShowScreen runs it.
            WindowSet windowSet = lstWindowSets.SelectedItem as WindowSet;
            if (windowSet == null)
                MessageBox.Show(this, Strings.SelectWindowSet, Strings.ApplicationName);
            else
                ShowScreen(() => create(windowSet.WindowSetID));
        }

        /// <summary>The one message of a menu item whose screen is missing.</summary>
        private void ScreenNotAvailable(object sender)
        {
            // Menu items and tool-strip buttons are both ToolStripItems, so their Text is used;
            // any other sender is cast to Control, and a sender that is neither makes the cast
            // throw.
            string name = sender is ToolStripItem item ? item.Text : ((Control)sender).Text;
            MessageBox.Show(this, string.Format(Strings.ScreenNotAvailable, name), Strings.ApplicationName);
        }

        /// <summary>
        /// Starts another PK tool from the client folder and hands it the user's credentials through
        /// the credentials pipe its start reads.
        /// </summary>
        private void RunTool(string exeName)
        {
            // The executable must sit in the configured application folder; if the file does not
            // exist, the message names it and nothing starts.
            string path = Path.Combine(m_oConfig.ApplicationPath, exeName);
            if (!File.Exists(path))
            {
                MessageBox.Show(this, string.Format(Strings.ToolNotFound, exeName), Strings.ApplicationName);
                return;
            }
            // A new GUID in "N" format, 32 hex digits with no hyphens, names the exchange, so each
            // launch gets its own pipe and two tools started in a row do not read each other's
            // data.
            string serverID = Guid.NewGuid().ToString("N");
            UserInfo credentials = new UserInfo { UserName = m_oAppObject.User.UserName, Password = m_oAppObject.User.Password };
            // The pipe server is queued on the thread pool before the process starts, so it can be
            // waiting when the tool connects; the UI thread is not blocked while the credentials
            // are written.
            Task.Run(() => new NamedPipesCredentialsExchangeServer().WriteData(serverID, credentials, 60000));
            // The command line is the parameter name followed directly by the GUID, with no
            // separator, and the started tool reads it to find the pipe to connect to.
            Process.Start(path, NamedPipesCredentialsExchangeServer.CommandLineParamName + serverID);
        }

        private void OpenPopulateWSIDToWID()
        {
            ShowScreen(() =>
            {
                // The screen is initialized inside the factory, so an Initialize failure is caught
                // and shown by ShowScreen and the dialog never opens.
                frmPopulateWSIDToWIDFromAttr screen = new frmPopulateWSIDToWIDFromAttr();
                screen.Initialize(AppObject);
                return screen;
            });
        }

        /// <summary>The window set editor over a window set (-1: a new one); once it saves, the lists are read again.</summary>
        private void ShowWindowSetEditor(int windowSetID)
        {
            try
            {
                // The lists are reread only when the editor returns OK; cancelling leaves them,
                // and their selection, as they were.
                using (FormWindowSet editor = new FormWindowSet(windowSetID, AppObject))
                    if (editor.ShowDialog(this) == DialogResult.OK)
                        LoadWindowSets();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>The window editor over a window (null: a new one); it saves as it closes, so the lists are read again.</summary>
        private void ShowWindowEditor(Window window)
        {
            try
            {
                // Whatever the editor's result, the lists are reread after it has been disposed,
                // because it saves as it closes.
                using (frmWindow editor = new frmWindow(window, AppObject))
                    editor.ShowDialog(this);
                LoadWindowSets();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        private void DeleteSelectedWindowSet()
        {
            // With nothing selected nothing happens; the confirmation text formats the window set
            // itself into ConfirmDeleteWindowSet, and the ID is captured for the delete.
            if (lstWindowSets.SelectedItem is WindowSet windowSet)
                DeleteAfterQuestion(string.Format(Strings.ConfirmDeleteWindowSet, windowSet), () => AppObject.DataAccess.DeleteWindowSet(windowSet.WindowSetID));
        }

        /// <summary>Deletes after the user says yes, then lists the window sets and windows again; a failure is shown.</summary>
        private void DeleteAfterQuestion(string question, Action delete)
        {
            // Any answer other than Yes, including closing the box, returns without deleting.
            if (MessageBox.Show(this, question, Strings.ApplicationName, MessageBoxButtons.YesNo) != DialogResult.Yes)
                return;
            try
            {
                // The lists are reread only after the delete succeeds; if it throws, the message
                // is shown and the lists keep the deleted item's old entry.
                delete();
                LoadWindowSets();
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>
        /// The button and the Tools menu item open the same screen through OpenPopulateWSIDToWID.
        /// </summary>
        private void btnMapWSIDsToWIDs_Click(object sender, EventArgs e) { OpenPopulateWSIDToWID(); }
        /// <summary>
        /// Builds the same mapping form as the client-to-brand item, from the parts and Braberen
        /// connection strings; this item passes false where the other passes true.
        /// </summary>
        private void clientGroupingToPartBrandMappingToolStripMenuItem_Click(object sender, EventArgs e) { ShowScreen(() => new ClientToBrandMappingForm(m_oConfig.PartsConnectionString, m_oConfig.BraberenConnectionString, false)); }
        private void compileAndTestToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void customCalculationsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void ManageExternalToolsMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void marketingTextToolStripMenuItem_Click(object sender, EventArgs e) { ShowScreen(() => new FormMarketingText(AppObject)); }
        private void menuItemClientToBrandMapping_Click(object sender, EventArgs e) { ShowScreen(() => new ClientToBrandMappingForm(m_oConfig.PartsConnectionString, m_oConfig.BraberenConnectionString, true)); }
        private void menuItemCompileAll_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemCreateFileCopyClipboardSetupCharges_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemCreateFileSaveFileSetupCharges_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemEditParts_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemEmailQueue_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemExport_Click(object sender, EventArgs e) { ShowScreen(() => new frmExport(m_oConfig.PPlusConnectionString)); }
        /// <summary>
        /// The global-changes series screen also gets the configuration's UseProductGroupDates
        /// flag.
        /// </summary>
        private void menuItemGCS_Click(object sender, EventArgs e) { ShowScreen(() => new frmGlobalChangesSeries(AppObject, m_oConfig.UseProductGroupDates)); }
        private void menuItemGenScript_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemGlobalSystemSettings_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemGrilleApps_Click(object sender, EventArgs e) { ShowScreen(() => new GrilleApps(AppObject)); }
        private void menuItemGrillePatterns_Click(object sender, EventArgs e) { ShowScreen(() => new GrillePatterns(AppObject)); }
        private void menuItemGrillesGeneral_Click(object sender, EventArgs e) { ShowScreen(() => new frmGrilleGeneral(AppObject)); }
        private void menuItemImport_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemLeadTimeCodes_Click(object sender, EventArgs e) { ShowScreen(() => new LeadTimeCodes(AppObject)); }
        private void menuItemLibrary_Click(object sender, EventArgs e) { ShowScreen(() => new frmLibrary(AppObject)); }
        private void menuItemMaintainSetupCharges_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemManageTree_Click(object sender, EventArgs e) { ShowScreen(() => new frmTreeManage(AppObject)); }
        private void menuItemNonConfiguredParts_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemParametrics_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemPartEditBrands_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemPartsTreeMapping_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemPKLibrary_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemPriceBooks_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// PricingByGroup serves five items, which differ only in the PricingType they pass:
        /// Attribute, Dimension and NonDimension here, EditorAttribute and DimensionAttribute
        /// further down.
        /// </summary>
        private void menuItemPricingAttributes_Click(object sender, EventArgs e) { ShowScreen(() => new PricingByGroup(AppObject, PricingType.Attribute)); }
        private void menuItemPricingDimensions_Click(object sender, EventArgs e) { ShowScreen(() => new PricingByGroup(AppObject, PricingType.Dimension)); }
        private void menuItemPricingNonDimensions_Click(object sender, EventArgs e) { ShowScreen(() => new PricingByGroup(AppObject, PricingType.NonDimension)); }
        private void menuItemQuestionGroup_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// QuickCode and EDIIntegration receive the main window's current icon, which FormMain_Load
        /// may have replaced with the app object's icon.
        /// </summary>
        private void menuItemQuickCodes_Click(object sender, EventArgs e) { ShowScreen(() => new QuickCode(AppObject, Icon)); }
        private void menuItemRebuildPartTree_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemSourceCodeMangement_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuItemTokenNodes_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        // This screen and Entry Door > Setup > Questions read the app object the load made (EditorAppObject.Instance()); where the load could
        // not make it (no catalog then), they make it first, as the other items do: they said "EditorAppObject needs to be initialized" for good.
        private void menuItemTransformationWindowSets_Click(object sender, EventArgs e) { ShowScreen(() => { _ = AppObject; return new TransWindowsetMapping(); }); }
        private void menuItemWindowGroup_Click(object sender, EventArgs e) { ShowScreen(() => new frmWindowGroup(AppObject)); }
        private void menuItemWrappings_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuQuestionExtraFields_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void menuTemplatesDoorModels_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// The About box shows the application name followed by Application.ProductVersion.
        /// </summary>
        private void miAbout_Click(object sender, EventArgs e) { MessageBox.Show(this, Strings.ApplicationName + " " + Application.ProductVersion, Strings.ApplicationName); }
        /// <summary>
        /// RunTool looks for the executable in the application folder, so this name must match the
        /// file there exactly.
        /// </summary>
        private void miRunBomGen_Click(object sender, EventArgs e) { RunTool("BOM Generator.exe"); }
        /// <summary>
        /// Run Create Local: ZALDETIA.CreateLocalDatabase's publish copies the selected brand's SQL Server database (the main
        /// one for the default brand) into the local database of the editor's test PK in the user's
        /// files (Configurators\PP\PP1\pk-1, where RunUnitTestTemplate and the harness read it), a brand's into
        /// its own folder there as RunUnitTestTemplate does, on a worker thread whose progress ZALDETIAThreadBox3 shows;
        /// Retry begins again at the table that failed.
        /// </summary>
        private void miRunCreateLocal_Click(object sender, EventArgs e)
        {
            try
            {
                // Index 0 is the default brand, which maps to null here; the null then selects the
                // main connection string and no brand subfolder.
                Brand brand = cboBrandFilter.SelectedIndex > 0 ? (Brand)cboBrandFilter.SelectedItem : null;
                // Path.Combine with an empty last part returns the pk-1 folder itself; a brand
                // whose BackendName is "B" gets UserFilesPath\Configurators\PP\PP1\pk-1\B instead.
                string destDir = Path.Combine(AppObject.UserFilesPath, "Configurators\\PP\\PP1\\pk-1", brand == null ? string.Empty : brand.BackendName);
                // CreateDirectory does nothing if the folder already exists and creates any
                // missing parent folders.
                Directory.CreateDirectory(destDir);
                // The local database provider follows the data access setting: SQLite when it is
                // enabled, OleDb otherwise.
                DataProviderType providerType = AppObject.DataAccess.IsSqlLiteEnabled() ? DataProviderType.SQLite : DataProviderType.OleDb;
                // The publish and parameters objects are created once outside the loop, so every
                // Retry pass reuses them and the failed table recorded by one pass reaches the
                // next.
                PublishNewVersion publish = new PublishNewVersion(brand == null ? m_oConfig.ParadigmPlusConnectionString : brand.SqlConnectionString,
                    destDir, AppObject.ApplicationPath, false, m_oConfig, false);
                CLDThreadParameters parameters = new CLDThreadParameters(null, null, cboBrandFilter.SelectedIndex, null);
                do
                {
                    using (ZALDETIAThreadBox3 box = new ZALDETIAThreadBox3(Strings.CreateLocal, Strings.CreateLocal, false))
                    {
                        parameters.Callback = box;
                        // Copies the table the previous pass recorded as failed into the restart
                        // input, so Retry resumes at that table; the first pass uses whatever the
                        // parameters' constructor left in the output.
                        parameters.InputRestartTableName = parameters.OutputRestartTableName;
                        box.SetDatabaseName(destDir);
                        // The copy runs on a background thread, which does not keep the process
                        // alive on exit, while the box's ShowDialog below blocks the UI thread
                        // until the box closes.
                        new Thread(() => CreateLocal(publish, providerType, parameters)) { IsBackground = true }.Start();
                        // Only a Retry result starts another pass with a new box; any other result
                        // ends the loop.
                        if (box.ShowDialog(this) != DialogResult.Retry)
                            break;
                    }
                } while (true);
            }
            catch (Exception ex)
            {
                MessageBox.Show(this, ex.Message, Strings.ApplicationName);
            }
        }

        /// <summary>Create Local's worker: the publish's messages and counts go to the progress box, and a failed table is kept for Retry.</summary>
        private static void CreateLocal(PublishNewVersion publish, DataProviderType providerType, CLDThreadParameters parameters)
        {
            // The callback is the box the UI thread assigned just before starting this thread.
            IASIProgressCallback3 box = parameters.Callback;
            box.Initialize();
            // The handlers are kept in locals so the same delegate instances can be removed after
            // DoVersion; since the publish object is reused across retries, they would otherwise
            // stay attached and report to an already disposed box.
            EventHandler text = (s, e) => box.SetText(publish.Message);
            EventHandler count = (s, e) => box.SetRecordCount(publish.recordCount);
            EventHandler current = (s, e) => box.SetCurrentRecordNumber(publish.currentRecord);
            publish.StatusMessage += text;
            publish.RecordCount += count;
            publish.CurrentRecord += current;
            // DoVersion gets the restart table from the parameters and reports progress through
            // the three events while it runs; its result says whether the copy finished.
            bool done = publish.DoVersion(parameters.InputRestartTableName, providerType, parameters);
            publish.StatusMessage -= text;
            publish.RecordCount -= count;
            publish.CurrentRecord -= current;
            // The failed table is stored before SetWorkCompleted, so the table is already recorded
            // when the box closes with Retry and the loop reads it.
            parameters.OutputRestartTableName = publish.FailedTableName;
            // The second flag is set only when the run failed and named a table: done false with
            // table "T" passes (false, true), done true passes (true, false), and a failure with
            // no table passes (false, false).
            box.SetWorkCompleted(done, !done && publish.FailedTableName != null);
        }
        private void miRunEDMLDesigner_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void miRunTestHarness_Click(object sender, EventArgs e) { RunTool("PKTestHarness.exe"); }
        private void mmuSimpleDrawingRules_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuAttributes_Click(object sender, EventArgs e) { ShowScreen(() => new PricingByGroup(AppObject, PricingType.EditorAttribute)); }
        private void mnuBrands_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// Also reached from the change control's comment callback, which passes this window and an
        /// empty EventArgs.
        /// </summary>
        private void mnuChangeControlComments_Click(object sender, EventArgs e)
        {
            ShowScreen(() =>
            {
                FormChangeControlComments screen = new FormChangeControlComments();
                // The dialog works on the change control of the current brand, which the app
                // object holds after SetBrandInformation.
                screen.Initialize(AppObject.ChangeControl);
                return screen;
            });
        }
        private void mnuClientDiscounts_Click(object sender, EventArgs e) { ShowScreen(() => new Discounts(AppObject)); }
        /// <summary>
        /// Besides the app object, frmCommon receives the user ID and the source code helper the
        /// app object exposes.
        /// </summary>
        private void mnuCommon_Click(object sender, EventArgs e) { ShowScreen(() => new frmCommon(AppObject, AppObject.UserID, AppObject.SourceCodeHelper)); }
        private void mnuConformanceTemplates_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuDimensionAttributes_Click(object sender, EventArgs e) { ShowScreen(() => new PricingByGroup(AppObject, PricingType.DimensionAttribute)); }
        private void mnuDrawingParameterLookups_Click(object sender, EventArgs e) { ShowScreen(() => new FormDrawingParameterLookUps(AppObject)); }
        private void mnuEDIIntegration_Click(object sender, EventArgs e) { ShowScreen(() => new EDIIntegration(AppObject, Icon)); }
        private void mnuEditDiscounts_Click(object sender, EventArgs e) { ShowScreen(() => new Discounts(AppObject)); }
        private void mnuEditorSettings_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuEditPresetDiscounts_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuEditRulesForRuleType_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuExit_Click(object sender, EventArgs e) { Close(); }
        /// <summary>
        /// The XML and form editors share one flag: false means global changes and true means
        /// preferences, matching mnuPreferencesXml_Click and mnuPreferences_Click below.
        /// </summary>
        private void mnuGCXml_Click(object sender, EventArgs e) { ShowXmlEditor(false); }
        private void mnuGlobalChanges_Click(object sender, EventArgs e) { ShowPreferences(false); }
        private void mnuImageViewer_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuItmMoveAttrToWSIDToWID_Click(object sender, EventArgs e) { OpenPopulateWSIDToWID(); }
        private void mnuItmProductGroups_Click(object sender, EventArgs e) { ShowScreen(() => new FormMaintainProductGroups(AppObject)); }
        private void mnuLooksSetup_Click(object sender, EventArgs e) { ShowScreen(() => new frmLooksSetup(AppObject)); }
        private void mnuNFRCMenu_Click(object sender, EventArgs e)
        {
            // One handler serves several NFRC items and tells them apart by reference:
            // configuration and manage-data open screens, and any other NFRC item shows the shared
            // message.
            if (sender == mnuNFRCConfiguration)
                ShowScreen(() => new FormNFRCConfiguration(Icon, AppObject, AppObject.DataAccess.UseDynamicNFRCRatings(out _)));
            else if (sender == manageNFRCDataToolStripMenuItem)
                ShowScreen(() => new frmNFRCRatings(AppObject, AppObject.DataAccess.UseDynamicNFRCRatings(out _)));
            else
                ScreenNotAvailable(sender);
        }
        private void mnuPKBrandToPartsMapping_Click(object sender, EventArgs e) { ShowScreen(() => new PartBrandMappingForm(AppObject)); }
        private void mnuPreferences_Click(object sender, EventArgs e) { ShowPreferences(true); }

        /// <summary>WeltaRiaEditor's preference screen, for the preferences or the global changes; every brand is allowed unless the user's brands filter them.</summary>
        private void ShowPreferences(bool preferences)
        {
            // The last argument is true only when brand filtering is off, which allows every brand
            // to the screen.
            ShowScreen(() => new frmPreferences(preferences, AppObject, !(m_oConfig.EnableBrands && m_oConfig.EnableBrandFiltering)));
        }
        private void mnuPreferencesXml_Click(object sender, EventArgs e) { ShowXmlEditor(true); }

        /// <summary>The stored preference or global change XML in the preference screen's XML editor, which saves it as that screen does.</summary>
        private void ShowXmlEditor(bool preferences)
        {
            // The stored XML is read inside the factory, so a read failure appears as a message
            // and no editor opens.
            ShowScreen(() => new frmXmlEditor(AppObject, AppObject.DataAccess.GetPreferencesOrGlobalChangesXml(preferences), preferences, !(m_oConfig.EnableBrands && m_oConfig.EnableBrandFiltering)));
        }
        private void mnuPricingProfilesManagement_Click(object sender, EventArgs e) { ShowScreen(() => new FormPricingProfileManagement(AppObject)); }
        private void mnuRunConformanceRules_Click(object sender, EventArgs e)
        {
            ShowScreen(() =>
            {
                FormSelectPKConformanceRulesToRun screen = new FormSelectPKConformanceRulesToRun();
                // The conformance screen receives both the editor app object and the original
                // application object.
                screen.Initialize(AppObject, m_oAppObject);
                return screen;
            });
        }
        private void mnuSettingsAlternateDescriptions_Click(object sender, EventArgs e)
        {
            ShowScreen(() =>
            {
                frmAlternateDescriptions screen = new frmAlternateDescriptions();
                screen.Initialize(AppObject);
                return screen;
            });
        }
        private void mnuSettingsManufacturerBrands_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuSettingsNomenclature_Click(object sender, EventArgs e) { ShowScreen(() => new FormNomenclatureEntryPoint(AppObject)); }
        private void mnuSettingsRoom_Click(object sender, EventArgs e) { ShowScreen(() => new FormRoomEditor(AppObject)); }
        private void mnuSizeRecommendationAwardsSetup_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuStackingProcess_Click(object sender, EventArgs e)
        {
            // Only the breakout item has a screen here; the other stacking items that use this
            // handler show the shared message.
            if (sender == mnuStackingBreakout)
                ShowScreen(() => new frmStackingBreakout(AppObject));
            else
                ScreenNotAvailable(sender);
        }
        private void mnuTempaltesLimitations_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesDefintions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesDimensionCallSizeGridHeaders_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// The call size groups screen is opened with false as its second argument.
        /// </summary>
        private void mnuTemplatesDimensionCallSizeGroups_Click(object sender, EventArgs e) { ShowScreen(() => new FormCallSizeGroups(AppObject, false)); }
        private void mnuTemplatesEntryDoorGlassDefinitions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesEntryDoorGroups_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesEntryDoorOffsets_Click(object sender, EventArgs e)
        {
            ShowScreen(() =>
            {
                DrawingOffsetsForm screen = new DrawingOffsetsForm();
                // The offsets form receives the app object's icon, change control and data access
                // separately, with false passed between them.
                screen.Initialize(AppObject.AppIcon, AppObject.ChangeControl, false, AppObject.DataAccess);
                return screen;
            });
        }
        private void mnuTemplatesEntryDoorSetupCallSizeGroups_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesEntryDoorSetupQuestions_Click(object sender, EventArgs e) { ShowScreen(() => { _ = AppObject; return new FormEntryDoorQuestionAssignment(); }); }
        private void mnuTemplatesEntryDoorSlabDefinitions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void MnuTemplatesExtensibleMullQuestions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesGrilles_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesLookupTemplate_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesMullAssignment_Click(object sender, EventArgs e) { ShowScreen(() => new frmMullGeneral(AppObject)); }
        /// <summary>
        /// Both mull screens need a selected window set and receive its ID through
        /// ShowWindowSetScreen.
        /// </summary>
        private void MnuTemplatesMullOptions_Click(object sender, EventArgs e) { ShowWindowSetScreen(id => new frmWindowSetMulls(id, AppObject)); }
        private void MnuTemplatesMullQuestions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void MnuTemplatesMullValues_Click(object sender, EventArgs e) { ShowWindowSetScreen(id => new frmMullList(id, AppObject)); }
        private void mnuTemplatesPricing_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuTemplatesQuestions_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuToolsGenerateDiscountCodesForPriceMods_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuToolsGenerateDiscountCodesForProfileCategories_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuToolsGenerateDiscountCodesForProfileSeries_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuToolsGenerateDiscountCodesForSeries_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void mnuToolsImportTrackPoint_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// The translation editor is built from the configuration alone, so it opens even when the
        /// editor app object could not be created.
        /// </summary>
        private void mnuTranslator_Click(object sender, EventArgs e) { ShowScreen(() => new FormEditTranslations(m_oConfig)); }
        private void mnuViewChangesHistory_Click(object sender, EventArgs e)
        {
            ShowScreen(() =>
            {
                FormChangeControlViewHistory screen = new FormChangeControlViewHistory();
                // The history viewer gets the main window's icon and the current brand's change
                // control.
                screen.Initialize(Icon, AppObject.ChangeControl);
                return screen;
            });
        }
        private void mnuViewConformanceRuleResults_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void parametricDrawingsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void partClientGroupingsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// The product filter screen is opened with false as its second argument.
        /// </summary>
        private void productFilteringToolStripMenuItem_Click(object sender, EventArgs e) { ShowScreen(() => new FormAddEditProductFilters(AppObject, false)); }
        private void productListQAMappingToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void productListQuestionsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void productListsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void productListTileOrderToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void productListTilesToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void productsToolStripMenuItem_Click(object sender, EventArgs e) { ShowScreen(() => new FormTouchquoteProducts(Icon, AppObject)); }
        private void productTreeToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void setLocalDBPasswordToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void stepsToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void switchParametricToolStripMenuItem_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void toolStripMenuItemClientGroupings_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void toolStripMenuItemImportMapping_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// null and -1 tell the two editors to create a new window or window set instead of loading
        /// an existing one.
        /// </summary>
        private void tsbtnAddWindow_Click(object sender, EventArgs e) { ShowWindowEditor(null); }
        private void tsbtnAddWindowSet_Click(object sender, EventArgs e) { ShowWindowSetEditor(-1); }
        /// <summary>
        /// The copy buttons are ToolStripButtons, so ScreenNotAvailable uses their own Text in the
        /// message.
        /// </summary>
        private void tsbtnCopyWindow_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void tsbtnCopyWindowSets_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        private void tsbtnDeleteWindow_Click(object sender, EventArgs e)
        {
            // Unlike the mull items, a missing selection here shows no message; the delete goes
            // through the same confirmation and reload as deleting a window set.
            if (lstWindows.SelectedItem is Window window)
                DeleteAfterQuestion(string.Format(Strings.ConfirmDeleteWindow, window), () => AppObject.DataAccess.DeleteWindow(window.WindowID));
        }
        private void tsbtnDeleteWindowset_Click(object sender, EventArgs e) { DeleteSelectedWindowSet(); }
        private void tsbtnEditWindow_Click(object sender, EventArgs e)
        {
            // Editing needs a selected Window; with none selected the click does nothing.
            if (lstWindows.SelectedItem is Window window)
                ShowWindowEditor(window);
        }
        private void tsbtnEditWindowset_Click(object sender, EventArgs e)
        {
            // The window set editor gets the selected set's ID and reloads the lists only if it
            // returns OK.
            if (lstWindowSets.SelectedItem is WindowSet windowSet)
                ShowWindowSetEditor(windowSet.WindowSetID);
        }
        private void tsmnuMeasurementType_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
        /// <summary>
        /// Ends in the shared ScreenNotAvailable message, which uses this menu item's text.
        /// </summary>
        private void tsmnuSetupConformanceRules_Click(object sender, EventArgs e) { ScreenNotAvailable(sender); }
    }
}
