/*
 * Builds and drives the test form's user and client selection, line item panel, drawing exports,
 * global change runs and the product knowledge data cache. User and client combos load lazily on
 * first drop-down, and a user change pushes the chosen user ID into every data access object and
 * marks the client list stale. Global change and series runs create configurators from the
 * selected product knowledge version, show a dialog and then a status window, and redisplay the
 * quote only on success. The cache is saved to a file beside the local database whenever it is
 * unloaded, replaced or the form closes, and is reloaded from that file on a worker thread.
 */
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Reflection;
using System.Collections.Generic;
using System.Data;

using System.Windows.Forms;
using System.Xml;
using System.Xml.XPath;
using System.Text;
using System.Threading;

using ZALDETIA.ApplicationObject;
using ZALDETIA.PKTesting;
using ZALDETIA.QuoteManagement;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using TormeVex.NameValue;
using TormeVex.Exceptions;
using ZALDETIA.Controls.RenderControl.DrawDXF;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Reports;
using ZALDETIA.GeneralUI;
using ZALDETIA.GlobalChanges;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.Errorhandler;
using WeltaRia.IPOControl;
using WeltaRia.OrderEntry;
using WeltaRia.PKTestHarness.Resources;
using WeltaRia.ProgrammingPoints;
using WeltaRia.Quote;
using ZALDETIA.Controls.LineItemControl;
using ZALDETIA.Controls.PropControl;
using ZALDETIA.Controls.Fab3.PropControl;

/// <summary>
/// Test drive form to run the Configurators.
/// </summary>
namespace WeltaRia.PKTestHarness
{
    /// <summary>
    /// Test drive form to run the Configurators.
    /// </summary>
    public partial class FormNewTestHarness : System.Windows.Forms.Form
    {
        #region LoadClients

        /// <summary>
        /// Fills comboBoxUser from the remote user table, puts the default user first and reselects
        /// the user chosen before the reload when that user is still in the list.
        /// </summary>
        private void LoadUsers()
        {
            if (m_oAppObject == null)
                return;

            // The user list comes only from remote SQL, so local mode loads nothing;
            // comboBoxUser_DropDown still marks the list as loaded, so it is not tried again.
            if (m_oLoggedInUser.LocalMode)
                return;

            // The previous cursor is kept so it can be put back after the wait cursor.
            Cursor oCursor = Cursor;
            Cursor = Cursors.WaitCursor;

            // BeginUpdate and EndUpdate keep the combo from repainting while its data source is
            // replaced.
            this.comboBoxUser.BeginUpdate();

            DataSet ds = m_oAppObject.RemoteDataAccessSQL.GetUserNamesAndIDs();
            // Read before rebinding, because binding the combo can raise SelectedIndexChanged and
            // replace m_oSelectedUser; m_oSelectedUser must not be null here.
            Guid wasSelectedGuid = m_oSelectedUser.UserID;

            if (ds.Tables.Contains("Users"))
            {
                DataTable currentTable = ds.Tables["Users"];
                // The key on UserID lets Rows.Contains and Rows.Find look users up by ID, and it
                // makes InsertAt throw if the default user's ID is already in the table.
                currentTable.PrimaryKey = new[] { currentTable.Columns["UserID"] };

                var defaultUser = this.GetDefaultUser();

                DataRow defaultRow = currentTable.NewRow();
                defaultRow["UserName"] = defaultUser.UserName;
                defaultRow["UserID"] = defaultUser.UserID;
                // Inserting at position 0 makes the default user the first entry in the combo.
                currentTable.Rows.InsertAt(defaultRow, 0);

                comboBoxUser.DataSource = ds;
                // The table prefix in DisplayMember binds the combo to the Users table inside the
                // data set and shows its UserName column.
                comboBoxUser.DisplayMember = "Users.UserName";

                // For example, if the user picked before the reload is the third row returned by
                // the query, that row is now at index 3 after the inserted default, and index 3 is
                // selected; otherwise the selection is left as the binding set it.
                if (currentTable.Rows.Contains(wasSelectedGuid))
                {
                    defaultRow = currentTable.Rows.Find(wasSelectedGuid);
                    // The row's index in the table is used as the combo index because the combo
                    // lists the table rows in their table order.
                    comboBoxUser.SelectedIndex = currentTable.Rows.IndexOf(defaultRow);
                }
            }

            comboBoxUser.EndUpdate();
            Cursor = oCursor;
        }

        #endregion LoadClients

        /// <summary>
        /// Creates the line item container, takes its LineItemControl, adds the container to
        /// pnlLineItems and subscribes to its edit event; each call adds another container and
        /// another handler.
        /// </summary>
        private void InitializeLineItemContol()
        {
            this.lineItemMasterContainer = new LineItemMasterContainer();
            this.wpfLineItemControl = lineItemMasterContainer.LineItemControl;

            this.wpfLineItemControl.Name = "WindowAndDoorLineItem";
            // Docking to fill makes the container follow the panel's size, so the location and
            // size below are only starting values.
            this.lineItemMasterContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lineItemMasterContainer.Location = new System.Drawing.Point(0, 40);
            this.lineItemMasterContainer.Size = new System.Drawing.Size(820, 540);
            this.lineItemMasterContainer.Name = "LineItemMasterContainer";
            this.lineItemMasterContainer.TabIndex = 0;
            this.pnlLineItems.Controls.Add(this.lineItemMasterContainer);

            // Edits made in the line item grid come back through wpfLineItemControl_DataEdited.
            wpfLineItemControl.LineItemContainer.LineItemDataEdited += new LineItemEditEventHandler(wpfLineItemControl_DataEdited);
        }

