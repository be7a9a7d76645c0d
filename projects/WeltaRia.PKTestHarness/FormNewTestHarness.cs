/*
 * A test harness window that keeps a quote (oQuote) on screen in a WPF line item control and lets
 * the user create, insert, edit, copy, delete and reprice its line item masters through a
 * configurator picked in comboBoxPKVersion. Most toolbar handlers first get the selected line item
 * master from OnStartActionForSelectedLIM and then pass it to a helper such as EditLineItem,
 * CopyItem, DeleteItem or UpdatePK. New lines go through CreateNewLine, which sends serialized
 * parameter strings to the configurator by ref, reads them back, releases the configurator and
 * then gives the result to AfterNewItems. AfterNewItems adds or inserts those lines into the quote
 * and refreshes the display. The constructor sets things up in order: components and help first,
 * then the app object and programming points, then the stored brand, mode and path, then the line
 * item control, and Initialize last.
 */
using System;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.LineItemControl;
using TormeVex;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.PKTesting;
using WeltaRia.TouchQuote;
using ZALDETIA.QuotePreferences;

namespace WeltaRia.PKTestHarness
{
    public partial class FormNewTestHarness : System.Windows.Forms.Form
    {

        #region Private Members

        private System.Windows.Forms.HelpProvider hpHelpProvider;
        /// <summary>
        /// The constructor gives these two values to hpHelpProvider: the file becomes its
        /// HelpNamespace and the topic path becomes the form's help keyword, opened with
        /// HelpNavigator.Topic.
        /// </summary>
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = @"BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

        byte[] m_btPKDatKey =
            new byte[] { 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                      0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00, 0x00,
                      0x00, 0x00, 0x00 };

        private const string cPassword = "PLACEHOLDER_PASSWORD";
        private const string WindowGroupElementName = "windowgroup";
        private const string SunRoomElementName = "room";
        private int iBackendType = 1;
        private int iDisplayType = 1;

        /// <summary>
        /// LineItemContainer on this control is told about every selection, deletion and refresh,
        /// so the displayed lines stay in step with what oQuote holds.
        /// </summary>
        private WPFLineItemControl wpfLineItemControl;
        private LineItemMasterContainer lineItemMasterContainer;
        /// <summary>
        /// The quote being edited. All handlers below read and change it, and new line and minor
        /// line numbers are taken from NextLineItemMasterNumber and NextLineItemNumber on it.
        /// </summary>
        private TormeVex.Quotation.clsQuotation oQuote;
        private Exception m_ePKCacheException;
        private clsNamefValueList alDiscounts;
        private bool m_ClientListLoaded = false;
        private bool m_UserListLoaded = false;
        private int m_iPreviousBrand = -1;
        private bool m_bAllBrandsAllowed = true;

        private CtrCustomPrice stCtrCustomPrice;
        private DlrCustomPrice stDlrCustomPrice;
        private TormeVex.ParadigmPerformanceList oPPL;

        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        private PKToolsConfig m_oToolsConfig;
        private ZALDETIA.User.clsUser m_oLoggedInUser;
        private PKDataCache m_oPKDataCache;
        private bool m_bUseCustomerListPriceCodes;
        private WeltaRia.ProgrammingPoints.AProgrammingPoints m_oProgrammingPoints;
        private ParadigmPlusAppConfig AppConfig;
        private TormeVex.Brands.BrandList m_lBrands = null;

        private int m_iLastTestIndex;
        private ZALDETIA.PKTesting.TestHarnessExecutionMode m_eExexutionMode;
        /// <summary>
        /// Kept exactly as passed to the constructor, so a null brand stays null rather than being
        /// turned into a default ID.
        /// </summary>
        private int? m_iBrandID;
        private string m_sDefaultPath;

        private int m_iLastSelectedIndex;

        private ZALDETIA.User.clsUser m_oSelectedUser;

