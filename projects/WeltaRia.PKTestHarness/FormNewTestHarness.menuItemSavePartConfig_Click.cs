/*
 * Gives the test-harness form the ability to save the selected unit's configuration under a
 * part-number quick code, and it also sets the form up when it loads. The save path runs through
 * mode, brand and version checks, then a part-number prompt, a lookup of any existing quick-code
 * row and an insert or update of that row. Both database helpers pick the selected brand's
 * connection string when the brand can be found, and otherwise the tools configuration's default.
 * Margin updates wrap the application object's calculation with optional before and after
 * programming-point hooks. The load handler fills the combo boxes and the PK version list, sets
 * what is visible, and in QA-matrix mode runs the matrix and exits without showing the UI.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.ErrorManagement.Errors;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.Configurator;
using ZALDETIA.Controls;
using ZALDETIA.Controls.LineItemControl;
using ZALDETIA.ErrorHandler;
using ZALDETIA.IConfigurator;
using ZALDETIA.IDataAccess;
using ZALDETIA.IManagedAccessories;
using ZALDETIA.IManufacturer;
using ZALDETIA.IPOControl;
using WeltaRia.Controls.PropertyEditor;
using WeltaRia.EditProperties;
using WeltaRia.HouseComponents;
using WeltaRia.ProgrammingPoints;
using WeltaRia.PK.TouchQuote;
using WeltaRia.PKTestHarness.Properties;
using WeltaRia.PKTestHarness.Resources;
using WeltaRia.UpdatePK;
using WeltaRiaEditor;
using ZALDETIA.PKTesting;
using ZALDETIA.User;
using ZALDETIA.FENMERO.CommonUI.Controls;
using ZALDETIA.FENMERO.UnitConfigurationDataAccess;
using Microsoft.Win32;
using ParadigmPlus.ParadigmPlusDataAccess.ProductRender;
using TormeVex.ConfigurationHelper;
using System.Data;

namespace WeltaRia.PKTestHarness
{
	public partial class FormNewTestHarness : System.Windows.Forms.Form
	{
    /// <summary>
    /// The guards run in order and each one ends the action: local SQL or XML modes are refused
    /// with a message, then the all-brands check, then the version check, which blocks only when
    /// validation is set as a hard warning. After that the user can still stop it by cancelling the
    /// LIM selection, leaving the part number empty, or declining to overwrite.
    /// </summary>
    private void menuItemSavePartConfig_Click(object sender, EventArgs e)
    {
      if (this.GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.LocalSQLDatabase || this.GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.LocalXMLFile)
      {
        MessageBox.Show((IWin32Window) this, Strings.NotAllowedForLocalMode, this.Text);
      }
      else if (this.RestrictActionIfCurrentBrandIsAllBrandsEntry())
      {
      }
      else if (!this.CurrentBrandIsValidVersion(false) && this.m_oToolsConfig.VersionValidationIsHardWarning)
      {
        // Reached only when the brand's version check fails and the tools configuration treats
        // that as a hard warning; with a soft warning the save goes ahead.
        PKToolsVersionValidation.DisplayBrandErrorMessage((Brand) this.cboBrands.SelectedItem, this.Text, Strings.VersionMismatchMessageWithBothVersions, Strings.VersionMismatchMessageWithoutCatalogVersion);
      }
      else
      {
        // A null result means there is no usable line item master for the action, so nothing is
        // saved.
        clsLineItemMaster oLIM = this.OnStartActionForSelectedLIM(true, false, false);
        if (oLIM == null)
          return;
        // Null comes from a cancelled dialog and an empty string from a blank entry, and both end
        // the action.
        string PNum = this.PromptForPartNumber(true);
        if (PNum == null || PNum.Length == 0)
          return;
        string quickCode = this.PartNumber2QuickCode(PNum);
        // Guid.Empty means no row has this quick code yet; any other value is the ID of the row
        // that the save will overwrite.
        Guid quickCodeB = this.FindConfQuickCode(quickCode, oLIM.BrandID);
        // Confirmation is asked only when a row already exists, so a new part number is saved
        // without a prompt.
        if (quickCodeB != Guid.Empty && MessageBox.Show((IWin32Window) this, string.Format(Strings.OverwritePartConfiguration, (object) PNum), this.Text, MessageBoxButtons.YesNo) == DialogResult.No)
          return;
        // Passing the found ID updates that row; passing Guid.Empty makes SaveConfQuickCode create
        // a new ID and insert a row.
        this.SaveConfQuickCode(quickCodeB, quickCode, oLIM.UnitConfiguration, oLIM.BrandID);
      }
    }

    /// <summary>
    /// Turns a part number into the quick-code key by adding a fixed prefix, for example "12345"
    /// becomes "Part#12345", so the lookup and the save use the same key.
    /// </summary>
    private string PartNumber2QuickCode(string PNum)
    {
      return "Part#" + PNum;
    }

    /// <summary>
    /// Returns the entered part number, or null when the dialog is closed without OK; ForSave is
    /// passed on to the prompt form.
    /// </summary>
    private string PromptForPartNumber(bool ForSave)
    {
      string str = (string) null;
      FormPartNumberPrompt formPartNumberPrompt = new FormPartNumberPrompt(ForSave);
      if (formPartNumberPrompt.ShowDialog() == DialogResult.OK)
        str = formPartNumberPrompt.PartNumber;
      return str;
    }

    /// <summary>
    /// Looks up the ID of the FullyConfiguredQuickCodes row that matches QuickCode and returns
    /// Guid.Empty when there is none. If several rows match, the first one the query returns is
    /// used.
    /// </summary>
    private Guid FindConfQuickCode(string QuickCode, int iBrandID)
    {
      Guid empty = Guid.Empty;
      string connectionString = this.m_oToolsConfig.ParadigmPlusConnectionString;
      Brand byBrandId = (Brand) null;
      // m_lBrands may be null, and the brand may be missing from it; in both cases the default
      // connection string is kept.
      if (this.m_lBrands != null)
        byBrandId = this.m_lBrands.Find(iBrandID);
      if (byBrandId != null)
        connectionString = byBrandId.SqlConnectionString;
      using SqlConnection selectConnection = new SqlConnection(connectionString);
      // The using declaration disposes the connection when the method returns, including on an
      // exception; the explicit Close is for the normal path.
      selectConnection.Open();
      SqlCommand selectCommand = new SqlCommand("SELECT ID FROM FullyConfiguredQuickCodes WHERE QuickCode = @QuickCode", selectConnection);
      selectCommand.CommandType = CommandType.Text;
      // A null quick code is sent as DBNull, so the equality test matches no row and the result is
      // Guid.Empty.
      selectCommand.Parameters.AddWithValue("@QuickCode", (object) QuickCode ?? DBNull.Value);
      SqlDataAdapter sqlDataAdapter = new SqlDataAdapter(selectCommand);
      DataSet dataSet = new DataSet();
      sqlDataAdapter.Fill(dataSet, "FullyConfiguredQuickCodes");
      // The table at index 0 is the one Fill created under the name FullyConfiguredQuickCodes.
      if (dataSet.Tables[0].Rows.Count > 0)
        empty = (Guid) dataSet.Tables[0].Rows[0]["ID"];
      selectConnection.Close();
      return empty;
    }

    /// <summary>
    /// Inserts or updates a single FullyConfiguredQuickCodes row keyed by ID, writing its quick
    /// code and configuration XML. The row is read first so that the data adapter can decide
    /// between an INSERT and an UPDATE when it saves.
    /// </summary>
    private void SaveConfQuickCode(Guid ID, string QuickCode, string ConfigXML, int iBrandID)
    {
      // An empty ID means the caller found no existing row, so a fresh GUID becomes the new row's
      // key.
      if (ID.Equals(Guid.Empty))
        ID = Guid.NewGuid();
      string connectionString = this.m_oToolsConfig.ParadigmPlusConnectionString;
      Brand byBrandId = (Brand) null;
      if (this.m_lBrands != null)
        byBrandId = this.m_lBrands.Find(iBrandID);
      if (byBrandId != null)
        connectionString = byBrandId.SqlConnectionString;
      using SqlConnection updateConnection = new SqlConnection(connectionString);
      updateConnection.Open();
      // Selecting all columns by ID gives the command builder the table's schema, and it gives the
      // adapter either nothing, which leads to an insert, or the row to change.
      SqlCommand selectCommand = new SqlCommand("SELECT * FROM FullyConfiguredQuickCodes WHERE ID = @ID", updateConnection);
      selectCommand.CommandType = CommandType.Text;
      selectCommand.Parameters.AddWithValue("@ID", ID);
      SqlDataAdapter sqlDataAdapter = new SqlDataAdapter(selectCommand);
      DataSet dataSet = new DataSet();
      sqlDataAdapter.Fill(dataSet, "FullyConfiguredQuickCodes");
      DataTable table = dataSet.Tables[0];
      DataRow row;
      bool flag;
      // flag records that the row is new, so it is added to the table only after its fields are
      // set; a row that was loaded is already in the table and is only modified.
      if (table.Rows.Count == 0)
      {
        row = table.NewRow();
        flag = true;
      }
      else
      {
        row = table.Rows[0];
        flag = false;
      }
      row["ID"] = (object) ID;
      row["QuickCode"] = (object) QuickCode;
      row["XML"] = (object) ConfigXML;
      if (flag)
        table.Rows.Add(row);
      // The builder attaches itself to the adapter through its constructor, so Update can generate
      // INSERT and UPDATE commands from the select command; the reference itself is not needed.
      new SqlCommandBuilder(sqlDataAdapter);
      // Update sends only the rows whose state changed: an added row becomes an INSERT and a
      // modified row becomes an UPDATE.
      sqlDataAdapter.Update(dataSet, "FullyConfiguredQuickCodes");
      updateConnection.Close();
    }

    /// <summary>
    /// Recalculates the margin for each line item master in the quote, one at a time and in list
    /// order.
    /// </summary>
    private void UpdateMargin(clsQuotation oQuote)
    {
      for (int index = 0; index < oQuote.LineItemMasters.Count; ++index)
        this.UpdateMargin(oQuote, oQuote.LineItemMasters[index]);
    }

    /// <summary>
    /// Does nothing when there is no application object. The programming-point hooks are optional,
    /// so the margin calculation runs even when m_oProgrammingPoints is null.
    /// </summary>
    private void UpdateMargin(clsQuotation quote, clsLineItemMaster lineItemMaster)
    {
      if (this.m_oAppObject == null)
        return;
      // The before hook gets a context marked as LineItemMaster with no single line item, so it
      // applies to the whole master.
      if (this.m_oProgrammingPoints != null)
      {
        BeforeUpdateMarginParameters context = new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItemMaster, oQuote, lineItemMaster, (clsLineItem) null, this.m_oAppObject);
        this.m_oProgrammingPoints.BeforeUpdateMargin(context);
      }
      // The final argument decides whether customer list price codes are used, based on the
      // quote's client.
      this.m_oAppObject.UpdateMarginFromQuote(lineItemMaster, quote, true, this.m_oAppObject.UseCustomerListPriceCodes(oQuote.ClientID));
      // With no programming points there is no after hook, so the method ends here.
      if (this.m_oProgrammingPoints == null)
        return;
      AfterUpdateMarginParameters context1 = new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItemMaster, oQuote, lineItemMaster, (clsLineItem) null, this.m_oAppObject);
      this.m_oProgrammingPoints.AfterUpdateMargin(context1);
    }
		/// <summary>
		/// Startup wiring. The order matters: the quote's brands and preferences are fixed first,
		/// then the line item control is set up with that quote, then the users, the buttons and
		/// the PK versions are loaded, and QA-matrix mode runs last because it exits the
		/// application.
		/// </summary>
		private void FormNewTestHarness_Load(object sender, System.EventArgs e)
		{
            // Translation checking is switched on only when an application object exists and its
            // configuration asks for it; otherwise it is false.
            QuotingPreferences.CheckForTranslation = this.m_oAppObject is not null ? this.m_oAppObject.AppConfig.CheckForTranslatedPrefsGlobalChanges : false;
            if (QuotingPreferences.CheckForTranslation is true)
            {
                QuotingPreferences.PrefsTranslationXml = this.m_oAppObject?.GetTranslationXml(true);
                QuotingPreferences.GCsTranslationXml = this.m_oAppObject?.GetTranslationXml(false);
                // The quote's configurator preferences are replaced by their translated list only
                // when both the quote and the list exist.
                if (oQuote is not null && oQuote.ConfiguratorPreferences is not null)
                {
                    oQuote.ConfiguratorPreferences = QuotingPreferences.TranslatePreferenceList(oQuote.ConfiguratorPreferences, true);
                }
            }
            
            // For local mode we're testing the "Load local" button. The user defaults to be allowed to 
            // view all brands, we don't want this filtering to happen. So we set the quote BrandsAllowed to
            // the value of the user instead of not allowing all brands based on m_bAllBrandsAllowed
            if (m_bAllBrandsAllowed == false)
            {
                // This restriction uses m_bAllBrandsAllowed as it stands at this point, which is
                // before CheckIfAllBrandsAllowed can clear it further down.
                oQuote.BrandsAllowed = m_oLoggedInUser.BrandIDs;
            }

            PopulatePriceBookComboBox();
			
            SetupLineItemControl();
            // The first client entry is a "no client" placeholder with an empty ID; LoadClients
            // keeps it at index 0 and removes everything after it.
            NameValue.NameGUID oGUID = new NameValue.NameGUID();
			oGUID.ID =  Guid.Empty;
			oGUID.Name = Strings.NoClient;
			comboBoxClient.Items.Clear();
			comboBoxClient.Items.Add(oGUID);
			// Searching clients needs a remote SQL connection, so the button is disabled without
			// an application object or without that access.
			if ((m_oAppObject == null || m_oAppObject.RemoteDataAccessSQL == null) )
			    buttonClientSearch.Enabled = false; // Can't search remote no remote connection
			
			// The default user is always item 0 and takes the logged-in user's brand IDs, so
			// choosing it cannot widen the brands that are visible.
			clsUser oUser = GetDefaultUser();
			oUser.BrandIDs = m_oLoggedInUser.BrandIDs;
			comboBoxUser.Items.Clear();
			comboBoxUser.Items.Add(oUser);
			if (m_oAppObject != null)
			{
				comboBoxUser.Items.Add(m_oLoggedInUser);// AdminAccess user allows access to testharness
				// With an application object, the logged-in user is item 1 and starts selected;
				// without one, only the default user at index 0 is offered.
				comboBoxUser.SelectedIndex = 1;
				m_oSelectedUser = m_oLoggedInUser;
                // If lock down is true, check if the user is allowed to view all brands. If not, disable
                // the user so that they can't select a different user to view other unallowed brands.
                if (m_oToolsConfig.LockDownUserInTestHarness && m_oToolsConfig.EnableBrands && m_oToolsConfig.EnableBrandFiltering)
                {
                    CheckIfAllBrandsAllowed(m_oAppObject);
                    if (m_bAllBrandsAllowed == false)
                    {
                        comboBoxUser.Enabled = false;
                    }
                }
			}
			else
				comboBoxUser.SelectedIndex = 0;
			
			// The PK test needs an application object and remote mode, while the QA matrix and
			// nomenclature search need only remote mode.
			menuItemPKTest.Enabled = m_oAppObject != null && !m_oLoggedInUser.LocalMode;
			menuItemQAMatrix.Enabled = !m_oLoggedInUser.LocalMode;
            menuItemNomenclatureSearchData.Enabled = !m_oLoggedInUser.LocalMode;

            // The TouchQuote assessments button appears if either configuration flag is set; its
            // custom text and image are applied only when they are configured.
            var showTouchQuoteAssessments = m_oAppObject != null && (m_oAppObject.AppConfig.UseTouchQuoteAssessmentsInBraberen || m_oAppObject.AppConfig.UseTouchQuoteForWindowsApplication);
            TouchQuoteAssessmentsButton.Visible = showTouchQuoteAssessments;
            if (showTouchQuoteAssessments)
            {
                if (m_oAppObject.AppConfig.TouchQuoteLineItemsTabButtonText is not null)
                {
                    TouchQuoteAssessmentsButton.Text = m_oAppObject.AppConfig.TouchQuoteLineItemsTabButtonText;
                }
                if (!string.IsNullOrEmpty(m_oAppObject.AppConfig.TouchQuoteLineItemsTabButtonImage))
                {
                    try
                    {
                        // The image path is relative to the application folder; a missing or
                        // unreadable file leaves the button's current image in place.
                        TouchQuoteAssessmentsButton.Image = Image.FromFile(Path.Combine(Application.StartupPath, m_oAppObject.AppConfig.TouchQuoteLineItemsTabButtonImage));
                    }
                    catch
                    {
                        // Don't care
                    }
                }
            }

            // We want to make sure we pick the 'remote' measurement types. That's consistency with what PU does.
            UnitTestHelperRoutines.GetMeasurementTypes(m_oToolsConfig, m_oAppObject, out iBackendType, out iDisplayType);

            // Without an application object, both optional toolbar buttons are hidden. Build More
            // appears either through the configuration or through a security right.
            if (m_oAppObject != null)
			{
                ManagedAccessoriesButton.Visible = m_oAppObject.AppConfig.EnableManagedAccessories;
				toolStripButtonBuildMore.Visible = m_oAppObject.AppConfig.ShowBuildMore || m_oLoggedInUser.ValidateSecurity("ShowBuildMore");
			}
			else
			{
                ManagedAccessoriesButton.Visible = false;
				toolStripButtonBuildMore.Visible = false;
			}

            // The menu text override is used only when it is not empty; visibility depends only on
            // the user's security right.
            if (m_oAppObject != null)
            {
                if (!string.IsNullOrEmpty(m_oAppObject.AppConfig.GlobalChangesProductSearchMenuText))
                {
                    menuItemGCProductSearch.Text = m_oAppObject.AppConfig.GlobalChangesProductSearchMenuText;
                }
                menuItemGCProductSearch.Visible = m_oLoggedInUser.ValidateSecurity("AllowGlobalChangesProductSearch");
            }
            else
            {
                GlobalChangeItemButton.Enabled = false;
            }

            mnuQuestionSnapshots.Visible = m_oToolsConfig.ShowQuestionSnapshots;
            // These calls depend on the controls, users and brands set above, so they must stay
            // after them.
            DisplayQuote(true);
			LoadPKVersions();
            LoadConfiguratorContextItems();
            UpdateNewAndInsertButtons();
			UpdatePKCacheStatus();
			HideUntranslatedMenuOptionsIfNeeded();
			InitializeForTestMode();

			// Run the QA matrix if we're in mode and quit
			if (m_eExexutionMode == TestHarnessExecutionMode.QAMatrix)
			{
				// Don't show the UI
				Visible = false;
				// A null brand ID is passed as 0. Application.Exit comes straight after, so in
				// this mode the form is never shown to the user.
				RunQAMatrix(m_iBrandID == null ? 0 : m_iBrandID.Value, m_sDefaultPath);
				Application.Exit();
			}
		}

        /// <summary>
        /// Clears m_bAllBrandsAllowed as soon as any brand is found that the application user may
        /// not see. It never sets the flag to true, so its starting value comes from elsewhere, and
        /// it does nothing when brand filtering is off or there is no data access.
        /// </summary>
        private void CheckIfAllBrandsAllowed(ApplicationObject.clsApplicationObject oAppObject)
        {
            // check if brands exist that the logged in user is not allowed to view
			if (m_oToolsConfig.EnableBrands && m_oToolsConfig.EnableBrandFiltering && oAppObject.DataAccess is not null)
			{
				// The list is loaded with the argument true, and it is compared against the user's
				// BrandIDs one brand at a time.
				IList<CPBrand> allBrands = oAppObject.DataAccess.GetAllBrands(true);
				foreach (CPBrand brand in allBrands)
				{
					// A single brand the user lacks is enough, so the loop stops at the first one.
					if(oAppObject.User.BrandIDs.Contains(brand.BrandID) == false)
					{
						m_bAllBrandsAllowed = false;
						break;
					}
				}
			}
        }

        /// <summary>
        /// Switches between plain New and Insert buttons and the drop-down versions of them.
        /// </summary>
        private void UpdateNewAndInsertButtons()
        {
            // We'll show drop down items for sunroom when the room configurator is enabled.
            var showDropDowns = m_oToolsConfig.EnableRoomConfigurator;
            // TouchQuote options are hidden when there is no user-data connection string or when
            // untranslated menu options must be hidden.
            var hideTouchQuoteOptions = string.IsNullOrEmpty(m_oToolsConfig.PPlusUserDataConnectionString) || ShouldHideUntranslatedMenuOptions();
            if (showDropDowns)
            {
                NewItemButton.Visible = false;
                InsertItemButton.Visible = false;
                tsbtnNewDropDown.Visible = true;
                tsbtnInsertDropDown.Visible = true;
                touchQuoteLineToolStripMenuItem.Visible = !hideTouchQuoteOptions;
                InsertTouchQuoteLineToolStripMenuItem.Visible = !hideTouchQuoteOptions;
                menuItemNewSunroom.Visible = true;
                menuItemInsertSunroom.Visible = true;
            }
            else
            {
                // Without the room configurator, exactly one pair is visible: the plain buttons
                // when TouchQuote options are hidden, and the drop-downs, which hold the
                // TouchQuote item, when they are not.
                NewItemButton.Visible = hideTouchQuoteOptions;
                InsertItemButton.Visible = hideTouchQuoteOptions;
                tsbtnNewDropDown.Visible = !hideTouchQuoteOptions;
                tsbtnInsertDropDown.Visible = !hideTouchQuoteOptions;
                touchQuoteLineToolStripMenuItem.Visible = !hideTouchQuoteOptions;
                menuItemNewSunroom.Visible = false;
                menuItemInsertSunroom.Visible = false;
            }

        }
        /// <summary>
        /// Adds price books to the combo box without clearing it first, so calling it twice would
        /// list every book twice; nothing is added when there is no data access.
        /// </summary>
        private void PopulatePriceBookComboBox()
        {
            if (m_oAppObject is not null && m_oAppObject.DataAccess is not null)
            {
                // Price books are fetched with an empty GUID and today's date.
                foreach (clsPriceBook pb in m_oAppObject.DataAccess.GetPriceBooks(true, Guid.Empty, DateTime.Today))
                {
                    comboBoxPriceBook.Items.Add(pb);
                }
            }
        }

		/// <summary>
		/// Shows the drawing hash for the selected line item master in a modal dialog, and disposes
		/// the dialog when it closes.
		/// </summary>
		private void menuItemDrawingHashCode_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, true, true);
			if (oLIM == null)
				return;
			// The HashCodeTypes value is the only difference from menuItemFullHash_Click, which
			// shows the unit hash instead.
			using (FormViewUnitHash frm = new FormViewUnitHash(oLIM, HashCodeTypes.Drawing))
			{
				frm.Icon = this.Icon;
				frm.ShowDialog(this);
			}

		}
		/// <summary>
		/// Same flow as the drawing-hash handler, but it passes HashCodeTypes.Unit.
		/// </summary>
		private void menuItemFullHash_Click(object sender, System.EventArgs e)
		{
			clsLineItemMaster oLIM = OnStartActionForSelectedLIM(true, true, true);
			if (oLIM == null)
				return;
			using (FormViewUnitHash frm = new FormViewUnitHash(oLIM, HashCodeTypes.Unit))
			{
				frm.Icon = this.Icon;
				frm.ShowDialog(this);
			}
        }

        // Configure the LineItemControl and LineItemMasterContainer we are using
        private void SetupLineItemControl()
        {
            // Set up the line item control for use.
            LineItemControlSettings settings = new LineItemControlSettings(m_oAppObject, oQuote);
            // These settings fix the harness's grid behaviour: prices cannot be edited, custom
            // prices are hidden, comments have no length limit (0), and a quote with zero lines is
            // not reported as an error.
            settings.ProgrammingPoints = m_oProgrammingPoints;
            settings.LeadTimeVisible = true;
            settings.CommentVisible = true;
            settings.EditDlrPrice = false;
            settings.EditCtrPrice = false;
            settings.DlrCustomPriceVisible = false;
            settings.CtrCustomPriceVisible = false;
            settings.EditCustomLIQuantity = false;
            settings.PKVersionVisible = true;
            settings.Configurators = GetDummyConfigurators();
            settings.ColorUserEnteredParts = true;
            settings.QuantityColor = Color.White;
            settings.CommentHeaderName = m_oAppObject.AppConfig.CommentRoomFieldTitle;
            settings.MaxCommentLength = 0;
            settings.ShowFirstLIOnly = m_oToolsConfig.EnablePOTab;
            settings.UseWireFrameForImage = m_oAppObject.AppConfig.UseWireFrameForCartLineImages;
            settings.ZeroLinesIsNotAnError = true;

            // Pricing flags are set on the master container before the WPF line item container is
            // initialized with the same settings object.
            this.lineItemMasterContainer.SetPricingFlags(settings);
            this.wpfLineItemControl.LineItemContainer.Initialize(settings, false, true, false);
            this.lineItemMasterContainer.Initialize(this.CreateLineItemMasterContainerSettings(oQuote));
            // The event handlers are attached after Initialize, so the control is fully set up
            // before any of them can run.
            this.wpfLineItemControl.LineItemContainer.LineItemDoubleClick += LineItemContainer_LineItemDoubleClick;

            // Line item event handlers
            this.lineItemMasterContainer.ShowHideTotalDlrPrice += new System.EventHandler(this.lineItemMasterContainer_ShowHideTotalDlrPrice);
            this.lineItemMasterContainer.DisplayQuote += new ZALDETIA.Controls.LineItemControl.LineItemMasterContainer.OnDisplayQuote(this.lineItemMasterContainer_DisplayQuote);
            this.lineItemMasterContainer.LineItemViewChanged += new ZALDETIA.Controls.LineItemControl.LineItemMasterContainer.OnLineItemViewChanged(this.lineItemMasterContainer_LineItemViewChanged);
            
			// The PO line control may not exist; only when it does is it initialized and its
			// update event connected.
			if (lineItemMasterContainer.LineItemControlPO != null)
			{

                lineItemMasterContainer.LineItemControlPO.Initialize(false, null, true, true, m_oAppObject, m_oProgrammingPoints, null);

                lineItemMasterContainer.LineItemControlPO.OnUpdateLineItemMaster += LineItemControlPO_OnUpdateLineItemMaster;
			}


			//Force the initial width so that there's no delay when viewing the first line
			((Control)this.lineItemMasterContainer.LineItemControl).Visible = true;
        }

        /// <summary>
        /// Ignores the master and line item passed in and edits the one selected through
        /// OnStartActionForSelectedLIM, doing nothing when that returns null.
        /// </summary>
        private void LineItemContainer_LineItemDoubleClick(clsLineItemMaster lineitemMaster, clsLineItem lineItem)
        {
            var selectedLI = OnStartActionForSelectedLIM(true, false, true);
            if (selectedLI is not null)
                EditLineItem(selectedLI);
        }

        /// <summary>
        /// Builds the master container settings for the given quote: pricing, custom tax, freight
        /// and misc columns are always on, and every PO-related switch follows EnablePOTab.
        /// </summary>
        private ProgrammingPoints.LineItemMasterContainerSettings CreateLineItemMasterContainerSettings(clsQuotation quote)
		{
			ProgrammingPoints.LineItemMasterContainerSettings settings = new ProgrammingPoints.LineItemMasterContainerSettings(m_oAppObject, quote);

            settings.ShowCustomDealerPrice = true;
            settings.ShowCustomCustomerPrice = true;
            settings.ShowCashDeposit = true;
            settings.ShowDealerPrice = true;
            settings.ShowCalculateCost = true;
            settings.ShowDealerCustomPricing = true;
            settings.EditDealerCustomPricing = true;
            settings.TwoStepUser = false;

            settings.ShowDealerCustomTax = true;
            settings.ShowDealerCustomFreight = true;
            settings.ShowDealerCustomMisc = true;
            settings.ShowPricingTotalsOnLineItemsTab = true;

            // The PO control's assembly, class and path come from the tools configuration and are
            // used for the PO view.
            settings.EnablePOFunctionality = this.m_oToolsConfig.EnablePOTab;
            settings.QuoteViewAllowed = true;
            settings.POViewAllowed = this.m_oToolsConfig.EnablePOTab;
            settings.POViewAllowedLimited = this.m_oToolsConfig.EnablePOTab;
            settings.ShowPOViewAdmin = this.m_oToolsConfig.EnablePOTab;
            settings.POControlAssemblyName = this.m_oToolsConfig.POLineControlAssembly;
            settings.POControlClassName = this.m_oToolsConfig.POLineControlClass;
            settings.POControlAssemblyPath = this.m_oToolsConfig.POLineControlAssemblyPath;

            settings.ShowCustomerCustomFreight = true;
            settings.ShowCustomerCustomLabor = true;
            settings.ShowCustomerCustomTax = true;

            settings.ProgrammingPoints = m_oProgrammingPoints;

            return settings;
		}

		/// <summary>
		/// Runs the selected line item master through the configurator's copy update, then writes
		/// the result back into the quote. The serialization round trip means lim afterwards is a
		/// new object built from the returned XML.
		/// </summary>
		private void LineItemControlPO_OnUpdateLineItemMaster(	Guid lineItemMasterID , Guid lineItemID)
		{			
			TormeVex.Quotation.clsLineItemMaster lim = FindSelectedLIM();			
			oQuote.FindLineItemMasterIndex(lim);
			// The configurator is created for the PK version chosen in the combo box and for the
			// master's brand.
			IConfigurator configurator = CreateConfigurator((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem, lim.BrandID, false, lim, false);
            int currentItemID = lim.ItemID;

			string inputXmlString = null;

			//Setup input parameters
			CallConfiguratorCopyParams inputParams = new CallConfiguratorCopyParams();
			inputParams.LineItemMaster = lim;
			// The master is serialized to XML because the configurator's copy update works on that
			// string and overwrites it in place.
			inputXmlString = inputParams.GetSerialization();

			// rtn reports whether the update succeeded; the string is deserialized whether or not
			// it did.
			bool rtn  = configurator.UpdateLineItemMasterForCopy(ref inputXmlString);

			CallConfiguratorCopyParams outputParams = new CallConfiguratorCopyParams();
			// Loading the returned XML produces a new line item master object in place of the one
			// that was sent.
			outputParams.LoadSerialization(inputXmlString);

			lim = outputParams.LineItemMaster;
 
            // Preserve the ItemID
            lim.ItemID = currentItemID;

            // The configurator is released before margins and display are refreshed, and the
            // after-release step runs straight after.
            ReleaseConfigurator(ref configurator);
            this.AfterReleaseConfigurator();
            // Margins are recalculated only after a successful update.
            if (rtn == true)
                UpdateMargin(oQuote, lim);

            // The grid row is refreshed by ID, the quote's master is replaced, and the whole quote
            // is redisplayed.
            wpfLineItemControl.LineItemContainer.RefreshLineItemMaster(lineItemMasterID);
            oQuote.EditLineItemMaster(lim);
            DisplayQuote(true);
        }
		
		
		
		/// <summary>
		/// A change of view can change which toolbar actions apply, so the buttons are updated
		/// again.
		/// </summary>
		private void lineItemMasterContainer_LineItemViewChanged()
		{
			UpdateToolbarButtons();
		}
		
		
		
		
		
		
		/// <summary>
		/// Creates the working quote, copies the user's default preferences onto it and fills the
		/// data-access combo boxes. The unit configuration data access it sets is local or remote
		/// depending on the user's mode.
		/// </summary>
		private void Initialize()
		{
			// The quote must exist before the preference copy, because the client preferences are
			// read for its ClientID.
			oQuote = new clsQuotation(new PersonalInfoTag());
			
			// copy over default user preferences to the quote
			QuotePreferencesHelper.CopyUserPreferencesToQuote(oQuote, m_oAppObject.User.TwoStepMarkupAmt, m_oAppObject.User.TwoStepMarkupPct, m_oAppObject.DataAccess.GetClientPreferences(oQuote.ClientID), m_oAppObject);
			
			AppConfig = new ParadigmPlusAppConfig(string.Empty);			
			// Direct, Messaging and XML are added in that order, and Direct at index 0 starts
			// selected.
			comboBoxDataAccessMethod.Items.Add( new EnumUIWrapper<PKDataMethods>(PKDataMethods.Direct, Strings.ResourceManager) );
			comboBoxDataAccessMethod.Items.Add( new EnumUIWrapper<PKDataMethods>(PKDataMethods.Messaging, Strings.ResourceManager) );
			comboBoxDataAccessMethod.Items.Add( new EnumUIWrapper<PKDataMethods>(PKDataMethods.XML, Strings.ResourceManager) );
			comboBoxDataAccessMethod.SelectedIndex = 0;
			// Local mode offers only the local SQL database, selected at index 0, and hides the
			// unit test templates menu.
			if (m_oLoggedInUser.LocalMode)
			{
				comboBoxDatabaseLocation.Items.Add( new EnumUIWrapper<ConfiguratorDataAccessModes>(ConfiguratorDataAccessModes.LocalSQLDatabase, Strings.ResourceManager) );				
				comboBoxDatabaseLocation.SelectedIndex = 0;
				tsmnuUnitTestTemplates.Visible = false;
			}
			else
			{
				comboBoxDatabaseLocation.Items.Add( new EnumUIWrapper<ConfiguratorDataAccessModes>(ConfiguratorDataAccessModes.LocalSQLDatabase, Strings.ResourceManager) );
				comboBoxDatabaseLocation.Items.Add( new EnumUIWrapper<ConfiguratorDataAccessModes>(ConfiguratorDataAccessModes.LocalXMLFile, Strings.ResourceManager) );
				comboBoxDatabaseLocation.Items.Add( new EnumUIWrapper<ConfiguratorDataAccessModes>(ConfiguratorDataAccessModes.RemoteSQLServer, Strings.ResourceManager) );
				comboBoxDatabaseLocation.Items.Add( new EnumUIWrapper<ConfiguratorDataAccessModes>(ConfiguratorDataAccessModes.USStandard, Strings.ResourceManager) );
				// In remote mode the four entries are in the order local SQL, local XML, remote
				// SQL server and US standard, so index 2 selects the remote SQL server.
				comboBoxDatabaseLocation.SelectedIndex = 2;
			}
			dtEffectiveDate.Value = DateTime.Today;
			dtMarkupDate.Value = DateTime.Today;
			alDiscounts = new NameValue.clsNamefValueList();
			stCtrCustomPrice = new CtrCustomPrice();
			stDlrCustomPrice = new DlrCustomPrice();
			// Local mode points line item masters at the local database path through a static
			// property; otherwise the application object creates the remote data access.
			if (m_oLoggedInUser.LocalMode)
				//initialize path in unitconifurationDA in local mode only
                clsLineItemMaster.UnitConfigurationDataAccess = new LocalUnitConfigurationDataAccess(new LocalUnitConfigurationDataAccessConfiguration(m_oAppObject.AppConfig.LocalBrabeRenDatabase, m_oAppObject.AppConfig.EnablePOFunctionality));
			else
				// Unit Configurator Data Access Assembly
				m_oAppObject.CreateRemoteUnitConfigurationDataAccess(true);
		}
		/// <summary>
		/// Fills the PK version combo box in a fixed order: the test version first, then hotfix
		/// folders, then the versions stored in the database. The index of the last test entry is
		/// recorded between the second and third steps.
		/// </summary>
		private void LoadPKVersions()
		{
			ConfiguratorStructPP.DisplayFormatForHotfixVersion = Strings.DisplayFormatForHotfixVersion;
			ConfiguratorStructPP.DisplayFormatForTestVersion = Strings.DisplayFormatForTestVersion; 
			comboBoxPKVersion.Items.Clear();
			// The test version is always item 0, and it is the one selected at the end.
			ConfiguratorStructPP pkVersion = UnitTestHelperRoutines.GetTestVersionStruct();

			comboBoxPKVersion.Items.Add(pkVersion);

			LoadHotfixPKVersion();

			// For example, the test version plus two hotfix folders gives a count of 3, so
			// m_iLastTestIndex is 2; any database versions added after that come later in the
			// list.
			m_iLastTestIndex = comboBoxPKVersion.Items.Count - 1; // Must be done after the hotfixes/versions have been loaded. It is going to be the last item
			m_iLastSelectedIndex = 0;
			if (m_oAppObject != null)
			{
				// Each database row becomes one entry; PKType and CompiledPKDLLType are set only
				// when the column holds a value.
				DataSet dsVersions  = m_oAppObject.LocalDataAccess.GetConfiguratorVersions(UnitTestHelperRoutines.WindowAndDoorConfiguratorID, true, false, true);
				foreach (DataRow drVersion in dsVersions.Tables[0].Rows)
				{
					ConfiguratorStructPP stPKVersion = new ConfiguratorStructPP();
					stPKVersion.ConfiguratorID = UnitTestHelperRoutines.WindowAndDoorConfiguratorID;
					stPKVersion.PKVersion = (int)drVersion["PKVersion"];
					stPKVersion.VersionNumber = (int)drVersion["Version"];
					stPKVersion.Version = (Guid)drVersion["VersionID"];
					stPKVersion.WorkingPath = (string)drVersion["WorkingPath"];
					// A DBNull PKType leaves the struct's default value in place.
					if (drVersion["PKtype"] != System.DBNull.Value)
						stPKVersion.PKType = (int)drVersion["PKType"];

					// get the compiled PK dll type 
					//so, debug and terminal can work together
					try
					{
						if (drVersion["CompiledPKDLLType"] != System.DBNull.Value)
							stPKVersion.CompiledPKDLLType = (int)drVersion["CompiledPKDLLType"];
					}
					catch
					{
						//dont crash if the column does not exist
					}

					comboBoxPKVersion.Items.Add(stPKVersion);
				}
			}
			// The test version is selected. The box is enabled only when there is more than one
			// entry to choose from.
			comboBoxPKVersion.SelectedIndex = 0;            
            if (comboBoxPKVersion.Items.Count > 1)
            {
                comboBoxPKVersion.Enabled = true;
            }
            else
            {
                comboBoxPKVersion.Enabled = false;
            }
		}

		/// <summary>
		/// Adds one test-version entry for each valid pk-### folder under Configurators\PP\PP1. The
		/// root folder is the terminal-server directory, then the debug path, then the startup
		/// folder, in that order of preference.
		/// </summary>
		private void LoadHotfixPKVersion()
		{
	    // Check for .../Configurators/PP/PP1/pk-### folders. These folder represent the DB hotfixes put in the installer:
	    // and only available in test. The smaller the number, the later the hotfix.

		    // Where to look?
		    string strRootLocation;

		    // The shared terminal-server folder is used only when it is enabled in the
		    // configuration and the session really is a terminal session.
		    if (m_oToolsConfig.UseSharedAppFolderForTerminalServices && m_oToolsConfig.IsTerminalSession)
		    {
			    strRootLocation = m_oToolsConfig.TerminalServerDatabaseDirectory;
		    }
		    else if (!string.IsNullOrEmpty(m_oToolsConfig.DebugAppPath))
		    {
			    strRootLocation = m_oToolsConfig.DebugAppPath;
		    }
		    else
		    {
			    strRootLocation = Application.StartupPath;
		    }

		    // If this folder does not exist, no hotfix entries are added.
		    strRootLocation = Path.Combine(strRootLocation, @"Configurators\PP\PP1");

		    if (Directory.Exists(strRootLocation))
		    {
			    // Find the hotfix folders, parse their name. Most recent hotfix must be first
			    List<Tuple<int, ConfiguratorStructPP>> pkFolders = new List <Tuple<int, ConfiguratorStructPP>>();

			    foreach (string strFolder in Directory.GetDirectories(strRootLocation, "pk-*"))
			    {
				    // Parse the folder name
				    int        iHotfixNumber;
				    // Substring(2) keeps the dash, so for example "pk-12" becomes "-12" and parses
				    // to -12. Folders like "pk-1" or names that are not numbers are skipped by the
				    // test that follows.
				    var        bParsed = Int32.TryParse(Path.GetFileName(strFolder).Substring(2), out iHotfixNumber);
 				    // A valid hotfix folder number has are always < -1
				    if (bParsed && iHotfixNumber < -1)
				    {
					    // Each hotfix starts from the test-version struct and differs only in its
					    // negative PKVersion.
					    ConfiguratorStructPP st = UnitTestHelperRoutines.GetTestVersionStruct();
					    st.PKVersion = iHotfixNumber;
					    pkFolders.Add(new Tuple<int, ConfiguratorStructPP>(iHotfixNumber, st));
				    }
			    }

			    // The order hotfixes are listed in the pulldown: most recent hotfix are listed first
			    foreach (Tuple<int, ConfiguratorStructPP> pkFolder in pkFolders.OrderBy(x => x.Item1))
			    {
				    // Ascending order puts the most negative number first, for example -12 before
				    // -5 before -3, so the most recent hotfix is at the top.
				    comboBoxPKVersion.Items.Add(pkFolder.Item2);
			    }
		    }
	    }

		/// <summary>
		/// Always reports a Release build, whatever the configuration.
		/// </summary>
		private CompiledPKDLLTypes GetCompiledDLLType()
		{
			return CompiledPKDLLTypes.Release;
		}
		
		
		/// <summary>
		/// Reloads the clients for the selected user after the "no client" placeholder, with
		/// redrawing paused between BeginUpdate and EndUpdate.
		/// </summary>
		private void LoadClients()
		{
			if (m_oAppObject == null)
				return;
			comboBoxClient.BeginUpdate() ;
			// Removing from the end keeps index 0, the placeholder, in every case.
			while (comboBoxClient.Items.Count > 1 ) // Remove all but the empty one
				comboBoxClient.Items.RemoveAt( comboBoxClient.Items.Count - 1 ) ; 

			// Index 0 is the default user, which has no clients to load, so only the placeholder
			// stays.
			if (comboBoxUser.SelectedItem != null && comboBoxUser.SelectedIndex != 0)
			{
				Cursor curCursor = Cursor;
				Cursor = Cursors.WaitCursor;

				// Only active clients of the selected user are fetched; the wait cursor stays on
				// during the call and is then restored.
				NameValue.NameGUIDList Clients = m_oAppObject.DataAccess.GetClientsForUser( m_oSelectedUser.UserID, m_oSelectedUser.Manufacturer, true, ClientFilter.Active );
				comboBoxClient.Items.AddRange( Clients.ToArray() );

				Cursor = curCursor ;
			}
			comboBoxClient.EndUpdate();
		}
	}
}
