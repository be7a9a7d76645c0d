/*
 * Handles many of the test harness form's menu, toolbar and combo box actions: starting new or
 * inserted lines, loading and filtering the brand list, finding the local database folder and
 * password, restarting the application, and running the BOM, QA matrix, nomenclature and
 * quick-project tools. Most line actions first go through OnStartActionForSelectedLIM or
 * OnStartActionForSelectedLI, which check the selected line, refuse the All Brands entry when
 * asked, and call DeactivateChildControl. Configurators created here are released in finally
 * blocks, each followed by AfterReleaseConfigurator. Brand state is shared through cboBrands,
 * m_lBrands and m_iPreviousBrand: LoadBrands fills the combo, and cboBrands_SelectedIndexChanged
 * then checks the chosen brand's version.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Configurator;
using TormeVex.ConfiguratorAndEditor;
using TormeVex.DataAccess;
using TormeVex.Enums;
using TormeVex.NameValue;
using TormeVex.Quotation;
using TormeVex.Security;
using ZALDETIA.ConfiguratorDataServices;
using ZALDETIA.Configurators.Paradigm.Common;
using ZALDETIA.HelperClasses;
using WeltaRia;
using WeltaRia.ConfiguratorLineItemMaster;
using WeltaRia.Log;
using WeltaRia.ProgrammingPoints;
using WeltaRia.VersionInfo;
using WeltaRiaEditor;
using ZALDETIA.User;
using JetBrains.Annotations;

namespace WeltaRia.PKTestHarness
{
    public partial class FormNewTestHarness : Form
    {
        /// <summary>
        /// These three handlers differ only in what they pass to CreateNewLine: the insert handlers
        /// pass true as the first argument, and the sunroom handler adds a third true argument.
        /// </summary>
        private void menuItemNewWindowAndDoor_Click(object sender, EventArgs e)
        {
            CreateNewLine(false, null);
        }

        private void menuItemInsertWindowAndDoor_Click(object sender, EventArgs e)
        {
            CreateNewLine(true, null);
        }

        private void menuItemInsertSunroom_Click(object sender, EventArgs e)
        {
            CreateNewLine(true, null, true);
        }

        /// <summary>
        /// Ctrl+N is caught at form level and does the same as the New Window and Door menu item;
        /// returning true marks the key as handled, and every other key goes to the base
        /// implementation.
        /// </summary>
        protected override bool ProcessDialogKey(Keys keyData)
        {
	       if (keyData == (Keys.Control | Keys.N))
	       {
		       CreateNewLine(false, null);
               return true;
	       }
	       return base.ProcessDialogKey(keyData);
        }

        private void LoadBrands()
        {
            // Nothing is loaded while the PK version combo is empty, because the local database
            // folder is built from the selected version.
            if (comboBoxPKVersion.Items.Count == 0)
	        {
		        return;
	        }

            // The current brand's ID is kept so the same brand can be reselected once the combo is
            // refilled; it stays null when nothing is selected, and then nothing matches in the
            // loop below.
            int? iBrandID = null;
            if (cboBrands.SelectedIndex > -1) iBrandID = ((Brand)cboBrands.SelectedItem).BrandID;

            string sDbPath = String.Empty;

            // Web and Manager modes read brands through the configured connection string; every
            // other mode looks for a local database file in the version folder.
            bool IsWebMode = GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.Web ||
                                GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.Manager;

            TormeVex.Brands.BrandDatabaseType mdbType = default(BrandDatabaseType);

            if (IsWebMode)
            {
                sDbPath = m_oToolsConfig.ParadigmPlusConnectionString;
            }
            else
            {
                // Exists_PPlusDBFile reports which kind of local file is present; for any result
                // other than MDB or SQLLITE no file path is set, and GetLocalDBPassword returns
                // null for that type.
                mdbType = BrandsHelper.Exists_PPlusDBFile(GetPPlusMDBPath());

                if (mdbType == BrandDatabaseType.MDB)
                {
                    sDbPath = Path.Combine(GetPPlusMDBPath(), "paradigmplus.mdb");
                }
                else if (mdbType == BrandDatabaseType.SQLLITE)
                {
                    sDbPath = Path.Combine(GetPPlusMDBPath(), "ParadigmPlus.db3");
                }
            }
            
			m_lBrands = new BrandList();

            // The optional All Brands entry uses BrandID -1, the value this file tests for in the
            // connection loop below, in cboBrands_SelectedIndexChanged and in
            // RestrictActionIfCurrentBrandIsAllBrandsEntry.
            if (AppConfig.LoadAllBrandsIntoProductTree)
            {
                var brand = new Brand();
                brand.BrandID = -1;
                brand.DisplayName = Resources.Strings.AllBrands;
                m_lBrands.Add(brand);
            }

            // The list order is All Brands (when enabled), then the default brand, then the active
            // brands read from the database.
            m_lBrands.Add(BrandsHelper.GetDefaultBrand(m_oToolsConfig.ParadigmPlusDBName));
			m_lBrands.AddRange(BrandsHelper.GetBrands(sDbPath, IsWebMode, BrandStatus.Active, null, true, GetLocalDBPassword(mdbType, GetPPlusMDBPath())));

            if (!m_bAllBrandsAllowed)
            {
                // A user limited to some brands keeps only their own brand IDs; -1 is added to
                // that list so the All Brands entry is not filtered out.
                var oBrandIDList = new List<int>(m_oLoggedInUser.BrandIDs);

                if (AppConfig.LoadAllBrandsIntoProductTree)
                {
                    oBrandIDList.Add(-1);
                }

                m_lBrands.FilterBrands(oBrandIDList);
            }

			// With no brand left after filtering there is nothing to select, so the application
			// exits.
			if (m_lBrands.Count == 0)
            {
				MessageBox.Show(this, Resources.Strings.NoActiveBrands, Resources.Strings.ApplicationName);
				Application.Exit();
				return;
			}

            cboBrands.Items.Clear();

            foreach (Brand brand in m_lBrands)
			{
			    // The All Brands entry gets no connection; BrandID 0 uses the same path or
			    // connection string the brands were read from, and every other brand derives its
			    // SQL connection from the configured connection string.
			    if (brand.BrandID != -1)
			    {
			        if (brand.BrandID == 0)
			        {
			            brand.SqlConnectionString = sDbPath;
			        }
			        else
			        {
			            brand.SetSqlConnectionFromParadigmConnection(m_oToolsConfig.ParadigmPlusConnectionString);
			        }
			    }

				cboBrands.Items.Add(brand);

                // Comparing with the nullable iBrandID is false when it is null, so on a first
                // load no item is picked here and the fallback below decides.
                if (brand.BrandID == iBrandID) cboBrands.SelectedItem = brand;
			}

			// If we didn't pick out the brand we were on before, try to find the default brand or orphan entity brand
	        if (cboBrands.SelectedIndex < 0)
	        {
                Brand brand = null;

                // The fallback first tries the brand matching m_iBrandID and otherwise takes index
                // 0, the first item in the list order built above.
                if (m_iBrandID != null)
                {
                    brand = cboBrands.Items.OfType<Brand>().Where(x => x.BrandID == m_iBrandID).SingleOrDefault();
                    if (brand != null) cboBrands.SelectedItem = brand;
                }

		        if (cboBrands.SelectedIndex < 0)
		        {
			        cboBrands.SelectedIndex = 0;
		        }
	        }
        }

		/// <summary>
		/// The MDB case returns a fixed constant, the SQLLITE case reads the password from the
		/// PKInfo.dat file in the same folder, and any other type returns null, as the CanBeNull
		/// attribute marks.
		/// </summary>
		[CanBeNull]
		private string GetLocalDBPassword(BrandDatabaseType DbType, string dbPath)
		{
			switch (DbType)
			{
				case BrandDatabaseType.MDB:
					return "<MDB_PASSWORD>";
				case BrandDatabaseType.SQLLITE:
					return GetLocalDBPasswordForSQLLite(dbPath);
				default:
					return null;
			}
		}

		/// <summary>
		/// When PKInfo.dat is absent the empty string is returned; otherwise the bytes in
		/// m_btPKDatKey are read as UTF-8, passed through XOREncryptorDecryptor, and the result is
		/// used as the key that decrypts the file's contents.
		/// </summary>
		private string GetLocalDBPasswordForSQLLite(string dbPath)
		{
			string DecryptStr = string.Empty;
			if (File.Exists(dbPath + @"\" + "PKInfo.dat"))
				DecryptStr =
					new TormeVex.Security.Encryption(
						XOREncryptorDecryptor.EncryptDecrypt(Encoding.UTF8.GetString(m_btPKDatKey))
						).Decrypt(dbPath + @"\" + "PKInfo.dat");
			return DecryptStr;
		}

        /// <summary>
        /// The returned folder is root, then the version's WorkingPath, then "pk" plus the PK
        /// version number; for example root App, WorkingPath W and PKVersion 7 give App\W\pk7.
        /// </summary>
        private string GetPPlusMDBPath()
        {
            ConfiguratorStructPP selectedItem;

            // gets the Paradigm Plus mdb path.
            if (comboBoxPKVersion.SelectedItem == null)
            {
                selectedItem = UnitTestHelperRoutines.GetTestVersionStruct();
            }
            else
            {
                selectedItem = (ConfiguratorStructPP)comboBoxPKVersion.SelectedItem;
            }

            // Get the right paradigmplus.mdb path based on debug mode and terminal server mode.
            string sPath;
            // The terminal server folder is used only when both flags are set; a non-empty
            // DebugAppPath comes next, and the application's startup folder is the last choice.
            if (m_oToolsConfig.UseSharedAppFolderForTerminalServices && m_oToolsConfig.IsTerminalSession)
            {
                sPath = m_oToolsConfig.TerminalServerDatabaseDirectory;
            }
            else if (!String.IsNullOrEmpty(m_oToolsConfig.DebugAppPath))
            {
                sPath = m_oToolsConfig.DebugAppPath;
            }
            else
            {
                sPath = Application.StartupPath;
            }

            return Path.Combine(sPath, selectedItem.WorkingPath, "pk" + selectedItem.PKVersion.ToString());
        }

        private void miAbout_Click(object sender, EventArgs e)
        {
            var aboutBox = new FormAbout();
            aboutBox.InitializeForPKTools(m_oToolsConfig.ParadigmPlusConnectionString, Resources.Strings.ApplicationName, m_oToolsConfig.HelpLogo);
            aboutBox.ShowDialog(this);
        }

        private void miRestart_Click(object sender, EventArgs e)
        {
            // The new process runs the same assembly as this one.
            var startInfo = new ProcessStartInfo(GetType().Assembly.Location);
            
            // The restarted process reads the user name and password through the credentials pipe,
            // not from its command line.
            string serverID = Guid.NewGuid().ToString("N");
            var credentials = new TormeVex.Credentials.UserInfo { UserName = m_oLoggedInUser.UserName, Password = m_oLoggedInUser.Password };
            // The pipe write runs on a worker thread so that it is already waiting when the new
            // process starts and tries to read; 60000 is the timeout passed to WriteData.
            Task handOver = Task.Run(() => new TormeVex.Credentials.NamedPipesCredentialsExchangeServer().WriteData(serverID, credentials, 60000));
            startInfo.Arguments = TormeVex.Credentials.NamedPipesCredentialsExchangeServer.CommandLineParamName + serverID;
            if (m_oLoggedInUser.LocalMode)
            {
                // The local flag is passed on so the new instance starts in the same mode as this
                // session.
                startInfo.Arguments += " local";
            }

            Process.Start(startInfo);

            // This form closes once the new instance has read the credentials, as this process
            // ends with it.
            handOver.Wait();
            Close();
        }

    
        /// <summary>
        /// Index 0 is handled like no selection (-1) and gives Guid.Empty, so the first item in the
        /// client combo stands for no client.
        /// </summary>
        private Guid CurrentClientID()
        {
            Guid id = Guid.Empty;
            int i = comboBoxClient.SelectedIndex;
            if (i != 0 && i != -1)
            {
                id = ((NameGUID)(comboBoxClient.SelectedItem)).ID;
            }
            return id;
        }

        private void comboBoxClient_SelectedIndexChanged(object sender, EventArgs e)
        {
            MarkupTypes markupType = default(MarkupTypes);
            Guid clientID = Guid.Empty;

            // The flag and the values below are reset first, so the placeholder item, no selection
            // or a missing application object all give the default markup type, Guid.Empty and
            // customer list price codes turned off.
            m_bUseCustomerListPriceCodes = false;

            if (comboBoxClient.SelectedIndex != 0 && comboBoxClient.SelectedIndex != -1)
            {
                if (m_oAppObject != null)
                {
                    clientID = ((NameGUID)(comboBoxClient.SelectedItem)).ID;
                    markupType = m_oAppObject.DataAccess.GetClientMarkupType(clientID);
                    m_bUseCustomerListPriceCodes = m_oAppObject.UseCustomerListPriceCodes(clientID);
                }
            }
            // The chosen values are pushed to both the quote and the line item control's settings,
            // so the two stay in step.
            oQuote.MarkupType = markupType;
            oQuote.ClientID = clientID;
            wpfLineItemControl.LineItemContainer.Settings.UseCustomerListPriceCodes =
                m_bUseCustomerListPriceCodes;
        }

		private void cboBrands_SelectedIndexChanged(object sender, EventArgs e)
		{
            // Brand version validation is skipped in local modes
		    if (GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.Tool ||
		        GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.Alternative)
		    {
		        return;   
		    }

            // The All Brands entry has no connection of its own to check.
            if (((Brand)cboBrands.SelectedItem).BrandID == -1)
			{
                return;
			}



			string sqlConnectionString = ((Brand) cboBrands.SelectedItem).SqlConnectionString;

			// Checks run only when the index differs from the last accepted one; this also stops
			// the revert below from checking the same brand a second time.
			if (m_iPreviousBrand != cboBrands.SelectedIndex)
			{
				if (PKToolsVersionValidation.Validate(sqlConnectionString, true))
				{
					m_iPreviousBrand = cboBrands.SelectedIndex;
					return;
				}

				// When no brand has been accepted yet (for example on the first selection after
				// loading), the first item that passes validation becomes the brand to fall back
				// to.
				if (m_iPreviousBrand == -1)
				{
					for (int i = 0; i < cboBrands.Items.Count; i++)
					{
						if (PKToolsVersionValidation.Validate((Brand) cboBrands.Items[i], true))
						{
							m_iPreviousBrand = i;
							break;
						}
					}
				}

				// Don't display the message qwhen switching from All Brands - the message will be displayed when the app starts up.
				if (m_iPreviousBrand > -1)
				{
					PKToolsVersionValidation.DisplayBrandErrorMessage((Brand)cboBrands.SelectedItem,
						this.Text,
						Resources.Strings.VersionMismatchMessageWithBothVersions,
						Resources.Strings.VersionMismatchMessageWithoutCatalogVersion);

					// With a hard warning the selection goes back to the last valid brand; for
					// example, previous 2 and a failing choice of 4 sets SelectedIndex to 2, the
					// handler runs again, finds 2 equal to m_iPreviousBrand and does nothing. With
					// a soft warning the failing brand is accepted as the new previous brand.
					if (m_oToolsConfig.VersionValidationIsHardWarning)
					{
						cboBrands.SelectedIndex = m_iPreviousBrand;
					}
					else
					{
						m_iPreviousBrand = cboBrands.SelectedIndex;
					}
				}
				else
				{
					// No brand in the list validates; only the hard warning setting ends the
					// application.
					MessageBox.Show(this, Resources.Strings.NoneOfTheBrandVersionsMatchesThePKToolsVersion, Resources.Strings.ApplicationName);
					if (m_oToolsConfig.VersionValidationIsHardWarning)
					{
						Application.Exit();
					}
				}
			}
		}

		/// <summary>
		/// Checks the selected brand's connection string against the PK tools version; the flag is
		/// passed straight through to Validate.
		/// </summary>
		private bool CurrentBrandIsValidVersion(bool AllowOlderDatabaseVersions)
		{
			return PKToolsVersionValidation.Validate(((Brand)cboBrands.SelectedItem).SqlConnectionString, AllowOlderDatabaseVersions);
		}


		/// <summary>
		/// Returns true, after telling the user, when the All Brands entry is selected; callers
		/// treat true as "stop the action".
		/// </summary>
		private bool RestrictActionIfCurrentBrandIsAllBrandsEntry()
		{
			if (((Brand)cboBrands.SelectedItem).BrandID == -1)
			{
				MessageBox.Show(this, Resources.Strings.NotAllowedForAllBrands, this.Text, MessageBoxButtons.OK);
				return true;
			}
            return false;
        }

        /// <summary>
        /// Returns false only when the All Brands entry is refused; otherwise the child control is
        /// deactivated before the action starts.
        /// </summary>
        private bool OnStartAction(bool allowAllBrands)
        {

            if (!allowAllBrands && RestrictActionIfCurrentBrandIsAllBrandsEntry()) return false;

            DeactivateChildControl();

            return true;
        }
        
        /// <summary>
        /// Checks run in order: a line must be selected, its ConfiguratorID must be the window and
        /// door ID unless allowAnyConfigurator is set, its class must be WindowAndDoor unless
        /// allowSunroom is set, and then OnStartAction must pass. Each failure shows a message and
        /// returns null, so callers only test for null.
        /// </summary>
        private clsLineItemMaster OnStartActionForSelectedLIM(bool allowAllBrands, bool allowAnyConfigurator, bool allowSunroom)
        {
            var oLIM = FindSelectedLIM();

            if (oLIM == null)
            {
                MessageBox.Show(this, Resources.Strings.SelectALine, Text);

                return null;
            }

            if (!allowAnyConfigurator && oLIM.ConfiguratorID != UnitTestHelperRoutines.WindowAndDoorConfiguratorID)
            {
                MessageBox.Show(this, Resources.Strings.NotAllowedForThisTypeOfLine, Text);

                return null;
            }

            if (!allowSunroom && oLIM.ConfiguratorClass != ConfiguratorClasses.WindowAndDoor)
            {
                MessageBox.Show(this, Resources.Strings.NotAllowedForThisTypeOfLine, Text);

                return null;
            }

            if (!OnStartAction(allowAllBrands))
            {
                return null;
            }
			
            return oLIM;
        }

        /// <summary>
        /// Same pattern as the line item master version, but with no configurator checks.
        /// </summary>
        private clsLineItem OnStartActionForSelectedLI(bool allowAllBrands)
        {
            var oLI = FindSelectedLI();

            if (oLI == null)
            {
                MessageBox.Show(this, Resources.Strings.SelectALine, Text);

                return null;
            }

            if (!OnStartAction(allowAllBrands))
            {
                return null;
            }

            return oLI;
        }

        private void tsmnuUnitTestTemplates_Click(object sender, EventArgs e)
        {
            // The using block disposes the templates dialog once it closes.
            using (var frmTestTemplates = new FormUnitTestTemplates(m_oAppObject, m_bAllBrandsAllowed, m_oProgrammingPoints, m_oToolsConfig))
            {
                frmTestTemplates.Icon = Icon;

                frmTestTemplates.ShowDialog(this);
            }
        }

        private void menuItemNomenclatureSearchData_Click(object sender, EventArgs e)
        {
            bool retVal = RestrictActionIfCurrentBrandIsAllBrandsEntry();

            if (!retVal)
            {

                // The test version struct is used here whatever version is selected in the combo.
                ConfiguratorStruct csValue = UnitTestHelperRoutines.GetTestVersionStruct();


                PKDataCache dataCache = null;

                // The form's data cache is passed only when the first PK version item is selected;
                // for any other version the form gets null.
                if (comboBoxPKVersion.SelectedIndex == 0)
                {
                    dataCache = m_oPKDataCache;
                }

                int brandId = ((TormeVex.Brands.Brand)(this.cboBrands.Items[this.cboBrands.SelectedIndex])).BrandID;

                // Purges the object cache first when the cache check box is ticked.
                CheckDBCache();

                using (var frmGenNomActions = new FormGenerateNomenclatureSearchData(dataCache, m_oSelectedUser, ((NameGUID)(comboBoxClient.SelectedItem)), csValue, brandId, m_oToolsConfig, m_oAppObject))
                {
                    frmGenNomActions.Initialize();

                    frmGenNomActions.Icon = Icon;

                    frmGenNomActions.ShowDialog(this);
                }

                // Runs after the dialog has closed and been disposed.
                AfterReleaseConfigurator();
            }
        }

        private void menuItemQAMatrix_Click(object sender, EventArgs e)
        {
            var isAllBrands = RestrictActionIfCurrentBrandIsAllBrandsEntry();

            if (!isAllBrands)
            {
                PKDataCache dataCache = null;

                if (comboBoxPKVersion.SelectedIndex == 0)
                    dataCache = m_oPKDataCache;

				// -1 is passed when no brand is selected; the All Brands case has already been
				// refused above.
				int brandId = -1;

				if (cboBrands.SelectedIndex > -1)
				{
					brandId = ((Brand)cboBrands.SelectedItem).BrandID;
				}

                CheckDBCache();

                using (var frmQAMatrix = new FormQAMatrix(dataCache, m_oLoggedInUser, UnitTestHelperRoutines.GetTestVersionStruct(), brandId, m_oToolsConfig, m_bAllBrandsAllowed))
                {
                    frmQAMatrix.Icon = Icon;

                    frmQAMatrix.ShowDialog(this);
                }

                AfterReleaseConfigurator();
            }
        }

        /// <summary>
        /// Returns the first item after m_iLastTestIndex whose VersionNumber is not -1, or the test
        /// version struct if none qualifies; for example, with m_iLastTestIndex 1, item 2 at -1 and
        /// item 3 at 12, item 3 is returned.
        /// </summary>
        private ConfiguratorStructPP GetLatestPKVersion()
        {
            for (int i = m_iLastTestIndex + 1; i < comboBoxPKVersion.Items.Count; i++)
            {
                ConfiguratorStructPP newStruct = (ConfiguratorStructPP)comboBoxPKVersion.Items[i];

                if (newStruct.VersionNumber != -1) return newStruct;
            }

            return UnitTestHelperRoutines.GetTestVersionStruct();
        }


        private void RunQAMatrix(int brandID, string filePath)
        {
            var testVersion = GetLatestPKVersion();

            // The version struct is prepared before the form is built with it.
            PreparePKVersionStruct(testVersion);

            // Here a null data cache is passed and the run is started directly. The form is
            // not shown, and it is disposed after the run.
            using (var frmQAMatrix = new FormQAMatrix(null, m_oLoggedInUser, testVersion, brandID, m_oToolsConfig, m_bAllBrandsAllowed))
            {
                frmQAMatrix.Initialize();

                frmQAMatrix.Run(true, true, filePath, true);
            }
        }

 

        /// <summary>
        /// Starts from a user with an empty ID, takes the whole user when the combo holds a
        /// clsUser, or only the UserID when it holds a DataRowView row.
        /// </summary>
        private clsUser GetUserFromSelectedComboItem()
        {
            clsUser user = new clsUser();
            user.UserID = Guid.Empty;

            // Is the user selected manually in the box
            if (comboBoxUser.SelectedItem != null && comboBoxUser.SelectedItem.GetType().Name == "clsUser")
            {
                // Show user in status bar
                user = (clsUser)comboBoxUser.SelectedItem;
            }
            else
            {
                // Are we pulling the user from the PKInfo.dat file, if yes Grab the userid and hit the service for the user
                var row = comboBoxUser.SelectedItem as DataRowView;

                if (row != null)
                {
                    user.UserID = (Guid) row["UserID"];
                }
            }

            // For Local Mode or Testing of Custom XML files
            // If we don't have a valid user show the user as loaded from xml file
            // If the local mode flag is true radio local mode at app start is checked
            if (user.UserID != Guid.Empty && !m_oLoggedInUser.LocalMode)
            {
                // Load full user object from web - fur line filters such as quote term lines
                clsUserList users = m_oAppObject.RemoteDataAccessSQL.GetUsers(false, user.UserID.ToString());

                if (users.Count > 0)
                {
                    user = users[0];

                    user.BrandIDs = m_oLoggedInUser.BrandIDs;
                    user.LocalMode = m_oLoggedInUser.LocalMode;
                }
            }

            return user;
        }

        /// <summary>
        /// The empty ID makes GetUserFromSelectedComboItem skip the remote lookup for this entry.
        /// </summary>
        private clsUser GetDefaultUser()
        {           
            return new clsUser { UserID = Guid.Empty, UserName = Resources.Strings.LoadFromXml };
        }

        private void InitializeForTestMode()
        {
            // With the test-only permission, the nomenclature and save part configuration items
            // and two separators are hidden.
            if (m_oLoggedInUser.ValidateSecurity("PPEditorTestOnlyMode"))
            {
                menuItemNomenclatureSearchData.Visible = false;

                menuItemSavePartConfig.Visible = false;

                toolStripSeparator5.Visible = false;
                toolStripSeparator9.Visible = false;
            }
        }

        private void touchQuoteLineToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DoNewLineFromTakeoffData(false);
        }

        private void InsertTouchQuoteLineToolStripMenuItem_Click(object sender, EventArgs e)
        {
            DoNewLineFromTakeoffData(true);
        }

        private void DoNewLineFromTakeoffData(bool insert)
        {
            // Only Tool mode is refused here; other modes open the takeoff dialog.
            if (GetConfiguratorDataAccessMode() == ConfiguratorDataAccessModes.Tool)
            {
                MessageBox.Show(this, Resources.Strings.NotAllowedForLocalMode, Text);

                return;
            }

            using (var frmTakeoffData = new FormTakeoffData(m_oToolsConfig))
            {
                frmTakeoffData.Icon = Icon;

                // A line is created only when the dialog closes with OK, and it always takes the
                // non-sunroom path with the dialog's test harness parameters.
                if (frmTakeoffData.ShowDialog(this) == DialogResult.OK)
                {
                    CreateNewLine(insert, null, false, frmTakeoffData.TestHarnessParameters);
                }
            }
        }

        private WebConfiguratorContext GetConfiguratorContext()
        {
            // The enum's default value is returned when nothing is selected.
            WebConfiguratorContext retval = default(WebConfiguratorContext);

            if (cboConfiguratorContext.SelectedItem != null)
            {
                retval = ((EnumUIWrapper<WebConfiguratorContext>)cboConfiguratorContext.SelectedItem).Value;
            }

            return retval;
        }

        private void LoadConfiguratorContextItems()
        {
            // Each item wraps one WebConfiguratorContext value with display text from the resource
            // manager; GetConfiguratorContext unwraps the selected one.
            cboConfiguratorContext.Items.AddRange(EnumUIWrapper<WebConfiguratorContext>.GetValues(CommonLibraryResources.Strings.ResourceManager));
            cboConfiguratorContext.SelectedIndex = 0; // Configurator is the default.
        }

        private void actionsBomGenerateToolStripMenuItem_Click(object sender, EventArgs e)
        {
            RunBOMGeneration(false);
        }

        private void actionsBomGenerateWithLogToolStripMenuItem_Click(object sender, EventArgs e)
        {
            RunBOMGeneration(true);
        }

        private void RunBOMGeneration(bool includeVerboseDebugging)
        {
            // All Brands is allowed and sunroom lines are accepted, but the line's ConfiguratorID
            // must still be the window and door ID.
            var oLIM = OnStartActionForSelectedLIM(true, false, true);

            if (oLIM != null)
            {
                var perf = new ParadigmPerformance();
                perf.Start();

                string xmlBom = null;

                Exception ex = null;
                var oldCurson = Cursor;
                Cursor = Cursors.WaitCursor;
                try
                {
                    // ClassToLoad is set on the result of Clone rather than on the combo's own
                    // item.
                    var unitStruct = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();

                    unitStruct.ClassToLoad = oLIM.ConfiguratorClass;

                    var configurator = (IConfigurator)CreateConfigurator(unitStruct,
                        oLIM.BrandID,
                        false,
                        oLIM,
                        false);

                    if (includeVerboseDebugging)
                    {
                        // The verbose log is created on first use and reused on later runs.
                        if (m_oLogVerbose == null) m_oLogVerbose = new LogUtility("DebugLogs", "BOMGen.log");
                        configurator.CallerVerboseDebugLog = m_oLogVerbose;
                    }

                    // GenerateBOM works on the serialized line by reference, and the result is
                    // loaded into a new line item master that the BOM XML is then built from.
                    var dummyLim = oLIM.GetSerialization();

                    try
                    {
                        // Actually generate the BOM
                        configurator.GenerateBOM(ref dummyLim);

                        // Load the LIM symbol for the rest of the routine
                        oLIM = new clsLineItemMaster();
                        oLIM.LoadSerialization(dummyLim);
                    }
                    finally
                    {
                        // The configurator is released before the timer stops, so the reported time
                        // includes disposal. The BOM XML is built after the timer stops. The
                        // release also runs if GenerateBOM throws.
                        ReleaseConfigurator(ref configurator); // dispose
                        AfterReleaseConfigurator();
                    }

                    perf.Stop();

                    xmlBom = ConfiguratorUtilities.GetMultiLevelBomXml(oLIM);
                }
                catch (Exception e2)
                {
                    // Any failure, including one from GenerateBOM after its finally block has run,
                    // is kept so the cursor is restored before the error dialog appears.
                    ex = e2;
                }
                finally
                {
                    Cursor = oldCurson;
                }

                if (ex != null)
                {
                    (new ZALDETIA.Errorhandler.ErrorHandler(ex)).ShowDialog(this);
                    return;
                }

                // The timing and the BOM are shown only after a run without errors.
                var sTiming = String.Format(Resources.Strings.GenerateBomTiming, perf.Time);
                
                Console.WriteLine(sTiming);
                MessageBox.Show(this, sTiming);

                DisplayBillOfMaterials(xmlBom);
            }
        }

        private void DisplayBillOfMaterials(string xml)
        {
            List<MultilevelBomWrapper> multiBOMs = null;

            bool hasMultiBom = false;
            try
            {
                // If parsing fails, hasMultiBom stays false and the raw XML is still shown.
                multiBOMs = MultilevelBom.GetMultilevelBillOfMaterialsForLine(xml);
                hasMultiBom = multiBOMs != null && multiBOMs.Count > 0;
            }
            catch
            {
                // ignore errors.  This is best effort.
            }
            using (var frmViewXml = new FormViewXML(xml, hasMultiBom, Icon))
            {
                if(hasMultiBom)
                {
                    string stringServerLevelConnection = string.Empty;
                    bool bManufacturerLevelUser = false;
                    // Without an application object the viewer gets no connection string and a
                    // false manufacturer flag.
                    if (m_oAppObject != null)
                    {
                        stringServerLevelConnection = m_oAppObject.AppConfig.SQLServerConnectionString;

                        // Manufacturer-level access requires a manufacturer user who is not in
                        // local mode.
                        bManufacturerLevelUser = m_oAppObject.User.Manufacturer && !m_oAppObject.User.LocalMode;
                    }
                        frmViewXml.InitializeMultiViewer(multiBOMs, false, stringServerLevelConnection, bManufacturerLevelUser);
                }
                frmViewXml.ShowDialog(this);
            }
        }

        private void actionsBomViewFromTestCaseToolStripMenuItem_Click(object sender, EventArgs e)
        {
            // Viewing a saved test case's BOM is allowed with All Brands selected.
            if (!OnStartAction(true)) return;

            var pkTest = PromptToLoadPKTestCase();

            if (pkTest != null)
            {
                if (string.IsNullOrEmpty(pkTest.BOM))
                {
                    MessageBox.Show(this, Resources.Strings.TestCaseHasNoBom, Text);
                }
                else
                {
                    DisplayBillOfMaterials(pkTest.BOM);
                }
            }
        }


        private void buttonViewCache_Click(object sender, EventArgs e)
        {
            using (var frmViewCache = new ViewFENMEROObjectCache())
            {
                frmViewCache.LoadData(Data.Cache.FENMEROObjectCache.Enumeratate());
                frmViewCache.ShowDialog(this);
            }
        }

        private void buttonPurgeDBCache_Click(object sender, EventArgs e)
        {
            // The wait cursor is reset in the finally block even when the purge throws.
            Cursor.Current = Cursors.WaitCursor;

            try
            {
                PurgeDBCache();
            }
            finally
            {
                Cursor.Current = Cursors.Default;
            }
        }

        private void CheckDBCache()
        {
            // WE need to force to clear caches and reload data prior to bom generation to fix intermitent PPP failures
            if (checkBoxDBCache.Checked) PurgeDBCache();
        }

        private void PurgeDBCache()
        {
            Data.Cache.FENMEROObjectCache.Purge();
        }

        private void toolStripButtonBuildMore_Click(object sender, EventArgs e)
        {
            // allowSunroom is false, so only WindowAndDoor class lines reach the cast to
            // WindowAndDoorConfigurator below.
            var oLIM = OnStartActionForSelectedLIM(true, false, false);

            if (oLIM != null)
            {
                var unitStruct = ((ConfiguratorStructPP)comboBoxPKVersion.SelectedItem).Clone();

                unitStruct.ClassToLoad = oLIM.ConfiguratorClass;

                int brandId = -1;

                if (cboBrands.SelectedIndex > -1)
                {
                    brandId = ((Brand)cboBrands.SelectedItem).BrandID;
                }

                // True for the All Brands entry (-1) and also when no brand is selected.
                bool allBrandsUser = brandId < 0;

                WindowAndDoorConfigurator configurator = null;

                try
                {
					// Send in the brand ID of the LIM in case the user is an "all brands" user.
                    configurator = (WindowAndDoorConfigurator)CreateConfigurator(
                        unitStruct,
                        oLIM.BrandID,
                        false,
                        oLIM,
                        allBrandsUser);

                    var lilmParams = new ConfiguratorLineItemMasterParams();

                    lilmParams.LineItemMaster = oLIM;
                    // A new quotation stands in when oQuote is null.
                    lilmParams.BaseLIMObjectForNewLine = LineItemMasterHelper.CreateLIMObjectForNewLine(oQuote ?? new clsQuotation(), false, m_oAppObject);

                    // New items are added only when NewQuickProject succeeds and returns a
                    // non-empty list.
                    if (configurator.NewQuickProject(lilmParams))
                    {
                        if (lilmParams.LineItemMasterList != null && (lilmParams.LineItemMasterList).Count > 0)
                        {
                            AfterNewItems(lilmParams.LineItemMasterList, false, false);
                        }
                    }
                }
                catch (MissingTestHarnessLocalDBException ex)
                {
                    // The finally block below still releases the configurator after this return.
                    MessageBox.Show(this, ex.Message, this.Text);
                    return;
                }
                finally
                {
                    ReleaseConfigurator(ref configurator);
                    AfterReleaseConfigurator();
                }
            }
        }


        private void mnuLoadLineFromPpxFile_Click(object sender, EventArgs e)
        {
            // All Brands is refused because a stub line with no test case takes its brand from the
            // selected combo item.
            if (!OnStartAction(false))
            {
                return;
            }

            string ppxfilename;
            var unitConfigXml = PromptToReadPpxFile(out ppxfilename);

            if (unitConfigXml != null)
            {
                // The line's description includes the file name without its folder.
                LoadLineFromPPX(unitConfigXml, false, null, string.Format(Resources.Strings.StubLineDescriptionFromFile, Path.GetFileName(ppxfilename)));
            }
        }

        private void mnuLoadLineFromPpxClipboard_Click(object sender, EventArgs e)
        {
            if (!OnStartAction(false))
            {
                return;
            }

            // The result is null when the clipboard has no data object or no string data.
            var unitConfigXml = (string) Clipboard.GetDataObject()?.GetData(typeof (string));

            LoadLineFromPPX(unitConfigXml, true, null, Resources.Strings.StubLineDescriptionFromClipboard);
        }

        private clsLineItemMaster CreateStubLineFromPPX(string unitConfigXml, bool isSunRoom, PKTest testCase, string description)
        {
            // The brand comes from the test case when one is given, otherwise from the selected
            // brand item.
            var addLim = CreateLIMObjectForNewLine(oQuote);

            if (testCase == null) 
            {
                addLim.BrandID = ((Brand)cboBrands.Items[cboBrands.SelectedIndex]).BrandID;
            }
            else
            {
                addLim.BrandID = testCase.BrandID;
            }

            addLim.UnitConfiguration = unitConfigXml;
            // The class follows isSunRoom, but ConfiguratorID is always the window and door ID, so
            // both kinds pass the ConfiguratorID check in OnStartActionForSelectedLIM.
            addLim.ConfiguratorClass = isSunRoom ? ConfiguratorClasses.Sunroom : ConfiguratorClasses.WindowAndDoor;
            addLim.ConfiguratorID = UnitTestHelperRoutines.WindowAndDoorConfiguratorID;

            addLim.Description = description;

            if (testCase != null)
            {
                // Drawing data is taken only from a test case; file and clipboard loads get none.
                addLim.SerializedDrawingPrimesNative = testCase.DrawingNative;
            }

            return addLim;
        }



    }
}