        private WeltaRia.Log.LogUtility m_oLogVerbose;
        #endregion Private Members

        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.Panel pnlTopFields;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Panel pnlLineItemSection;
        private System.Windows.Forms.Panel pnlLineItemSectionLeftSide;
        private System.Windows.Forms.Panel pnlLineItems;
        private System.Windows.Forms.ToolStrip toolBar1;
        private System.Windows.Forms.ToolStripButton TouchQuoteAssessmentsButton;
        private System.Windows.Forms.ToolStripButton EditItemButton;
        private System.Windows.Forms.ToolStripButton DeleteItemButton;
        private System.Windows.Forms.ToolStripButton CopyItemButton;
        private System.Windows.Forms.ToolStripSeparator Seperator1;
        private System.Windows.Forms.ToolStripDropDownButton DxfButton;
        private System.Windows.Forms.ToolStripButton PrefItemButton;
        private System.Windows.Forms.ToolStripSplitButton GlobalChangeItemButton;
        private System.Windows.Forms.ToolStripSeparator Seperator2;
        private System.Windows.Forms.ToolStripButton DiscountButton;
        private System.Windows.Forms.ToolStripDropDownButton ScaledDrawingButton;
        private System.Windows.Forms.ToolStripDropDownButton ToolBarButtonActions;
        private System.Windows.Forms.ContextMenuStrip contextMenuActions;
        private System.Windows.Forms.MenuStrip mainMenu1;
        private System.Windows.Forms.ToolStripMenuItem mnuFile;
        private System.Windows.Forms.ToolStripMenuItem menuItemExit;
        private System.Windows.Forms.ToolStripMenuItem mnuTools;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewPricing;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewDesc;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewUnitXML;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewHashCode;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewLeadTime;
        private System.Windows.Forms.ToolStripMenuItem mnuNewLineFromPPX;
        private System.Windows.Forms.ToolStripMenuItem menuItemCalculateRoutings;
        private System.Windows.Forms.ToolStripMenuItem mnuNewLineFromPPXFile;
        private System.Windows.Forms.ToolStripMenuItem mnuNewLineFromPPXClipboard;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewEmailXML;
        private System.Windows.Forms.ToolStripMenuItem menuItemPrefCounters;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewExtraData;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewLIMXML;
        private System.Windows.Forms.ToolStripMenuItem menuItemUnitType;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewCustomLine;
        private System.Windows.Forms.ToolStripMenuItem menuItemUnitTest;
        private System.Windows.Forms.ToolStripMenuItem menuItemCADExport;
        private System.Windows.Forms.ContextMenuStrip contextMenuCAD;
        private System.Windows.Forms.ToolStripMenuItem menuItemDXFExport;
        private System.Windows.Forms.ContextMenuStrip contextMenuScaled;
        private System.Windows.Forms.ToolStripMenuItem mnuQuarterInchToOneFoot;
        private System.Windows.Forms.ToolStripMenuItem mnuEighthInchToOneFoot;
        private System.Windows.Forms.ToolStripMenuItem menuItem14Copy;
        private System.Windows.Forms.ToolStripMenuItem menuItem14Save;
        private System.Windows.Forms.ToolStripMenuItem menuItem18Copy;
        private System.Windows.Forms.ToolStripMenuItem menuItem18Save;
        private System.Windows.Forms.ToolStripMenuItem menuItemCompareUnitTest;
        private System.Windows.Forms.ToolStripMenuItem menuItemPKTest;
        private System.Windows.Forms.Label lblRunAsClient;
        private System.Windows.Forms.Label lblRunAsUser;
        private System.Windows.Forms.ComboBox comboBoxClient;
        private System.Windows.Forms.Button buttonClientSearch;
        private System.Windows.Forms.ComboBox comboBoxUser;
        private System.Windows.Forms.ContextMenuStrip MenuItemGlobalChanges;
        private System.Windows.Forms.ToolStripMenuItem menuItemGC;
        private System.Windows.Forms.ToolStripMenuItem menuItemSC;
        private System.Windows.Forms.ToolStripMenuItem menuItemGCFindAndReplace;
        private System.Windows.Forms.ToolStripMenuItem menuItemUpdatePK;
        private System.Windows.Forms.Label lblEffectiveDate;
        private System.Windows.Forms.DateTimePicker dtEffectiveDate;
        private System.Windows.Forms.ToolStripMenuItem menuItemFullHash;
        private System.Windows.Forms.ToolStripMenuItem menuItemViewDrawingXML;
        private System.Windows.Forms.ToolStripMenuItem menuItemDrawingHashCode;
        private System.Windows.Forms.ToolStripButton ManagedAccessoriesButton;
        private System.Windows.Forms.Label lblTreeToken;
        private System.Windows.Forms.TextBox txtToken;
        private System.Windows.Forms.ToolStripMenuItem menuItemSavePartConfig;
        private System.Windows.Forms.ToolStripMenuItem menuItemLoadPartConfig;
        private System.Windows.Forms.ComboBox comboBoxPKVersion;
        private System.Windows.Forms.Label labelPK;
        private System.Windows.Forms.ToolStripMenuItem actionsBomToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem menuItemPKCache;
        private System.Windows.Forms.ToolStripMenuItem mnuNewLineFromCustomXml;
        private System.Windows.Forms.ComboBox comboBoxPriceBook;
        private System.Windows.Forms.Label labelPriceBook;
        private System.Windows.Forms.DateTimePicker dtMarkupDate;
        private System.Windows.Forms.Label lblMarkupDate;
        private System.Windows.Forms.ContextMenuStrip contextMenuNew;
        private System.Windows.Forms.ToolStripMenuItem menuItemNewWindowAndDoor;
        private System.Windows.Forms.ToolStripMenuItem menuItemNewSunroom;
        private System.Windows.Forms.ToolStripMenuItem menuItemInsertWindowAndDoor;
        private System.Windows.Forms.ToolStripMenuItem menuItemInsertSunroom;
        private System.Windows.Forms.ComboBox cboBrands;
        private System.Windows.Forms.Label lblBrand;
        private System.Windows.Forms.Label lblPKCache;
        private System.Windows.Forms.Label labelPKCacheStatus;
        private System.Windows.Forms.ToolStripMenuItem mnuUnloadPKDLLCache;
        private System.Windows.Forms.ToolStripMenuItem miHelp;
        private System.Windows.Forms.ToolStripMenuItem miAbout;
        private System.Windows.Forms.ToolStripMenuItem miRestart;
        private System.Windows.Forms.ContextMenuStrip contextMenuInsert;
        private System.Windows.Forms.ToolStripButton NewItemButton;
        private System.Windows.Forms.ToolStripButton InsertItemButton;
        private System.Windows.Forms.ToolStripContainer toolStripContainer1;
        private System.Windows.Forms.ToolStripDropDownButton tsbtnNewDropDown;
        private System.Windows.Forms.ToolStripDropDownButton tsbtnInsertDropDown;
        private System.Windows.Forms.GroupBox grpOptions;
        private System.Windows.Forms.ToolStripMenuItem tsmnuUnitTestTemplates;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator4;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator5;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator6;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator7;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator3;
        private System.Windows.Forms.ToolStripMenuItem menuItemQAMatrix;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator8;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator9;
        private System.Windows.Forms.ToolStripMenuItem menuItemNomenclatureSearchData;
        private System.Windows.Forms.ToolStripMenuItem menuItemGCProductSearch;
        private System.Windows.Forms.CheckBox cb_Raptor;
        private System.Windows.Forms.ToolStripMenuItem touchQuoteLineToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem InsertTouchQuoteLineToolStripMenuItem;
        private System.Windows.Forms.Label lblConfiguratorContext;
        private System.Windows.Forms.ComboBox cboConfiguratorContext;
        private System.Windows.Forms.ToolStripMenuItem actionsBomGenerateToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem actionsBomGenerateWithLogToolStripMenuItem;
        private System.Windows.Forms.CheckBox checkBoxDBCache;
        private System.Windows.Forms.ToolStripButton toolStripButtonBuildMore;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLine;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLineFromPpx;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLineFromPpxFile;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLineFromPpxClipboard;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLineFromTestCase;
        private System.Windows.Forms.ToolStripMenuItem mnuLoadLineFromQuote;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshots;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsGenerate;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsCompare;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsCompareFile;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsCompareClipboard;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsCompareTestCase;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsAnswerUnanswered;
        private System.Windows.Forms.ToolStripMenuItem mnuQuestionSnapshotsViewTestCase;
        private System.Windows.Forms.ToolStripMenuItem actionsBomViewFromTestCaseToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem menuItemUpdatePKAndAnswerUnanswered;
        private System.Windows.Forms.ToolStripButton toolStripButtonMyBuild;
        private System.Windows.Forms.ToolStripMenuItem fromImportFileToolStripMenuItem;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelMainOptions;
        private System.Windows.Forms.Panel panelClientBoxAndButton;
        private System.Windows.Forms.Label labelDatabaseLocation;
        private System.Windows.Forms.Label labelDataAccessMethod;
        private System.Windows.Forms.ComboBox comboBoxDataAccessMethod;
        private System.Windows.Forms.ComboBox comboBoxDatabaseLocation;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripMenuItem viewDatabaseCacheToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem purgeDatabaseCacheToolStripMenuItem;

