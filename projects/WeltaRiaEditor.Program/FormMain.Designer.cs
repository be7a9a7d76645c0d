namespace WeltaRiaEditor
{
    public partial class FormMain : System.Windows.Forms.Form
    {
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMain));
            this.lstWindowSets = new System.Windows.Forms.ListBox();
            this.lstWindows = new System.Windows.Forms.ListBox();
            this.butDone = new System.Windows.Forms.Button();
            this.mainMenu1 = new System.Windows.Forms.MenuStrip();
            this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEditorSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuExit = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettingsAlternateDescriptions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAttributes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuBrands = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemClientGroupings = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuCommon = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuSetupConformanceRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuConformanceTemplates = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDimensionAttributes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDiscountingSubmenu = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuClientDiscounts = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEditDiscounts = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEditPresetDiscounts = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEDIIntegration = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemEmailQueue = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuGlobalChangesSubmenu = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuGlobalChanges = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuGCXml = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGCS = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGlobalSystemSettings = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGrilles = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGrilleApps = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGrillePatterns = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGrillesGeneral = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemImportMapping = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemLeadTimeCodes = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemLibraryMenu = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemLibrary = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPKLibrary = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemManageTree = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettingsManufacturerBrands = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettingsNomenclature = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemNonConfiguredParts = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuMeasurementType = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemQuickCodes = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemParametrics = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemParts = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemEditParts = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPartEditBrands = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemRebuildPartTree = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPartsTreeMapping = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemClientToBrandMapping = new System.Windows.Forms.ToolStripMenuItem();
            this.clientGroupingToPartBrandMappingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPKBrandToPartsMapping = new System.Windows.Forms.ToolStripMenuItem();
            this.partClientGroupingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPreferencesOptions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPreferences = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPreferencesXml = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPriceBooks = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettingsPricing = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPricingNonDimensions = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPricingDimensions = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPricingAttributes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPricingProfilesManagement = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuItmProductGroups = new System.Windows.Forms.ToolStripMenuItem();
            this.menuQuestionExtraFields = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemQuestionGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSettingsRoom = new System.Windows.Forms.ToolStripMenuItem();
            this.setLocalDBPasswordToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSetupCharges = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemMaintainSetupCharges = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCreateFileSetupCharges = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCreateFileCopyClipboardSetupCharges = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCreateFileSaveFileSetupCharges = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemTokenNodes = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripMenuItemTouchQuote = new System.Windows.Forms.ToolStripMenuItem();
            this.productsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemTransformation = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemTransformationWindowSets = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemWrappings = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemWindowGroup = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTools = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCompileAll = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemImport = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemExport = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuItmMoveAttrToWSIDToWID = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSourceCodeMangement = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGenScript = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTranslator = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsImportTrackPoint = new System.Windows.Forms.ToolStripMenuItem();
            this.compileAndTestToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuRunConformanceRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuViewConformanceRuleResults = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuChangeControlComments = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuImageViewer = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsGenerateDiscountCodes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsGenerateDiscountCodesForSeries = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsGenerateDiscountCodesForPriceMods = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsGenerateDiscountCodesForProfileSeries = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuToolsGenerateDiscountCodesForProfileCategories = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuExternalToolsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miRunTestHarness = new System.Windows.Forms.ToolStripMenuItem();
            this.miRunCreateLocal = new System.Windows.Forms.ToolStripMenuItem();
            this.miRunBomGen = new System.Windows.Forms.ToolStripMenuItem();
            this.miRunEDMLDesigner = new System.Windows.Forms.ToolStripMenuItem();
            this.miExtToolsSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuManageExternalToolsMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miExtToolsSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuTemplates = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesDefintions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesDimensionCallSizes = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesDimensionCallSizeGroups = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesDimensionCallSizeGridHeaders = new System.Windows.Forms.ToolStripMenuItem();
            this.menuTemplatesDoorModels = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesDrawing = new System.Windows.Forms.ToolStripMenuItem();
            this.mmuSimpleDrawingRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDrawingParameterLookups = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoor = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorSetup = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorGroups = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorSetupCallSizeGroups = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorSetupQuestions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorGlassDefinitions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorSlabDefinitions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesEntryDoorOffsets = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesGrilles = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTempaltesLimitations = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplateMulls = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesMullAssignment = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesMullValues = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesMullOptions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesMullQuestions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesExtensibleMullQuestions = new System.Windows.Forms.ToolStripMenuItem();
            this.lookupsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesLookupTemplate = new System.Windows.Forms.ToolStripMenuItem();
            this.customCalculationsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesLooksTemplate = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLooksSetup = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuSizeRecommendationAwardsSetup = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesPerformanceNFRC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNFRCGroups = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuImportNFRCData = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuReprocessNFRCData = new System.Windows.Forms.ToolStripMenuItem();
            this.manageNFRCDataToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNFRCConfiguration = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesPricing = new System.Windows.Forms.ToolStripMenuItem();
            this.productListToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.productListsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.productListQAMappingToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.productListQuestionsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.productListTilesToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplateProductTree = new System.Windows.Forms.ToolStripMenuItem();
            this.productTreeToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.productFilteringToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.marketingTextToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesQuestions = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplateRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuAnswerDisplayPropertyOverrides = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuBomRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuDrawingRules = new System.Windows.Forms.ToolStripMenuItem();
            this.parametricDrawingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.switchParametricToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.detailDrawingsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEntryDoorRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuGrilleAppPatternFilterRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLimitationRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNFRC = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuPricingRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQnADefaultingRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQnAFilteringRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQnASettingRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuStepsRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuWindowTransformRules = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTemplatesStacking = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuStackingRelationships = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuStackingBreakout = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuRecalculateStandardStackingBreakout = new System.Windows.Forms.ToolStripMenuItem();
            this.stepsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuViewChangesHistory = new System.Windows.Forms.ToolStripMenuItem();
            this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.miAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.groupBoxWindowSets = new System.Windows.Forms.GroupBox();
            this.tsWindowSets = new System.Windows.Forms.ToolStrip();
            this.tsbtnAddWindowSet = new System.Windows.Forms.ToolStripButton();
            this.tsbtnEditWindowSet = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteWindowSet = new System.Windows.Forms.ToolStripButton();
            this.tsbtnCopyWindowSet = new System.Windows.Forms.ToolStripButton();
            this.groupBoxWindows = new System.Windows.Forms.GroupBox();
            this.tsWindows = new System.Windows.Forms.ToolStrip();
            this.tsbtnAddWindow = new System.Windows.Forms.ToolStripButton();
            this.tsbtnEditWindow = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteWindow = new System.Windows.Forms.ToolStripButton();
            this.tsbtnCopyWindow = new System.Windows.Forms.ToolStripButton();
            this.sBarMain = new System.Windows.Forms.StatusBar();
            this.bPnlUserName = new System.Windows.Forms.StatusBarPanel();
            this.bPnlCurrentDB = new System.Windows.Forms.StatusBarPanel();
            this.bPnlCurrentSourcePath = new System.Windows.Forms.StatusBarPanel();
            this.btnMapWSIDsToWIDs = new System.Windows.Forms.Button();
            this.cboBrandFilter = new System.Windows.Forms.ComboBox();
            this.lblBrandFilter = new System.Windows.Forms.Label();
            this.pnlCenter = new System.Windows.Forms.Panel();
            this.splitContainerWindowSetsAndWindows = new System.Windows.Forms.SplitContainer();
            this.pnlTop = new System.Windows.Forms.TableLayoutPanel();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.productListTileOrderToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mainMenu1.SuspendLayout();
            this.groupBoxWindowSets.SuspendLayout();
            this.tsWindowSets.SuspendLayout();
            this.groupBoxWindows.SuspendLayout();
            this.tsWindows.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlUserName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlCurrentDB)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlCurrentSourcePath)).BeginInit();
            this.pnlCenter.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerWindowSetsAndWindows)).BeginInit();
            this.splitContainerWindowSetsAndWindows.Panel1.SuspendLayout();
            this.splitContainerWindowSetsAndWindows.Panel2.SuspendLayout();
            this.splitContainerWindowSetsAndWindows.SuspendLayout();
            this.pnlTop.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // lstWindowSets
            // 
            resources.ApplyResources(this.lstWindowSets, "lstWindowSets");
            this.lstWindowSets.Name = "lstWindowSets";
            this.lstWindowSets.DoubleClick += new System.EventHandler(this.tsbtnEditWindowset_Click);
            // 
            // lstWindows
            // 
            resources.ApplyResources(this.lstWindows, "lstWindows");
            this.lstWindows.Name = "lstWindows";
            this.lstWindows.DoubleClick += new System.EventHandler(this.tsbtnEditWindow_Click);
            // 
            // butDone
            // 
            resources.ApplyResources(this.butDone, "butDone");
            this.butDone.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.butDone.Name = "butDone";
            this.butDone.Click += new System.EventHandler(this.mnuExit_Click);
            // 
            // mainMenu1
            // 
            this.mainMenu1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.mainMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuSettings,
            this.mnuTools,
            this.mnuExternalToolsMenuItem,
            this.mnuTemplates,
            this.miHelp});
            resources.ApplyResources(this.mainMenu1, "mainMenu1");
            this.mainMenu1.Name = "mainMenu1";
            // 
            // mnuFile
            // 
            this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuEditorSettings,
            this.mnuExit});
            this.mnuFile.MergeIndex = 0;
            this.mnuFile.Name = "mnuFile";
            resources.ApplyResources(this.mnuFile, "mnuFile");
            // 
            // mnuEditorSettings
            // 
            this.mnuEditorSettings.MergeIndex = 0;
            this.mnuEditorSettings.Name = "mnuEditorSettings";
            resources.ApplyResources(this.mnuEditorSettings, "mnuEditorSettings");
            this.mnuEditorSettings.Click += new System.EventHandler(this.mnuEditorSettings_Click);
            // 
            // mnuExit
            // 
            this.mnuExit.MergeIndex = 1;
            this.mnuExit.Name = "mnuExit";
            resources.ApplyResources(this.mnuExit, "mnuExit");
            this.mnuExit.Click += new System.EventHandler(this.mnuExit_Click);
            // 
            // mnuSettings
            // 
            this.mnuSettings.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuSettingsAlternateDescriptions,
            this.mnuAttributes,
            this.mnuBrands,
            this.toolStripMenuItemClientGroupings,
            this.mnuCommon,
            this.tsmnuSetupConformanceRules,
            this.mnuConformanceTemplates,
            this.mnuDimensionAttributes,
            this.mnuDiscountingSubmenu,
            this.mnuEDIIntegration,
            this.menuItemEmailQueue,
            this.mnuGlobalChangesSubmenu,
            this.menuItemGCS,
            this.menuItemGlobalSystemSettings,
            this.menuItemGrilles,
            this.toolStripMenuItemImportMapping,
            this.menuItemLeadTimeCodes,
            this.menuItemLibraryMenu,
            this.menuItemManageTree,
            this.mnuSettingsManufacturerBrands,
            this.mnuSettingsNomenclature,
            this.menuItemNonConfiguredParts,
            this.tsmnuMeasurementType,
            this.menuItemQuickCodes,
            this.menuItemParametrics,
            this.menuItemParts,
            this.mnuPreferencesOptions,
            this.menuItemPriceBooks,
            this.mnuSettingsPricing,
            this.mnuItmProductGroups,
            this.menuQuestionExtraFields,
            this.menuItemQuestionGroup,
            this.mnuSettingsRoom,
            this.setLocalDBPasswordToolStripMenuItem,
            this.menuItemSetupCharges,
            this.menuItemTokenNodes,
            this.toolStripMenuItemTouchQuote,
            this.menuItemTransformation,
            this.menuItemWrappings,
            this.menuItemWindowGroup});
            this.mnuSettings.MergeIndex = 1;
            this.mnuSettings.Name = "mnuSettings";
            resources.ApplyResources(this.mnuSettings, "mnuSettings");
            // 
            // mnuSettingsAlternateDescriptions
            // 
            this.mnuSettingsAlternateDescriptions.MergeIndex = 25;
            this.mnuSettingsAlternateDescriptions.Name = "mnuSettingsAlternateDescriptions";
            resources.ApplyResources(this.mnuSettingsAlternateDescriptions, "mnuSettingsAlternateDescriptions");
            this.mnuSettingsAlternateDescriptions.Click += new System.EventHandler(this.mnuSettingsAlternateDescriptions_Click);
            // 
            // mnuAttributes
            // 
            this.mnuAttributes.MergeIndex = 0;
            this.mnuAttributes.Name = "mnuAttributes";
            resources.ApplyResources(this.mnuAttributes, "mnuAttributes");
            this.mnuAttributes.Click += new System.EventHandler(this.mnuAttributes_Click);
            // 
            // mnuBrands
            // 
            this.mnuBrands.MergeIndex = 28;
            this.mnuBrands.Name = "mnuBrands";
            resources.ApplyResources(this.mnuBrands, "mnuBrands");
            this.mnuBrands.Click += new System.EventHandler(this.mnuBrands_Click);
            // 
            // toolStripMenuItemClientGroupings
            // 
            this.toolStripMenuItemClientGroupings.Name = "toolStripMenuItemClientGroupings";
            resources.ApplyResources(this.toolStripMenuItemClientGroupings, "toolStripMenuItemClientGroupings");
            this.toolStripMenuItemClientGroupings.Click += new System.EventHandler(this.toolStripMenuItemClientGroupings_Click);
            // 
            // mnuCommon
            // 
            this.mnuCommon.MergeIndex = 1;
            this.mnuCommon.Name = "mnuCommon";
            resources.ApplyResources(this.mnuCommon, "mnuCommon");
            this.mnuCommon.Click += new System.EventHandler(this.mnuCommon_Click);
            // 
            // tsmnuSetupConformanceRules
            // 
            this.tsmnuSetupConformanceRules.Name = "tsmnuSetupConformanceRules";
            resources.ApplyResources(this.tsmnuSetupConformanceRules, "tsmnuSetupConformanceRules");
            this.tsmnuSetupConformanceRules.Click += new System.EventHandler(this.tsmnuSetupConformanceRules_Click);
            // 
            // mnuConformanceTemplates
            // 
            this.mnuConformanceTemplates.Name = "mnuConformanceTemplates";
            resources.ApplyResources(this.mnuConformanceTemplates, "mnuConformanceTemplates");
            this.mnuConformanceTemplates.Click += new System.EventHandler(this.mnuConformanceTemplates_Click);
            // 
            // mnuDimensionAttributes
            // 
            this.mnuDimensionAttributes.MergeIndex = 2;
            this.mnuDimensionAttributes.Name = "mnuDimensionAttributes";
            resources.ApplyResources(this.mnuDimensionAttributes, "mnuDimensionAttributes");
            this.mnuDimensionAttributes.Click += new System.EventHandler(this.mnuDimensionAttributes_Click);
            // 
            // mnuDiscountingSubmenu
            // 
            this.mnuDiscountingSubmenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuClientDiscounts,
            this.mnuEditDiscounts,
            this.mnuEditPresetDiscounts});
            this.mnuDiscountingSubmenu.MergeIndex = 3;
            this.mnuDiscountingSubmenu.Name = "mnuDiscountingSubmenu";
            resources.ApplyResources(this.mnuDiscountingSubmenu, "mnuDiscountingSubmenu");
            // 
            // mnuClientDiscounts
            // 
            this.mnuClientDiscounts.MergeIndex = 0;
            this.mnuClientDiscounts.Name = "mnuClientDiscounts";
            resources.ApplyResources(this.mnuClientDiscounts, "mnuClientDiscounts");
            this.mnuClientDiscounts.Click += new System.EventHandler(this.mnuClientDiscounts_Click);
            // 
            // mnuEditDiscounts
            // 
            this.mnuEditDiscounts.MergeIndex = 1;
            this.mnuEditDiscounts.Name = "mnuEditDiscounts";
            resources.ApplyResources(this.mnuEditDiscounts, "mnuEditDiscounts");
            this.mnuEditDiscounts.Click += new System.EventHandler(this.mnuEditDiscounts_Click);
            // 
            // mnuEditPresetDiscounts
            // 
            this.mnuEditPresetDiscounts.MergeIndex = 2;
            this.mnuEditPresetDiscounts.Name = "mnuEditPresetDiscounts";
            resources.ApplyResources(this.mnuEditPresetDiscounts, "mnuEditPresetDiscounts");
            this.mnuEditPresetDiscounts.Click += new System.EventHandler(this.mnuEditPresetDiscounts_Click);
            // 
            // mnuEDIIntegration
            // 
            this.mnuEDIIntegration.MergeIndex = 4;
            this.mnuEDIIntegration.Name = "mnuEDIIntegration";
            resources.ApplyResources(this.mnuEDIIntegration, "mnuEDIIntegration");
            this.mnuEDIIntegration.Click += new System.EventHandler(this.mnuEDIIntegration_Click);
            // 
            // menuItemEmailQueue
            // 
            this.menuItemEmailQueue.MergeIndex = 21;
            this.menuItemEmailQueue.Name = "menuItemEmailQueue";
            resources.ApplyResources(this.menuItemEmailQueue, "menuItemEmailQueue");
            this.menuItemEmailQueue.Click += new System.EventHandler(this.menuItemEmailQueue_Click);
            // 
            // mnuGlobalChangesSubmenu
            // 
            this.mnuGlobalChangesSubmenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuGlobalChanges,
            this.mnuGCXml});
            this.mnuGlobalChangesSubmenu.MergeIndex = 5;
            this.mnuGlobalChangesSubmenu.Name = "mnuGlobalChangesSubmenu";
            resources.ApplyResources(this.mnuGlobalChangesSubmenu, "mnuGlobalChangesSubmenu");
            // 
            // mnuGlobalChanges
            // 
            this.mnuGlobalChanges.MergeIndex = 0;
            this.mnuGlobalChanges.Name = "mnuGlobalChanges";
            resources.ApplyResources(this.mnuGlobalChanges, "mnuGlobalChanges");
            this.mnuGlobalChanges.Click += new System.EventHandler(this.mnuGlobalChanges_Click);
            // 
            // mnuGCXml
            // 
            this.mnuGCXml.MergeIndex = 1;
            this.mnuGCXml.Name = "mnuGCXml";
            resources.ApplyResources(this.mnuGCXml, "mnuGCXml");
            this.mnuGCXml.Click += new System.EventHandler(this.mnuGCXml_Click);
            // 
            // menuItemGCS
            // 
            this.menuItemGCS.MergeIndex = 6;
            this.menuItemGCS.Name = "menuItemGCS";
            resources.ApplyResources(this.menuItemGCS, "menuItemGCS");
            this.menuItemGCS.Click += new System.EventHandler(this.menuItemGCS_Click);
            // 
            // menuItemGlobalSystemSettings
            // 
            this.menuItemGlobalSystemSettings.MergeIndex = 7;
            this.menuItemGlobalSystemSettings.Name = "menuItemGlobalSystemSettings";
            resources.ApplyResources(this.menuItemGlobalSystemSettings, "menuItemGlobalSystemSettings");
            this.menuItemGlobalSystemSettings.Click += new System.EventHandler(this.menuItemGlobalSystemSettings_Click);
            // 
            // menuItemGrilles
            // 
            this.menuItemGrilles.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemGrilleApps,
            this.menuItemGrillePatterns,
            this.menuItemGrillesGeneral});
            this.menuItemGrilles.MergeIndex = 8;
            this.menuItemGrilles.Name = "menuItemGrilles";
            resources.ApplyResources(this.menuItemGrilles, "menuItemGrilles");
            // 
            // menuItemGrilleApps
            // 
            this.menuItemGrilleApps.MergeIndex = 0;
            this.menuItemGrilleApps.Name = "menuItemGrilleApps";
            resources.ApplyResources(this.menuItemGrilleApps, "menuItemGrilleApps");
            this.menuItemGrilleApps.Click += new System.EventHandler(this.menuItemGrilleApps_Click);
            // 
            // menuItemGrillePatterns
            // 
            this.menuItemGrillePatterns.MergeIndex = 1;
            this.menuItemGrillePatterns.Name = "menuItemGrillePatterns";
            resources.ApplyResources(this.menuItemGrillePatterns, "menuItemGrillePatterns");
            this.menuItemGrillePatterns.Click += new System.EventHandler(this.menuItemGrillePatterns_Click);
            // 
            // menuItemGrillesGeneral
            // 
            this.menuItemGrillesGeneral.MergeIndex = 3;
            this.menuItemGrillesGeneral.Name = "menuItemGrillesGeneral";
            resources.ApplyResources(this.menuItemGrillesGeneral, "menuItemGrillesGeneral");
            this.menuItemGrillesGeneral.Click += new System.EventHandler(this.menuItemGrillesGeneral_Click);
            // 
            // toolStripMenuItemImportMapping
            // 
            this.toolStripMenuItemImportMapping.Name = "toolStripMenuItemImportMapping";
            resources.ApplyResources(this.toolStripMenuItemImportMapping, "toolStripMenuItemImportMapping");
            this.toolStripMenuItemImportMapping.Click += new System.EventHandler(this.toolStripMenuItemImportMapping_Click);
            // 
            // menuItemLeadTimeCodes
            // 
            this.menuItemLeadTimeCodes.MergeIndex = 9;
            this.menuItemLeadTimeCodes.Name = "menuItemLeadTimeCodes";
            resources.ApplyResources(this.menuItemLeadTimeCodes, "menuItemLeadTimeCodes");
            this.menuItemLeadTimeCodes.Click += new System.EventHandler(this.menuItemLeadTimeCodes_Click);
            // 
            // menuItemLibraryMenu
            // 
            this.menuItemLibraryMenu.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemLibrary,
            this.menuItemPKLibrary});
            this.menuItemLibraryMenu.MergeIndex = 10;
            this.menuItemLibraryMenu.Name = "menuItemLibraryMenu";
            resources.ApplyResources(this.menuItemLibraryMenu, "menuItemLibraryMenu");
            // 
            // menuItemLibrary
            // 
            this.menuItemLibrary.MergeIndex = 0;
            this.menuItemLibrary.Name = "menuItemLibrary";
            resources.ApplyResources(this.menuItemLibrary, "menuItemLibrary");
            this.menuItemLibrary.Click += new System.EventHandler(this.menuItemLibrary_Click);
            // 
            // menuItemPKLibrary
            // 
            this.menuItemPKLibrary.MergeIndex = 1;
            this.menuItemPKLibrary.Name = "menuItemPKLibrary";
            resources.ApplyResources(this.menuItemPKLibrary, "menuItemPKLibrary");
            this.menuItemPKLibrary.Click += new System.EventHandler(this.menuItemPKLibrary_Click);
            // 
            // menuItemManageTree
            // 
            this.menuItemManageTree.MergeIndex = 11;
            this.menuItemManageTree.Name = "menuItemManageTree";
            resources.ApplyResources(this.menuItemManageTree, "menuItemManageTree");
            this.menuItemManageTree.Click += new System.EventHandler(this.menuItemManageTree_Click);
            // 
            // mnuSettingsManufacturerBrands
            // 
            this.mnuSettingsManufacturerBrands.Name = "mnuSettingsManufacturerBrands";
            resources.ApplyResources(this.mnuSettingsManufacturerBrands, "mnuSettingsManufacturerBrands");
            this.mnuSettingsManufacturerBrands.Click += new System.EventHandler(this.mnuSettingsManufacturerBrands_Click);
            // 
            // mnuSettingsNomenclature
            // 
            this.mnuSettingsNomenclature.Name = "mnuSettingsNomenclature";
            resources.ApplyResources(this.mnuSettingsNomenclature, "mnuSettingsNomenclature");
            this.mnuSettingsNomenclature.Click += new System.EventHandler(this.mnuSettingsNomenclature_Click);
            // 
            // menuItemNonConfiguredParts
            // 
            this.menuItemNonConfiguredParts.MergeIndex = 12;
            this.menuItemNonConfiguredParts.Name = "menuItemNonConfiguredParts";
            resources.ApplyResources(this.menuItemNonConfiguredParts, "menuItemNonConfiguredParts");
            this.menuItemNonConfiguredParts.Click += new System.EventHandler(this.menuItemNonConfiguredParts_Click);
            // 
            // tsmnuMeasurementType
            // 
            this.tsmnuMeasurementType.Name = "tsmnuMeasurementType";
            resources.ApplyResources(this.tsmnuMeasurementType, "tsmnuMeasurementType");
            this.tsmnuMeasurementType.Click += new System.EventHandler(this.tsmnuMeasurementType_Click);
            // 
            // menuItemQuickCodes
            // 
            this.menuItemQuickCodes.MergeIndex = 17;
            this.menuItemQuickCodes.Name = "menuItemQuickCodes";
            resources.ApplyResources(this.menuItemQuickCodes, "menuItemQuickCodes");
            this.menuItemQuickCodes.Click += new System.EventHandler(this.menuItemQuickCodes_Click);
            // 
            // menuItemParametrics
            // 
            this.menuItemParametrics.MergeIndex = 13;
            this.menuItemParametrics.Name = "menuItemParametrics";
            resources.ApplyResources(this.menuItemParametrics, "menuItemParametrics");
            this.menuItemParametrics.Click += new System.EventHandler(this.menuItemParametrics_Click);
            // 
            // menuItemParts
            // 
            this.menuItemParts.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemEditParts,
            this.menuItemPartEditBrands,
            this.menuItemRebuildPartTree,
            this.menuItemPartsTreeMapping,
            this.menuItemClientToBrandMapping,
            this.clientGroupingToPartBrandMappingToolStripMenuItem,
            this.mnuPKBrandToPartsMapping,
            this.partClientGroupingsToolStripMenuItem});
            this.menuItemParts.MergeIndex = 24;
            this.menuItemParts.Name = "menuItemParts";
            resources.ApplyResources(this.menuItemParts, "menuItemParts");
            // 
            // menuItemEditParts
            // 
            this.menuItemEditParts.MergeIndex = 0;
            this.menuItemEditParts.Name = "menuItemEditParts";
            resources.ApplyResources(this.menuItemEditParts, "menuItemEditParts");
            this.menuItemEditParts.Click += new System.EventHandler(this.menuItemEditParts_Click);
            // 
            // menuItemPartEditBrands
            // 
            this.menuItemPartEditBrands.MergeIndex = 1;
            this.menuItemPartEditBrands.Name = "menuItemPartEditBrands";
            resources.ApplyResources(this.menuItemPartEditBrands, "menuItemPartEditBrands");
            this.menuItemPartEditBrands.Click += new System.EventHandler(this.menuItemPartEditBrands_Click);
            // 
            // menuItemRebuildPartTree
            // 
            this.menuItemRebuildPartTree.MergeIndex = 2;
            this.menuItemRebuildPartTree.Name = "menuItemRebuildPartTree";
            resources.ApplyResources(this.menuItemRebuildPartTree, "menuItemRebuildPartTree");
            this.menuItemRebuildPartTree.Click += new System.EventHandler(this.menuItemRebuildPartTree_Click);
            // 
            // menuItemPartsTreeMapping
            // 
            this.menuItemPartsTreeMapping.MergeIndex = 3;
            this.menuItemPartsTreeMapping.Name = "menuItemPartsTreeMapping";
            resources.ApplyResources(this.menuItemPartsTreeMapping, "menuItemPartsTreeMapping");
            this.menuItemPartsTreeMapping.Click += new System.EventHandler(this.menuItemPartsTreeMapping_Click);
            // 
            // menuItemClientToBrandMapping
            // 
            this.menuItemClientToBrandMapping.MergeIndex = 4;
            this.menuItemClientToBrandMapping.Name = "menuItemClientToBrandMapping";
            resources.ApplyResources(this.menuItemClientToBrandMapping, "menuItemClientToBrandMapping");
            this.menuItemClientToBrandMapping.Click += new System.EventHandler(this.menuItemClientToBrandMapping_Click);
            // 
            // clientGroupingToPartBrandMappingToolStripMenuItem
            // 
            this.clientGroupingToPartBrandMappingToolStripMenuItem.Name = "clientGroupingToPartBrandMappingToolStripMenuItem";
            resources.ApplyResources(this.clientGroupingToPartBrandMappingToolStripMenuItem, "clientGroupingToPartBrandMappingToolStripMenuItem");
            this.clientGroupingToPartBrandMappingToolStripMenuItem.Click += new System.EventHandler(this.clientGroupingToPartBrandMappingToolStripMenuItem_Click);
            // 
            // mnuPKBrandToPartsMapping
            // 
            this.mnuPKBrandToPartsMapping.MergeIndex = 5;
            this.mnuPKBrandToPartsMapping.Name = "mnuPKBrandToPartsMapping";
            resources.ApplyResources(this.mnuPKBrandToPartsMapping, "mnuPKBrandToPartsMapping");
            this.mnuPKBrandToPartsMapping.Click += new System.EventHandler(this.mnuPKBrandToPartsMapping_Click);
            // 
            // partClientGroupingsToolStripMenuItem
            // 
            this.partClientGroupingsToolStripMenuItem.Name = "partClientGroupingsToolStripMenuItem";
            resources.ApplyResources(this.partClientGroupingsToolStripMenuItem, "partClientGroupingsToolStripMenuItem");
            this.partClientGroupingsToolStripMenuItem.Click += new System.EventHandler(this.partClientGroupingsToolStripMenuItem_Click);
            // 
            // mnuPreferencesOptions
            // 
            this.mnuPreferencesOptions.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuPreferences,
            this.mnuPreferencesXml});
            this.mnuPreferencesOptions.MergeIndex = 14;
            this.mnuPreferencesOptions.Name = "mnuPreferencesOptions";
            resources.ApplyResources(this.mnuPreferencesOptions, "mnuPreferencesOptions");
            // 
            // mnuPreferences
            // 
            this.mnuPreferences.MergeIndex = 0;
            this.mnuPreferences.Name = "mnuPreferences";
            resources.ApplyResources(this.mnuPreferences, "mnuPreferences");
            this.mnuPreferences.Click += new System.EventHandler(this.mnuPreferences_Click);
            // 
            // mnuPreferencesXml
            // 
            this.mnuPreferencesXml.MergeIndex = 1;
            this.mnuPreferencesXml.Name = "mnuPreferencesXml";
            resources.ApplyResources(this.mnuPreferencesXml, "mnuPreferencesXml");
            this.mnuPreferencesXml.Click += new System.EventHandler(this.mnuPreferencesXml_Click);
            // 
            // menuItemPriceBooks
            // 
            this.menuItemPriceBooks.MergeIndex = 26;
            this.menuItemPriceBooks.Name = "menuItemPriceBooks";
            resources.ApplyResources(this.menuItemPriceBooks, "menuItemPriceBooks");
            this.menuItemPriceBooks.Click += new System.EventHandler(this.menuItemPriceBooks_Click);
            // 
            // mnuSettingsPricing
            // 
            this.mnuSettingsPricing.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemPricingNonDimensions,
            this.menuItemPricingDimensions,
            this.menuItemPricingAttributes,
            this.mnuPricingProfilesManagement});
            this.mnuSettingsPricing.MergeIndex = 15;
            this.mnuSettingsPricing.Name = "mnuSettingsPricing";
            resources.ApplyResources(this.mnuSettingsPricing, "mnuSettingsPricing");
            // 
            // menuItemPricingNonDimensions
            // 
            this.menuItemPricingNonDimensions.MergeIndex = 0;
            this.menuItemPricingNonDimensions.Name = "menuItemPricingNonDimensions";
            resources.ApplyResources(this.menuItemPricingNonDimensions, "menuItemPricingNonDimensions");
            this.menuItemPricingNonDimensions.Click += new System.EventHandler(this.menuItemPricingNonDimensions_Click);
            // 
            // menuItemPricingDimensions
            // 
            this.menuItemPricingDimensions.MergeIndex = 1;
            this.menuItemPricingDimensions.Name = "menuItemPricingDimensions";
            resources.ApplyResources(this.menuItemPricingDimensions, "menuItemPricingDimensions");
            this.menuItemPricingDimensions.Click += new System.EventHandler(this.menuItemPricingDimensions_Click);
            // 
            // menuItemPricingAttributes
            // 
            this.menuItemPricingAttributes.MergeIndex = 2;
            this.menuItemPricingAttributes.Name = "menuItemPricingAttributes";
            resources.ApplyResources(this.menuItemPricingAttributes, "menuItemPricingAttributes");
            this.menuItemPricingAttributes.Click += new System.EventHandler(this.menuItemPricingAttributes_Click);
            // 
            // mnuPricingProfilesManagement
            // 
            this.mnuPricingProfilesManagement.MergeIndex = 3;
            this.mnuPricingProfilesManagement.Name = "mnuPricingProfilesManagement";
            resources.ApplyResources(this.mnuPricingProfilesManagement, "mnuPricingProfilesManagement");
            this.mnuPricingProfilesManagement.Click += new System.EventHandler(this.mnuPricingProfilesManagement_Click);
            // 
            // mnuItmProductGroups
            // 
            this.mnuItmProductGroups.MergeIndex = 22;
            this.mnuItmProductGroups.Name = "mnuItmProductGroups";
            resources.ApplyResources(this.mnuItmProductGroups, "mnuItmProductGroups");
            this.mnuItmProductGroups.Click += new System.EventHandler(this.mnuItmProductGroups_Click);
            // 
            // menuQuestionExtraFields
            // 
            this.menuQuestionExtraFields.Name = "menuQuestionExtraFields";
            resources.ApplyResources(this.menuQuestionExtraFields, "menuQuestionExtraFields");
            this.menuQuestionExtraFields.Click += new System.EventHandler(this.menuQuestionExtraFields_Click);
            // 
            // menuItemQuestionGroup
            // 
            this.menuItemQuestionGroup.MergeIndex = 16;
            this.menuItemQuestionGroup.Name = "menuItemQuestionGroup";
            resources.ApplyResources(this.menuItemQuestionGroup, "menuItemQuestionGroup");
            this.menuItemQuestionGroup.Click += new System.EventHandler(this.menuItemQuestionGroup_Click);
            // 
            // mnuSettingsRoom
            // 
            this.mnuSettingsRoom.MergeIndex = 27;
            this.mnuSettingsRoom.Name = "mnuSettingsRoom";
            resources.ApplyResources(this.mnuSettingsRoom, "mnuSettingsRoom");
            this.mnuSettingsRoom.Click += new System.EventHandler(this.mnuSettingsRoom_Click);
            // 
            // setLocalDBPasswordToolStripMenuItem
            // 
            this.setLocalDBPasswordToolStripMenuItem.Name = "setLocalDBPasswordToolStripMenuItem";
            resources.ApplyResources(this.setLocalDBPasswordToolStripMenuItem, "setLocalDBPasswordToolStripMenuItem");
            this.setLocalDBPasswordToolStripMenuItem.Click += new System.EventHandler(this.setLocalDBPasswordToolStripMenuItem_Click);
            // 
            // menuItemSetupCharges
            // 
            this.menuItemSetupCharges.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemMaintainSetupCharges,
            this.menuItemCreateFileSetupCharges});
            this.menuItemSetupCharges.MergeIndex = 18;
            this.menuItemSetupCharges.Name = "menuItemSetupCharges";
            resources.ApplyResources(this.menuItemSetupCharges, "menuItemSetupCharges");
            // 
            // menuItemMaintainSetupCharges
            // 
            this.menuItemMaintainSetupCharges.MergeIndex = 0;
            this.menuItemMaintainSetupCharges.Name = "menuItemMaintainSetupCharges";
            resources.ApplyResources(this.menuItemMaintainSetupCharges, "menuItemMaintainSetupCharges");
            this.menuItemMaintainSetupCharges.Click += new System.EventHandler(this.menuItemMaintainSetupCharges_Click);
            // 
            // menuItemCreateFileSetupCharges
            // 
            this.menuItemCreateFileSetupCharges.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemCreateFileCopyClipboardSetupCharges,
            this.menuItemCreateFileSaveFileSetupCharges});
            this.menuItemCreateFileSetupCharges.MergeIndex = 1;
            this.menuItemCreateFileSetupCharges.Name = "menuItemCreateFileSetupCharges";
            resources.ApplyResources(this.menuItemCreateFileSetupCharges, "menuItemCreateFileSetupCharges");
            // 
            // menuItemCreateFileCopyClipboardSetupCharges
            // 
            this.menuItemCreateFileCopyClipboardSetupCharges.MergeIndex = 0;
            this.menuItemCreateFileCopyClipboardSetupCharges.Name = "menuItemCreateFileCopyClipboardSetupCharges";
            resources.ApplyResources(this.menuItemCreateFileCopyClipboardSetupCharges, "menuItemCreateFileCopyClipboardSetupCharges");
            this.menuItemCreateFileCopyClipboardSetupCharges.Click += new System.EventHandler(this.menuItemCreateFileCopyClipboardSetupCharges_Click);
            // 
            // menuItemCreateFileSaveFileSetupCharges
            // 
            this.menuItemCreateFileSaveFileSetupCharges.MergeIndex = 1;
            this.menuItemCreateFileSaveFileSetupCharges.Name = "menuItemCreateFileSaveFileSetupCharges";
            resources.ApplyResources(this.menuItemCreateFileSaveFileSetupCharges, "menuItemCreateFileSaveFileSetupCharges");
            this.menuItemCreateFileSaveFileSetupCharges.Click += new System.EventHandler(this.menuItemCreateFileSaveFileSetupCharges_Click);
            // 
            // menuItemTokenNodes
            // 
            this.menuItemTokenNodes.MergeIndex = 23;
            this.menuItemTokenNodes.Name = "menuItemTokenNodes";
            resources.ApplyResources(this.menuItemTokenNodes, "menuItemTokenNodes");
            this.menuItemTokenNodes.Click += new System.EventHandler(this.menuItemTokenNodes_Click);
            // 
            // toolStripMenuItemTouchQuote
            // 
            this.toolStripMenuItemTouchQuote.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.productsToolStripMenuItem});
            this.toolStripMenuItemTouchQuote.Name = "toolStripMenuItemTouchQuote";
            resources.ApplyResources(this.toolStripMenuItemTouchQuote, "toolStripMenuItemTouchQuote");
            // 
            // productsToolStripMenuItem
            // 
            this.productsToolStripMenuItem.Name = "productsToolStripMenuItem";
            resources.ApplyResources(this.productsToolStripMenuItem, "productsToolStripMenuItem");
            this.productsToolStripMenuItem.Click += new System.EventHandler(this.productsToolStripMenuItem_Click);
            // 
            // menuItemTransformation
            // 
            this.menuItemTransformation.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemTransformationWindowSets});
            this.menuItemTransformation.Name = "menuItemTransformation";
            resources.ApplyResources(this.menuItemTransformation, "menuItemTransformation");
            // 
            // menuItemTransformationWindowSets
            // 
            this.menuItemTransformationWindowSets.Name = "menuItemTransformationWindowSets";
            resources.ApplyResources(this.menuItemTransformationWindowSets, "menuItemTransformationWindowSets");
            this.menuItemTransformationWindowSets.Click += new System.EventHandler(this.menuItemTransformationWindowSets_Click);
            // 
            // menuItemWrappings
            // 
            this.menuItemWrappings.MergeIndex = 19;
            this.menuItemWrappings.Name = "menuItemWrappings";
            resources.ApplyResources(this.menuItemWrappings, "menuItemWrappings");
            this.menuItemWrappings.Click += new System.EventHandler(this.menuItemWrappings_Click);
            // 
            // menuItemWindowGroup
            // 
            this.menuItemWindowGroup.MergeIndex = 20;
            this.menuItemWindowGroup.Name = "menuItemWindowGroup";
            resources.ApplyResources(this.menuItemWindowGroup, "menuItemWindowGroup");
            this.menuItemWindowGroup.Click += new System.EventHandler(this.menuItemWindowGroup_Click);
            // 
            // mnuTools
            // 
            this.mnuTools.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemCompileAll,
            this.menuItemImport,
            this.menuItemExport,
            this.mnuItmMoveAttrToWSIDToWID,
            this.menuItemSourceCodeMangement,
            this.menuItemGenScript,
            this.mnuTranslator,
            this.mnuToolsImportTrackPoint,
            this.compileAndTestToolStripMenuItem,
            this.mnuRunConformanceRules,
            this.mnuViewConformanceRuleResults,
            this.mnuChangeControlComments,
            this.mnuImageViewer,
            this.mnuToolsGenerateDiscountCodes});
            this.mnuTools.MergeIndex = 2;
            this.mnuTools.Name = "mnuTools";
            resources.ApplyResources(this.mnuTools, "mnuTools");
            // 
            // menuItemCompileAll
            // 
            this.menuItemCompileAll.MergeIndex = 0;
            this.menuItemCompileAll.Name = "menuItemCompileAll";
            resources.ApplyResources(this.menuItemCompileAll, "menuItemCompileAll");
            this.menuItemCompileAll.Click += new System.EventHandler(this.menuItemCompileAll_Click);
            // 
            // menuItemImport
            // 
            this.menuItemImport.MergeIndex = 1;
            this.menuItemImport.Name = "menuItemImport";
            resources.ApplyResources(this.menuItemImport, "menuItemImport");
            this.menuItemImport.Click += new System.EventHandler(this.menuItemImport_Click);
            // 
            // menuItemExport
            // 
            this.menuItemExport.MergeIndex = 2;
            this.menuItemExport.Name = "menuItemExport";
            resources.ApplyResources(this.menuItemExport, "menuItemExport");
            this.menuItemExport.Click += new System.EventHandler(this.menuItemExport_Click);
            // 
            // mnuItmMoveAttrToWSIDToWID
            // 
            this.mnuItmMoveAttrToWSIDToWID.MergeIndex = 3;
            this.mnuItmMoveAttrToWSIDToWID.Name = "mnuItmMoveAttrToWSIDToWID";
            resources.ApplyResources(this.mnuItmMoveAttrToWSIDToWID, "mnuItmMoveAttrToWSIDToWID");
            this.mnuItmMoveAttrToWSIDToWID.Click += new System.EventHandler(this.mnuItmMoveAttrToWSIDToWID_Click);
            // 
            // menuItemSourceCodeMangement
            // 
            this.menuItemSourceCodeMangement.MergeIndex = 4;
            this.menuItemSourceCodeMangement.Name = "menuItemSourceCodeMangement";
            resources.ApplyResources(this.menuItemSourceCodeMangement, "menuItemSourceCodeMangement");
            this.menuItemSourceCodeMangement.Click += new System.EventHandler(this.menuItemSourceCodeMangement_Click);
            // 
            // menuItemGenScript
            // 
            this.menuItemGenScript.MergeIndex = 5;
            this.menuItemGenScript.Name = "menuItemGenScript";
            resources.ApplyResources(this.menuItemGenScript, "menuItemGenScript");
            this.menuItemGenScript.Click += new System.EventHandler(this.menuItemGenScript_Click);
            // 
            // mnuTranslator
            // 
            this.mnuTranslator.MergeIndex = 6;
            this.mnuTranslator.Name = "mnuTranslator";
            resources.ApplyResources(this.mnuTranslator, "mnuTranslator");
            this.mnuTranslator.Click += new System.EventHandler(this.mnuTranslator_Click);
            // 
            // mnuToolsImportTrackPoint
            // 
            this.mnuToolsImportTrackPoint.Name = "mnuToolsImportTrackPoint";
            resources.ApplyResources(this.mnuToolsImportTrackPoint, "mnuToolsImportTrackPoint");
            this.mnuToolsImportTrackPoint.Click += new System.EventHandler(this.mnuToolsImportTrackPoint_Click);
            // 
            // compileAndTestToolStripMenuItem
            // 
            this.compileAndTestToolStripMenuItem.Name = "compileAndTestToolStripMenuItem";
            resources.ApplyResources(this.compileAndTestToolStripMenuItem, "compileAndTestToolStripMenuItem");
            this.compileAndTestToolStripMenuItem.Click += new System.EventHandler(this.compileAndTestToolStripMenuItem_Click);
            // 
            // mnuRunConformanceRules
            // 
            this.mnuRunConformanceRules.Name = "mnuRunConformanceRules";
            resources.ApplyResources(this.mnuRunConformanceRules, "mnuRunConformanceRules");
            this.mnuRunConformanceRules.Click += new System.EventHandler(this.mnuRunConformanceRules_Click);
            // 
            // mnuViewConformanceRuleResults
            // 
            this.mnuViewConformanceRuleResults.Name = "mnuViewConformanceRuleResults";
            resources.ApplyResources(this.mnuViewConformanceRuleResults, "mnuViewConformanceRuleResults");
            this.mnuViewConformanceRuleResults.Click += new System.EventHandler(this.mnuViewConformanceRuleResults_Click);
            // 
            // mnuChangeControlComments
            // 
            this.mnuChangeControlComments.Name = "mnuChangeControlComments";
            resources.ApplyResources(this.mnuChangeControlComments, "mnuChangeControlComments");
            this.mnuChangeControlComments.Click += new System.EventHandler(this.mnuChangeControlComments_Click);
            // 
            // mnuImageViewer
            // 
            this.mnuImageViewer.Name = "mnuImageViewer";
            resources.ApplyResources(this.mnuImageViewer, "mnuImageViewer");
            this.mnuImageViewer.Click += new System.EventHandler(this.mnuImageViewer_Click);
            // 
            // mnuToolsGenerateDiscountCodes
            // 
            this.mnuToolsGenerateDiscountCodes.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuToolsGenerateDiscountCodesForSeries,
            this.mnuToolsGenerateDiscountCodesForPriceMods,
            this.mnuToolsGenerateDiscountCodesForProfileSeries,
            this.mnuToolsGenerateDiscountCodesForProfileCategories});
            this.mnuToolsGenerateDiscountCodes.Name = "mnuToolsGenerateDiscountCodes";
            resources.ApplyResources(this.mnuToolsGenerateDiscountCodes, "mnuToolsGenerateDiscountCodes");
            // 
            // mnuToolsGenerateDiscountCodesForSeries
            // 
            this.mnuToolsGenerateDiscountCodesForSeries.Name = "mnuToolsGenerateDiscountCodesForSeries";
            resources.ApplyResources(this.mnuToolsGenerateDiscountCodesForSeries, "mnuToolsGenerateDiscountCodesForSeries");
            this.mnuToolsGenerateDiscountCodesForSeries.Click += new System.EventHandler(this.mnuToolsGenerateDiscountCodesForSeries_Click);
            // 
            // mnuToolsGenerateDiscountCodesForPriceMods
            // 
            this.mnuToolsGenerateDiscountCodesForPriceMods.Name = "mnuToolsGenerateDiscountCodesForPriceMods";
            resources.ApplyResources(this.mnuToolsGenerateDiscountCodesForPriceMods, "mnuToolsGenerateDiscountCodesForPriceMods");
            this.mnuToolsGenerateDiscountCodesForPriceMods.Click += new System.EventHandler(this.mnuToolsGenerateDiscountCodesForPriceMods_Click);
            // 
            // mnuToolsGenerateDiscountCodesForProfileSeries
            // 
            this.mnuToolsGenerateDiscountCodesForProfileSeries.Name = "mnuToolsGenerateDiscountCodesForProfileSeries";
            resources.ApplyResources(this.mnuToolsGenerateDiscountCodesForProfileSeries, "mnuToolsGenerateDiscountCodesForProfileSeries");
            this.mnuToolsGenerateDiscountCodesForProfileSeries.Click += new System.EventHandler(this.mnuToolsGenerateDiscountCodesForProfileSeries_Click);
            // 
            // mnuToolsGenerateDiscountCodesForProfileCategories
            // 
            this.mnuToolsGenerateDiscountCodesForProfileCategories.Name = "mnuToolsGenerateDiscountCodesForProfileCategories";
            resources.ApplyResources(this.mnuToolsGenerateDiscountCodesForProfileCategories, "mnuToolsGenerateDiscountCodesForProfileCategories");
            this.mnuToolsGenerateDiscountCodesForProfileCategories.Click += new System.EventHandler(this.mnuToolsGenerateDiscountCodesForProfileCategories_Click);
            // 
            // mnuExternalToolsMenuItem
            // 
            this.mnuExternalToolsMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miRunTestHarness,
            this.miRunCreateLocal,
            this.miRunBomGen,
            this.miRunEDMLDesigner,
            this.miExtToolsSeparator1,
            this.mnuManageExternalToolsMenuItem,
            this.miExtToolsSeparator2});
            this.mnuExternalToolsMenuItem.MergeIndex = 3;
            this.mnuExternalToolsMenuItem.Name = "mnuExternalToolsMenuItem";
            resources.ApplyResources(this.mnuExternalToolsMenuItem, "mnuExternalToolsMenuItem");
            // 
            // miRunTestHarness
            // 
            this.miRunTestHarness.MergeIndex = 0;
            this.miRunTestHarness.Name = "miRunTestHarness";
            resources.ApplyResources(this.miRunTestHarness, "miRunTestHarness");
            this.miRunTestHarness.Click += new System.EventHandler(this.miRunTestHarness_Click);
            // 
            // miRunCreateLocal
            // 
            this.miRunCreateLocal.MergeIndex = 1;
            this.miRunCreateLocal.Name = "miRunCreateLocal";
            resources.ApplyResources(this.miRunCreateLocal, "miRunCreateLocal");
            this.miRunCreateLocal.Click += new System.EventHandler(this.miRunCreateLocal_Click);
            // 
            // miRunBomGen
            // 
            this.miRunBomGen.MergeIndex = 2;
            this.miRunBomGen.Name = "miRunBomGen";
            resources.ApplyResources(this.miRunBomGen, "miRunBomGen");
            this.miRunBomGen.Click += new System.EventHandler(this.miRunBomGen_Click);
            // 
            // miRunEDMLDesigner
            // 
            this.miRunEDMLDesigner.Name = "miRunEDMLDesigner";
            resources.ApplyResources(this.miRunEDMLDesigner, "miRunEDMLDesigner");
            this.miRunEDMLDesigner.Click += new System.EventHandler(this.miRunEDMLDesigner_Click);
            // 
            // miExtToolsSeparator1
            // 
            this.miExtToolsSeparator1.Name = "miExtToolsSeparator1";
            resources.ApplyResources(this.miExtToolsSeparator1, "miExtToolsSeparator1");
            // 
            // mnuManageExternalToolsMenuItem
            // 
            this.mnuManageExternalToolsMenuItem.MergeIndex = 4;
            this.mnuManageExternalToolsMenuItem.Name = "mnuManageExternalToolsMenuItem";
            resources.ApplyResources(this.mnuManageExternalToolsMenuItem, "mnuManageExternalToolsMenuItem");
            this.mnuManageExternalToolsMenuItem.Click += new System.EventHandler(this.ManageExternalToolsMenuItem_Click);
            // 
            // miExtToolsSeparator2
            // 
            this.miExtToolsSeparator2.Name = "miExtToolsSeparator2";
            resources.ApplyResources(this.miExtToolsSeparator2, "miExtToolsSeparator2");
            // 
            // mnuTemplates
            // 
            this.mnuTemplates.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesDefintions,
            this.mnuTemplatesDimensionCallSizes,
            this.menuTemplatesDoorModels,
            this.mnuTemplatesDrawing,
            this.mnuTemplatesEntryDoor,
            this.mnuTemplatesGrilles,
            this.mnuTempaltesLimitations,
            this.mnuTemplateMulls,
            this.lookupsToolStripMenuItem,
            this.mnuTemplatesLooksTemplate,
            this.mnuTemplatesPerformanceNFRC,
            this.mnuTemplatesPricing,
            this.productListToolStripMenuItem,
            this.mnuTemplateProductTree,
            this.mnuTemplatesQuestions,
            this.mnuTemplateRules,
            this.mnuTemplatesStacking,
            this.stepsToolStripMenuItem,
            this.mnuViewChangesHistory});
            this.mnuTemplates.MergeIndex = 4;
            this.mnuTemplates.Name = "mnuTemplates";
            resources.ApplyResources(this.mnuTemplates, "mnuTemplates");
            // 
            // mnuTemplatesDefintions
            // 
            this.mnuTemplatesDefintions.MergeIndex = 0;
            this.mnuTemplatesDefintions.Name = "mnuTemplatesDefintions";
            resources.ApplyResources(this.mnuTemplatesDefintions, "mnuTemplatesDefintions");
            this.mnuTemplatesDefintions.Click += new System.EventHandler(this.mnuTemplatesDefintions_Click);
            // 
            // mnuTemplatesDimensionCallSizes
            // 
            this.mnuTemplatesDimensionCallSizes.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesDimensionCallSizeGroups,
            this.mnuTemplatesDimensionCallSizeGridHeaders});
            this.mnuTemplatesDimensionCallSizes.MergeIndex = 6;
            this.mnuTemplatesDimensionCallSizes.Name = "mnuTemplatesDimensionCallSizes";
            resources.ApplyResources(this.mnuTemplatesDimensionCallSizes, "mnuTemplatesDimensionCallSizes");
            // 
            // mnuTemplatesDimensionCallSizeGroups
            // 
            this.mnuTemplatesDimensionCallSizeGroups.Name = "mnuTemplatesDimensionCallSizeGroups";
            resources.ApplyResources(this.mnuTemplatesDimensionCallSizeGroups, "mnuTemplatesDimensionCallSizeGroups");
            this.mnuTemplatesDimensionCallSizeGroups.Click += new System.EventHandler(this.mnuTemplatesDimensionCallSizeGroups_Click);
            // 
            // mnuTemplatesDimensionCallSizeGridHeaders
            // 
            this.mnuTemplatesDimensionCallSizeGridHeaders.Name = "mnuTemplatesDimensionCallSizeGridHeaders";
            resources.ApplyResources(this.mnuTemplatesDimensionCallSizeGridHeaders, "mnuTemplatesDimensionCallSizeGridHeaders");
            this.mnuTemplatesDimensionCallSizeGridHeaders.Click += new System.EventHandler(this.mnuTemplatesDimensionCallSizeGridHeaders_Click);
            // 
            // menuTemplatesDoorModels
            // 
            this.menuTemplatesDoorModels.Name = "menuTemplatesDoorModels";
            resources.ApplyResources(this.menuTemplatesDoorModels, "menuTemplatesDoorModels");
            this.menuTemplatesDoorModels.Click += new System.EventHandler(this.menuTemplatesDoorModels_Click);
            // 
            // mnuTemplatesDrawing
            // 
            this.mnuTemplatesDrawing.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mmuSimpleDrawingRules,
            this.mnuDrawingParameterLookups});
            this.mnuTemplatesDrawing.Name = "mnuTemplatesDrawing";
            resources.ApplyResources(this.mnuTemplatesDrawing, "mnuTemplatesDrawing");
            // 
            // mmuSimpleDrawingRules
            // 
            this.mmuSimpleDrawingRules.MergeIndex = 4;
            this.mmuSimpleDrawingRules.Name = "mmuSimpleDrawingRules";
            resources.ApplyResources(this.mmuSimpleDrawingRules, "mmuSimpleDrawingRules");
            this.mmuSimpleDrawingRules.Click += new System.EventHandler(this.mmuSimpleDrawingRules_Click);
            // 
            // mnuDrawingParameterLookups
            // 
            this.mnuDrawingParameterLookups.Name = "mnuDrawingParameterLookups";
            resources.ApplyResources(this.mnuDrawingParameterLookups, "mnuDrawingParameterLookups");
            this.mnuDrawingParameterLookups.Click += new System.EventHandler(this.mnuDrawingParameterLookups_Click);
            // 
            // mnuTemplatesEntryDoor
            // 
            this.mnuTemplatesEntryDoor.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesEntryDoorSetup,
            this.mnuTemplatesEntryDoorGlassDefinitions,
            this.mnuTemplatesEntryDoorSlabDefinitions,
            this.mnuTemplatesEntryDoorOffsets});
            this.mnuTemplatesEntryDoor.Name = "mnuTemplatesEntryDoor";
            resources.ApplyResources(this.mnuTemplatesEntryDoor, "mnuTemplatesEntryDoor");
            // 
            // mnuTemplatesEntryDoorSetup
            // 
            this.mnuTemplatesEntryDoorSetup.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesEntryDoorGroups,
            this.mnuTemplatesEntryDoorSetupCallSizeGroups,
            this.mnuTemplatesEntryDoorSetupQuestions});
            this.mnuTemplatesEntryDoorSetup.Name = "mnuTemplatesEntryDoorSetup";
            resources.ApplyResources(this.mnuTemplatesEntryDoorSetup, "mnuTemplatesEntryDoorSetup");
            // 
            // mnuTemplatesEntryDoorGroups
            // 
            this.mnuTemplatesEntryDoorGroups.Name = "mnuTemplatesEntryDoorGroups";
            resources.ApplyResources(this.mnuTemplatesEntryDoorGroups, "mnuTemplatesEntryDoorGroups");
            this.mnuTemplatesEntryDoorGroups.Click += new System.EventHandler(this.mnuTemplatesEntryDoorGroups_Click);
            // 
            // mnuTemplatesEntryDoorSetupCallSizeGroups
            // 
            this.mnuTemplatesEntryDoorSetupCallSizeGroups.Name = "mnuTemplatesEntryDoorSetupCallSizeGroups";
            resources.ApplyResources(this.mnuTemplatesEntryDoorSetupCallSizeGroups, "mnuTemplatesEntryDoorSetupCallSizeGroups");
            this.mnuTemplatesEntryDoorSetupCallSizeGroups.Click += new System.EventHandler(this.mnuTemplatesEntryDoorSetupCallSizeGroups_Click);
            // 
            // mnuTemplatesEntryDoorSetupQuestions
            // 
            this.mnuTemplatesEntryDoorSetupQuestions.Name = "mnuTemplatesEntryDoorSetupQuestions";
            resources.ApplyResources(this.mnuTemplatesEntryDoorSetupQuestions, "mnuTemplatesEntryDoorSetupQuestions");
            this.mnuTemplatesEntryDoorSetupQuestions.Click += new System.EventHandler(this.mnuTemplatesEntryDoorSetupQuestions_Click);
            // 
            // mnuTemplatesEntryDoorGlassDefinitions
            // 
            this.mnuTemplatesEntryDoorGlassDefinitions.Name = "mnuTemplatesEntryDoorGlassDefinitions";
            resources.ApplyResources(this.mnuTemplatesEntryDoorGlassDefinitions, "mnuTemplatesEntryDoorGlassDefinitions");
            this.mnuTemplatesEntryDoorGlassDefinitions.Click += new System.EventHandler(this.mnuTemplatesEntryDoorGlassDefinitions_Click);
            // 
            // mnuTemplatesEntryDoorSlabDefinitions
            // 
            this.mnuTemplatesEntryDoorSlabDefinitions.Name = "mnuTemplatesEntryDoorSlabDefinitions";
            resources.ApplyResources(this.mnuTemplatesEntryDoorSlabDefinitions, "mnuTemplatesEntryDoorSlabDefinitions");
            this.mnuTemplatesEntryDoorSlabDefinitions.Click += new System.EventHandler(this.mnuTemplatesEntryDoorSlabDefinitions_Click);
            // 
            // mnuTemplatesEntryDoorOffsets
            // 
            this.mnuTemplatesEntryDoorOffsets.Name = "mnuTemplatesEntryDoorOffsets";
            resources.ApplyResources(this.mnuTemplatesEntryDoorOffsets, "mnuTemplatesEntryDoorOffsets");
            this.mnuTemplatesEntryDoorOffsets.Click += new System.EventHandler(this.mnuTemplatesEntryDoorOffsets_Click);
            // 
            // mnuTemplatesGrilles
            // 
            this.mnuTemplatesGrilles.Name = "mnuTemplatesGrilles";
            resources.ApplyResources(this.mnuTemplatesGrilles, "mnuTemplatesGrilles");
            this.mnuTemplatesGrilles.Click += new System.EventHandler(this.mnuTemplatesGrilles_Click);
            // 
            // mnuTempaltesLimitations
            // 
            this.mnuTempaltesLimitations.Name = "mnuTempaltesLimitations";
            resources.ApplyResources(this.mnuTempaltesLimitations, "mnuTempaltesLimitations");
            this.mnuTempaltesLimitations.Click += new System.EventHandler(this.mnuTempaltesLimitations_Click);
            // 
            // mnuTemplateMulls
            // 
            this.mnuTemplateMulls.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesMullAssignment,
            this.mnuTemplatesMullValues,
            this.mnuTemplatesMullOptions,
            this.mnuTemplatesMullQuestions,
            this.mnuTemplatesExtensibleMullQuestions});
            this.mnuTemplateMulls.Name = "mnuTemplateMulls";
            resources.ApplyResources(this.mnuTemplateMulls, "mnuTemplateMulls");
            // 
            // mnuTemplatesMullAssignment
            // 
            this.mnuTemplatesMullAssignment.Name = "mnuTemplatesMullAssignment";
            resources.ApplyResources(this.mnuTemplatesMullAssignment, "mnuTemplatesMullAssignment");
            this.mnuTemplatesMullAssignment.Click += new System.EventHandler(this.mnuTemplatesMullAssignment_Click);
            // 
            // mnuTemplatesMullValues
            // 
            this.mnuTemplatesMullValues.Name = "mnuTemplatesMullValues";
            resources.ApplyResources(this.mnuTemplatesMullValues, "mnuTemplatesMullValues");
            this.mnuTemplatesMullValues.Click += new System.EventHandler(this.MnuTemplatesMullValues_Click);
            // 
            // mnuTemplatesMullOptions
            // 
            this.mnuTemplatesMullOptions.Name = "mnuTemplatesMullOptions";
            resources.ApplyResources(this.mnuTemplatesMullOptions, "mnuTemplatesMullOptions");
            this.mnuTemplatesMullOptions.Click += new System.EventHandler(this.MnuTemplatesMullOptions_Click);
            // 
            // mnuTemplatesMullQuestions
            // 
            this.mnuTemplatesMullQuestions.Name = "mnuTemplatesMullQuestions";
            resources.ApplyResources(this.mnuTemplatesMullQuestions, "mnuTemplatesMullQuestions");
            this.mnuTemplatesMullQuestions.Click += new System.EventHandler(this.MnuTemplatesMullQuestions_Click);
            // 
            // mnuTemplatesExtensibleMullQuestions
            // 
            this.mnuTemplatesExtensibleMullQuestions.Name = "mnuTemplatesExtensibleMullQuestions";
            resources.ApplyResources(this.mnuTemplatesExtensibleMullQuestions, "mnuTemplatesExtensibleMullQuestions");
            this.mnuTemplatesExtensibleMullQuestions.Click += new System.EventHandler(this.MnuTemplatesExtensibleMullQuestions_Click);
            // 
            // lookupsToolStripMenuItem
            // 
            this.lookupsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuTemplatesLookupTemplate,
            this.customCalculationsToolStripMenuItem});
            this.lookupsToolStripMenuItem.Name = "lookupsToolStripMenuItem";
            resources.ApplyResources(this.lookupsToolStripMenuItem, "lookupsToolStripMenuItem");
            // 
            // mnuTemplatesLookupTemplate
            // 
            this.mnuTemplatesLookupTemplate.Name = "mnuTemplatesLookupTemplate";
            resources.ApplyResources(this.mnuTemplatesLookupTemplate, "mnuTemplatesLookupTemplate");
            this.mnuTemplatesLookupTemplate.Click += new System.EventHandler(this.mnuTemplatesLookupTemplate_Click);
            // 
            // customCalculationsToolStripMenuItem
            // 
            this.customCalculationsToolStripMenuItem.Name = "customCalculationsToolStripMenuItem";
            resources.ApplyResources(this.customCalculationsToolStripMenuItem, "customCalculationsToolStripMenuItem");
            this.customCalculationsToolStripMenuItem.Click += new System.EventHandler(this.customCalculationsToolStripMenuItem_Click);
            // 
            // mnuTemplatesLooksTemplate
            // 
            this.mnuTemplatesLooksTemplate.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuLooksSetup,
            this.mnuSizeRecommendationAwardsSetup});
            this.mnuTemplatesLooksTemplate.Name = "mnuTemplatesLooksTemplate";
            resources.ApplyResources(this.mnuTemplatesLooksTemplate, "mnuTemplatesLooksTemplate");
            // 
            // mnuLooksSetup
            // 
            this.mnuLooksSetup.Name = "mnuLooksSetup";
            resources.ApplyResources(this.mnuLooksSetup, "mnuLooksSetup");
            this.mnuLooksSetup.Click += new System.EventHandler(this.mnuLooksSetup_Click);
            // 
            // mnuSizeRecommendationAwardsSetup
            // 
            this.mnuSizeRecommendationAwardsSetup.Name = "mnuSizeRecommendationAwardsSetup";
            resources.ApplyResources(this.mnuSizeRecommendationAwardsSetup, "mnuSizeRecommendationAwardsSetup");
            this.mnuSizeRecommendationAwardsSetup.Click += new System.EventHandler(this.mnuSizeRecommendationAwardsSetup_Click);
            // 
            // mnuTemplatesPerformanceNFRC
            // 
            this.mnuTemplatesPerformanceNFRC.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuNFRCGroups,
            this.mnuImportNFRCData,
            this.mnuReprocessNFRCData,
            this.manageNFRCDataToolStripMenuItem,
            this.mnuNFRCConfiguration});
            this.mnuTemplatesPerformanceNFRC.Name = "mnuTemplatesPerformanceNFRC";
            resources.ApplyResources(this.mnuTemplatesPerformanceNFRC, "mnuTemplatesPerformanceNFRC");
            // 
            // mnuNFRCGroups
            // 
            this.mnuNFRCGroups.Name = "mnuNFRCGroups";
            resources.ApplyResources(this.mnuNFRCGroups, "mnuNFRCGroups");
            this.mnuNFRCGroups.Click += new System.EventHandler(this.mnuNFRCMenu_Click);
            // 
            // mnuImportNFRCData
            // 
            this.mnuImportNFRCData.Name = "mnuImportNFRCData";
            resources.ApplyResources(this.mnuImportNFRCData, "mnuImportNFRCData");
            this.mnuImportNFRCData.Click += new System.EventHandler(this.mnuNFRCMenu_Click);
            // 
            // mnuReprocessNFRCData
            // 
            this.mnuReprocessNFRCData.Name = "mnuReprocessNFRCData";
            resources.ApplyResources(this.mnuReprocessNFRCData, "mnuReprocessNFRCData");
            this.mnuReprocessNFRCData.Click += new System.EventHandler(this.mnuNFRCMenu_Click);
            // 
            // manageNFRCDataToolStripMenuItem
            // 
            this.manageNFRCDataToolStripMenuItem.Name = "manageNFRCDataToolStripMenuItem";
            resources.ApplyResources(this.manageNFRCDataToolStripMenuItem, "manageNFRCDataToolStripMenuItem");
            this.manageNFRCDataToolStripMenuItem.Click += new System.EventHandler(this.mnuNFRCMenu_Click);
            // 
            // mnuNFRCConfiguration
            // 
            this.mnuNFRCConfiguration.Name = "mnuNFRCConfiguration";
            resources.ApplyResources(this.mnuNFRCConfiguration, "mnuNFRCConfiguration");
            this.mnuNFRCConfiguration.Click += new System.EventHandler(this.mnuNFRCMenu_Click);
            // 
            // mnuTemplatesPricing
            // 
            this.mnuTemplatesPricing.MergeIndex = 3;
            this.mnuTemplatesPricing.Name = "mnuTemplatesPricing";
            resources.ApplyResources(this.mnuTemplatesPricing, "mnuTemplatesPricing");
            this.mnuTemplatesPricing.Click += new System.EventHandler(this.mnuTemplatesPricing_Click);
            // 
            // productListToolStripMenuItem
            // 
            this.productListToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.productListsToolStripMenuItem,
            this.productListQAMappingToolStripMenuItem,
            this.productListQuestionsToolStripMenuItem,
            this.productListTilesToolStripMenuItem,
            this.productListTileOrderToolStripMenuItem});
            this.productListToolStripMenuItem.Name = "productListToolStripMenuItem";
            resources.ApplyResources(this.productListToolStripMenuItem, "productListToolStripMenuItem");
            // 
            // productListsToolStripMenuItem
            // 
            this.productListsToolStripMenuItem.Name = "productListsToolStripMenuItem";
            resources.ApplyResources(this.productListsToolStripMenuItem, "productListsToolStripMenuItem");
            this.productListsToolStripMenuItem.Click += new System.EventHandler(this.productListsToolStripMenuItem_Click);
            // 
            // productListQAMappingToolStripMenuItem
            // 
            this.productListQAMappingToolStripMenuItem.Name = "productListQAMappingToolStripMenuItem";
            resources.ApplyResources(this.productListQAMappingToolStripMenuItem, "productListQAMappingToolStripMenuItem");
            this.productListQAMappingToolStripMenuItem.Click += new System.EventHandler(this.productListQAMappingToolStripMenuItem_Click);
            // 
            // productListQuestionsToolStripMenuItem
            // 
            this.productListQuestionsToolStripMenuItem.Name = "productListQuestionsToolStripMenuItem";
            resources.ApplyResources(this.productListQuestionsToolStripMenuItem, "productListQuestionsToolStripMenuItem");
            this.productListQuestionsToolStripMenuItem.Click += new System.EventHandler(this.productListQuestionsToolStripMenuItem_Click);
            // 
            // productListTilesToolStripMenuItem
            // 
            this.productListTilesToolStripMenuItem.Name = "productListTilesToolStripMenuItem";
            resources.ApplyResources(this.productListTilesToolStripMenuItem, "productListTilesToolStripMenuItem");
            this.productListTilesToolStripMenuItem.Click += new System.EventHandler(this.productListTilesToolStripMenuItem_Click);
            // 
            // mnuTemplateProductTree
            // 
            this.mnuTemplateProductTree.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.productTreeToolStripMenuItem,
            this.productFilteringToolStripMenuItem,
            this.marketingTextToolStripMenuItem});
            this.mnuTemplateProductTree.MergeIndex = 1;
            this.mnuTemplateProductTree.Name = "mnuTemplateProductTree";
            resources.ApplyResources(this.mnuTemplateProductTree, "mnuTemplateProductTree");
            // 
            // productTreeToolStripMenuItem
            // 
            this.productTreeToolStripMenuItem.Name = "productTreeToolStripMenuItem";
            resources.ApplyResources(this.productTreeToolStripMenuItem, "productTreeToolStripMenuItem");
            this.productTreeToolStripMenuItem.Click += new System.EventHandler(this.productTreeToolStripMenuItem_Click);
            // 
            // productFilteringToolStripMenuItem
            // 
            this.productFilteringToolStripMenuItem.Name = "productFilteringToolStripMenuItem";
            resources.ApplyResources(this.productFilteringToolStripMenuItem, "productFilteringToolStripMenuItem");
            this.productFilteringToolStripMenuItem.Click += new System.EventHandler(this.productFilteringToolStripMenuItem_Click);
            // 
            // marketingTextToolStripMenuItem
            // 
            this.marketingTextToolStripMenuItem.Name = "marketingTextToolStripMenuItem";
            resources.ApplyResources(this.marketingTextToolStripMenuItem, "marketingTextToolStripMenuItem");
            this.marketingTextToolStripMenuItem.Click += new System.EventHandler(this.marketingTextToolStripMenuItem_Click);
            // 
            // mnuTemplatesQuestions
            // 
            this.mnuTemplatesQuestions.MergeIndex = 2;
            this.mnuTemplatesQuestions.Name = "mnuTemplatesQuestions";
            resources.ApplyResources(this.mnuTemplatesQuestions, "mnuTemplatesQuestions");
            this.mnuTemplatesQuestions.Click += new System.EventHandler(this.mnuTemplatesQuestions_Click);
            // 
            // mnuTemplateRules
            // 
            this.mnuTemplateRules.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuAnswerDisplayPropertyOverrides,
            this.mnuBomRules,
            this.mnuDrawingRules,
            this.mnuEntryDoorRules,
            this.mnuGrilleAppPatternFilterRules,
            this.mnuLimitationRules,
            this.mnuNFRC,
            this.mnuPricingRules,
            this.mnuQnADefaultingRules,
            this.mnuQnAFilteringRules,
            this.mnuQnASettingRules,
            this.mnuStepsRules,
            this.mnuWindowTransformRules});
            this.mnuTemplateRules.MergeIndex = 5;
            this.mnuTemplateRules.Name = "mnuTemplateRules";
            resources.ApplyResources(this.mnuTemplateRules, "mnuTemplateRules");
            // 
            // mnuAnswerDisplayPropertyOverrides
            // 
            this.mnuAnswerDisplayPropertyOverrides.Name = "mnuAnswerDisplayPropertyOverrides";
            resources.ApplyResources(this.mnuAnswerDisplayPropertyOverrides, "mnuAnswerDisplayPropertyOverrides");
            this.mnuAnswerDisplayPropertyOverrides.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuBomRules
            // 
            this.mnuBomRules.Name = "mnuBomRules";
            resources.ApplyResources(this.mnuBomRules, "mnuBomRules");
            this.mnuBomRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuDrawingRules
            // 
            this.mnuDrawingRules.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.parametricDrawingsToolStripMenuItem,
            this.switchParametricToolStripMenuItem,
            this.detailDrawingsToolStripMenuItem});
            this.mnuDrawingRules.MergeIndex = 6;
            this.mnuDrawingRules.Name = "mnuDrawingRules";
            resources.ApplyResources(this.mnuDrawingRules, "mnuDrawingRules");
            // 
            // parametricDrawingsToolStripMenuItem
            // 
            this.parametricDrawingsToolStripMenuItem.Name = "parametricDrawingsToolStripMenuItem";
            resources.ApplyResources(this.parametricDrawingsToolStripMenuItem, "parametricDrawingsToolStripMenuItem");
            this.parametricDrawingsToolStripMenuItem.Click += new System.EventHandler(this.parametricDrawingsToolStripMenuItem_Click);
            // 
            // switchParametricToolStripMenuItem
            // 
            this.switchParametricToolStripMenuItem.Name = "switchParametricToolStripMenuItem";
            resources.ApplyResources(this.switchParametricToolStripMenuItem, "switchParametricToolStripMenuItem");
            this.switchParametricToolStripMenuItem.Click += new System.EventHandler(this.switchParametricToolStripMenuItem_Click);
            // 
            // detailDrawingsToolStripMenuItem
            // 
            this.detailDrawingsToolStripMenuItem.Name = "detailDrawingsToolStripMenuItem";
            resources.ApplyResources(this.detailDrawingsToolStripMenuItem, "detailDrawingsToolStripMenuItem");
            this.detailDrawingsToolStripMenuItem.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuEntryDoorRules
            // 
            this.mnuEntryDoorRules.Name = "mnuEntryDoorRules";
            resources.ApplyResources(this.mnuEntryDoorRules, "mnuEntryDoorRules");
            this.mnuEntryDoorRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuGrilleAppPatternFilterRules
            // 
            this.mnuGrilleAppPatternFilterRules.MergeIndex = 1;
            this.mnuGrilleAppPatternFilterRules.Name = "mnuGrilleAppPatternFilterRules";
            resources.ApplyResources(this.mnuGrilleAppPatternFilterRules, "mnuGrilleAppPatternFilterRules");
            this.mnuGrilleAppPatternFilterRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuLimitationRules
            // 
            this.mnuLimitationRules.Name = "mnuLimitationRules";
            resources.ApplyResources(this.mnuLimitationRules, "mnuLimitationRules");
            this.mnuLimitationRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuNFRC
            // 
            this.mnuNFRC.Name = "mnuNFRC";
            resources.ApplyResources(this.mnuNFRC, "mnuNFRC");
            this.mnuNFRC.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuPricingRules
            // 
            this.mnuPricingRules.MergeIndex = 4;
            this.mnuPricingRules.Name = "mnuPricingRules";
            resources.ApplyResources(this.mnuPricingRules, "mnuPricingRules");
            this.mnuPricingRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuQnADefaultingRules
            // 
            this.mnuQnADefaultingRules.MergeIndex = 2;
            this.mnuQnADefaultingRules.Name = "mnuQnADefaultingRules";
            resources.ApplyResources(this.mnuQnADefaultingRules, "mnuQnADefaultingRules");
            this.mnuQnADefaultingRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuQnAFilteringRules
            // 
            this.mnuQnAFilteringRules.MergeIndex = 0;
            this.mnuQnAFilteringRules.Name = "mnuQnAFilteringRules";
            resources.ApplyResources(this.mnuQnAFilteringRules, "mnuQnAFilteringRules");
            this.mnuQnAFilteringRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuQnASettingRules
            // 
            this.mnuQnASettingRules.Name = "mnuQnASettingRules";
            resources.ApplyResources(this.mnuQnASettingRules, "mnuQnASettingRules");
            this.mnuQnASettingRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuStepsRules
            // 
            this.mnuStepsRules.Name = "mnuStepsRules";
            resources.ApplyResources(this.mnuStepsRules, "mnuStepsRules");
            this.mnuStepsRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuWindowTransformRules
            // 
            this.mnuWindowTransformRules.MergeIndex = 3;
            this.mnuWindowTransformRules.Name = "mnuWindowTransformRules";
            resources.ApplyResources(this.mnuWindowTransformRules, "mnuWindowTransformRules");
            this.mnuWindowTransformRules.Click += new System.EventHandler(this.mnuEditRulesForRuleType_Click);
            // 
            // mnuTemplatesStacking
            // 
            this.mnuTemplatesStacking.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuStackingRelationships,
            this.mnuStackingBreakout,
            this.mnuRecalculateStandardStackingBreakout});
            this.mnuTemplatesStacking.MergeIndex = 7;
            this.mnuTemplatesStacking.Name = "mnuTemplatesStacking";
            resources.ApplyResources(this.mnuTemplatesStacking, "mnuTemplatesStacking");
            // 
            // mnuStackingRelationships
            // 
            this.mnuStackingRelationships.MergeIndex = 0;
            this.mnuStackingRelationships.Name = "mnuStackingRelationships";
            resources.ApplyResources(this.mnuStackingRelationships, "mnuStackingRelationships");
            this.mnuStackingRelationships.Click += new System.EventHandler(this.mnuStackingProcess_Click);
            // 
            // mnuStackingBreakout
            // 
            this.mnuStackingBreakout.MergeIndex = 1;
            this.mnuStackingBreakout.Name = "mnuStackingBreakout";
            resources.ApplyResources(this.mnuStackingBreakout, "mnuStackingBreakout");
            this.mnuStackingBreakout.Click += new System.EventHandler(this.mnuStackingProcess_Click);
            // 
            // mnuRecalculateStandardStackingBreakout
            // 
            this.mnuRecalculateStandardStackingBreakout.MergeIndex = 2;
            this.mnuRecalculateStandardStackingBreakout.Name = "mnuRecalculateStandardStackingBreakout";
            resources.ApplyResources(this.mnuRecalculateStandardStackingBreakout, "mnuRecalculateStandardStackingBreakout");
            this.mnuRecalculateStandardStackingBreakout.Click += new System.EventHandler(this.mnuStackingProcess_Click);
            // 
            // stepsToolStripMenuItem
            // 
            this.stepsToolStripMenuItem.Name = "stepsToolStripMenuItem";
            resources.ApplyResources(this.stepsToolStripMenuItem, "stepsToolStripMenuItem");
            this.stepsToolStripMenuItem.Click += new System.EventHandler(this.stepsToolStripMenuItem_Click);
            // 
            // mnuViewChangesHistory
            // 
            this.mnuViewChangesHistory.Name = "mnuViewChangesHistory";
            resources.ApplyResources(this.mnuViewChangesHistory, "mnuViewChangesHistory");
            this.mnuViewChangesHistory.Click += new System.EventHandler(this.mnuViewChangesHistory_Click);
            // 
            // miHelp
            // 
            this.miHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAbout});
            this.miHelp.MergeIndex = 5;
            this.miHelp.Name = "miHelp";
            resources.ApplyResources(this.miHelp, "miHelp");
            // 
            // miAbout
            // 
            this.miAbout.MergeIndex = 0;
            this.miAbout.Name = "miAbout";
            resources.ApplyResources(this.miAbout, "miAbout");
            this.miAbout.Click += new System.EventHandler(this.miAbout_Click);
            // 
            // groupBoxWindowSets
            // 
            this.groupBoxWindowSets.Controls.Add(this.lstWindowSets);
            this.groupBoxWindowSets.Controls.Add(this.tsWindowSets);
            resources.ApplyResources(this.groupBoxWindowSets, "groupBoxWindowSets");
            this.groupBoxWindowSets.Name = "groupBoxWindowSets";
            this.groupBoxWindowSets.TabStop = false;
            // 
            // tsWindowSets
            // 
            this.tsWindowSets.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsWindowSets.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.tsWindowSets.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddWindowSet,
            this.tsbtnEditWindowSet,
            this.tsbtnDeleteWindowSet,
            this.tsbtnCopyWindowSet});
            resources.ApplyResources(this.tsWindowSets, "tsWindowSets");
            this.tsWindowSets.Name = "tsWindowSets";
            // 
            // tsbtnAddWindowSet
            // 
            this.tsbtnAddWindowSet.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbtnAddWindowSet, "tsbtnAddWindowSet");
            this.tsbtnAddWindowSet.Name = "tsbtnAddWindowSet";
            this.tsbtnAddWindowSet.Click += new System.EventHandler(this.tsbtnAddWindowSet_Click);
            // 
            // tsbtnEditWindowSet
            // 
            this.tsbtnEditWindowSet.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEditWindowSet, "tsbtnEditWindowSet");
            this.tsbtnEditWindowSet.Name = "tsbtnEditWindowSet";
            this.tsbtnEditWindowSet.Click += new System.EventHandler(this.tsbtnEditWindowset_Click);
            // 
            // tsbtnDeleteWindowSet
            // 
            this.tsbtnDeleteWindowSet.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDeleteWindowSet, "tsbtnDeleteWindowSet");
            this.tsbtnDeleteWindowSet.Name = "tsbtnDeleteWindowSet";
            this.tsbtnDeleteWindowSet.Click += new System.EventHandler(this.tsbtnDeleteWindowset_Click);
            // 
            // tsbtnCopyWindowSet
            // 
            this.tsbtnCopyWindowSet.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbtnCopyWindowSet, "tsbtnCopyWindowSet");
            this.tsbtnCopyWindowSet.Name = "tsbtnCopyWindowSet";
            this.tsbtnCopyWindowSet.Click += new System.EventHandler(this.tsbtnCopyWindowSets_Click);
            // 
            // groupBoxWindows
            // 
            this.groupBoxWindows.Controls.Add(this.lstWindows);
            this.groupBoxWindows.Controls.Add(this.tsWindows);
            resources.ApplyResources(this.groupBoxWindows, "groupBoxWindows");
            this.groupBoxWindows.Name = "groupBoxWindows";
            this.groupBoxWindows.TabStop = false;
            // 
            // tsWindows
            // 
            this.tsWindows.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsWindows.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.tsWindows.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddWindow,
            this.tsbtnEditWindow,
            this.tsbtnDeleteWindow,
            this.tsbtnCopyWindow});
            resources.ApplyResources(this.tsWindows, "tsWindows");
            this.tsWindows.Name = "tsWindows";
            // 
            // tsbtnAddWindow
            // 
            this.tsbtnAddWindow.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbtnAddWindow, "tsbtnAddWindow");
            this.tsbtnAddWindow.Name = "tsbtnAddWindow";
            this.tsbtnAddWindow.Click += new System.EventHandler(this.tsbtnAddWindow_Click);
            // 
            // tsbtnEditWindow
            // 
            this.tsbtnEditWindow.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEditWindow, "tsbtnEditWindow");
            this.tsbtnEditWindow.Name = "tsbtnEditWindow";
            this.tsbtnEditWindow.Click += new System.EventHandler(this.tsbtnEditWindow_Click);
            // 
            // tsbtnDeleteWindow
            // 
            this.tsbtnDeleteWindow.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDeleteWindow, "tsbtnDeleteWindow");
            this.tsbtnDeleteWindow.Name = "tsbtnDeleteWindow";
            this.tsbtnDeleteWindow.Click += new System.EventHandler(this.tsbtnDeleteWindow_Click);
            // 
            // tsbtnCopyWindow
            // 
            this.tsbtnCopyWindow.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.tsbtnCopyWindow, "tsbtnCopyWindow");
            this.tsbtnCopyWindow.Name = "tsbtnCopyWindow";
            this.tsbtnCopyWindow.Click += new System.EventHandler(this.tsbtnCopyWindow_Click);
            // 
            // sBarMain
            // 
            resources.ApplyResources(this.sBarMain, "sBarMain");
            this.sBarMain.Name = "sBarMain";
            this.sBarMain.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.bPnlUserName,
            this.bPnlCurrentDB,
            this.bPnlCurrentSourcePath});
            this.sBarMain.ShowPanels = true;
            // 
            // bPnlUserName
            // 
            this.bPnlUserName.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            resources.ApplyResources(this.bPnlUserName, "bPnlUserName");
            // 
            // bPnlCurrentDB
            // 
            this.bPnlCurrentDB.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            resources.ApplyResources(this.bPnlCurrentDB, "bPnlCurrentDB");
            // 
            // bPnlCurrentSourcePath
            // 
            this.bPnlCurrentSourcePath.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            resources.ApplyResources(this.bPnlCurrentSourcePath, "bPnlCurrentSourcePath");
            // 
            // btnMapWSIDsToWIDs
            // 
            resources.ApplyResources(this.btnMapWSIDsToWIDs, "btnMapWSIDsToWIDs");
            this.btnMapWSIDsToWIDs.Name = "btnMapWSIDsToWIDs";
            this.btnMapWSIDsToWIDs.UseVisualStyleBackColor = true;
            this.btnMapWSIDsToWIDs.Click += new System.EventHandler(this.btnMapWSIDsToWIDs_Click);
            // 
            // cboBrandFilter
            // 
            resources.ApplyResources(this.cboBrandFilter, "cboBrandFilter");
            this.cboBrandFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBrandFilter.FormattingEnabled = true;
            this.cboBrandFilter.Name = "cboBrandFilter";
            this.cboBrandFilter.SelectedIndexChanged += new System.EventHandler(this.cboBrandFilter_SelectedIndexChanged);
            // 
            // lblBrandFilter
            // 
            resources.ApplyResources(this.lblBrandFilter, "lblBrandFilter");
            this.lblBrandFilter.Name = "lblBrandFilter";
            // 
            // pnlCenter
            // 
            this.pnlCenter.Controls.Add(this.splitContainerWindowSetsAndWindows);
            this.pnlCenter.Controls.Add(this.pnlTop);
            resources.ApplyResources(this.pnlCenter, "pnlCenter");
            this.pnlCenter.Name = "pnlCenter";
            // 
            // splitContainerWindowSetsAndWindows
            // 
            resources.ApplyResources(this.splitContainerWindowSetsAndWindows, "splitContainerWindowSetsAndWindows");
            this.splitContainerWindowSetsAndWindows.Name = "splitContainerWindowSetsAndWindows";
            // 
            // splitContainerWindowSetsAndWindows.Panel1
            // 
            this.splitContainerWindowSetsAndWindows.Panel1.Controls.Add(this.groupBoxWindowSets);
            // 
            // splitContainerWindowSetsAndWindows.Panel2
            // 
            this.splitContainerWindowSetsAndWindows.Panel2.Controls.Add(this.groupBoxWindows);
            // 
            // pnlTop
            // 
            resources.ApplyResources(this.pnlTop, "pnlTop");
            this.pnlTop.Controls.Add(this.cboBrandFilter, 1, 0);
            this.pnlTop.Controls.Add(this.lblBrandFilter, 0, 0);
            this.pnlTop.Name = "pnlTop";
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnMapWSIDsToWIDs);
            this.pnlBottom.Controls.Add(this.butDone);
            resources.ApplyResources(this.pnlBottom, "pnlBottom");
            this.pnlBottom.Name = "pnlBottom";
            // 
            // productListTileOrderToolStripMenuItem
            // 
            this.productListTileOrderToolStripMenuItem.Name = "productListTileOrderToolStripMenuItem";
            resources.ApplyResources(this.productListTileOrderToolStripMenuItem, "productListTileOrderToolStripMenuItem");
            this.productListTileOrderToolStripMenuItem.Click += new System.EventHandler(this.productListTileOrderToolStripMenuItem_Click);
            // 
            // FormMain
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlCenter);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.mainMenu1);
            this.Controls.Add(this.sBarMain);
            this.MainMenuStrip = this.mainMenu1;
            this.MaximizeBox = false;
            this.Name = "FormMain";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormMain_FormClosing);
            this.Load += new System.EventHandler(this.FormMain_Load);
            this.mainMenu1.ResumeLayout(false);
            this.mainMenu1.PerformLayout();
            this.groupBoxWindowSets.ResumeLayout(false);
            this.groupBoxWindowSets.PerformLayout();
            this.tsWindowSets.ResumeLayout(false);
            this.tsWindowSets.PerformLayout();
            this.groupBoxWindows.ResumeLayout(false);
            this.groupBoxWindows.PerformLayout();
            this.tsWindows.ResumeLayout(false);
            this.tsWindows.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlUserName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlCurrentDB)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bPnlCurrentSourcePath)).EndInit();
            this.pnlCenter.ResumeLayout(false);
            this.splitContainerWindowSetsAndWindows.Panel1.ResumeLayout(false);
            this.splitContainerWindowSetsAndWindows.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerWindowSetsAndWindows)).EndInit();
            this.splitContainerWindowSetsAndWindows.ResumeLayout(false);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