        /// <summary>
        /// Applies in-grid edits to the line: only room edits are supported, and any other edit
        /// type shows a not-supported message and changes nothing.
        /// </summary>
        private void wpfLineItemControl_DataEdited(clsLineItemMaster lineitemMaster, clsLineItem lineItem, LineItemEditType editType, LineItemEditedData newData)
        {
            if (editType== LineItemEditType.Room)
            {
                // Room edits carry a string; any other non-null type here throws
                // InvalidCastException.
                var newName = (string)newData.NewData;
                lineItem.SetAllRoom(newName);
            }
            else
            {
                MessageBox.Show(this, WeltaRia.PKTestHarness.Resources.Strings.EditFieldNotSupported, this.Text);
            }

            // The toolbar is refreshed after every edit event, including ones that were refused.
            this.UpdateToolbarButtons();
        }

        #region Enumerated Type Property accessors

        /// <summary>
        /// Based on the state of cboDataAccessMethod determines the DataMethods to use.
        /// </summary>
        /// <returns></returns>
        private PKDataMethods GetPKDataMethod()
        {
            var selmode = (EnumUIWrapper<PKDataMethods>)this.comboBoxDataAccessMethod.SelectedItem;
            // With nothing selected in the combo, OLE is the fallback data method.
            return selmode != null ? selmode.Value : PKDataMethods.OLE;
        }

        private ConfiguratorDataAccessModes GetConfiguratorDataAccessMode()
        {
            var selmode = (EnumUIWrapper<ConfiguratorDataAccessModes>)this.comboBoxDatabaseLocation.SelectedItem;

            if (selmode != null)
            {
                return selmode.Value;
            }

            // With no selection, online users get web services and local users get the local
            // closed Braberen database.
            if (!m_oLoggedInUser.LocalMode)
                return ConfiguratorDataAccessModes.WebServices;

            return ConfiguratorDataAccessModes.LocalClosedBraberen;
        }

        #endregion Enumerated Type Property accessors

        private void comboBoxDatabaseLocation_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            LoadBrands();
        }

        /// <summary>
        /// Scans every configurator returned by GetAllConfigurators(true) and returns the first
        /// whose ID equals a fixed GUID, or null when none matches.
        /// </summary>
        private ConfiguratorStruct GetConfiguratorEntry()
        {
            ConfiguratorStruct oConfigStruct = null;

            foreach (ConfiguratorStruct oStruct in this.m_oAppObject.DataAccess.GetAllConfigurators(true))
            {
                // The fixed ID is the same one given to the first entry of GetDummyConfigurators.
                if (oStruct.ConfiguratorID == new Guid("{201891C3-47B7-4B32-926F-68FA57E4834F}"))
                {
                    oConfigStruct = oStruct;
                    break;
                }
            }

            return oConfigStruct;
        }

#region Function ConfiguratorStructList GetDummyConfigurators()

        /// <summary>
        /// Builds a two-entry list, a window and door configurator and a wood configurator, both at
        /// PKVersion 1.
        /// </summary>
        private ConfiguratorStructList GetDummyConfigurators()
        {
            //Create a dummy Configuration list
            ConfiguratorStructList oConfigs = new ConfiguratorStructList();

            ConfiguratorStruct oStruct = new ConfiguratorStruct
            {
                ConfiguratorType = Convert.ToInt32(ConfiguratorTypes.WindowAndDoor),
                PKVersion = 1,
                ConfiguratorID = new Guid("{201891C3-47B7-4B32-926F-68FA57E4834F}")
            };
            oConfigs.Add(oStruct);

            // The wood entry is given no ConfiguratorID here.
            oStruct = new ConfiguratorStruct { ConfiguratorType = Convert.ToInt32(ConfiguratorTypes.Wood), PKVersion = 1 };
            oConfigs.Add(oStruct);

            return oConfigs;
        }

#endregion Function ConfiguratorStructList GetDummyConfigurators()

#region Function string CalculateRoutingsXML(ArrayList oRoutings)

        /// <summary>
        /// Wraps each sub-assembly's own serialization in a single Assemblies element and returns
        /// the XML text; a null list gives an empty Assemblies element.
        /// </summary>
        private string CalculateRoutingsXML(ArrayList oRoutings)
        {
            var sb = new System.Text.StringBuilder();

            //store the xml in the string builder
            var writer = System.Xml.XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

            // Assemblies is the root, so every routing ends up as its child.
            writer.WriteStartElement("Assemblies");

            if (oRoutings != null)
            {
                // Every item must be a SubAssembly, or the foreach cast throws
                // InvalidCastException.
                foreach (SubAssembly o in oRoutings)
                {
                    // WriteRaw copies the text unescaped and unchecked, so each serialization must
                    // already be well-formed XML.
                    writer.WriteRaw(o.GetSerialization());
                }
            }

            writer.WriteEndElement();

            // The writer buffers output, so it is flushed and closed before the builder's text is
            // read.
            writer.Flush();
            writer.Close();

            return sb.ToString();
        }

        #endregion Function string CalculateRoutingsXML(ArrayList oRoutings)

        /// <summary>
        /// Opens the groups test dialog for the current application object, brand filtering setting
        /// and programming points, then releases configurator state.
        /// </summary>
        private void menuItemPKTest_Click(object sender, System.EventArgs e)
        {
            try
            {
                // The database cache check runs before the dialog is built.
                CheckDBCache();

                using (FormGroups frm = new FormGroups(this.Icon, this.m_oAppObject, m_oToolsConfig.EnableBrandFiltering, m_oProgrammingPoints))
                {
                    frm.ShowDialog(this);
                }
                // Not reached when the dialog throws; the catch only shows the error.
                this.AfterReleaseConfigurator();
            }
            catch (Exception ex)
            {
                ErrorHandler eh = new ErrorHandler(ex);
                eh.ShowDialog(this);
            }
        }