        /// <summary>
        /// Builds the form for a given tools config, application object, optional brand, execution
        /// mode and default path, and gets it ready to show a quote.
        /// </summary>
        public FormNewTestHarness(PKToolsConfig toolsConfig, ZALDETIA.ApplicationObject.clsApplicationObject brabeRenAppObject, 
            int? brandID, TestHarnessExecutionMode executionMode, string defaultPath)
        {

            // Runs first so that every designer control exists before the help provider and the
            // initialization helpers below touch the form.
            InitializeComponent();

            this.hpHelpProvider = new HelpProvider();
            // In WinForms the title-bar help button only shows when the minimize and maximize
            // boxes are turned off; otherwise F1 still opens the topic set here.
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);

            m_oToolsConfig = toolsConfig;
            // Runs before InitializeLineItemContol and Initialize, so the app object and
            // programming points are already in place when those two read them.
            InitializeApplicationObjectAndProgrammingPoints(brabeRenAppObject);
            m_iBrandID = brandID;
            m_eExexutionMode = executionMode;
            m_sDefaultPath = defaultPath;
            InitializeLineItemContol();
            // Called last, after the brand ID, execution mode and default path are stored, so it
            // can see all constructor inputs.
            Initialize();
        }

        private void NewItemButton_Click(object sender, System.EventArgs e)
        {
            // Insert is false, so the lines the configurator returns are added to the end of the
            // quote as window lines, with no quick code or import data.
            CreateNewLine(false, null, false, null, null);
        }

