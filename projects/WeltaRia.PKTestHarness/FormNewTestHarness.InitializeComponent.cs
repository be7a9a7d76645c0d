/*
 * Builds the form's toolbar, menus and option grid, and hooks up their event handlers.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    public partial class FormNewTestHarness : System.Windows.Forms.Form
    {

        #region Initiallization

        /// <summary>
        /// Layout is suspended while every control is set up, then resumed once at the end.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNewTestHarness));
            this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
            this.pnlLineItems = new System.Windows.Forms.Panel();
            this.toolBar1 = new System.Windows.Forms.ToolStrip();
            this.TouchQuoteAssessmentsButton = new System.Windows.Forms.ToolStripButton();
            this.NewItemButton = new System.Windows.Forms.ToolStripButton();
            this.tsbtnNewDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.contextMenuNew = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemNewWindowAndDoor = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemNewSunroom = new System.Windows.Forms.ToolStripMenuItem();
            this.touchQuoteLineToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripButtonBuildMore = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonMyBuild = new System.Windows.Forms.ToolStripButton();
            this.InsertItemButton = new System.Windows.Forms.ToolStripButton();
            this.tsbtnInsertDropDown = new System.Windows.Forms.ToolStripDropDownButton();
            this.contextMenuInsert = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemInsertWindowAndDoor = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemInsertSunroom = new System.Windows.Forms.ToolStripMenuItem();
            this.InsertTouchQuoteLineToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.EditItemButton = new System.Windows.Forms.ToolStripButton();
            this.DeleteItemButton = new System.Windows.Forms.ToolStripButton();
            this.CopyItemButton = new System.Windows.Forms.ToolStripButton();
            this.Seperator1 = new System.Windows.Forms.ToolStripSeparator();
            this.DxfButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.contextMenuCAD = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemDXFExport = new System.Windows.Forms.ToolStripMenuItem();
            this.PrefItemButton = new System.Windows.Forms.ToolStripButton();
            this.GlobalChangeItemButton = new System.Windows.Forms.ToolStripSplitButton();
            this.MenuItemGlobalChanges = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemGC = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGCFindAndReplace = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSC = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemGCProductSearch = new System.Windows.Forms.ToolStripMenuItem();
            this.Seperator2 = new System.Windows.Forms.ToolStripSeparator();
            this.DiscountButton = new System.Windows.Forms.ToolStripButton();
            this.ToolBarButtonActions = new System.Windows.Forms.ToolStripDropDownButton();
            this.contextMenuActions = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.menuItemCalculateRoutings = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator4 = new System.Windows.Forms.ToolStripSeparator();
            this.mnuLoadLine = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLoadLineFromPpx = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLoadLineFromPpxFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLoadLineFromPpxClipboard = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLoadLineFromTestCase = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuLoadLineFromQuote = new System.Windows.Forms.ToolStripMenuItem();
            this.fromImportFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNewLineFromCustomXml = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNewLineFromPPX = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNewLineFromPPXFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuNewLineFromPPXClipboard = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator5 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemLoadPartConfig = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemSavePartConfig = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator6 = new System.Windows.Forms.ToolStripSeparator();
            this.actionsBomToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.actionsBomGenerateToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.actionsBomGenerateWithLogToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.actionsBomViewFromTestCaseToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshots = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsGenerate = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsCompare = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsCompareFile = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsCompareClipboard = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsCompareTestCase = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsAnswerUnanswered = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuQuestionSnapshotsViewTestCase = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemUnitType = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemUpdatePK = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemUpdatePKAndAnswerUnanswered = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator7 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemViewCustomLine = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewDesc = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewDrawingXML = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewEmailXML = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewExtraData = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewLeadTime = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewLIMXML = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPrefCounters = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewPricing = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewHashCode = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemFullHash = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemDrawingHashCode = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemViewUnitXML = new System.Windows.Forms.ToolStripMenuItem();
            this.ScaledDrawingButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.contextMenuScaled = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.mnuQuarterInchToOneFoot = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItem14Copy = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItem14Save = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuEighthInchToOneFoot = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItem18Copy = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItem18Save = new System.Windows.Forms.ToolStripMenuItem();
            this.ManagedAccessoriesButton = new System.Windows.Forms.ToolStripButton();
            this.pnlTopFields = new System.Windows.Forms.Panel();
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelMainOptions = new System.Windows.Forms.TableLayoutPanel();
            this.labelDatabaseLocation = new System.Windows.Forms.Label();
            this.lblConfiguratorContext = new System.Windows.Forms.Label();
            this.checkBoxDBCache = new System.Windows.Forms.CheckBox();
            this.cboConfiguratorContext = new System.Windows.Forms.ComboBox();
            this.panelClientBoxAndButton = new System.Windows.Forms.Panel();
            this.comboBoxClient = new System.Windows.Forms.ComboBox();
            this.buttonClientSearch = new System.Windows.Forms.Button();
            this.labelPKCacheStatus = new System.Windows.Forms.Label();
            this.comboBoxPKVersion = new System.Windows.Forms.ComboBox();
            this.lblRunAsUser = new System.Windows.Forms.Label();
            this.labelPK = new System.Windows.Forms.Label();
            this.lblPKCache = new System.Windows.Forms.Label();
            this.comboBoxPriceBook = new System.Windows.Forms.ComboBox();
            this.txtToken = new System.Windows.Forms.TextBox();
            this.lblTreeToken = new System.Windows.Forms.Label();
            this.cboBrands = new System.Windows.Forms.ComboBox();
            this.comboBoxUser = new System.Windows.Forms.ComboBox();
            this.lblBrand = new System.Windows.Forms.Label();
            this.lblRunAsClient = new System.Windows.Forms.Label();
            this.dtMarkupDate = new System.Windows.Forms.DateTimePicker();
            this.lblMarkupDate = new System.Windows.Forms.Label();
            this.lblEffectiveDate = new System.Windows.Forms.Label();
            this.dtEffectiveDate = new System.Windows.Forms.DateTimePicker();
            this.labelPriceBook = new System.Windows.Forms.Label();
            this.comboBoxDatabaseLocation = new System.Windows.Forms.ComboBox();
            this.labelDataAccessMethod = new System.Windows.Forms.Label();
            this.comboBoxDataAccessMethod = new System.Windows.Forms.ComboBox();
            this.cb_Raptor = new System.Windows.Forms.CheckBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.pnlLineItemSection = new System.Windows.Forms.Panel();
            this.pnlLineItemSectionLeftSide = new System.Windows.Forms.Panel();
            this.mainMenu1 = new System.Windows.Forms.MenuStrip();
            this.mnuFile = new System.Windows.Forms.ToolStripMenuItem();
            this.miRestart = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemExit = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuTools = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemPKTest = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemUnitTest = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuUnitTestTemplates = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCompareUnitTest = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator3 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemPKCache = new System.Windows.Forms.ToolStripMenuItem();
            this.mnuUnloadPKDLLCache = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator8 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemQAMatrix = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator9 = new System.Windows.Forms.ToolStripSeparator();
            this.menuItemNomenclatureSearchData = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.viewDatabaseCacheToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.purgeDatabaseCacheToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.miHelp = new System.Windows.Forms.ToolStripMenuItem();
            this.miAbout = new System.Windows.Forms.ToolStripMenuItem();
            this.menuItemCADExport = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripContainer1.ContentPanel.SuspendLayout();
            this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer1.SuspendLayout();
            this.toolBar1.SuspendLayout();
            this.contextMenuNew.SuspendLayout();
            this.contextMenuInsert.SuspendLayout();
            this.contextMenuCAD.SuspendLayout();
            this.MenuItemGlobalChanges.SuspendLayout();
            this.contextMenuActions.SuspendLayout();
            this.contextMenuScaled.SuspendLayout();
            this.pnlTopFields.SuspendLayout();
            this.grpOptions.SuspendLayout();
            this.tableLayoutPanelMainOptions.SuspendLayout();
            this.panelClientBoxAndButton.SuspendLayout();
            this.pnlLineItemSection.SuspendLayout();
            this.mainMenu1.SuspendLayout();
            this.SuspendLayout();
            // 
            // toolStripContainer1
            // 
            // 
            // toolStripContainer1.ContentPanel
            // 
            this.toolStripContainer1.ContentPanel.Controls.Add(this.pnlLineItems);
            resources.ApplyResources(this.toolStripContainer1.ContentPanel, "toolStripContainer1.ContentPanel");
            resources.ApplyResources(this.toolStripContainer1, "toolStripContainer1");
            this.toolStripContainer1.Name = "toolStripContainer1";
            // 
            // toolStripContainer1.TopToolStripPanel
            // 
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolBar1);
            // 
            // pnlLineItems
            // 
            resources.ApplyResources(this.pnlLineItems, "pnlLineItems");
            this.pnlLineItems.Name = "pnlLineItems";
            // 
            // toolBar1
            // 
            resources.ApplyResources(this.toolBar1, "toolBar1");
            this.toolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolBar1.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.toolBar1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.TouchQuoteAssessmentsButton,
            this.NewItemButton,
            this.tsbtnNewDropDown,
            this.toolStripButtonBuildMore,
            this.toolStripButtonMyBuild,
            this.InsertItemButton,
            this.tsbtnInsertDropDown,
            this.EditItemButton,
            this.DeleteItemButton,
            this.CopyItemButton,
            this.Seperator1,
            this.DxfButton,
            this.PrefItemButton,
            this.GlobalChangeItemButton,
            this.Seperator2,
            this.DiscountButton,
            this.ToolBarButtonActions,
            this.ScaledDrawingButton,
            this.ManagedAccessoriesButton});
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.Stretch = true;
            // 
            // TouchQuoteAssessmentsButton
            // 
            this.TouchQuoteAssessmentsButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Edit_32x32;
            this.TouchQuoteAssessmentsButton.Name = "TouchQuoteAssessmentsButton";
            resources.ApplyResources(this.TouchQuoteAssessmentsButton, "TouchQuoteAssessmentsButton");
            this.TouchQuoteAssessmentsButton.Click += new System.EventHandler(this.TouchQuoteAssessmentsButton_Click);
            // 
            // NewItemButton
            // 
            this.NewItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.New_32x32;
            this.NewItemButton.Name = "NewItemButton";
            resources.ApplyResources(this.NewItemButton, "NewItemButton");
            this.NewItemButton.Click += new System.EventHandler(this.NewItemButton_Click);
            // 
            // tsbtnNewDropDown
            // 
            this.tsbtnNewDropDown.DropDown = this.contextMenuNew;
            this.tsbtnNewDropDown.Image = global::WeltaRia.PKTestHarness.Properties.Resources.New_32x32;
            resources.ApplyResources(this.tsbtnNewDropDown, "tsbtnNewDropDown");
            this.tsbtnNewDropDown.Name = "tsbtnNewDropDown";
            // 
            // contextMenuNew
            // 
            this.contextMenuNew.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuNew.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemNewWindowAndDoor,
            this.menuItemNewSunroom,
            this.touchQuoteLineToolStripMenuItem});
            this.contextMenuNew.Name = "contextMenuNewInsert";
            this.contextMenuNew.OwnerItem = this.tsbtnNewDropDown;
            resources.ApplyResources(this.contextMenuNew, "contextMenuNew");
            // 
            // menuItemNewWindowAndDoor
            // 
            this.menuItemNewWindowAndDoor.MergeIndex = 0;
            this.menuItemNewWindowAndDoor.Name = "menuItemNewWindowAndDoor";
            resources.ApplyResources(this.menuItemNewWindowAndDoor, "menuItemNewWindowAndDoor");
            this.menuItemNewWindowAndDoor.Click += new System.EventHandler(this.menuItemNewWindowAndDoor_Click);
            // 
            // menuItemNewSunroom
            // 
            this.menuItemNewSunroom.MergeIndex = 1;
            this.menuItemNewSunroom.Name = "menuItemNewSunroom";
            resources.ApplyResources(this.menuItemNewSunroom, "menuItemNewSunroom");
            this.menuItemNewSunroom.Click += new System.EventHandler(this.menuItemNewSunroom_Click);
            // 
            // touchQuoteLineToolStripMenuItem
            // 
            this.touchQuoteLineToolStripMenuItem.Name = "touchQuoteLineToolStripMenuItem";
            resources.ApplyResources(this.touchQuoteLineToolStripMenuItem, "touchQuoteLineToolStripMenuItem");
            this.touchQuoteLineToolStripMenuItem.Click += new System.EventHandler(this.touchQuoteLineToolStripMenuItem_Click);
            // 
            // toolStripButtonBuildMore
            // 
            this.toolStripButtonBuildMore.Image = global::WeltaRia.PKTestHarness.Properties.Resources.BuildMore;
            resources.ApplyResources(this.toolStripButtonBuildMore, "toolStripButtonBuildMore");
            this.toolStripButtonBuildMore.Name = "toolStripButtonBuildMore";
            this.toolStripButtonBuildMore.Click += new System.EventHandler(this.toolStripButtonBuildMore_Click);
            // 
            // toolStripButtonMyBuild
            // 
            resources.ApplyResources(this.toolStripButtonMyBuild, "toolStripButtonMyBuild");
            this.toolStripButtonMyBuild.Name = "toolStripButtonMyBuild";
            this.toolStripButtonMyBuild.Click += new System.EventHandler(this.toolStripButtonMyBuild_Click);
            // 
            // InsertItemButton
            // 
            this.InsertItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Insert_32x32;
            this.InsertItemButton.Name = "InsertItemButton";
            resources.ApplyResources(this.InsertItemButton, "InsertItemButton");
            this.InsertItemButton.Click += new System.EventHandler(this.InsertItemButton_Click);
            // 
            // tsbtnInsertDropDown
            // 
            this.tsbtnInsertDropDown.DropDown = this.contextMenuInsert;
            this.tsbtnInsertDropDown.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Insert_32x32;
            resources.ApplyResources(this.tsbtnInsertDropDown, "tsbtnInsertDropDown");
            this.tsbtnInsertDropDown.Name = "tsbtnInsertDropDown";
            // 
            // contextMenuInsert
            // 
            this.contextMenuInsert.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuInsert.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemInsertWindowAndDoor,
            this.menuItemInsertSunroom,
            this.InsertTouchQuoteLineToolStripMenuItem});
            this.contextMenuInsert.Name = "contextMenuInsert";
            this.contextMenuInsert.OwnerItem = this.tsbtnInsertDropDown;
            resources.ApplyResources(this.contextMenuInsert, "contextMenuInsert");
            // 
            // menuItemInsertWindowAndDoor
            // 
            this.menuItemInsertWindowAndDoor.MergeIndex = 2;
            this.menuItemInsertWindowAndDoor.Name = "menuItemInsertWindowAndDoor";
            resources.ApplyResources(this.menuItemInsertWindowAndDoor, "menuItemInsertWindowAndDoor");
            this.menuItemInsertWindowAndDoor.Click += new System.EventHandler(this.menuItemInsertWindowAndDoor_Click);
            // 
            // menuItemInsertSunroom
            // 
            this.menuItemInsertSunroom.MergeIndex = 3;
            this.menuItemInsertSunroom.Name = "menuItemInsertSunroom";
            resources.ApplyResources(this.menuItemInsertSunroom, "menuItemInsertSunroom");
            this.menuItemInsertSunroom.Click += new System.EventHandler(this.menuItemInsertSunroom_Click);
            // 
            // InsertTouchQuoteLineToolStripMenuItem
            // 
            this.InsertTouchQuoteLineToolStripMenuItem.Name = "InsertTouchQuoteLineToolStripMenuItem";
            resources.ApplyResources(this.InsertTouchQuoteLineToolStripMenuItem, "InsertTouchQuoteLineToolStripMenuItem");
            this.InsertTouchQuoteLineToolStripMenuItem.Click += new System.EventHandler(this.InsertTouchQuoteLineToolStripMenuItem_Click);
            // 
            // EditItemButton
            // 
            this.EditItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Edit_32x32;
            this.EditItemButton.Name = "EditItemButton";
            resources.ApplyResources(this.EditItemButton, "EditItemButton");
            this.EditItemButton.Click += new System.EventHandler(this.EditItemButton_Click);
            // 
            // DeleteItemButton
            // 
            this.DeleteItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Delete_32x32;
            this.DeleteItemButton.Name = "DeleteItemButton";
            resources.ApplyResources(this.DeleteItemButton, "DeleteItemButton");
            this.DeleteItemButton.Click += new System.EventHandler(this.DeleteItemButton_Click);
            // 
            // CopyItemButton
            // 
            this.CopyItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Duplicate_32x32;
            this.CopyItemButton.Name = "CopyItemButton";
            resources.ApplyResources(this.CopyItemButton, "CopyItemButton");
            this.CopyItemButton.Click += new System.EventHandler(this.CopyItemButton_Click);
            // 
            // Seperator1
            // 
            this.Seperator1.Name = "Seperator1";
            resources.ApplyResources(this.Seperator1, "Seperator1");
            // 
            // DxfButton
            // 
            this.DxfButton.DropDown = this.contextMenuCAD;
            this.DxfButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.CAD_32x32;
            this.DxfButton.Name = "DxfButton";
            resources.ApplyResources(this.DxfButton, "DxfButton");
            // 
            // contextMenuCAD
            // 
            this.contextMenuCAD.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuCAD.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemDXFExport});
            this.contextMenuCAD.Name = "contextMenuCAD";
            this.contextMenuCAD.OwnerItem = this.DxfButton;
            resources.ApplyResources(this.contextMenuCAD, "contextMenuCAD");
            // 
            // menuItemDXFExport
            // 
            this.menuItemDXFExport.MergeIndex = 0;
            this.menuItemDXFExport.Name = "menuItemDXFExport";
            resources.ApplyResources(this.menuItemDXFExport, "menuItemDXFExport");
            this.menuItemDXFExport.Click += new System.EventHandler(this.menuItemDXFExport_Click);
            // 
            // PrefItemButton
            // 
            this.PrefItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Preferences_32x32;
            this.PrefItemButton.Name = "PrefItemButton";
            resources.ApplyResources(this.PrefItemButton, "PrefItemButton");
            this.PrefItemButton.Click += new System.EventHandler(this.PrefItemButton_Click);
            // 
            // GlobalChangeItemButton
            // 
            this.GlobalChangeItemButton.DropDown = this.MenuItemGlobalChanges;
            this.GlobalChangeItemButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Global_Changes_32x32;
            this.GlobalChangeItemButton.Name = "GlobalChangeItemButton";
            resources.ApplyResources(this.GlobalChangeItemButton, "GlobalChangeItemButton");
            // 
            // MenuItemGlobalChanges
            // 
            this.MenuItemGlobalChanges.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.MenuItemGlobalChanges.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemGC,
            this.menuItemGCFindAndReplace,
            this.menuItemSC,
            this.menuItemGCProductSearch});
            this.MenuItemGlobalChanges.Name = "MenuItemGlobalChanges";
            this.MenuItemGlobalChanges.OwnerItem = this.GlobalChangeItemButton;
            resources.ApplyResources(this.MenuItemGlobalChanges, "MenuItemGlobalChanges");
            // 
            // menuItemGC
            // 
            this.menuItemGC.MergeIndex = 0;
            this.menuItemGC.Name = "menuItemGC";
            resources.ApplyResources(this.menuItemGC, "menuItemGC");
            this.menuItemGC.Click += new System.EventHandler(this.menuItemGC_Click);
            // 
            // menuItemGCFindAndReplace
            // 
            this.menuItemGCFindAndReplace.MergeIndex = 1;
            this.menuItemGCFindAndReplace.Name = "menuItemGCFindAndReplace";
            resources.ApplyResources(this.menuItemGCFindAndReplace, "menuItemGCFindAndReplace");
            this.menuItemGCFindAndReplace.Click += new System.EventHandler(this.menuItemGCFindAndReplace_Click);
            // 
            // menuItemSC
            // 
            this.menuItemSC.MergeIndex = 2;
            this.menuItemSC.Name = "menuItemSC";
            resources.ApplyResources(this.menuItemSC, "menuItemSC");
            this.menuItemSC.Click += new System.EventHandler(this.menuItemSC_Click);
            // 
            // menuItemGCProductSearch
            // 
            this.menuItemGCProductSearch.Name = "menuItemGCProductSearch";
            resources.ApplyResources(this.menuItemGCProductSearch, "menuItemGCProductSearch");
            this.menuItemGCProductSearch.Click += new System.EventHandler(this.menuItemGCProductSearch_Click);
            // 
            // Seperator2
            // 
            this.Seperator2.Name = "Seperator2";
            resources.ApplyResources(this.Seperator2, "Seperator2");
            // 
            // DiscountButton
            // 
            this.DiscountButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Discount_32x32;
            this.DiscountButton.Name = "DiscountButton";
            resources.ApplyResources(this.DiscountButton, "DiscountButton");
            this.DiscountButton.Click += new System.EventHandler(this.DiscountButton_Click);
            // 
            // ToolBarButtonActions
            // 
            this.ToolBarButtonActions.DropDown = this.contextMenuActions;
            this.ToolBarButtonActions.Name = "ToolBarButtonActions";
            resources.ApplyResources(this.ToolBarButtonActions, "ToolBarButtonActions");
            // 
            // contextMenuActions
            // 
            this.contextMenuActions.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuActions.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemCalculateRoutings,
            this.toolStripSeparator4,
            this.mnuLoadLine,
            this.mnuNewLineFromCustomXml,
            this.mnuNewLineFromPPX,
            this.toolStripSeparator5,
            this.menuItemLoadPartConfig,
            this.menuItemSavePartConfig,
            this.toolStripSeparator6,
            this.actionsBomToolStripMenuItem,
            this.mnuQuestionSnapshots,
            this.menuItemUnitType,
            this.menuItemUpdatePK,
            this.menuItemUpdatePKAndAnswerUnanswered,
            this.toolStripSeparator7,
            this.menuItemViewCustomLine,
            this.menuItemViewDesc,
            this.menuItemViewDrawingXML,
            this.menuItemViewEmailXML,
            this.menuItemViewExtraData,
            this.menuItemViewLeadTime,
            this.menuItemViewLIMXML,
            this.menuItemPrefCounters,
            this.menuItemViewPricing,
            this.menuItemViewHashCode,
            this.menuItemViewUnitXML});
            this.contextMenuActions.Name = "contextMenuActions";
            this.contextMenuActions.OwnerItem = this.ToolBarButtonActions;
            resources.ApplyResources(this.contextMenuActions, "contextMenuActions");
            // 
            // menuItemCalculateRoutings
            // 
            this.menuItemCalculateRoutings.MergeIndex = 7;
            this.menuItemCalculateRoutings.Name = "menuItemCalculateRoutings";
            resources.ApplyResources(this.menuItemCalculateRoutings, "menuItemCalculateRoutings");
            this.menuItemCalculateRoutings.Click += new System.EventHandler(this.menuItemCalculateRoutings_Click);
            // 
            // toolStripSeparator4
            // 
            this.toolStripSeparator4.Name = "toolStripSeparator4";
            resources.ApplyResources(this.toolStripSeparator4, "toolStripSeparator4");
            // 
            // mnuLoadLine
            // 
            this.mnuLoadLine.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuLoadLineFromPpx,
            this.mnuLoadLineFromTestCase,
            this.mnuLoadLineFromQuote,
            this.fromImportFileToolStripMenuItem});
            this.mnuLoadLine.Name = "mnuLoadLine";
            resources.ApplyResources(this.mnuLoadLine, "mnuLoadLine");
            // 
            // mnuLoadLineFromPpx
            // 
            this.mnuLoadLineFromPpx.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuLoadLineFromPpxFile,
            this.mnuLoadLineFromPpxClipboard});
            this.mnuLoadLineFromPpx.Name = "mnuLoadLineFromPpx";
            resources.ApplyResources(this.mnuLoadLineFromPpx, "mnuLoadLineFromPpx");
            // 
            // mnuLoadLineFromPpxFile
            // 
            this.mnuLoadLineFromPpxFile.Name = "mnuLoadLineFromPpxFile";
            resources.ApplyResources(this.mnuLoadLineFromPpxFile, "mnuLoadLineFromPpxFile");
            this.mnuLoadLineFromPpxFile.Click += new System.EventHandler(this.mnuLoadLineFromPpxFile_Click);
            // 
            // mnuLoadLineFromPpxClipboard
            // 
            this.mnuLoadLineFromPpxClipboard.Name = "mnuLoadLineFromPpxClipboard";
            resources.ApplyResources(this.mnuLoadLineFromPpxClipboard, "mnuLoadLineFromPpxClipboard");
            this.mnuLoadLineFromPpxClipboard.Click += new System.EventHandler(this.mnuLoadLineFromPpxClipboard_Click);
            // 
            // mnuLoadLineFromTestCase
            // 
            this.mnuLoadLineFromTestCase.Name = "mnuLoadLineFromTestCase";
            resources.ApplyResources(this.mnuLoadLineFromTestCase, "mnuLoadLineFromTestCase");
            this.mnuLoadLineFromTestCase.Click += new System.EventHandler(this.mnuLoadLineFromTestCase_Click);
            // 
            // mnuLoadLineFromQuote
            // 
            this.mnuLoadLineFromQuote.Name = "mnuLoadLineFromQuote";
            resources.ApplyResources(this.mnuLoadLineFromQuote, "mnuLoadLineFromQuote");
            this.mnuLoadLineFromQuote.Click += new System.EventHandler(this.mnuLoadLineFromQuote_Click);
            // 
            // fromImportFileToolStripMenuItem
            // 
            this.fromImportFileToolStripMenuItem.Name = "fromImportFileToolStripMenuItem";
            resources.ApplyResources(this.fromImportFileToolStripMenuItem, "fromImportFileToolStripMenuItem");
            this.fromImportFileToolStripMenuItem.Click += new System.EventHandler(this.fromImportFileToolStripMenuItem_Click);
            // 
            // mnuNewLineFromCustomXml
            //
            this.mnuNewLineFromCustomXml.MergeIndex = 21;
            this.mnuNewLineFromCustomXml.Name = "mnuNewLineFromCustomXml";
            resources.ApplyResources(this.mnuNewLineFromCustomXml, "mnuNewLineFromCustomXml");
            this.mnuNewLineFromCustomXml.Click += new System.EventHandler(this.mnuNewLineFromCustomXml_Click);
            // 
            // mnuNewLineFromPPX
            // 
            this.mnuNewLineFromPPX.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuNewLineFromPPXFile,
            this.mnuNewLineFromPPXClipboard});
            this.mnuNewLineFromPPX.MergeIndex = 8;
            this.mnuNewLineFromPPX.Name = "mnuNewLineFromPPX";
            resources.ApplyResources(this.mnuNewLineFromPPX, "mnuNewLineFromPPX");
            // 
            // mnuNewLineFromPPXFile
            // 
            this.mnuNewLineFromPPXFile.MergeIndex = 0;
            this.mnuNewLineFromPPXFile.Name = "mnuNewLineFromPPXFile";
            resources.ApplyResources(this.mnuNewLineFromPPXFile, "mnuNewLineFromPPXFile");
            this.mnuNewLineFromPPXFile.Click += new System.EventHandler(this.mnuNewLineFromPPXFile_Click);
            // 
            // mnuNewLineFromPPXClipboard
            // 
            this.mnuNewLineFromPPXClipboard.MergeIndex = 1;
            this.mnuNewLineFromPPXClipboard.Name = "mnuNewLineFromPPXClipboard";
            resources.ApplyResources(this.mnuNewLineFromPPXClipboard, "mnuNewLineFromPPXClipboard");
            this.mnuNewLineFromPPXClipboard.Click += new System.EventHandler(this.mnuNewLineFromPPXClipboard_Click);
            // 
            // toolStripSeparator5
            // 
            this.toolStripSeparator5.Name = "toolStripSeparator5";
            resources.ApplyResources(this.toolStripSeparator5, "toolStripSeparator5");
            // 
            // menuItemLoadPartConfig
            // 
            this.menuItemLoadPartConfig.MergeIndex = 19;
            this.menuItemLoadPartConfig.Name = "menuItemLoadPartConfig";
            resources.ApplyResources(this.menuItemLoadPartConfig, "menuItemLoadPartConfig");
            this.menuItemLoadPartConfig.Click += new System.EventHandler(this.menuItemLoadPartConfig_Click);
            // 
            // menuItemSavePartConfig
            // 
            this.menuItemSavePartConfig.MergeIndex = 18;
            this.menuItemSavePartConfig.Name = "menuItemSavePartConfig";
            resources.ApplyResources(this.menuItemSavePartConfig, "menuItemSavePartConfig");
            this.menuItemSavePartConfig.Click += new System.EventHandler(this.menuItemSavePartConfig_Click);
            // 
            // toolStripSeparator6
            // 
            this.toolStripSeparator6.Name = "toolStripSeparator6";
            resources.ApplyResources(this.toolStripSeparator6, "toolStripSeparator6");
            // 
            // actionsBomToolStripMenuItem
            // 
            this.actionsBomToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.actionsBomGenerateToolStripMenuItem,
            this.actionsBomGenerateWithLogToolStripMenuItem,
            this.actionsBomViewFromTestCaseToolStripMenuItem});
            this.actionsBomToolStripMenuItem.MergeIndex = 20;
            this.actionsBomToolStripMenuItem.Name = "actionsBomToolStripMenuItem";
            resources.ApplyResources(this.actionsBomToolStripMenuItem, "actionsBomToolStripMenuItem");
            // 
            // actionsBomGenerateToolStripMenuItem
            // 
            this.actionsBomGenerateToolStripMenuItem.Name = "actionsBomGenerateToolStripMenuItem";
            resources.ApplyResources(this.actionsBomGenerateToolStripMenuItem, "actionsBomGenerateToolStripMenuItem");
            this.actionsBomGenerateToolStripMenuItem.Click += new System.EventHandler(this.actionsBomGenerateToolStripMenuItem_Click);
            // 
            // actionsBomGenerateWithLogToolStripMenuItem
            // 
            this.actionsBomGenerateWithLogToolStripMenuItem.Name = "actionsBomGenerateWithLogToolStripMenuItem";
            resources.ApplyResources(this.actionsBomGenerateWithLogToolStripMenuItem, "actionsBomGenerateWithLogToolStripMenuItem");
            this.actionsBomGenerateWithLogToolStripMenuItem.Click += new System.EventHandler(this.actionsBomGenerateWithLogToolStripMenuItem_Click);
            // 
            // actionsBomViewFromTestCaseToolStripMenuItem
            // 
            this.actionsBomViewFromTestCaseToolStripMenuItem.Name = "actionsBomViewFromTestCaseToolStripMenuItem";
            resources.ApplyResources(this.actionsBomViewFromTestCaseToolStripMenuItem, "actionsBomViewFromTestCaseToolStripMenuItem");
            this.actionsBomViewFromTestCaseToolStripMenuItem.Click += new System.EventHandler(this.actionsBomViewFromTestCaseToolStripMenuItem_Click);
            // 
            // mnuQuestionSnapshots
            // 
            this.mnuQuestionSnapshots.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuQuestionSnapshotsGenerate,
            this.mnuQuestionSnapshotsCompare,
            this.mnuQuestionSnapshotsAnswerUnanswered,
            this.mnuQuestionSnapshotsViewTestCase});
            this.mnuQuestionSnapshots.Name = "mnuQuestionSnapshots";
            resources.ApplyResources(this.mnuQuestionSnapshots, "mnuQuestionSnapshots");
            // 
            // mnuQuestionSnapshotsGenerate
            // 
            this.mnuQuestionSnapshotsGenerate.Name = "mnuQuestionSnapshotsGenerate";
            resources.ApplyResources(this.mnuQuestionSnapshotsGenerate, "mnuQuestionSnapshotsGenerate");
            this.mnuQuestionSnapshotsGenerate.Click += new System.EventHandler(this.mnuQuestionSnapshotsGenerate_Click);
            // 
            // mnuQuestionSnapshotsCompare
            // 
            this.mnuQuestionSnapshotsCompare.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuQuestionSnapshotsCompareFile,
            this.mnuQuestionSnapshotsCompareClipboard,
            this.mnuQuestionSnapshotsCompareTestCase});
            this.mnuQuestionSnapshotsCompare.Name = "mnuQuestionSnapshotsCompare";
            resources.ApplyResources(this.mnuQuestionSnapshotsCompare, "mnuQuestionSnapshotsCompare");
            // 
            // mnuQuestionSnapshotsCompareFile
            // 
            this.mnuQuestionSnapshotsCompareFile.Name = "mnuQuestionSnapshotsCompareFile";
            resources.ApplyResources(this.mnuQuestionSnapshotsCompareFile, "mnuQuestionSnapshotsCompareFile");
            this.mnuQuestionSnapshotsCompareFile.Click += new System.EventHandler(this.mnuQuestionSnapshotsCompareFile_Click);
            // 
            // mnuQuestionSnapshotsCompareClipboard
            // 
            this.mnuQuestionSnapshotsCompareClipboard.Name = "mnuQuestionSnapshotsCompareClipboard";
            resources.ApplyResources(this.mnuQuestionSnapshotsCompareClipboard, "mnuQuestionSnapshotsCompareClipboard");
            this.mnuQuestionSnapshotsCompareClipboard.Click += new System.EventHandler(this.mnuQuestionSnapshotsCompareClipboard_Click);
            // 
            // mnuQuestionSnapshotsCompareTestCase
            // 
            this.mnuQuestionSnapshotsCompareTestCase.Name = "mnuQuestionSnapshotsCompareTestCase";
            resources.ApplyResources(this.mnuQuestionSnapshotsCompareTestCase, "mnuQuestionSnapshotsCompareTestCase");
            this.mnuQuestionSnapshotsCompareTestCase.Click += new System.EventHandler(this.mnuQuestionSnapshotsCompareTestCase_Click);
            // 
            // mnuQuestionSnapshotsAnswerUnanswered
            // 
            this.mnuQuestionSnapshotsAnswerUnanswered.CheckOnClick = true;
            this.mnuQuestionSnapshotsAnswerUnanswered.Name = "mnuQuestionSnapshotsAnswerUnanswered";
            resources.ApplyResources(this.mnuQuestionSnapshotsAnswerUnanswered, "mnuQuestionSnapshotsAnswerUnanswered");
            // 
            // mnuQuestionSnapshotsViewTestCase
            // 
            this.mnuQuestionSnapshotsViewTestCase.Name = "mnuQuestionSnapshotsViewTestCase";
            resources.ApplyResources(this.mnuQuestionSnapshotsViewTestCase, "mnuQuestionSnapshotsViewTestCase");
            this.mnuQuestionSnapshotsViewTestCase.Click += new System.EventHandler(this.mnuQuestionSnapshotsViewTestCase_Click);
            // 
            // menuItemUnitType
            // 
            this.menuItemUnitType.MergeIndex = 13;
            this.menuItemUnitType.Name = "menuItemUnitType";
            resources.ApplyResources(this.menuItemUnitType, "menuItemUnitType");
            this.menuItemUnitType.Click += new System.EventHandler(this.menuItemUnitType_Click);
            // 
            // menuItemUpdatePK
            // 
            this.menuItemUpdatePK.MergeIndex = 15;
            this.menuItemUpdatePK.Name = "menuItemUpdatePK";
            resources.ApplyResources(this.menuItemUpdatePK, "menuItemUpdatePK");
            this.menuItemUpdatePK.Click += new System.EventHandler(this.menuItemUpdatePK_Click);
            // 
            // menuItemUpdatePKAndAnswerUnanswered
            // 
            this.menuItemUpdatePKAndAnswerUnanswered.MergeIndex = 15;
            this.menuItemUpdatePKAndAnswerUnanswered.Name = "menuItemUpdatePKAndAnswerUnanswered";
            resources.ApplyResources(this.menuItemUpdatePKAndAnswerUnanswered, "menuItemUpdatePKAndAnswerUnanswered");
            this.menuItemUpdatePKAndAnswerUnanswered.Click += new System.EventHandler(this.menuItemUpdatePKAndAnswerUnanswered_Click);
            // 
            // toolStripSeparator7
            // 
            this.toolStripSeparator7.Name = "toolStripSeparator7";
            resources.ApplyResources(this.toolStripSeparator7, "toolStripSeparator7");
            // 
            // menuItemViewCustomLine
            // 
            this.menuItemViewCustomLine.MergeIndex = 14;
            this.menuItemViewCustomLine.Name = "menuItemViewCustomLine";
            resources.ApplyResources(this.menuItemViewCustomLine, "menuItemViewCustomLine");
            this.menuItemViewCustomLine.Click += new System.EventHandler(this.menuItemViewCustomLine_Click);
            // 
            // menuItemViewDesc
            // 
            this.menuItemViewDesc.MergeIndex = 1;
            this.menuItemViewDesc.Name = "menuItemViewDesc";
            resources.ApplyResources(this.menuItemViewDesc, "menuItemViewDesc");
            this.menuItemViewDesc.Click += new System.EventHandler(this.menuItemViewDesc_Click);
            // 
            // menuItemViewDrawingXML
            // 
            this.menuItemViewDrawingXML.MergeIndex = 16;
            this.menuItemViewDrawingXML.Name = "menuItemViewDrawingXML";
            resources.ApplyResources(this.menuItemViewDrawingXML, "menuItemViewDrawingXML");
            this.menuItemViewDrawingXML.Click += new System.EventHandler(this.menuItemViewDrawingXML_Click);
            // 
            // menuItemViewEmailXML
            // 
            this.menuItemViewEmailXML.MergeIndex = 9;
            this.menuItemViewEmailXML.Name = "menuItemViewEmailXML";
            resources.ApplyResources(this.menuItemViewEmailXML, "menuItemViewEmailXML");
            this.menuItemViewEmailXML.Click += new System.EventHandler(this.menuItemViewEmailXML_Click);
            // 
            // menuItemViewExtraData
            // 
            this.menuItemViewExtraData.MergeIndex = 11;
            this.menuItemViewExtraData.Name = "menuItemViewExtraData";
            resources.ApplyResources(this.menuItemViewExtraData, "menuItemViewExtraData");
            this.menuItemViewExtraData.Click += new System.EventHandler(this.menuItemViewExtraData_Click);
            // 
            // menuItemViewLeadTime
            // 
            this.menuItemViewLeadTime.MergeIndex = 4;
            this.menuItemViewLeadTime.Name = "menuItemViewLeadTime";
            resources.ApplyResources(this.menuItemViewLeadTime, "menuItemViewLeadTime");
            this.menuItemViewLeadTime.Click += new System.EventHandler(this.menuItemViewLeadTime_Click);
            // 
            // menuItemViewLIMXML
            // 
            this.menuItemViewLIMXML.MergeIndex = 12;
            this.menuItemViewLIMXML.Name = "menuItemViewLIMXML";
            resources.ApplyResources(this.menuItemViewLIMXML, "menuItemViewLIMXML");
            this.menuItemViewLIMXML.Click += new System.EventHandler(this.menuItemViewLIMXML_Click);
            // 
            // menuItemPrefCounters
            // 
            this.menuItemPrefCounters.MergeIndex = 10;
            this.menuItemPrefCounters.Name = "menuItemPrefCounters";
            resources.ApplyResources(this.menuItemPrefCounters, "menuItemPrefCounters");
            this.menuItemPrefCounters.Click += new System.EventHandler(this.menuItemPrefCounters_Click);
            // 
            // menuItemViewPricing
            // 
            this.menuItemViewPricing.MergeIndex = 0;
            this.menuItemViewPricing.Name = "menuItemViewPricing";
            resources.ApplyResources(this.menuItemViewPricing, "menuItemViewPricing");
            this.menuItemViewPricing.Click += new System.EventHandler(this.menuItemViewPricing_Click);
            // 
            // menuItemViewHashCode
            // 
            this.menuItemViewHashCode.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemFullHash,
            this.menuItemDrawingHashCode});
            this.menuItemViewHashCode.MergeIndex = 3;
            this.menuItemViewHashCode.Name = "menuItemViewHashCode";
            resources.ApplyResources(this.menuItemViewHashCode, "menuItemViewHashCode");
            // 
            // menuItemFullHash
            // 
            this.menuItemFullHash.MergeIndex = 0;
            this.menuItemFullHash.Name = "menuItemFullHash";
            resources.ApplyResources(this.menuItemFullHash, "menuItemFullHash");
            this.menuItemFullHash.Click += new System.EventHandler(this.menuItemFullHash_Click);
            // 
            // menuItemDrawingHashCode
            // 
            this.menuItemDrawingHashCode.MergeIndex = 1;
            this.menuItemDrawingHashCode.Name = "menuItemDrawingHashCode";
            resources.ApplyResources(this.menuItemDrawingHashCode, "menuItemDrawingHashCode");
            this.menuItemDrawingHashCode.Click += new System.EventHandler(this.menuItemDrawingHashCode_Click);
            // 
            // menuItemViewUnitXML
            // 
            this.menuItemViewUnitXML.MergeIndex = 2;
            this.menuItemViewUnitXML.Name = "menuItemViewUnitXML";
            resources.ApplyResources(this.menuItemViewUnitXML, "menuItemViewUnitXML");
            this.menuItemViewUnitXML.Click += new System.EventHandler(this.menuItemViewUnitXML_Click);
            // 
            // ScaledDrawingButton
            // 
            this.ScaledDrawingButton.DropDown = this.contextMenuScaled;
            this.ScaledDrawingButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.Scale_32x32;
            this.ScaledDrawingButton.Name = "ScaledDrawingButton";
            resources.ApplyResources(this.ScaledDrawingButton, "ScaledDrawingButton");
            // 
            // contextMenuScaled
            // 
            this.contextMenuScaled.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.contextMenuScaled.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuQuarterInchToOneFoot,
            this.mnuEighthInchToOneFoot});
            this.contextMenuScaled.Name = "contextMenuScaled";
            this.contextMenuScaled.OwnerItem = this.ScaledDrawingButton;
            resources.ApplyResources(this.contextMenuScaled, "contextMenuScaled");
            // 
            // mnuQuarterInchToOneFoot
            // 
            this.mnuQuarterInchToOneFoot.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem14Copy,
            this.menuItem14Save});
            this.mnuQuarterInchToOneFoot.MergeIndex = 0;
            this.mnuQuarterInchToOneFoot.Name = "mnuQuarterInchToOneFoot";
            resources.ApplyResources(this.mnuQuarterInchToOneFoot, "mnuQuarterInchToOneFoot");
            // 
            // menuItem14Copy
            // 
            this.menuItem14Copy.MergeIndex = 0;
            this.menuItem14Copy.Name = "menuItem14Copy";
            resources.ApplyResources(this.menuItem14Copy, "menuItem14Copy");
            this.menuItem14Copy.Click += new System.EventHandler(this.menuItem14Copy_Click);
            // 
            // menuItem14Save
            // 
            this.menuItem14Save.MergeIndex = 1;
            this.menuItem14Save.Name = "menuItem14Save";
            resources.ApplyResources(this.menuItem14Save, "menuItem14Save");
            this.menuItem14Save.Click += new System.EventHandler(this.menuItem14Save_Click);
            // 
            // mnuEighthInchToOneFoot
            // 
            this.mnuEighthInchToOneFoot.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItem18Copy,
            this.menuItem18Save});
            this.mnuEighthInchToOneFoot.MergeIndex = 1;
            this.mnuEighthInchToOneFoot.Name = "mnuEighthInchToOneFoot";
            resources.ApplyResources(this.mnuEighthInchToOneFoot, "mnuEighthInchToOneFoot");
            // 
            // menuItem18Copy
            // 
            this.menuItem18Copy.MergeIndex = 0;
            this.menuItem18Copy.Name = "menuItem18Copy";
            resources.ApplyResources(this.menuItem18Copy, "menuItem18Copy");
            this.menuItem18Copy.Click += new System.EventHandler(this.menuItem18Copy_Click);
            // 
            // menuItem18Save
            // 
            this.menuItem18Save.MergeIndex = 1;
            this.menuItem18Save.Name = "menuItem18Save";
            resources.ApplyResources(this.menuItem18Save, "menuItem18Save");
            this.menuItem18Save.Click += new System.EventHandler(this.menuItem18Save_Click);
            // 
            // ManagedAccessoriesButton
            // 
            this.ManagedAccessoriesButton.Image = global::WeltaRia.PKTestHarness.Properties.Resources.XPScheduling;
            this.ManagedAccessoriesButton.Name = "ManagedAccessoriesButton";
            resources.ApplyResources(this.ManagedAccessoriesButton, "ManagedAccessoriesButton");
            this.ManagedAccessoriesButton.Click += new System.EventHandler(this.ManagedAccessoriesButton_Click);
            // 
            // pnlTopFields
            // 
            this.pnlTopFields.Controls.Add(this.grpOptions);
            resources.ApplyResources(this.pnlTopFields, "pnlTopFields");
            this.pnlTopFields.Name = "pnlTopFields";
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.tableLayoutPanelMainOptions);
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.TabStop = false;
            // 
            // tableLayoutPanelMainOptions
            // 
            resources.ApplyResources(this.tableLayoutPanelMainOptions, "tableLayoutPanelMainOptions");
            this.tableLayoutPanelMainOptions.Controls.Add(this.labelDatabaseLocation, 0, 5);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblConfiguratorContext, 2, 4);
            this.tableLayoutPanelMainOptions.Controls.Add(this.checkBoxDBCache, 2, 6);
            this.tableLayoutPanelMainOptions.Controls.Add(this.cboConfiguratorContext, 3, 4);
            this.tableLayoutPanelMainOptions.Controls.Add(this.panelClientBoxAndButton, 1, 1);
            this.tableLayoutPanelMainOptions.Controls.Add(this.labelPKCacheStatus, 3, 0);
            this.tableLayoutPanelMainOptions.Controls.Add(this.comboBoxPKVersion, 1, 4);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblRunAsUser, 0, 0);
            this.tableLayoutPanelMainOptions.Controls.Add(this.labelPK, 0, 4);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblPKCache, 2, 0);
            this.tableLayoutPanelMainOptions.Controls.Add(this.comboBoxPriceBook, 1, 2);
            this.tableLayoutPanelMainOptions.Controls.Add(this.txtToken, 3, 3);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblTreeToken, 2, 3);
            this.tableLayoutPanelMainOptions.Controls.Add(this.cboBrands, 1, 3);
            this.tableLayoutPanelMainOptions.Controls.Add(this.comboBoxUser, 1, 0);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblBrand, 0, 3);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblRunAsClient, 0, 1);
            this.tableLayoutPanelMainOptions.Controls.Add(this.dtMarkupDate, 3, 2);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblMarkupDate, 2, 2);
            this.tableLayoutPanelMainOptions.Controls.Add(this.lblEffectiveDate, 2, 1);
            this.tableLayoutPanelMainOptions.Controls.Add(this.dtEffectiveDate, 3, 1);
            this.tableLayoutPanelMainOptions.Controls.Add(this.labelPriceBook, 0, 2);
            this.tableLayoutPanelMainOptions.Controls.Add(this.comboBoxDatabaseLocation, 1, 5);
            this.tableLayoutPanelMainOptions.Controls.Add(this.labelDataAccessMethod, 0, 6);
            this.tableLayoutPanelMainOptions.Controls.Add(this.comboBoxDataAccessMethod, 1, 6);
            this.tableLayoutPanelMainOptions.Controls.Add(this.cb_Raptor, 2, 5);
            this.tableLayoutPanelMainOptions.Name = "tableLayoutPanelMainOptions";
            // 
            // labelDatabaseLocation
            // 
            resources.ApplyResources(this.labelDatabaseLocation, "labelDatabaseLocation");
            this.labelDatabaseLocation.Name = "labelDatabaseLocation";
            // 
            // lblConfiguratorContext
            // 
            resources.ApplyResources(this.lblConfiguratorContext, "lblConfiguratorContext");
            this.lblConfiguratorContext.Name = "lblConfiguratorContext";
            // 
            // checkBoxDBCache
            // 
            resources.ApplyResources(this.checkBoxDBCache, "checkBoxDBCache");
            this.checkBoxDBCache.Checked = true;
            this.checkBoxDBCache.CheckState = System.Windows.Forms.CheckState.Checked;
            this.tableLayoutPanelMainOptions.SetColumnSpan(this.checkBoxDBCache, 2);
            this.checkBoxDBCache.Name = "checkBoxDBCache";
            this.checkBoxDBCache.UseVisualStyleBackColor = true;
            // 
            // cboConfiguratorContext
            // 
            resources.ApplyResources(this.cboConfiguratorContext, "cboConfiguratorContext");
            this.cboConfiguratorContext.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConfiguratorContext.Name = "cboConfiguratorContext";
            // 
            // panelClientBoxAndButton
            // 
            this.panelClientBoxAndButton.Controls.Add(this.comboBoxClient);
            this.panelClientBoxAndButton.Controls.Add(this.buttonClientSearch);
            resources.ApplyResources(this.panelClientBoxAndButton, "panelClientBoxAndButton");
            this.panelClientBoxAndButton.Name = "panelClientBoxAndButton";
            // 
            // comboBoxClient
            // 
            resources.ApplyResources(this.comboBoxClient, "comboBoxClient");
            this.comboBoxClient.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.comboBoxClient.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.comboBoxClient.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxClient.DropDownWidth = 500;
            this.comboBoxClient.Name = "comboBoxClient";
            this.comboBoxClient.DropDown += new System.EventHandler(this.comboBoxClient_DropDown);
            this.comboBoxClient.SelectedIndexChanged += new System.EventHandler(this.comboBoxClient_SelectedIndexChanged);
            // 
            // buttonClientSearch
            // 
            resources.ApplyResources(this.buttonClientSearch, "buttonClientSearch");
            this.buttonClientSearch.BackgroundImage = Properties.Resources.XPSearch;
            this.buttonClientSearch.Name = "buttonClientSearch";
            this.buttonClientSearch.UseVisualStyleBackColor = true;
            this.buttonClientSearch.Click += new System.EventHandler(this.buttonClientSearch_Click);
            // 
            // labelPKCacheStatus
            // 
            resources.ApplyResources(this.labelPKCacheStatus, "labelPKCacheStatus");
            this.labelPKCacheStatus.Name = "labelPKCacheStatus";
            // 
            // comboBoxPKVersion
            // 
            resources.ApplyResources(this.comboBoxPKVersion, "comboBoxPKVersion");
            this.comboBoxPKVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxPKVersion.Name = "comboBoxPKVersion";
            this.comboBoxPKVersion.SelectedIndexChanged += new System.EventHandler(this.comboBoxPKVersion_SelectedIndexChanged);
            // 
            // lblRunAsUser
            // 
            resources.ApplyResources(this.lblRunAsUser, "lblRunAsUser");
            this.lblRunAsUser.Name = "lblRunAsUser";
            // 
            // labelPK
            // 
            resources.ApplyResources(this.labelPK, "labelPK");
            this.labelPK.Name = "labelPK";
            // 
            // lblPKCache
            // 
            resources.ApplyResources(this.lblPKCache, "lblPKCache");
            this.lblPKCache.Name = "lblPKCache";
            // 
            // comboBoxPriceBook
            // 
            resources.ApplyResources(this.comboBoxPriceBook, "comboBoxPriceBook");
            this.comboBoxPriceBook.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxPriceBook.Name = "comboBoxPriceBook";
            // 
            // txtToken
            // 
            resources.ApplyResources(this.txtToken, "txtToken");
            this.txtToken.Name = "txtToken";
            this.txtToken.ReadOnly = true;
            // 
            // lblTreeToken
            // 
            resources.ApplyResources(this.lblTreeToken, "lblTreeToken");
            this.lblTreeToken.Name = "lblTreeToken";
            // 
            // cboBrands
            // 
            resources.ApplyResources(this.cboBrands, "cboBrands");
            this.cboBrands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBrands.Name = "cboBrands";
            this.cboBrands.SelectedIndexChanged += new System.EventHandler(this.cboBrands_SelectedIndexChanged);
            // 
            // comboBoxUser
            // 
            resources.ApplyResources(this.comboBoxUser, "comboBoxUser");
            this.comboBoxUser.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxUser.Name = "comboBoxUser";
            this.comboBoxUser.DropDown += new System.EventHandler(this.comboBoxUser_DropDown);
            this.comboBoxUser.SelectedIndexChanged += new System.EventHandler(this.comboBoxUser_SelectedIndexChanged);
            // 
            // lblBrand
            // 
            resources.ApplyResources(this.lblBrand, "lblBrand");
            this.lblBrand.Name = "lblBrand";
            // 
            // lblRunAsClient
            // 
            resources.ApplyResources(this.lblRunAsClient, "lblRunAsClient");
            this.lblRunAsClient.Name = "lblRunAsClient";
            // 
            // dtMarkupDate
            // 
            resources.ApplyResources(this.dtMarkupDate, "dtMarkupDate");
            this.dtMarkupDate.Name = "dtMarkupDate";
            // 
            // lblMarkupDate
            // 
            resources.ApplyResources(this.lblMarkupDate, "lblMarkupDate");
            this.lblMarkupDate.Name = "lblMarkupDate";
            // 
            // lblEffectiveDate
            // 
            resources.ApplyResources(this.lblEffectiveDate, "lblEffectiveDate");
            this.lblEffectiveDate.Name = "lblEffectiveDate";
            // 
            // dtEffectiveDate
            // 
            resources.ApplyResources(this.dtEffectiveDate, "dtEffectiveDate");
            this.dtEffectiveDate.Name = "dtEffectiveDate";
            // 
            // labelPriceBook
            // 
            resources.ApplyResources(this.labelPriceBook, "labelPriceBook");
            this.labelPriceBook.Name = "labelPriceBook";
            // 
            // comboBoxDatabaseLocation
            // 
            resources.ApplyResources(this.comboBoxDatabaseLocation, "comboBoxDatabaseLocation");
            this.comboBoxDatabaseLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxDatabaseLocation.Name = "comboBoxDatabaseLocation";
            this.comboBoxDatabaseLocation.SelectedIndexChanged += new System.EventHandler(this.comboBoxDatabaseLocation_SelectedIndexChanged);
            // 
            // labelDataAccessMethod
            // 
            resources.ApplyResources(this.labelDataAccessMethod, "labelDataAccessMethod");
            this.labelDataAccessMethod.Name = "labelDataAccessMethod";
            // 
            // comboBoxDataAccessMethod
            // 
            resources.ApplyResources(this.comboBoxDataAccessMethod, "comboBoxDataAccessMethod");
            this.comboBoxDataAccessMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxDataAccessMethod.Name = "comboBoxDataAccessMethod";
            // 
            // cb_Raptor
            // 
            resources.ApplyResources(this.cb_Raptor, "cb_Raptor");
            this.tableLayoutPanelMainOptions.SetColumnSpan(this.cb_Raptor, 2);
            this.cb_Raptor.Name = "cb_Raptor";
            this.cb_Raptor.UseVisualStyleBackColor = true;
            // 
            // pnlBottom
            // 
            resources.ApplyResources(this.pnlBottom, "pnlBottom");
            this.pnlBottom.Name = "pnlBottom";
            // 
            // pnlLineItemSection
            // 
            this.pnlLineItemSection.Controls.Add(this.toolStripContainer1);
            this.pnlLineItemSection.Controls.Add(this.pnlLineItemSectionLeftSide);
            resources.ApplyResources(this.pnlLineItemSection, "pnlLineItemSection");
            this.pnlLineItemSection.Name = "pnlLineItemSection";
            // 
            // pnlLineItemSectionLeftSide
            // 
            resources.ApplyResources(this.pnlLineItemSectionLeftSide, "pnlLineItemSectionLeftSide");
            this.pnlLineItemSectionLeftSide.Name = "pnlLineItemSectionLeftSide";
            // 
            // mainMenu1
            // 
            this.mainMenu1.ImageScalingSize = new System.Drawing.Size(24, 24);
            this.mainMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.mnuFile,
            this.mnuTools,
            this.miHelp});
            resources.ApplyResources(this.mainMenu1, "mainMenu1");
            this.mainMenu1.Name = "mainMenu1";
            // 
            // mnuFile
            // 
            this.mnuFile.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miRestart,
            this.menuItemExit});
            this.mnuFile.MergeIndex = 0;
            this.mnuFile.Name = "mnuFile";
            resources.ApplyResources(this.mnuFile, "mnuFile");
            // 
            // miRestart
            // 
            this.miRestart.MergeIndex = 0;
            this.miRestart.Name = "miRestart";
            resources.ApplyResources(this.miRestart, "miRestart");
            this.miRestart.Click += new System.EventHandler(this.miRestart_Click);
            // 
            // menuItemExit
            // 
            this.menuItemExit.MergeIndex = 1;
            this.menuItemExit.Name = "menuItemExit";
            resources.ApplyResources(this.menuItemExit, "menuItemExit");
            this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
            // 
            // mnuTools
            // 
            this.mnuTools.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.menuItemPKTest,
            this.toolStripSeparator2,
            this.menuItemUnitTest,
            this.tsmnuUnitTestTemplates,
            this.menuItemCompareUnitTest,
            this.toolStripSeparator3,
            this.menuItemPKCache,
            this.mnuUnloadPKDLLCache,
            this.toolStripSeparator8,
            this.menuItemQAMatrix,
            this.toolStripSeparator9,
            this.menuItemNomenclatureSearchData,
            this.toolStripSeparator1,
            this.viewDatabaseCacheToolStripMenuItem,
            this.purgeDatabaseCacheToolStripMenuItem});
            this.mnuTools.MergeIndex = 1;
            this.mnuTools.Name = "mnuTools";
            resources.ApplyResources(this.mnuTools, "mnuTools");
            // 
            // menuItemPKTest
            // 
            this.menuItemPKTest.MergeIndex = 2;
            this.menuItemPKTest.Name = "menuItemPKTest";
            resources.ApplyResources(this.menuItemPKTest, "menuItemPKTest");
            this.menuItemPKTest.Click += new System.EventHandler(this.menuItemPKTest_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // menuItemUnitTest
            // 
            this.menuItemUnitTest.MergeIndex = 0;
            this.menuItemUnitTest.Name = "menuItemUnitTest";
            resources.ApplyResources(this.menuItemUnitTest, "menuItemUnitTest");
            this.menuItemUnitTest.Click += new System.EventHandler(this.menuItemUnitTest_Click);
            // 
            // tsmnuUnitTestTemplates
            // 
            this.tsmnuUnitTestTemplates.Name = "tsmnuUnitTestTemplates";
            resources.ApplyResources(this.tsmnuUnitTestTemplates, "tsmnuUnitTestTemplates");
            this.tsmnuUnitTestTemplates.Click += new System.EventHandler(this.tsmnuUnitTestTemplates_Click);
            // 
            // menuItemCompareUnitTest
            // 
            this.menuItemCompareUnitTest.MergeIndex = 1;
            this.menuItemCompareUnitTest.Name = "menuItemCompareUnitTest";
            resources.ApplyResources(this.menuItemCompareUnitTest, "menuItemCompareUnitTest");
            this.menuItemCompareUnitTest.Click += new System.EventHandler(this.menuItemCompareUnitTest_Click);
            // 
            // toolStripSeparator3
            // 
            this.toolStripSeparator3.Name = "toolStripSeparator3";
            resources.ApplyResources(this.toolStripSeparator3, "toolStripSeparator3");
            // 
            // menuItemPKCache
            // 
            this.menuItemPKCache.MergeIndex = 4;
            this.menuItemPKCache.Name = "menuItemPKCache";
            resources.ApplyResources(this.menuItemPKCache, "menuItemPKCache");
            this.menuItemPKCache.Click += new System.EventHandler(this.menuItemPKCache_Click);
            // 
            // mnuUnloadPKDLLCache
            // 
            this.mnuUnloadPKDLLCache.MergeIndex = 5;
            this.mnuUnloadPKDLLCache.Name = "mnuUnloadPKDLLCache";
            resources.ApplyResources(this.mnuUnloadPKDLLCache, "mnuUnloadPKDLLCache");
            this.mnuUnloadPKDLLCache.Click += new System.EventHandler(this.menuItemUnloadPKCache_Click);
            // 
            // toolStripSeparator8
            // 
            this.toolStripSeparator8.Name = "toolStripSeparator8";
            resources.ApplyResources(this.toolStripSeparator8, "toolStripSeparator8");
            // 
            // menuItemQAMatrix
            // 
            this.menuItemQAMatrix.Name = "menuItemQAMatrix";
            resources.ApplyResources(this.menuItemQAMatrix, "menuItemQAMatrix");
            this.menuItemQAMatrix.Click += new System.EventHandler(this.menuItemQAMatrix_Click);
            // 
            // toolStripSeparator9
            // 
            this.toolStripSeparator9.Name = "toolStripSeparator9";
            resources.ApplyResources(this.toolStripSeparator9, "toolStripSeparator9");
            // 
            // menuItemNomenclatureSearchData
            // 
            this.menuItemNomenclatureSearchData.Name = "menuItemNomenclatureSearchData";
            resources.ApplyResources(this.menuItemNomenclatureSearchData, "menuItemNomenclatureSearchData");
            this.menuItemNomenclatureSearchData.Click += new System.EventHandler(this.menuItemNomenclatureSearchData_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // viewDatabaseCacheToolStripMenuItem
            // 
            this.viewDatabaseCacheToolStripMenuItem.Name = "viewDatabaseCacheToolStripMenuItem";
            resources.ApplyResources(this.viewDatabaseCacheToolStripMenuItem, "viewDatabaseCacheToolStripMenuItem");
            this.viewDatabaseCacheToolStripMenuItem.Click += new System.EventHandler(this.buttonViewCache_Click);
            // 
            // purgeDatabaseCacheToolStripMenuItem
            // 
            this.purgeDatabaseCacheToolStripMenuItem.Name = "purgeDatabaseCacheToolStripMenuItem";
            resources.ApplyResources(this.purgeDatabaseCacheToolStripMenuItem, "purgeDatabaseCacheToolStripMenuItem");
            this.purgeDatabaseCacheToolStripMenuItem.Click += new System.EventHandler(this.buttonPurgeDBCache_Click);
            // 
            // miHelp
            // 
            this.miHelp.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miAbout});
            this.miHelp.MergeIndex = 2;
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
            // menuItemCADExport
            // 
            this.menuItemCADExport.Name = "menuItemCADExport";
            resources.ApplyResources(this.menuItemCADExport, "menuItemCADExport");
            // 
            // FormNewTestHarness
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlLineItemSection);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.pnlTopFields);
            this.Controls.Add(this.mainMenu1);
            this.MainMenuStrip = this.mainMenu1;
            this.Name = "FormNewTestHarness";
            this.Load += new System.EventHandler(this.FormNewTestHarness_Load);
            this.toolStripContainer1.ContentPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer1.ResumeLayout(false);
            this.toolStripContainer1.PerformLayout();
            this.toolBar1.ResumeLayout(false);
            this.toolBar1.PerformLayout();
            this.contextMenuNew.ResumeLayout(false);
            this.contextMenuInsert.ResumeLayout(false);
            this.contextMenuCAD.ResumeLayout(false);
            this.MenuItemGlobalChanges.ResumeLayout(false);
            this.contextMenuActions.ResumeLayout(false);
            this.contextMenuScaled.ResumeLayout(false);
            this.pnlTopFields.ResumeLayout(false);
            this.grpOptions.ResumeLayout(false);
            this.tableLayoutPanelMainOptions.ResumeLayout(false);
            this.tableLayoutPanelMainOptions.PerformLayout();
            this.panelClientBoxAndButton.ResumeLayout(false);
            this.pnlLineItemSection.ResumeLayout(false);
            this.mainMenu1.ResumeLayout(false);
            this.mainMenu1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

    }
}
