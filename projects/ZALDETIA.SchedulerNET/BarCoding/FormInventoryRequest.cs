/*
 * Turns scanner or keyboard keystrokes into inventory requests for a chosen destination branch.
 * Keys build up in m_sInput until Enter. The line is then split on the configured delimiter, and
 * one sublocation token is taken out by its prefix. The remaining tokens are read as part code,
 * quantity and UOM. A lone part code loads the item and sets m_WaitingForQuantity, so the next
 * single token becomes the quantity for m_oCurrentItem. Each created request is kept in m_dctUndo
 * and shown in mnuUndo under the same ToString text, where clicking it asks the data layer to
 * reverse it. The chosen location is restored when the form is built and saved when it closes.
 */
namespace ZALDETIA.SchedulerNET.BarCoding
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Drawing;
    using System.Windows.Forms;
    using ZALDETIA.InventoryManager;
    using ZALDETIA.SchedulerNET.Properties;
    using System.Linq;

    public partial class FormInventoryRequest : Form
    {
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_Inventory_Request_Form.htm";
        /// <summary>
        /// Keystroke buffer. It is appended to by printable keys, shortened by backspace, and
        /// emptied after every Enter whatever the outcome.
        /// </summary>
        private string m_sInput = "";
        private const string DEFAULT_SCAN_MESSAGE = "Select part location. Enter part code, (part code | quantity), or (part code | quantity | UOM)";
        private const string MESSAGE_AFTER_PART_CODE_ENTERED = "Select UOM and enter quantity";
        private const string UNABLE_TO_SET_UOM_ERROR_MESSAGE = "Unable to set Unit of Measure: ";
        private const string UOM_HAS_INVALID_ID = "Currently selected unit of measure has an invalid ID";
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// True after a part code was scanned alone. It makes the next single-token scan be read as
        /// a quantity for m_oCurrentItem, and it turns the Undo/Reset button into a Reset.
        /// </summary>
        private bool m_WaitingForQuantity; 
        /// <summary>
        /// Item from the last part-code lookup. Quantity-only scans and the undo record take their
        /// item from here.
        /// </summary>
        private InventoryItem m_oCurrentItem;
        /// <summary>
        /// Keyed by the request's ToString text, which is also the Text and Name of its mnuUndo
        /// entry, so a clicked menu item finds its request here.
        /// </summary>
        private Dictionary<string, InventoryRequestStackInfo> m_dctUndo;

        /// <summary>
        /// Initializes a new instance of the <see cref="FormInventoryRequest"/> class.
        /// </summary>
        public FormInventoryRequest(BaseDataAccess oDataAccess)
        {
            this.InitializeComponent();

            // Intialize the help provider object
            hpHelpProvider = new HelpProvider();
            // Shows the title-bar help button. With the keyword and Topic navigator below, help
            // opens the given page inside the .chm file.
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            m_oDataAccess = oDataAccess;
            // Must come after m_oDataAccess is set, because binding the combo can raise
            // cboLocation_SelectedIndexChanged, which queries sublocations. It must also come
            // before LoadPreferences, since a saved SelectedValue can only be matched once the
            // list is bound.
            LoadLocationComboBox();
            LoadPreferences();
            // Saves the location on close, using the same lblLocation.Text key that
            // LoadPreferences reads.
            this.FormClosed += (sender, e) => SavePreferences();

            // Both the control's KeyPress and its KeyPressEvent go to the form's handler, so
            // keystrokes from either source reach the same buffer.
            this.scanStatusControl1.KeyPress += new KeyPressEventHandler(this.FormInventoryRequest_KeyPress);
            this.scanStatusControl1.KeyPressEvent += new KeyPressEventHandler(this.FormInventoryRequest_KeyPress);

            // Locks the destination location for users with this security flag. They keep whatever
            // LoadPreferences or the first bound row selected.
            if (BaseDataAccess.GetUserSecurity(m_oDataAccess.User, "MPScanDisableLocation"))
            {
                cboLocation.Enabled = false;
            }

            // Hiding the box also blocks urgent requests, because the quantity step requires the
            // box to be visible as well as checked.
            if (BaseDataAccess.GetUserSecurity(m_oDataAccess.User, "MPScanHideUrgentRequest"))
            {
                chkUrgent.Visible = false;
            }

            // UOM stays locked until a part code is scanned alone; only then can the user pick a
            // unit by hand.
            this.cboUOM.Enabled = false;
            m_dctUndo = new Dictionary<string, InventoryRequestStackInfo>();
            this.itemMasterDetails1.Initialize(this.m_oDataAccess);
            this.scanStatusControl1.Focus();
            this.DisplayScanStatusMessage(DEFAULT_SCAN_MESSAGE, false);
        }

        private void LoadLocationComboBox()
        {
            // Only branches usable as a destination are listed. The filter then drops inactive
            // rows, so SelectedValue is always the BranchID of an active branch.
            DataTable oTable = m_oDataAccess.GetBranchesWithLocationType(LocationType._Destination);

            BindingSource oBindingSource = new BindingSource();
            oBindingSource.DataSource = new DataView(oTable);
            oBindingSource.Filter = "IsActive = 1";

            this.cboLocation.ValueMember = "BranchID";
            this.cboLocation.DisplayMember = "Name";
            this.cboLocation.DataSource = oBindingSource;
        }

        /// <summary>
        /// Rebinds the UOM list to the units allowed for one item, replacing the previous item's
        /// units.
        /// </summary>
        private void LoadUOMComboBox(int itemMasterID)
        {
            DataTable oTable = m_oDataAccess.GetUnitsOfMeasureForItemMaster(itemMasterID);

            BindingSource oBindingSource = new BindingSource();
            oBindingSource.DataSource = new DataView(oTable);

            this.cboUOM.ValueMember = "UnitID";
            this.cboUOM.DisplayMember = "UnitName";
            this.cboUOM.DataSource = oBindingSource;
        }

        /// <summary>
        /// Matches on the exact, case-sensitive UnitName text. The loop does not stop at a match,
        /// so if two rows share a name the last one is selected. Returns false when nothing matches
        /// or the list is empty, and leaves the selection unchanged in that case.
        /// </summary>
        private bool SetUOMComboBox(string UOMToSet)
        {
            bool bIsSet = false;
            for (int index = 0; index < this.cboUOM.Items.Count; index++)
            {
                DataRowView aTempRow = (DataRowView)this.cboUOM.Items[index];
                if (aTempRow.Row["UnitName"].ToString() == UOMToSet)
                {
                    this.cboUOM.SelectedIndex = index;
                    bIsSet = true;
                }
            }

            return bIsSet;
        }

        /// <summary>
        /// Returns the bound UnitID of the selected row, or -1 if its text does not parse as an
        /// int. The quantity step treats -1 as an invalid unit.
        /// </summary>
        private int GetSelectedUOMID()
        {
            string sUOMID = this.cboUOM.SelectedValue.ToString();
            int uomID = -1;
            int uomTemp = -1;
            if (Int32.TryParse(sUOMID, out uomTemp))
            {
                uomID = uomTemp;
            }

            return uomID;
        }

        /// <summary>
        /// Errors turn the panel red and play the warning sound. Other messages turn it green, and
        /// the OK sound plays only for text containing "successfully", that is, created or removed
        /// requests. Both sounds depend on the ErrorBeep setting.
        /// </summary>
        private void DisplayScanStatusMessage(string sMessage, bool IsError)
        {
            this.scanStatusControl1.UpdateScanStatusLabel(sMessage);

            if (IsError)
            {
                this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
            else
            {
                this.scanStatusControl1.UpdateScanStatusPanelColor(Color.Green);
                if (m_oDataAccess.SchedulerConfiguration.ErrorBeep && sMessage.Contains("successfully"))
                {
                    Scanning.MessageBeep(Resources.Ok);
                }
            }
        }

        private void SavePreferences()
        {
            // Save the Inventory Request Location
            ScanPreferencesList preferences = new ScanPreferencesList();
            preferences.ScanPreferencesEnum = ScanPreferencesEnum.InventoryRequest;

            // With no location selected, an empty list is still saved.
            if (this.cboLocation.SelectedValue != null)
            {
                ScanPreferences sp = new ScanPreferences();
                sp.Name = this.lblLocation.Text;
                sp.Value = this.cboLocation.SelectedValue.ToString();
                preferences.Add(sp);
            }

            m_oDataAccess.SavePreferencesScanning(preferences);
        }

        private void LoadPreferences()
        {
            // Load the Inventory Request Location
            ScanPreferencesList preferences = m_oDataAccess.LoadPreferencesScanning(ScanPreferencesEnum.InventoryRequest);

            try
            {
                if (preferences != null && preferences.Count > 0)
                {
                    ScanPreferences pref = null;
                    // Looked up by the label's display text, so a changed label caption loses the
                    // stored preference.
                    pref = preferences[lblLocation.Text];
                    if (pref != null)
                    {
                        // A non-numeric stored value makes Convert throw; the catch below swallows
                        // it and the form keeps its default selection.
                        this.cboLocation.SelectedValue = Convert.ToInt32(pref.Value);
                    }
                }
            }
            catch
            {
                // just always catch
            }

            preferences = null;
        }

        /// <summary>
        /// Handles scanner and keyboard input for the inventory request.
        /// </summary>
        /// <param name="sender">The sender.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.KeyPressEventArgs"/> instance containing the event data.</param>
        private void FormInventoryRequest_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter ends a scan; every other key only edits the buffer.
            if (e.KeyChar == '\r')
            {
                m_sInput = m_sInput.Trim();
                bool DoneProcessingPartCode = false;
                if (this.cboLocation.SelectedValue != null)
                {
                    int destinationLocationID = Convert.ToInt32(this.cboLocation.SelectedValue);
                    string sMessage = "";
                    string sSubLocationCode = string.Empty;

                    double dQty = 0;
                    bool IsPartCodeTokenPresent = false;
                    bool IsQuantityTokenPresent = false;
                    bool IsUOMTokenPresent = false;
                    bool IsSubLocationTokenPresent = false;

                    string sItem = "";
                    string sQty = "";
                    string sUOM = "";

                    // With delimiter '|', "ABC||5" gives ["ABC","5"], because empty pieces are
                    // dropped. A bare Enter gives no tokens and ends in "Invalid scan input".
                    string[] Tokens = m_sInput.Split(new[] { m_oDataAccess.SchedulerConfiguration.ScanFormDelimiter }, StringSplitOptions.RemoveEmptyEntries);
                    if (Tokens != null)
                    {
                        List<string> tokensList = new List<string>(Tokens);

                        // Check if it has a sublocation token
                        string sublocationPrefix = m_oDataAccess.SchedulerConfiguration.SubLocationScanningPrefix;
                        // Only the first token with the sublocation prefix is taken out, and it
                        // can sit in any position. Later tokens shift down, so "ABC|<prefix>A1|5"
                        // is read as part ABC, quantity 5.
                        for (int i = 0; i < tokensList.Count; i++)
                        {
                            string token = tokensList[i];
                            if (token.StartsWith(sublocationPrefix))
                            {
                                IsSubLocationTokenPresent = true;
                                // A token that is only the prefix yields an empty code, which is
                                // then looked up as is.
                                sSubLocationCode = token.Length > sublocationPrefix.Length ? token.Substring(sublocationPrefix.Length) : string.Empty;
                                tokensList.RemoveAt(i);
                                break;
                            }
                        }
                        
                        // Any tokens past the third are ignored, so "ABC|5|EA|X" means part ABC,
                        // quantity 5, UOM EA.
                        if (tokensList.Count > 2)
                        {
                            sItem = tokensList[0];
                            sQty = tokensList[1];
                            sUOM = tokensList[2];
                            IsPartCodeTokenPresent = true;
                            IsQuantityTokenPresent = true;
                            IsUOMTokenPresent = true;
                        }
                        else if (tokensList.Count > 1)
                        {
                            sItem = tokensList[0];
                            sQty = tokensList[1];
                            IsPartCodeTokenPresent = true;
                            IsQuantityTokenPresent = true;
                        }
                        else if (tokensList.Count > 0)
                        {
                            string token = tokensList[0];
                            // A quantity-only scan reuses the pending item's code and skips the
                            // part lookup. The unit stays whatever cboUOM holds, which the user
                            // may have changed while the box was enabled.
                            if (this.m_WaitingForQuantity)
                            {
                                sItem = m_oCurrentItem.Code;
                                sQty = token;
                                IsQuantityTokenPresent = true;
                                this.m_WaitingForQuantity = false;
                            }
                            else
                            {
                                sItem = token;
                                IsPartCodeTokenPresent = true;
                            }
                        }
                        else
                        {
                            this.DisplayScanStatusMessage("Invalid scan input", true);
                            this.itemMasterDetails1.ClearData();
                            this.m_WaitingForQuantity = false;
                        }
                    }
                    
                    // Scan the Part Code
                    if (IsPartCodeTokenPresent && !DoneProcessingPartCode)
                    {
                        // Replaces m_oCurrentItem on every part scan, even when the lookup returns
                        // null.
                        m_oCurrentItem = m_oDataAccess.GetInventoryItemByCode(sItem);
                        if (m_oCurrentItem != null)
                        {
                            this.itemMasterDetails1.SetData(m_oCurrentItem);

                            // Without a quantity, the form waits and the button becomes Reset; the
                            // request itself is created by a later scan.
                            if (!IsQuantityTokenPresent)
                            {
                                DisplayScanStatusMessage(MESSAGE_AFTER_PART_CODE_ENTERED, false);
                                m_WaitingForQuantity = true;
                            }

                            this.btnUndoReset.Text = "Reset";
                            this.btnUndoReset.Enabled = true;

                            LoadUOMComboBox(m_oCurrentItem.ItemID);

                            // With no UOM token, the item's stock unit is chosen. If that unit is
                            // not in the item's list, processing stops and any pending quantity
                            // wait is cancelled.
                            if (!IsUOMTokenPresent)
                            {
                                if (!SetUOMComboBox(m_oCurrentItem.UnitOfStock))
                                {
                                    DisplayScanStatusMessage(UNABLE_TO_SET_UOM_ERROR_MESSAGE + m_oCurrentItem.UnitOfStock, true);
                                    DoneProcessingPartCode = true;
                                    m_WaitingForQuantity = false;
                                    this.itemMasterDetails1.ClearData();
                                }
                            }

                            // The combo is enabled only for a part code on its own, so the user
                            // can choose a unit before the quantity scan.
                            if (IsQuantityTokenPresent || IsUOMTokenPresent)
                            {
                                cboUOM.Enabled = false;
                            }
                            else
                            {
                                cboUOM.Enabled = true;
                            }
                        }
                        else
                        {
                            DisplayScanStatusMessage("No item found with a code: " + sItem, true);
                            this.itemMasterDetails1.ClearData();
                            DoneProcessingPartCode = true;
                        }
                    }

                    // Scan the UOM
                    if (IsUOMTokenPresent && !DoneProcessingPartCode)
                    {
                        // The scanned unit overrides the stock-unit default. If it does not match,
                        // the quantity step is skipped.
                        if (!SetUOMComboBox(sUOM))
                        {
                            DisplayScanStatusMessage(UNABLE_TO_SET_UOM_ERROR_MESSAGE + sUOM, true);
                            this.itemMasterDetails1.ClearData();
                            DoneProcessingPartCode = true;
                        }

                        cboUOM.Enabled = false;
                    }

                    // Scan Sub-location, this is optional
                    if (IsSubLocationTokenPresent && !DoneProcessingPartCode)
                    {
                        // The code is resolved within the selected destination branch only.
                        int? subLocationId = this.m_oDataAccess.GetSubLocationIDByCode(sSubLocationCode, destinationLocationID);

                        // Sublocation provided but it cannot be matched to this branch.
                        if (subLocationId == null)
                        {
                            this.DisplayScanStatusMessage("No sublocation " + sSubLocationCode + " exists for this location.", true);
                            this.itemMasterDetails1.ClearData();
                            DoneProcessingPartCode = true;
                        }
                        else
                        {
                            // Find the matching sublocation in the dropdown list, could be filtered.
                            bool located = false;

                            // The code can resolve in the database and still be missing from the
                            // dropdown list. The blank first entry and any entry without an ID are
                            // skipped.
                            foreach (SubLocation sl in cboSubLocation.Items)
                            {
                                if (sl.ID.HasValue)
                                {
                                    if (sl.ID.Value == subLocationId.Value)
                                    {
                                        cboSubLocation.SelectedItem = sl;
                                        located = true;
                                        break;
                                    }
                                }
                            }
                            if (!located)
                            {
                                this.DisplayScanStatusMessage("Invalid sublocation " + sSubLocationCode + " for this location.", true);
                                this.itemMasterDetails1.ClearData();
                                DoneProcessingPartCode = true;
                            }
                        }
                    }

                    // Scan the Quantity
                    if (IsQuantityTokenPresent && !DoneProcessingPartCode)
                    {
                        // Hidden and checked still counts as not urgent.
                        bool isUrgent = chkUrgent.Visible && chkUrgent.Checked;
                        // Parsing uses the current culture, so "2,5" may be read differently on
                        // different machines.
                        if (Double.TryParse(sQty, out dQty))
                        {
                            int uomID = GetSelectedUOMID();
                            if (uomID < 0)
                            {
                                this.DisplayScanStatusMessage(UOM_HAS_INVALID_ID, true);
                            }
                            else
                            {
                                int? sublocationId = null;
                                // Index 0 is always the blank entry added by
                                // cboLocation_SelectedIndexChanged. The selection is not reset
                                // between scans, so a sublocation chosen earlier is still applied
                                // to later scans that carry no sublocation token.
                                if (this.cboSubLocation.SelectedIndex > 0)
                                {
                                    sublocationId = ((SubLocation)cboSubLocation.SelectedItem).ID.Value;
                                }
                                // On failure the data layer returns null and puts the reason into
                                // sMessage.
                                InventoryRequestStackInfo oInventoryRequest = m_oDataAccess.ScanInventoryRequest(sItem, dQty, uomID, destinationLocationID, sublocationId, isUrgent, ref sMessage);
                                if (oInventoryRequest == null)
                                {
                                    this.DisplayScanStatusMessage(sMessage, true);
                                    this.itemMasterDetails1.ClearData();
                                    m_WaitingForQuantity = false;
                                }
                                else
                                {
                                    oInventoryRequest.InventoryItem = m_oCurrentItem;
                                    // A request whose text matches an earlier one replaces it,
                                    // both here and in the menu below, so each key appears only
                                    // once.
                                    if (m_dctUndo.ContainsKey(oInventoryRequest.ToString()))
                                    {
                                        m_dctUndo.Remove(oInventoryRequest.ToString());
                                    }

                                    m_dctUndo.Add(oInventoryRequest.ToString(), oInventoryRequest);

                                    if (this.mnuUndo.Items.ContainsKey(oInventoryRequest.ToString()))
                                    {
                                        this.mnuUndo.Items.RemoveByKey(oInventoryRequest.ToString());
                                    }
                                    // The text and the key name are both set to the request text.
                                    // RemoveByKey above matches the name, and mnuUndo_ItemClicked
                                    // matches the text.
                                    this.mnuUndo.Items.Add(new ToolStripMenuItem(oInventoryRequest.ToString(), null, null, oInventoryRequest.ToString()));
                                    
                                    this.btnUndoReset.Text = "Undo";
                                    this.btnUndoReset.Enabled = true;

                                    // A positive requisition ID means an internal requisition was
                                    // created; otherwise the transfer-request ID is reported.
                                    if (oInventoryRequest.InternalRequisitionID > 0)
                                    {
                                        this.DisplayScanStatusMessage("Internal requisition INT" + oInventoryRequest.InternalRequisitionID.ToString() + " created successfully", false);
                                    }
                                    else
                                    {
                                        this.DisplayScanStatusMessage("Inventory transfer request #" + oInventoryRequest.InventoryTransferRequestID.ToString() + " created successfully", false);    
                                    }
                                    m_WaitingForQuantity = false;
                                }
                            }
                        }
                        else
                        {
                            this.DisplayScanStatusMessage("Invalid scan input", true);
                            this.itemMasterDetails1.ClearData();
                            m_WaitingForQuantity = false;
                        }
                    }
                } // if selected destination
                else
                {
                    // Any scanned text is thrown away after this prompt, because the buffer is
                    // cleared just below.
                    MessageBox.Show("Please select a source location before scanning your part.", "Scan Inventory Request", MessageBoxButtons.OK);
                }

                m_sInput = "";
                this.scanStatusControl1.UpdateInputLabel("Ready for entry");
                this.scanStatusControl1.Focus();
            }
            else
            {
                // Backspace (8) removes the last character and does nothing on an empty buffer.
                // Other control characters are ignored.
                if (Char.IsControl(e.KeyChar))
                {
                    if (e.KeyChar == 8) // Handle backspace
                    {
                        if (m_sInput.Length > 0)
                        {
                            m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                        }
                    }
                }
                else
                {
                    m_sInput += e.KeyChar;
                }

                // Green status with no sound, since the text has no "successfully".
                this.DisplayScanStatusMessage("Reading input...", false);
            }
        }

        private void btnUndoReset_Click(object sender, EventArgs e)
        {
            // While a part waits for its quantity, the button acts as Reset and drops the pending
            // item. It is then re-enabled only if undo entries remain. At other times it opens the
            // undo menu at the button's top-left corner.
            if (m_WaitingForQuantity)
            {
                this.itemMasterDetails1.ClearData();
                m_WaitingForQuantity = false;
                this.DisplayScanStatusMessage(DEFAULT_SCAN_MESSAGE, false);
                this.btnUndoReset.Text = "Undo";
                this.btnUndoReset.Enabled = this.mnuUndo.Items.Count > 0;
            }
            else
            {
                this.mnuUndo.Show(this.btnUndoReset, new Point(0, 0));
            }
        }

        private void mnuUndo_ItemAdded(object sender, ToolStripItemEventArgs e)
        {
            // Keeps the button enabled exactly when the undo menu has entries.
            this.btnUndoReset.Enabled = this.mnuUndo.Items.Count > 0;
        }

        private void mnuUndo_ItemClicked(object sender, ToolStripItemClickedEventArgs e)
        {
            if (m_dctUndo.ContainsKey(e.ClickedItem.Text))
            {
                InventoryRequestStackInfo oInventoryRequest = m_dctUndo[e.ClickedItem.Text];
                // Shows the undone request's item in the details panel, whether or not the undo
                // succeeds.
                this.itemMasterDetails1.SetData(oInventoryRequest.InventoryItem);

                string sMessage = "";
                bool IsUndoSuccessful = m_oDataAccess.UndoScanInventoryRequest(oInventoryRequest, ref sMessage);
                if (!IsUndoSuccessful)
                {
                    this.DisplayScanStatusMessage(sMessage, true);
                }
                else
                {
                    if (oInventoryRequest.InternalRequisitionID > 0)
                    {
                        this.DisplayScanStatusMessage("Internal requisition INT" + oInventoryRequest.InternalRequisitionID.ToString() + " successfully removed", false);
                    }
                    else
                    {
                        this.DisplayScanStatusMessage("Inventory transfer request #" + oInventoryRequest.InventoryTransferRequestID.ToString() + " successfully removed", false);
                    }
                }
             
                // The entry is dropped from the dictionary and the menu even when the undo failed,
                // so a failed undo cannot be retried from this list. Removing the item raises
                // mnuUndo_ItemRemoved, which updates the button.
                m_dctUndo.Remove(e.ClickedItem.Text);
                this.mnuUndo.Items.Remove(e.ClickedItem);
            }
        }

        private void mnuUndo_ItemRemoved(object sender, ToolStripItemEventArgs e)
        {
            this.btnUndoReset.Enabled = this.mnuUndo.Items.Count > 0;
        }

        private void cboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Rebuilt on every location change, with the blank entry always first. The quantity
            // step relies on this through its SelectedIndex > 0 check.
            this.cboSubLocation.Items.Clear();
            this.cboSubLocation.Items.Add(SubLocation.GetBlankEntry());
            if (this.cboLocation.SelectedItem != null)
            {
                // SelectedValue is the BranchID from the bound view, so sublocations are loaded
                // for that branch.
                foreach (var sl in this.m_oDataAccess.GetSubLocationsSorted(Convert.ToInt32(this.cboLocation.SelectedValue)))
                {
                    this.cboSubLocation.Items.Add(sl);
                }
            }
        }
    }
}