        private void InsertItemButton_Click(object sender, System.EventArgs e)
        {
            // Insert is true, so AfterNewItems places the new lines at the index of the selected
            // line instead of at the end.
            this.CreateNewLine(true, null, false, null, null);
        }

        private void EditItemButton_Click(object sender, System.EventArgs e)
        {
            // A null result means there is no line to act on, and the button does nothing. Delete
            // calls the same helper with a different second argument.
            clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, false, true);
            if (oLIM != null)
            {
                EditLineItem(oLIM);
            }
        }

        private void TouchQuoteAssessmentsButton_Click(object sender, EventArgs e)
        {
            // The class to load is always set to window here, and it is set on the object returned
            // by Clone rather than on the combo box item.
            ConfiguratorStructPP structConfigurator = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();
            structConfigurator.ClassToLoad = ConfiguratorClasses.ccWindow;

            // Assessments are refused when an override path is configured, and the method returns
            // before any brand lookup or dialog.
            if (!string.IsNullOrEmpty(m_oToolsConfig.OverrideBrabeRenPath))
            {
                MessageBox.Show(this, WeltaRia.PKTestHarness.Resources.Strings.AssessmentCannotRunFromSeparateFolder, this.Text);
                return;
            }

            Brand brand = null;
            Brand displayedBrand = (Brand)cboBrands.SelectedItem;
            // A brand with a real ID is used as it is. A displayed brand with ID -1 makes the code
            // search the list for a brand that defines nomenclature.
            if (displayedBrand.BrandID != -1)
            {
                brand = displayedBrand;
            }
            else
            {
                // The first match in list order wins. For example, with items [ID -1 entry, brand
                // A without nomenclature, brand B with nomenclature], B is chosen. If nothing
                // matches, brand stays null and the message below is shown.
                foreach (object cb in cboBrands.Items)
                {
                    Brand dataBrand = cb as Brand;
                    if (dataBrand != null && dataBrand.DefinesNomenclature)
                    {
                        brand = dataBrand;
                        break;
                    }
                }
            }

            if (brand != null)
            {
                // The assessments window gets the current quote, programming points, the window
                // configurator struct, the chosen brand, the data access mode and the compiled DLL
                // type as an int, along with this form and its handle.
                var quoteAssessments = new FormTouchQuoteAssessments();

                // Use PKTestHarness-specific configuration for FormTouchQuoteAssessments
                quoteAssessments.InitializeForPKTestHarness(
                    m_oAppObject,
                    this.oQuote,
                    this.m_oProgrammingPoints,
                    structConfigurator,
                    brand,
                    GetConfiguratorDataAccessMode(),
                    Convert.ToInt32(GetCompiledDLLType()),
                    this,
                    this.Handle);

                // The WinForms form is set as the parent of the WPF window before the modal
                // ShowDialog, so the dialog is owned by and stays over the harness.
                UIHelper.SetWPFWindowWithWinFormsParentWindow(quoteAssessments, this);
                quoteAssessments.ShowDialog();
                // The display is redrawn from the quote after the dialog closes, because the
                // assessments window was given the same quote object.
                DisplayQuote(true);
            }
            else
            {
                MessageBox.Show(this, WeltaRia.PKTestHarness.Resources.Strings.AssessmentRequiresNomenclatureBrand, this.Text);
            }
        }

        private void DeleteItemButton_Click(object sender, System.EventArgs e)
        {
            // The second argument differs from Edit and Copy. The line is only removed when the
            // user confirms with OK, and Cancel leaves the quote unchanged.
            clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, true, true);
            if (oLIM != null)
            {
                if (MessageBox.Show(this, WeltaRia.PKTestHarness.Resources.Strings.ConfirmDeleteLine, this.Text,
                    MessageBoxButtons.OKCancel) == DialogResult.OK)
                {
                    DeleteItem(oLIM);
                }
            }
        }

        private void CopyItemButton_Click(object sender, System.EventArgs e)
        {
            clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, false, true);
            if (oLIM != null)
            {
                // The wait cursor stays on for the length of the copy and is set back to default
                // once CopyItem returns.
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor;
                CopyItem(oLIM);
                System.Windows.Forms.Cursor.Current = Cursors.Default;
            }
        }

        private void PrefItemButton_Click(object sender, System.EventArgs e)
        {
            // The preferences dialog always uses the first configurator in the local list, not the
            // one selected in comboBoxPKVersion.
            ConfiguratorStruct oStructConfigurator = m_oAppObject.LocalDataAccess.GetAllConfigurators(false, false, false)[0];

            // Transaction-level preferences are edited for the current quote. Pricing, tax,
            // product group date and discount code visibility come from the app config, and the
            // customer list price code flag comes from this form.
            QuotePrefs qp = new QuotePrefs(m_oAppObject.LocalDataAccess, oStructConfigurator, PreferenceTypes.ptTransaction,
            oQuote, m_oAppObject.User, m_oAppObject.AppConfig.DiscountCodesVisible, m_bUseCustomerListPriceCodes, m_oAppObject.AppConfig.EnableGCCustomerTaxes,
            m_oAppObject.AppConfig.UseProductGroupDates, m_oAppObject.AppConfig.ShowPricingTabOnPreferencesForm, m_oAppObject.AppConfig, m_oAppObject, m_oProgrammingPoints);
            qp.ShowDialog();
            // A form shown with ShowDialog is not disposed when it closes, so it is disposed here.
            qp.Dispose();
        }

        private void DiscountButton_Click(object sender, System.EventArgs e)
        {
            // Works on a single line item rather than a line item master. The discount form is
            // given that item's discounts, pricing modifiers and list price, and the using block
            // disposes it.
            clsLineItem oLI = OnStartActionForSelectedLI(true);
            if (oLI != null)
            {
                using (FormDiscount frmDiscount = new FormDiscount(oLI.Discounts, oLI.PricingModifiers, oLI.ListPrice))
                {
                    frmDiscount.ShowDialog(this);
                }
            }
        }

        private void ManagedAccessoriesButton_Click(object sender, EventArgs e)
        {
            TormeVex.Quotation.clsLineItemMaster linemaster = null;
            // The form is built with the negation of the container's QuoteView flag.
            ZALDETIA.QuoteManagement.IManagedAccessories frm = CreateCustomManagedAccessoriesForm(Icon, oQuote, !lineItemMasterContainer.QuoteView, m_oAppObject);
            if (frm.ShowDialog() == DialogResult.OK)
            {
                // Only an OK result changes anything: the quote's accessories are replaced with
                // the form's result, marked dirty and applied through ManagedAccessoryHelpers
                // before the lines are reprocessed.
                oQuote.ManagedAccessories = frm.QuoteManagedAccessories();
                oQuote.ManagedAccessoriesDirty = true;
                ManagedAccessoryHelpers.SetMangedAccessories(oQuote);
                // When the quote has no lines the loop is skipped, and only the final DisplayQuote
                // runs.
                if (oQuote.LineItemMasterCount() > 0)
                {
                    //if we applied a managed accessory credit to the quote.. then we need to recalculate the margin and call the configurator for all windows that are applicable
                    for (var i = 0; i < oQuote.LineItemMasters.Count; i++)
                    {
                        linemaster = oQuote.LineItemMasters[i];
                        // Each line gets its own configurator, created for that line's brand and
                        // passed the line itself, using the currently selected configurator
                        // version.
                        IConfigurator oIConfigurator = CreateConfigurator((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem, linemaster.BrandID, false, linemaster, false);
                        int iLineItemMasterId = linemaster.ItemID;
                        var callConfiguratorParams = new CallConfiguratorCopyParams();
                        callConfiguratorParams.LineItemMaster = linemaster;
                        // The line goes to the configurator as a serialized
                        // CallConfiguratorCopyParams string. The configurator may rewrite the
                        // string in place, and the updated line is read back from it.
                        string strConfiguratorParams = callConfiguratorParams.GetSerialization();
                        bool handled = oIConfigurator.UpdateLineItemMasterForCopy(ref strConfiguratorParams);
                        var updateLineItemMasterForCopyResult = new CallConfiguratorCopyParams();
                        updateLineItemMasterForCopyResult.LoadSerialization(strConfiguratorParams);
                        linemaster = updateLineItemMasterForCopyResult.LineItemMaster;
                        // The line read back from the serialized result has its ItemID set again
                        // from the value saved before the call, so the quote still matches it by
                        // the same ID.
                        linemaster.ItemID = iLineItemMasterId;
                        // Release The Current Configurator ...
                        ReleaseConfigurator(ref oIConfigurator);
                        AfterReleaseConfigurator();
                        // The margin is recalculated only when the configurator reports it handled
                        // the copy update. Otherwise the line read back is still stored, with no
                        // margin change.
                        if (handled)
                        {
                            UpdateMargin(oQuote, linemaster);
                        }
                        //update this so when we call DisplayQuote, it will get the updated prices for the linemaster.
                        wpfLineItemControl.LineItemContainer.RefreshLineItemMaster(linemaster.LineItemMasterID);
                        oQuote.EditLineItemMaster(linemaster);
                        DisplayQuote(true);
                    }
                }
                // Runs even when there are no lines, so the display reflects the new accessory
                // settings.
                DisplayQuote(true);
            }
            // The accessories form is disposed whether the user clicked OK or cancelled.
            frm.Dispose();
        }

        private void GlobalChangeItemButton_ButtonClick()
        {
            // The plain button click runs global changes with all three options turned off.
            DoGlobalChanges(false, false, false);
        }

        private void menuItemUpdatePK_Click(object sender, EventArgs e)
        {
            // Updates the selected line without answering unanswered questions. The menu item
            // below passes true instead.
            UpdatePKClick(false);
        }

        private void menuItemUpdatePKAndAnswerUnanswered_Click(object sender, EventArgs e)
        {
            UpdatePKClick(true);
        }

        private void UpdatePKClick(bool answerUnansweredQuestions)
        {
            // With no selected line nothing happens and the cursor is not changed.
            clsLineItemMaster linemaster = OnStartActionForSelectedLIM(true, false, true);
            if (linemaster != null)
            {
                try
                {
                    // The try/finally puts the default cursor back even when UpdatePK throws.
                    Cursor.Current = Cursors.WaitCursor;
                    this.UpdatePK(linemaster, answerUnansweredQuestions);
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        /// <summary>
        /// Builds an empty line numbered from the quote's next line item master number, ready to
        /// hand to the configurator.
        /// </summary>
        private TormeVex.Quotation.clsLineItemMaster CreateLIMObjectForNewLine(
            TormeVex.Quotation.clsQuotation oQuote)
        {
            // The quantity starts at 1. CallConfiguratorOnQtyChange is false, so setting the
            // quantity here does not call the configurator again, and the unit configuration is
            // marked as loaded.
            return new TormeVex.Quotation.clsLineItemMaster(oQuote.NextLineItemMasterNumber)
            {
                IsUnitConfigurationLoaded = true,
                Quantity = 1.0f,
                CallConfiguratorOnQtyChange = false
            };
        }

        /// <summary>
        /// Only one of three configurator entry points is used. Name-value import wins when
        /// nameValueImport is given, even if a quick code is also passed; otherwise a null
        /// QuickCode uses the multi-line path, and any other quick code builds a single line. For
        /// example, QuickCode "X" with no import data goes to NewLineItemMasterFromQuickCode and
        /// gives a list of one line.
        /// </summary>
        private void CreateNewLine(bool Insert, string QuickCode, bool SunRoom = false, TouchQuoteParameters touchQuoteParams = null, FormNewTestHarness.NameValueImportParams nameValueImport = null)
        {
            // When the start check fails, the method returns before a line or a configurator is
            // created.
            if (!OnStartAction(true))
            {
                return;
            }

            IConfigurator iConfigurator = null;
            LineItemMasterList lLIMs = new LineItemMasterList();
            clsLineItemMaster oNewLIM = CreateLIMObjectForNewLine(oQuote);

            //get a new instance of our structconfigurator and set the class to load.
            ConfiguratorStructPP structConfigurator = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();
            // The class to load decides between sunroom and window, and AfterNewItems later stamps
            // the same class on every new line.
            if (SunRoom)
            {
                structConfigurator.ClassToLoad = ConfiguratorClasses.ccSunRoom;
            }
            else
            {
                structConfigurator.ClassToLoad = ConfiguratorClasses.ccWindow;
            }

            // When no brand is selected, -1 is passed to CreateConfigurator.
            int brandId = -1;
            if (cboBrands.SelectedIndex > -1)
            {
                brandId = ((TormeVex.Brands.Brand)cboBrands.SelectedItem).BrandID;
            }

            try
            {
                iConfigurator = CreateConfigurator(structConfigurator, brandId, false);
            }
            catch (MissingTestHarnessLocalDBException exMissingConfig)
            {
                MessageBox.Show(this, exMissingConfig.Message, this.Text);
                return;
            }
            // Minor line numbers given out by the configurator start from the quote's next line
            // item number.
            iConfigurator.NextMinorLineNumber = oQuote.NextLineItemNumber;
            // Changes for the test script create-line workflow are tracked. If initialization
            // returns null, the null-conditional leaves the serialized value null and the
            // processing step below is skipped.
            var userConfigurationChanges = ZALDETIA.GlobalChanges.UserConfigurationChangesSessionData.InitializeUserConfigurationChanges(UserConfigurationChangeWorkflows.TestScriptCreateLine,
                m_oAppObject, oQuote, false);
            iConfigurator.UserConfigurationChangesSerialized = userConfigurationChanges?.GetSerialization();

            var parameters = new ConfiguratorLineItemMasterParams();
            // Translation runs only when preferences are already present and the quoting
            // preferences require it.
            if (parameters.UpdatedPreferences != null && QuotingPreferences.CheckForTranslation)
            {
                parameters.UpdatedPreferences =
                    QuotingPreferences.TranslatePreferenceList(parameters.UpdatedPreferences, true);
            }

            bool handledByCustom;
            if (nameValueImport != null)
            {
                // Name-value import builds a single configuration, so multi-select is turned off
                // for this path.
                iConfigurator.AllowMultiSelect = false;

                var lineFromLineSerializationParams = new ConfiguratorLineItemMasterFromNameValuesParams(parameters);
                lineFromLineSerializationParams.ShowConfiguratorUI = nameValueImport.ShowUI;
                lineFromLineSerializationParams.LineItemMaster = oNewLIM;
                lineFromLineSerializationParams.LineItemMasterList = lLIMs;
                lineFromLineSerializationParams.LineData = nameValueImport.LineData;
                // The import parameters are serialized, the configurator may rewrite the string in
                // place, and the result is loaded back. A new line item master params object is
                // then built from it, so the preference flags checked at the end come from the
                // import result.
                string strConfiguratorParams = lineFromLineSerializationParams.GetSerialization();
                handledByCustom = iConfigurator.NewLineItemMasterFromNameValuePairs(ref strConfiguratorParams);
                lineFromLineSerializationParams.LoadSerialization(strConfiguratorParams);
                parameters = new ConfiguratorLineItemMasterParams(lineFromLineSerializationParams);
                lLIMs = parameters.LineItemMasterList;

                // The build log dialog is shown only when all three hold: the configurator UI was
                // shown, logging was enabled and the log is not empty.
                if (lineFromLineSerializationParams.ShowConfiguratorUI && lineFromLineSerializationParams.LineData.EnableLogging &&
                    !string.IsNullOrEmpty(lineFromLineSerializationParams.LineData.LogMessages))
                {
                    using (var dlg = new FormViewMyBuildLog(Icon, lineFromLineSerializationParams.LineData.LogMessages))
                    {
                        dlg.ShowDialog(this);
                    }
                }
            }
            else if (QuickCode == null)
            {
                // The multi-line path lets the configurator return several lines, and the list
                // read back from the parameters replaces lLIMs.
                iConfigurator.AllowMultiSelect = true;
                parameters.LineItemMaster = oNewLIM;
                parameters.LineItemMasterList = lLIMs;
                if (touchQuoteParams != null)
                {
                    // Touch quote parameters are added only when the caller supplies them;
                    // otherwise that field is left as it is.
                    parameters.TouchQuoteParametersSerialized = touchQuoteParams.GetSerialization();
                }

                string strConfiguratorParams = parameters.GetSerialization();
                handledByCustom = iConfigurator.NewLineItemMasterMulti(ref strConfiguratorParams);
                parameters.LoadSerialization(strConfiguratorParams);
                lLIMs = parameters.LineItemMasterList;
            }
            else
            {
                parameters.LineItemMaster = oNewLIM;
                parameters.QuickCode = QuickCode;
                string strConfiguratorParams = parameters.GetSerialization();
                handledByCustom = iConfigurator.NewLineItemMasterFromQuickCode(ref strConfiguratorParams);
                parameters.LoadSerialization(strConfiguratorParams);
                // The quick code path returns one line. The line read back from the parameters
                // replaces the one built locally and becomes the only entry in the list.
                oNewLIM = parameters.LineItemMaster;
                lLIMs.Add(oNewLIM);
            }

            // Changes are processed only when the configurator handled the request and sent back a
            // non-empty change string.
            if (handledByCustom && userConfigurationChanges != null
                && !string.IsNullOrEmpty(iConfigurator.UserConfigurationChangesSerialized))
            {
                userConfigurationChanges.LoadSerialization(iConfigurator.UserConfigurationChangesSerialized);
                ZALDETIA.GlobalChanges.UserConfigurationChangesSessionData.ProcessUserConfigurationChanges(userConfigurationChanges, m_oAppObject, oQuote);
            }

            // Release The Current Configurator ...
            ReleaseConfigurator(ref iConfigurator);
            AfterReleaseConfigurator();

            // When the configurator did not handle the request, no lines are added, but the
            // preference update below can still run.
            if (handledByCustom)
            {
                AfterNewItems(lLIMs, Insert, SunRoom);
            }

            // Preferences are written to the quote only when the configurator asked for an update
            // and supplied a list. The quote's preferences XML is then regenerated so it matches
            // the new list.
            if (parameters.UpdatePreferences && parameters.UpdatedPreferences != null && oQuote != null)
            {
                oQuote.ConfiguratorPreferences = parameters.UpdatedPreferences;

                // Regenerate the Quote preferences XML
                QuotePreferencesHelper.RegenerateQuotePreferencesXml(oQuote);
            }
        }

        /// <summary>
        /// Adds or inserts configurator results into the quote. Any line whose LineItemMasterID is
        /// already in the quote is skipped, and the lines are numbered again after each one is
        /// added.
        /// </summary>
        private void AfterNewItems(LineItemMasterList lLIMs, bool Insert, bool SunRoom)
        {
            // Stays 0 when inserting with no selected line, so inserted lines then go to index 0.
            int iLocation = 0;
            if (Insert)
            {
                clsLineItemMaster oLIM = FindSelectedLIM();
                if (oLIM != null)
                {
                    iLocation = oQuote.FindLineItemMasterIndex(oLIM);
                }
            }
            for (int i = 0; i < lLIMs.Count; i++)
            {
                clsLineItemMaster oLIM = lLIMs[i];
                if (!oQuote.LineItemMasters.ContainsID(oLIM.LineItemMasterID))
                {
                    if (SunRoom)
                    {
                        oLIM.ConfiguratorClass = TormeVex.ConfiguratorClasses.ccSunRoom;
                    }
                    else
                    {
                        oLIM.ConfiguratorClass = TormeVex.ConfiguratorClasses.ccWindow;
                    }
                    // Margin preferences are set on the line before its margin is calculated from
                    // them.
                    SetMarginPreferences(oQuote, oLIM);
                    UpdateMargin(oQuote, oLIM);
                    // Each inserted line takes the next index, so their order is kept. For
                    // example, with the selected line at index 3, two new lines go in at 3 and
                    // then 4. After each insert the whole quote is redrawn and the new line is
                    // selected.
                    if (Insert)
                    {
                        oQuote.InsertLineItemMaster(oLIM, iLocation);
                        oQuote.ResetLineItemMasterNumber();
                        DisplayQuote(true);
                        wpfLineItemControl.LineItemContainer.SelectLineItemMaster(oLIM);
                        iLocation++;
                    }
                    else
                    {
                        // Appended lines are added to the quote and to the control one at a time,
                        // without a full redraw.
                        oQuote.AddLineItemMaster(oLIM);
                        AddLineItem(oLIM);
                        oQuote.ResetLineItemMasterNumber();
                    }
                }
            }
        }

        /// <summary>
        /// Removes the line from the control first, then from the quote, numbers the remaining
        /// lines again and redraws the quote.
        /// </summary>
        private void DeleteItem(clsLineItemMaster oLIM)
        {
            wpfLineItemControl.LineItemContainer.DeleteLineItemMaster(oLIM);
            oQuote.DeleteLineItemMaster(oLIM);
            oQuote.ResetLineItemMasterNumber();
            DisplayQuote(true);
        }
    }
}