        /// <summary>
        /// Stores the logged-in user and application object, sets the configurator version, loads
        /// programming points and loads discount translations.
        /// </summary>
        private void InitializeApplicationObjectAndProgrammingPoints(clsApplicationObject loginAppObject)
        {
            // Both fields are set first because the remaining steps, including the LocalMode
            // checks, read them.
            m_oLoggedInUser = loginAppObject.User;
            m_oAppObject = loginAppObject;

            var oConfigStruct = m_oAppObject.LocalDataAccess.GetNewestVersion(m_oAppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.WindowAndDoor));

            // When no local window and door configurator version is found, VersionIDNoAppDomain
            // keeps its current value.
            if (oConfigStruct != null)
            {
                this.m_oAppObject.VersionIDNoAppDomain = oConfigStruct.Version;
            }

            CheckIfAllBrandsAllowed(m_oAppObject);
            
            m_oProgrammingPoints = ProgrammingPointsHelper.CreateProgrammingPoints(m_oAppObject.AppConfig);

            // The default loader below throws ApplicationException if it cannot create the object
            // either.
            if (m_oProgrammingPoints == null)
            {
                this.LoadDefaultProgrammingPointsObject();
            }

            // Discount translations come from the local Braberen database in local mode, and
            // from remote SQL otherwise.
            if (m_oLoggedInUser.LocalMode)
            {
                clsDataAccessStatic.LoadDiscountTranslationData(m_oAppObject.AppConfig.LocalBrabeRenDatabase);
            }
            else
            {
                m_oAppObject.RemoteDataAccessSQL.LoadDiscountsTranslations();
            }
        }

        /// <summary>
        /// Pushes the newly selected user's ID into the general, remote and local data access
        /// objects and resets the client list.
        /// </summary>
        private void comboBoxUser_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (m_oAppObject != null)
            {
                Guid userID;

                // With no selected item, Guid.Empty is used and m_oSelectedUser keeps its previous
                // value.
                if (this.comboBoxUser.SelectedItem == null)
                {
                    userID = Guid.Empty;
                }
                else
                {
                    m_oSelectedUser = GetUserFromSelectedComboItem();
                    userID = m_oSelectedUser.UserID;
                }

                // Assign the selected user guid to the dataaccess objects for this user.
                m_oAppObject.DataAccess.UserID = userID;
                // The remote and local objects are optional, so each is updated only if present;
                // DataAccess is assumed to exist.
                if (m_oAppObject.RemoteDataAccessSQL != null)
                    m_oAppObject.RemoteDataAccessSQL.UserID = userID;
                if (m_oAppObject.LocalDataAccess != null)
                    m_oAppObject.LocalDataAccess.UserID = userID;
            }
            // Clients depend on the user, so the list is marked stale and reloads on the next
            // drop-down; this also runs when m_oAppObject is null.
            m_ClientListLoaded = false;
            // The client combo must hold at least one item, or setting index 0 throws
            // ArgumentOutOfRangeException.
            this.comboBoxClient.SelectedIndex = 0;
        }

        /// <summary>
        /// Loads users only on the first drop-down; the flag is set even when LoadUsers returned
        /// early, so no later drop-down retries.
        /// </summary>
        private void comboBoxUser_DropDown(object sender, System.EventArgs e)
        {
            if (!m_UserListLoaded)
            {
                LoadUsers();
                m_UserListLoaded = true;
            }
        }

        /// <summary>
        /// Loads clients on the first drop-down after they were marked stale by a user change.
        /// </summary>
        private void comboBoxClient_DropDown(object sender, System.EventArgs e)
        {
            if (!m_ClientListLoaded)
            {
                LoadClients();
                m_ClientListLoaded = true;
            }
        }

        /// <summary>
        /// Shows the client search dialog and selects the chosen client in comboBoxClient, or tells
        /// the user the client is not in the list.
        /// </summary>
        private void buttonClientSearch_Click(object sender, System.EventArgs e)
        {
            using (frmSelectClient oFSQC = new frmSelectClient(this.m_oAppObject.AppConfig, this.Icon, this.m_oAppObject.RemoteDataAccessSQL, false, false, false))
            {
                oFSQC.ShowDialog();

                // A null SelectedClientNameGuid means no client was chosen, so nothing changes.
                if (oFSQC.SelectedClientNameGuid != null)
                {
                    if (!TrySelectClient(oFSQC.SelectedClientNameGuid.ClientID))
                    {
                        MessageBox.Show(this, WeltaRia.PKTestHarness.Resources.Strings.ClientUnavailable, this.Text);
                    }
                }
            }
        }

        /// <summary>
        /// Selects the combo item whose ID matches clientID, loading the client list first if
        /// needed, and returns whether any item matched.
        /// </summary>
        private bool TrySelectClient(Guid clientID)
        {
            // The loaded flag is set only if LoadClients returns without throwing; the finally
            // still puts back the default cursor.
            if (!m_ClientListLoaded)
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    this.LoadClients();
                    m_ClientListLoaded = true;
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
            bool wasFound = false;
            
            // Every item must be a NameGUID; the loop does not stop at a match, so if several
            // items match, the last one stays selected.
            foreach (NameGUID nameguid in this.comboBoxClient.Items)
            {
                if (nameguid.ID == clientID)
                {
                    wasFound = true;
                    this.comboBoxClient.SelectedItem = nameguid;
                }
            }
            return wasFound;
        }

        /// <summary>
        /// Exports the drawing of the selected line to a DXF file.
        /// </summary>
        /// <param name="oQuote">The quote.</param>
        private void ExportToDXF(clsQuotation oQuote)
        {
            // File dialogs can change the process's current directory, so it is saved here and put
            // back at the end.
            string originalDirectory = System.IO.Directory.GetCurrentDirectory();

            // A null line item master means no line was available, and the method does nothing
            // more than restore the directory.
            clsLineItemMaster oLIM = this.OnStartActionForSelectedLIM(true, true, true);

            if (oLIM != null)
            {
                ArrayList _primeContainers = null;

                // Special order units take their drawing from the first line item; other lines use
                // the master's serialized drawing primes.
                if (oLIM.HasSpecialOrderUnit())
                {
                    _primeContainers = new PrimeConverter().ConvertStreamToPrimes(((clsLineItem)(oLIM.LineItems[0])).SpecialUnitDrawing);
                }
                else
                {
                    _primeContainers = new PrimeConverter().ConvertStreamToPrimes(oLIM.SerializedDrawingPrimes);
                }

                // A null result from ConvertStreamToPrimes skips the export with no message.
                if (_primeContainers != null)
                {
                    SaveFileDialog oSaveFileDialog = new SaveFileDialog();
                    oSaveFileDialog.InitialDirectory = ".";
                    oSaveFileDialog.Filter = WeltaRia.PKTestHarness.Resources.Strings.FileOpenDialogFilterDxfAll;
                    oSaveFileDialog.FilterIndex = 1;
                    oSaveFileDialog.OverwritePrompt = true;

                    if (oSaveFileDialog.ShowDialog() == DialogResult.OK)
                    {
                        Stream oStream;
                        // OpenFile creates or truncates the file the user chose; if RenderDXF
                        // returns null, the file is left empty.
                        if ((oStream = oSaveFileDialog.OpenFile()) != null)
                        {
                            string oDXFPrimes = new RenderDXF(_primeContainers).DrawPrimesDXF();
                            if (oDXFPrimes != null)
                            {
                                StreamWriter oWriter = new StreamWriter(oStream);
                                oWriter.Write(oDXFPrimes);
                                oWriter.Close();
                            }
                            oStream.Close();
                        }
                    }
                }
            }

            // Runs on every path, including cancel and no selection.
            System.IO.Directory.SetCurrentDirectory(originalDirectory);
        }

        /// <summary>
        /// Renders a scaled drawing of the selected line to a bitmap file or the clipboard.
        /// </summary>
        private void ScaledDrawing(bool Save, double dScale, double dUOM)
        {
            // Saved for the same reason as in ExportToDXF and put back at the end.
            string originalDirectory = System.IO.Directory.GetCurrentDirectory();

            clsLineItemMaster oLIM = this.OnStartActionForSelectedLIM(true, true, true);

            if (oLIM != null)
            {
                ArrayList _primeContainers = null;
                
                if (oLIM.HasSpecialOrderUnit())
                {
                    _primeContainers = new PrimeConverter().ConvertStreamToPrimes(((clsLineItem)(oLIM.LineItems[0])).SpecialUnitDrawing);
                }
                else
                {
                    _primeContainers = new PrimeConverter().ConvertStreamToPrimes(oLIM.SerializedDrawingPrimes);
                }

                if (_primeContainers != null)
                {
                    // Save true writes a BMP file the user picks; false copies the image to the
                    // clipboard.
                    if (Save)
                    {
                        SaveFileDialog oSaveFileDialog = new SaveFileDialog();
                        oSaveFileDialog.InitialDirectory = ".";
                        oSaveFileDialog.Filter = WeltaRia.PKTestHarness.Resources.Strings.FileOpenDialogFilterBmpAll;
                        oSaveFileDialog.FilterIndex = 1;
                        oSaveFileDialog.OverwritePrompt = true;

                        if (oSaveFileDialog.ShowDialog() == DialogResult.OK)
                        {
                            //Create the Render
                            RenderDrawing _renderer = new RenderDrawing
                            {
                                HideDimensions = true,
                                HideTextPrimes = true,
                                PrimeContainers = _primeContainers
                            };

                            // Both branches render with dimensions and text primes hidden, at the
                            // given scale and unit of measure.
                            Image oImage = _renderer.DrawOnMe(true, true, dScale, dUOM);

                            oImage.Save(oSaveFileDialog.FileName, System.Drawing.Imaging.ImageFormat.Bmp);
                            oImage.Dispose();
                        }
                    }
                    else
                    {
                        //Create the Render
                        RenderDrawing _renderer = new RenderDrawing
                        {
                            HideDimensions = true,
                            HideTextPrimes = true,
                            PrimeContainers = _primeContainers
                        };

                        Image oImage = _renderer.DrawOnMe(true, true, dScale, dUOM);

                        // The true argument keeps the image on the clipboard after the application
                        // exits.
                        Clipboard.SetDataObject(oImage, true);
                    }
                }
            }

            System.IO.Directory.SetCurrentDirectory(originalDirectory);
        }

        /// <summary>
        /// Runs global changes on the form's current quote after OnStartAction(true) allows it,
        /// then refreshes the toolbar; returns false when the action is refused.
        /// </summary>
        private bool DoGlobalChanges(bool IsFindAndReplace, bool productChange, bool UpdateScrollPosition)
        {
            if (!this.OnStartAction(true))
                return false;

            // This passes the form's oQuote field; GlobalChanges names its own parameter oQuote
            // too.
            var rv = GlobalChanges(oQuote, IsFindAndReplace, productChange);

            this.UpdateToolbarButtons();

            return rv;
        }

        /// <summary>
        /// Plain global changes; the find-and-replace and product search handlers below differ only
        /// in the flags they pass.
        /// </summary>
        private void menuItemGC_Click(object sender, System.EventArgs e)
        {
            DoGlobalChanges(false, false, true);
        }

        private void menuItemGCFindAndReplace_Click(object sender, System.EventArgs e)
        {

            DoGlobalChanges(true, false, true);
        }

        private void menuItemGCProductSearch_Click(object sender, System.EventArgs e)
        {
            DoGlobalChanges(false, true, true);
        }

        /// <summary>
        /// Series changes use the same start check and toolbar refresh as DoGlobalChanges, but
        /// ignore the result.
        /// </summary>
        private void menuItemSC_Click(object sender, System.EventArgs e)
        {
            if (!OnStartAction(true))
                return;

            GlobalChangesSeries(oQuote);
            this.UpdateToolbarButtons();
        }

        /// <summary>
        /// Shows the chosen global change dialog, then a status window that applies the chosen
        /// options, and redisplays the quote only when that work succeeded.
        /// </summary>
        private bool GlobalChanges(clsQuotation oQuote, bool FindAndReplace, bool productChange)
        {
            bool success = false;

            // Line attributes are refreshed first so the dialog works from the quote's current
            // product knowledge values.
            oQuote.UpdateLinePKAttributes();

            if (m_oAppObject != null)
            {
                AGlobalChangesForm oGlobalChanges = null;

                // Find-and-replace and plain or product change dialogs share the
                // AGlobalChangesForm base, so the remaining steps are the same for both.
                if (FindAndReplace)
                {
                    oGlobalChanges = new GlobalChangesFindAndReplace(m_oAppObject, oQuote, this.GetConfiguratorEntry(), this.m_oProgrammingPoints);
                }
                else
                {
                    oGlobalChanges = new ZALDETIA.GlobalChanges.GlobalChanges(m_oAppObject, oQuote, GetConfiguratorEntry(), false, productChange, m_oProgrammingPoints);
                }

                if (oGlobalChanges.ShowDialog(this) == DialogResult.OK)
                {
                    this.Cursor = Cursors.WaitCursor;

                    ZALDETIA.GlobalChanges.GlobalChangeOptions chosenOptions = oGlobalChanges.GetChosenOptions();

                    // With nothing to do, no status window is shown and success stays false.
                    if (chosenOptions.HasWorkToDo)
                    {
                        // The delegate lets the status window ask this form for a configurator for
                        // each line it changes.
                        var oStatus = new GlobalChangeStatusWPF(chosenOptions, oQuote, m_oAppObject,
                                                    oGlobalChanges.KeepOverridePricesQuoteAnswer.KeepDealerPricing, oGlobalChanges.KeepOverridePricesQuoteAnswer.KeepCustomerPricing, this.GetConfiguratorEntry(),
                                                    System.Globalization.CultureInfo.CurrentCulture, GlobalChangesContext.StandAlone, false, this.Icon, this.m_oProgrammingPoints, false)
                        {
                            CreateConfiguratorFromTestHarness = CreateConfiguratorForGlobalChange
                        };
                        // Owning the WPF window by the form's handle keeps it over the form and
                        // lets CenterOwner center it there.
                        new System.Windows.Interop.WindowInteropHelper(oStatus).Owner = this.Handle;
                        oStatus.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterOwner;

                        oStatus.ShowDialog();

                        success = oStatus.Success;
                    }

                    // Margins and display are refreshed only after a successful run; a cancelled
                    // dialog leaves the quote display as it was.
                    if (success)
                    {
                        UpdateMargin(oQuote);
                        DisplayQuote(true);
                    }
                    this.Cursor = Cursors.Default;
                }
                // The dialog is disposed and configurator state released on every path except an
                // exception.
                oGlobalChanges.Dispose();
                oGlobalChanges = null;

                this.AfterReleaseConfigurator();
            }
            return success;
        }

        /// <summary>
        /// Creates a configurator for one line from the selected product knowledge version and the
        /// line's brand, running on the UI thread whatever thread calls it.
        /// </summary>
        private IConfigurator CreateConfiguratorForGlobalChange(clsLineItemMaster line, bool productChange)
        {
            IConfigurator oConfigurator;
            // When called off the UI thread, the method runs itself again through Invoke, which
            // waits, and returns the configurator the lambda stored.
            if (this.comboBoxPKVersion.InvokeRequired)
            {
                oConfigurator = null;
                this.comboBoxPKVersion.Invoke(new Action(() =>
                {
                oConfigurator = this.CreateConfiguratorForGlobalChange(line, productChange);
                }));

                return oConfigurator;
            }

            ConfiguratorStructPP oConfigStruct = (ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem;
            if (line.ConfiguratorClass == ConfiguratorClasses.Stairs)
            {
                // The struct is cloned first so the combo's selected item keeps its own
                // ClassToLoad.
                oConfigStruct = oConfigStruct.Clone();
                oConfigStruct.ClassToLoad = ConfiguratorClasses.Stairs;
            }
            return this.CreateConfigurator(oConfigStruct, line.BrandID, false, line, productChange);
        }

        /// <summary>
        /// Returns the quote's first line item master with the given brand, or null when the quote
        /// is null or has no such line.
        /// </summary>
        private clsLineItemMaster FindFirstLineItemMasterWithBrandID(clsQuotation quote, int brandID)
        {
            clsLineItemMaster lim = null;

            if (quote != null)
            {
                foreach (clsLineItemMaster temp in quote.LineItemMasters)
                {
                    if (temp.BrandID == brandID)
                    {
                        lim = temp;
                        break;
                    }
                }
            }
            return lim;
        }

        /// <summary>
        /// Creates one configurator per brand before the series dialog opens, hands the same
        /// dictionary to the dialog and the status window, and disposes every configurator at the
        /// end.
        /// </summary>
        private bool GlobalChangesSeries(clsQuotation oQuote)
        {
            bool success = false;

            oQuote.UpdateLinePKAttributes();

            int defaultBrand = 0;
            Dictionary<int, IConfigurator> configuratorsByBrand = new Dictionary<int, IConfigurator>();
            ConfiguratorStructPP structPP = (ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem;
            // Brand 0 always gets a configurator, with null as its line when the quote has no
            // brand 0 line.
            configuratorsByBrand.Add(defaultBrand, this.CreateConfigurator(structPP, defaultBrand, false, this.FindFirstLineItemMasterWithBrandID(oQuote, defaultBrand), false));
            // TryGetValue skips brands that already have one; for example, BrandIDs 0, 5, 5 and 7
            // give keys 0, 5 and 7, so three configurators in all.
            foreach(int brandID in oQuote.BrandIDs)
            {
                if (!configuratorsByBrand.TryGetValue(brandID, out var configurator))
                {
                    var lim = this.FindFirstLineItemMasterWithBrandID(oQuote, brandID);
                    configuratorsByBrand.Add(brandID, this.CreateConfigurator(structPP, brandID, false, lim, false));
                }
            }

            GlobalChangesSeries oGlobalChangesSeries = new GlobalChangesSeries(oQuote, false, m_oAppObject, GetConfiguratorEntry( ), GlobalChangesContext.StandAlone, null, configuratorsByBrand, m_oProgrammingPoints);
            if (oGlobalChangesSeries.ShowDialog(this) == DialogResult.OK)
            {
                this.Cursor = Cursors.WaitCursor;

                // GetChosenOptions is called twice, once for the check and once for the status
                // window.
                if (oGlobalChangesSeries.GetChosenOptions().HasWorkToDo)
                {
                    GlobalChangesSeriesStatus oGCSStataus = new GlobalChangesSeriesStatus(oGlobalChangesSeries.GetChosenOptions(), oQuote,
                                                                 this.m_oAppObject, false,
                                                                  false, this.GetConfiguratorEntry(), System.Globalization.CultureInfo.CurrentCulture,
                                                                  GlobalChangesContext.StandAlone, false, this.Icon, this.m_oProgrammingPoints);
                    oGCSStataus.ConfiguratorsByBrand = configuratorsByBrand;
                    oGCSStataus.ShowDialog();
                    success = oGCSStataus.Success;
                    oGCSStataus.Dispose();
                }

                // The quote is redisplayed only when the status window reports success.
                if (success)
                {
                    UpdateMargin(oQuote);
                    DisplayQuote(true);
                }

                this.Cursor = Cursors.Default;
            }
            oGlobalChangesSeries.Dispose();

            // The configurators are disposed after both windows are done, also when the dialog was
            // cancelled.
            foreach (IConfigurator temp in configuratorsByBrand.Values)
            {
                temp.Dispose();
            }
            configuratorsByBrand = null;
            this.AfterReleaseConfigurator();

            return success;
        }


        /// <summary>
        /// The cache is saved before the base class runs closing, whether or not a handler then
        /// cancels the close.
        /// </summary>
        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            SavePKCacheMRUFile();

            base.OnClosing(e);
        }

        /// <summary>
        /// Does nothing when no cache is loaded; it writes to the same file path PKCacheThread
        /// reads, so a saved cache is reused by the next load.
        /// </summary>
        private void SavePKCacheMRUFile()
        {
            if (m_oPKDataCache != null)
            {
                // If the product knowledge test drive has been run before this, save the PK data cache to the same 
                // directory that the local center point database is located in, called "PKCacheMRU.dat". 
                m_oPKDataCache.Save(System.IO.Path.GetDirectoryName(m_oToolsConfig.LocalBrabeRenDatabase) + @"\" + "PKCacheMRU.dat");
            }
        }

        /// <summary>
        /// Loads the default programming points object.
        /// </summary>
        private void LoadDefaultProgrammingPointsObject()
        {
            // Loads the programming points type by fixed assembly and class name through
            // reflection and stores the instance in m_oProgrammingPoints.
            string sAssembly;
            string sClassName;
            Assembly oAssembly = null;

            sAssembly = "ProgrammingPoints";
            sClassName = "WeltaRia.ProgrammingPoints.ProgrammingPoints";

            // Initialize the assembly and bind a new instance of the object to the m_oProgrammingPoints object

            oAssembly = System.Reflection.Assembly.Load(sAssembly);
            // Assembly.Load throws when the assembly cannot be found, so this check does not catch
            // that case.
            if (oAssembly != null)
            {
                // CreateInstance ignores case in the class name and returns null when no such type
                // exists.
                m_oProgrammingPoints = (AProgrammingPoints)oAssembly.CreateInstance(sClassName, true);
            }

            // Leaves nothing half done: either m_oProgrammingPoints is set or an exception tells
            // the caller which type failed.
            if (m_oProgrammingPoints == null)
                throw new System.ApplicationException("Could not create Programming Point object " + sAssembly + "." + sClassName);
        }

        /// <summary>
        /// Handles the SelectedIndexChanged event of the comboBoxPKVersion control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void comboBoxPKVersion_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The XML for the new selection is loaded before the previous item's XML is cleared.
            if (this.comboBoxPKVersion.SelectedIndex >= 0)
            {
                PreparePKVersionStruct((ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem);
            }

            // Only the previously selected item is cleared, and index 0 is never cleared here,
            // since the test requires an index above 0.
            if ((m_iLastSelectedIndex > 0) && (m_iLastSelectedIndex < this.comboBoxPKVersion.Items.Count))
            {
                //Clear out the last PKVersionXML from memory
                ((ConfiguratorStructPP)this.comboBoxPKVersion.Items[m_iLastSelectedIndex]).PKVersionXML = string.Empty;
            }

            m_iLastSelectedIndex = this.comboBoxPKVersion.SelectedIndex;

            // Brands are reloaded for the new version.
            LoadBrands();

            //We need to unload since the item has been changed
            SavePKCacheMRUFile();

            // The loaded cache was built for the old version, so it is saved and then dropped.
            m_oPKDataCache = null;

            //We need to update the status
            UpdatePKCacheStatus();

            // The check box is enabled only when a version is selected and its PKVersion is -1.
            this.cb_Raptor.Enabled = (this.comboBoxPKVersion.SelectedIndex >= 0) && (((ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem).PKVersion == -1);
        }

        /// <summary>
        /// Loads the PK version XML and the brand PK version information into <paramref name="versionStruct"/>
        /// if it is non-null and has a non-negative PKVersion.
        /// </summary>
        /// <param name="versionStruct">The version struct.</param>
        private void PreparePKVersionStruct(ConfiguratorStructPP versionStruct)
        {
            // Entries with a negative PKVersion, such as -1, get no XML or brand versions loaded
            // here.
            if ((versionStruct != null) && (versionStruct.PKVersion >= 0) && (m_oAppObject != null))
            {
                versionStruct.PKVersionXML = m_oAppObject.LocalDataAccess.GetPKVersionXML(versionStruct.ConfiguratorType, versionStruct.PKVersion);
                versionStruct.BrandPKVersionInformation = m_oAppObject.LocalDataAccess.GetBrandPKVersions(versionStruct.ConfiguratorType, versionStruct.PKVersion);
            }
        }

        /// <summary>
        /// Creates the managed accessories form from the configured assembly and class, falling
        /// back to FormSeparateShipDates, then initializes whichever form was created.
        /// </summary>
        private IManagedAccessories CreateCustomManagedAccessoriesForm(Icon AppIcon, clsQuotation Quote, bool IsPOView, clsApplicationObject oAppObject)
        {
            IManagedAccessories foo = null;

            // Both configuration strings must be non-empty for the reflection path to be tried.
            if ((oAppObject.AppConfig.ManagedAccessoriesFormAssembly.Length > 0) && (oAppObject.AppConfig.ManagedAccessoriesFormClass.Length > 0))
            {
                try
                {
                    string sAssembly = oAppObject.AppConfig.ManagedAccessoriesFormAssembly;
                    string sClassName = oAppObject.AppConfig.ManagedAccessoriesFormClass;

                    Assembly oAssembly = System.Reflection.Assembly.Load(sAssembly);
                    if (oAssembly != null)
                    {
                        // The parameterless constructor is used and case is ignored; a load
                        // failure, a missing type or a failed cast all end with foo still null.
                        foo = (IManagedAccessories)oAssembly.CreateInstance(sClassName, true, BindingFlags.Default, null, null, null, null);
                    }
                }
                catch
                {
                    /*
                     * If something goes wrong here then we must somehow
                     * create the form anyways.
                     */
                }
            }

            // Reached whenever the reflection path was skipped, failed or returned null.
            if (foo == null)
            {
                foo = new FormSeparateShipDates();
            }

            // Initialize runs on both the configured form and the fallback form.
            foo.Initialize(AppIcon, Quote, IsPOView, oAppObject);
            return foo;
        }

        /// <summary>
        /// Handles the Click event of the menuItemPKCache control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void menuItemPKCache_Click(object sender, System.EventArgs e)
        {
            // Initialize the collection of the possible exceptions.
            m_ePKCacheException = null;

            // Extract the selected LIM.
            clsLineItemMaster oLIM = this.FindSelectedLIM();

            // Obtain a copy of the selected prod knwldg version struct.
            var oConfigStruct = ((ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem).Clone();

            // If a LIM is selected, load the configurator class of that LIM.
            if (oLIM != null)
                oConfigStruct.ClassToLoad = oLIM.ConfiguratorClass;

            // A copy of the struct is used so the combo's item keeps its ClassToLoad; brand 0 is
            // passed, and the cast throws unless the configurator is a WindowAndDoorConfigurator.
            var oConfigurator = (WindowAndDoorConfigurator)CreateConfigurator(oConfigStruct, 0, true, oLIM, false);

            // PKCacheThread takes this configurator as its thread argument and stores any error in
            // m_ePKCacheException instead of throwing it.
            ASITBox.Show(new Thread(new ParameterizedThreadStart(PKCacheThread))
            {
                Name = "GetPKDataCache"
            }, WeltaRia.PKTestHarness.Resources.Strings.LoadingPKCache, this.Text, false, oConfigurator);

            // The error field was cleared at the start of this method, so an error from an earlier
            // load is not shown again.
            if (m_ePKCacheException != null)
            {
                ErrorHandler eh = new ErrorHandler(m_ePKCacheException);
                eh.ShowDialog(this);
                m_ePKCacheException = null;
            }
            // The configurator is released and the cache status label updated whether or not
            // loading failed.
            ReleaseConfigurator(ref oConfigurator);
            AfterReleaseConfigurator();
            UpdatePKCacheStatus();
        }

        /// <summary>
        /// Handles the Click event of the menuItemUnloadPKCache control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void menuItemUnloadPKCache_Click(object sender, System.EventArgs e)
        {
            // The cache is saved before it is dropped, so its file can be reused by the next load.
            SavePKCacheMRUFile();

            m_oPKDataCache = null;
            UpdatePKCacheStatus();
        }

        /// <summary>
        /// A thread to help facilitate the loading of the PK Cache.
        /// </summary>
        /// <param name="o">The WindowAndDoorConfigurator which we are using to load the cache.</param>
        private void PKCacheThread(object o)
        {
            try
            {
                // The argument must be the WindowAndDoorConfigurator that menuItemPKCache_Click
                // passes in.
                WindowAndDoorConfigurator oConfigurator = (WindowAndDoorConfigurator)o;

                // Builds the cache from the same file path SavePKCacheMRUFile writes to.
                m_oPKDataCache = (PKDataCache)oConfigurator.GetPKDataCache(System.IO.Path.GetDirectoryName(m_oToolsConfig.LocalBrabeRenDatabase) + @"\" + "PKCacheMRU.dat");
            }
            catch (Exception ex)
            {
                //Save this exception in a field variable to be checked on the main thread post invoke.
                m_ePKCacheException = ex;
            }
        }

        /// <summary>
        /// Updates the PK cache status.
        /// </summary>
        private void UpdatePKCacheStatus()
        {
            if (m_oPKDataCache != null)
            {
                this.labelPKCacheStatus.Text = WeltaRia.PKTestHarness.Resources.Strings.Loaded;
            }
            else
            {
                this.labelPKCacheStatus.Text = WeltaRia.PKTestHarness.Resources.Strings.NotLoaded;
            }
        }

        /// <summary>
        /// Called when [menu item new line custom CIB xml].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
        private void mnuNewLineFromCustomXml_Click(object sender, EventArgs e)
        {
            // Builds a new line from a user-picked options XML file through the selected
            // configurator and, on success, adds it to the quote, the line list and the editor.
            string sErrorMessage = string.Empty;

            try
            {
                OpenFileDialog oOpenFileDialog = new OpenFileDialog();
                oOpenFileDialog.Filter = WeltaRia.PKTestHarness.Resources.Strings.FileOpenDiaglogFilterXmlAll;
                oOpenFileDialog.RestoreDirectory = true;
                oOpenFileDialog.Title = WeltaRia.PKTestHarness.Resources.Strings.SelectCustomOptionsFile;
                // A cancelled dialog or a file that no longer exists does nothing.
                if (oOpenFileDialog.ShowDialog() == DialogResult.OK)
                {
                    if (System.IO.File.Exists(oOpenFileDialog.FileName))
                    {
                        Cursor = Cursors.WaitCursor;

                        //grab the text we want to send to the configurator
                        string sCustomXml = System.IO.File.ReadAllText(oOpenFileDialog.FileName);

                        //create the new LIM
                        clsLineItemMaster oLim = new clsLineItemMaster(oQuote.NextLineItemMasterNumber)
                        {
                            IsUnitConfigurationLoaded = true,
                            Quantity = 1,
                            CallConfiguratorOnQtyChange = false,
                            BrandID = ((Brand)this.cboBrands.Items[this.cboBrands.SelectedIndex]).BrandID //set the LIM's brand
                        };

                        //create the configurator with the brand
                        IConfigurator oConfigurator = this.CreateConfigurator((ConfiguratorStructPP)this.comboBoxPKVersion.SelectedItem, oLim.BrandID, false, oLim, false);
                        // The params carry the custom XML, the new line and an error message slot;
                        // they are serialized, passed to the configurator by ref and read back.
                        ConfiguratorLineItemMasterParams limParams = new ConfiguratorLineItemMasterParams
                        {
                            CustomOptionsXml = sCustomXml,
                            ErrorMessage = sErrorMessage,
                            LineItemMaster = oLim,
                            RethrowErrors = true
                        };

                        //this should have the default CIB settings since we just created it
                        string sSerializedLim = limParams.GetSerialization();

                        oLim.GetSerialization();

                        //creat the LIM using the test harness settings and update the test harness serialization
                        bool bSuccess;
                        try
                        {
                            // The configurator rewrites sSerializedLim in place, so the updated
                            // line and error message come back in that string.
                            bSuccess = oConfigurator.NewLineItemMasterFromXML(ref sSerializedLim);
                        }
                        finally
                        {
                            // The configurator is released even when NewLineItemMasterFromXML
                            // throws; the outer catch then reports the error.
                            this.ReleaseConfigurator(ref oConfigurator);
                            this.AfterReleaseConfigurator();
                        }
                        // Loading the returned text replaces the params' line item master and
                        // error message with the configurator's results.
                        limParams.LoadSerialization(sSerializedLim);

                        sErrorMessage = limParams.ErrorMessage;
                        // Only on success is the configured line added to the quote, shown in the
                        // line list and opened for editing.
                        if (bSuccess)
                        {
                            oLim = limParams.LineItemMaster;
                            oQuote.AddLineItemMaster(oLim);
                            AddLineItem(oLim);
                            EditLineItem(oLim);
                        }
                        else
                        {
                            // A blank error message from the configurator is replaced by a generic
                            // line creation failure text.
                            sErrorMessage = !string.IsNullOrWhiteSpace(sErrorMessage) ? sErrorMessage : WeltaRia.PKTestHarness.Resources.Strings.LineCreationFailed;

                            MessageBox.Show(this, sErrorMessage, WeltaRia.PKTestHarness.Resources.Strings.ApplicationName, MessageBoxButtons.OK);
                        }

                        Cursor = Cursors.Default;
                    }
                }
            }
            catch (Exception ex)
            {
                // Errors anywhere above, including no brand selected, which makes the Items lookup
                // throw, reset the cursor and show the error dialog.
                Cursor = Cursors.Default;

                ErrorHandler eh = new ErrorHandler(ex);
                eh.ShowDialog(this);
            }
        }

        /// <summary>
        /// Called when [menu item new SunRoom].
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
		private void menuItemNewSunroom_Click(object sender, System.EventArgs e)
        {
            // All line creation work happens in CreateNewLine; this handler only chooses its
            // arguments.
            CreateNewLine(false, null, true, null, null);
        }
    }
}
