/*
 * A Windows Forms dialog that turns barcode scanner keystrokes into pending inventory count
 * entries and saves them to a chosen count. Keystrokes collect in m_sInput until Enter. The text
 * is then split into a part code and an optional sub location code, and the part is looked up for
 * the selected count and location. If the part is missing, a user with the right security setting
 * can agree to add it to the count first. Each found part passes through ProcessPart and
 * AddSuccessfulPartScan into one shared grid table, and its units of measure are merged into
 * m_dtUnitsOfMeasure for the UOM column. Rows stay pending until Confirm saves them to
 * m_iCurrentCountID, and changing counts or closing asks to confirm first.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET.Properties;
using InventoryCountUI;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public class FormScanInventoryCount : Form
    {
        /// <summary>
        /// Created in the constructor rather than the designer, and points F1 help for the whole
        /// form at one topic of the compiled help file.
        /// </summary>
        private HelpProvider hpHelpProvider;

        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = @"CalnoVio/Barcoding_Module/Scan_Inventory_Count.htm";

        private BaseDataAccess m_oDataAccess;
        private ApplicationObject.clsApplicationObject m_oAppObject;

        /// <summary>
        /// The count that pending grid rows belong to. It is set only in
        /// cboCount_SelectedIndexChanged and can lag behind cboCount while a change is being
        /// confirmed or rolled back.
        /// </summary>
        private int m_iCurrentCountID;

        /// <summary>
        /// Units of measure for every item scanned so far, keyed by UnitID. It stays null until a
        /// scan returns at least one unit.
        /// </summary>
        private DataTable m_dtUnitsOfMeasure = null;
        /// <summary>
        /// Shared by every UOM cell while it is being edited, and refiltered to the item of
        /// whichever row is edited.
        /// </summary>
        private BindingSource m_bsFilteredUnitsOfMeasure = null;
        private BindingSource m_bsUnfilteredUnitsOfMeasure = null;
        private const int uomColumnIndex = 3;

        private IContainer components;
        private ScanStatusControl scanStatusControl1;
        private Label lblCount;
        private ComboBox cboCount;
        private ComboBox cboLocation;
        private Label lblLocation;
        private PictureBox pictureBox1;
        private Label lblDescription;
        private TextBox txtDescription;
        private ToolStripContainer toolStripContainer1;
        private Panel pnlBottom;
        private Button btnClose;
        private DataGridView dgvParts;
        private ToolStrip tsParts;
        private ToolStripButton tsbtnRemoveCount;
        private ToolStripButton tsbtnConfirmCount;
        private ImageList imageList1;
        private Label lblSubLocation;
        private ComboBox cboSubLocation;
        private DataGridViewTextBoxColumn colPartCode;
        private DataGridViewTextBoxColumn colLocation;
        private DataGridViewTextBoxColumn colCount;
        private DataGridViewComboBoxColumn cbcUom;

        /// <summary>
        /// InitializeComponent must run first so the combos and grid exist before LoadComboBoxes
        /// binds them. LoadComboBoxes also replaces the designer's data property for the UOM
        /// column.
        /// </summary>
        public FormScanInventoryCount(BaseDataAccess oDataAccess, ApplicationObject.clsApplicationObject AppObj)
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();

            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;

            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            m_oDataAccess = oDataAccess;
            m_oAppObject = AppObj;

            LoadComboBoxes();
            dgvParts.AutoGenerateColumns = false;
            
            // The scan control's KeyPress and KeyPressEvent both feed the same handler as the
            // form's KeyPress, so typed and scanned characters all go into one buffer.
            scanStatusControl1.KeyPress += new KeyPressEventHandler(FormScanInventoryCount_KeyPress);
            scanStatusControl1.KeyPressEvent += new KeyPressEventHandler(FormScanInventoryCount_KeyPress);
        }

        private void LoadComboBoxes()
        {
            // Locations
            DataTable dtLocations = m_oDataAccess.GetBranchesWithLocationType(LocationType.Maintenance);
            // Binding selects the first location, and that selection change fills cboSubLocation
            // through cboLocation_SelectedIndexChanged.
            cboLocation.ValueMember = "BranchID";
            cboLocation.DisplayMember = "Name";
            cboLocation.DataSource = dtLocations;

            //Inventory Counts
            DataTable dtCounts = m_oDataAccess.GetInventoryCounts(true, true);
            // Binding selects the first count while the grid is still empty. The selection change
            // therefore takes the plain branch of cboCount_SelectedIndexChanged and sets
            // m_iCurrentCountID without prompting.
            cboCount.ValueMember = "InventoryCountID";
            cboCount.DisplayMember = "Name";
            cboCount.DataSource = dtCounts;

            // Units of measure
            cbcUom.ValueMember = "UnitID";
            cbcUom.DisplayMember = "UnitName";
            // This overrides the designer's "UnitID" binding, so the UOM cell reads and writes
            // each part row's DisplayUnitOfMeasureID. UnitID is only the lookup key in the units
            // table.
            cbcUom.DataPropertyName = "DisplayUnitOfMeasureID"; // the unit of measure column 

            // Each binding source gets a fresh DataView in MergeUnitsOfMeasure once units exist.
            m_bsFilteredUnitsOfMeasure = new BindingSource();
            m_bsUnfilteredUnitsOfMeasure = new BindingSource();
        }

        /// <summary>
        /// Image 0 of imageList1 is the stop picture from the designer. The description is blanked
        /// so no earlier part's details remain beside it.
        /// </summary>
        private void SetErrorImage()
        {
            pictureBox1.Image = this.imageList1.Images[0];
            txtDescription.Text = "";
        }

        /// <summary>
        /// Copies a found part row into the grid's table, converts its count to the display unit
        /// and shows the part's description and drawing. The row must already carry the columns
        /// ProcessPart adds.
        /// </summary>
        private void AddSuccessfulPartScan(DataRow oPartToAdd)
        {
            // After this the row is Unchanged, so the PartCount write below leaves it Modified.
            // ImportRow keeps that state in the grid's table.
            oPartToAdd.AcceptChanges();
            int itemMasterID = Convert.ToInt32(oPartToAdd["ItemMasterID"]);

            // get all uoms for part code to add; merge with existing
            DataTable uomInformation = m_oDataAccess.GetUomInformationForItem(itemMasterID);
            MergeUnitsOfMeasure(uomInformation);

            // convert the part count to the display uom
            oPartToAdd["PartCount"] = ConvertToDisplayUoM(oPartToAdd);

            // move the part to the parts datagrid
            if (dgvParts.DataSource == null)
            {
                // The first scanned part's own table becomes the grid's table. Later parts are
                // imported into it, with values matched by column name.
                dgvParts.DataSource = oPartToAdd.Table;
            }
            else
            {
                ((DataTable)dgvParts.DataSource).ImportRow(oPartToAdd);
            }

            if (oPartToAdd["Description"] != DBNull.Value)
            {
                txtDescription.Text = oPartToAdd["Description"].ToString();
            }

            if (oPartToAdd["UnitDrawing"] != DBNull.Value)
            {
                string imageData = oPartToAdd["UnitDrawing"].ToString();

                // An empty drawing string is treated as no drawing, so a blank 250 by 250 bitmap
                // is shown instead of decoding nothing.
                if (imageData == string.Empty)
                {
                    imageData = null;
                }

                Bitmap imgDrawing = new Bitmap(250, 250);
                if (imageData != null)
                {
                    // The drawing is stored as base64 image bytes and replaces the blank bitmap.
                    imgDrawing = new Bitmap(new MemoryStream(Convert.FromBase64String(imageData)));
                }
                pictureBox1.SizeMode = PictureBoxSizeMode.StretchImage;
                pictureBox1.Image = imgDrawing;
            }
            else
            {
                pictureBox1.Image = null;
            }

            // Bound only once, to the same table object that later merges add rows into. If no
            // scan has returned units yet, it stays unbound and is tried again on the next scan.
            if (cbcUom.DataSource == null)
            {
                cbcUom.DataSource = m_dtUnitsOfMeasure;
            }

            // set focus to the last counted item
            dgvParts.Focus();
            // With EditOnEnter this puts the newest row's Count cell straight into edit mode.
            dgvParts.CurrentCell = dgvParts.Rows[dgvParts.Rows.Count - 1].Cells[colCount.Index];
        }

        /// <summary>
        /// Adds the specified uom rows to the m_dtUnitsOfMeasure table.
        /// </summary>
        /// <param name="uomInformation">uoms of the scanned item</param>
        private void MergeUnitsOfMeasure(DataTable uomInformation)
        {
            // An empty result leaves the merged table and both binding sources unchanged.
            if (uomInformation.Rows.Count > 0)
            {
                // The key is needed for Rows.Contains below. The first result table becomes
                // m_dtUnitsOfMeasure and keeps this key.
                uomInformation.PrimaryKey = new DataColumn[] { uomInformation.Columns["UnitID"] };

                if (m_dtUnitsOfMeasure == null)
                {
                    m_dtUnitsOfMeasure = uomInformation;
                }
                else
                {
                    // merge
                    foreach (DataRow row in uomInformation.Rows)
                    {
                        // Only the first row seen for each UnitID is kept, so later items that
                        // share a unit do not add a duplicate.
                        if (!m_dtUnitsOfMeasure.Rows.Contains(row["UnitID"]))
                        {
                            m_dtUnitsOfMeasure.ImportRow(row);
                        }
                    }
                }

                // Two separate views let the edit-time filter on one source leave the other
                // showing every unit.
                m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
            }
        }

        /// <summary>
        /// Validates all the displayed counts.
        /// </summary>
        /// <returns>true if all the counts have a count entered. If not return false.</returns>
        private bool ValidateCounts()
        {
            bool bIsValid = true;
            if (dgvParts.DataSource != null)
            {
                foreach (DataRow row in ((DataTable)dgvParts.DataSource).Rows)
                {
                    // Rows removed with Remove Count are Deleted and skipped. A live row whose
                    // count cell was left blank holds DBNull and fails validation.
                    if (row.RowState != DataRowState.Detached &&
                        row.RowState != DataRowState.Deleted &&
                        row["PartCount"] == DBNull.Value)
                    {
                        bIsValid = false;
                        break;
                    }
                }
            }

            return bIsValid;
        }

        private DialogResult AskToConfirmCount()
        {
            return MessageBox.Show("There are currently parts that will not be updated unless they are confirmed. Would you like to confirm the count(s)?",
                                   "Inventory Count", MessageBoxButtons.YesNoCancel);
        }

        /// <summary>
        /// Take the datagrid and move it in to the inventory count datatable. Save all the records to that
        /// inventory count.
        /// </summary>
        private bool ConfirmCounts()
        {
            // When the grid has never had a table, nothing is saved and the method still returns
            // true.
            if (ValidateCounts())
            {
                if (dgvParts.DataSource != null)
                {
                    // Rows are saved to the count they were scanned for. Changing the count first goes
                    // through cboCount_SelectedIndexChanged, which asks about pending rows.
                    m_oDataAccess.SaveInventoryCountPartsEntriesFromScan((DataTable)dgvParts.DataSource,
                                                            m_iCurrentCountID);

                    // Runs only after the save call returns, so pending rows are kept if saving
                    // throws.
                    ClearEverything();

                    if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                    {
                        Scanning.MessageBeep(Resources.Ok);
                    }
                }

                return true;
            }
            else
            {
                MessageBox.Show("All counts need to have a count entered before they can be confirmed. Either enter a count or remove that count before confirming.",
                   "Inventory Count", MessageBoxButtons.OK);

                return false;
            }
        }

        /// <summary>
        /// Clear empties the grid's table without marking rows Deleted. The table stays bound for
        /// the next scan, and Rows.Count drops to zero, so later prompts are skipped.
        /// </summary>
        private void ClearEverything()
        {
            if (dgvParts.DataSource != null)
            {
                ((DataTable)dgvParts.DataSource).Clear();
            }
            txtDescription.Text = "";
            pictureBox1.Image = null;

            // clear status message
            scanStatusControl1.UpdateInputLabel("Ready for entry");
            scanStatusControl1.UpdateScanStatusLabel("");
            scanStatusControl1.Focus();
        }

        /// <summary>
        /// Divides the stored count by the ConversionFactor of the row's display unit. If no
        /// matching unit is found, the factor stays 1 and the count is unchanged.
        /// </summary>
        private decimal ConvertToDisplayUoM(DataRow row)
        {
            string itemMasterID = row["ItemMasterID"].ToString();

            decimal displayConversionFactor = 1;
            decimal PartCount;

            // If PartCount does not parse, TryParse leaves PartCount at 0 and the method returns
            // 0. If only the unit ID fails to parse, the parsed count is returned unconverted.
            if (decimal.TryParse(row["PartCount"].ToString(), out PartCount) &&
                int.TryParse(row["DisplayUnitOfMeasureID"].ToString(), out int unitID) &&
                m_dtUnitsOfMeasure != null)
            {
                foreach (DataRow rowUom in m_dtUnitsOfMeasure.Rows)
                {
                    if (rowUom.RowState != DataRowState.Deleted &&
                        rowUom.RowState != DataRowState.Detached &&
                        Convert.ToInt32(rowUom["UnitID"]) == unitID)
                    {
                        displayConversionFactor = Convert.ToDecimal(rowUom["ConversionFactor"]);
                        break;
                    }
                }

                return PartCount / displayConversionFactor;
            }
            return PartCount;
        }

        /// <summary>
        /// Enter ends a scan and processes the buffer. Any other key edits the buffer.
        /// </summary>
        private void FormScanInventoryCount_KeyPress(object sender, KeyPressEventArgs e)
        {
            //check if the enter key was pressed
            if (e.KeyChar == '\r')
            {
                m_sInput = m_sInput.Trim();

                if (cboCount.SelectedValue != null && cboLocation.SelectedValue != null)
                {
                    int inventoryCountID = (int)cboCount.SelectedValue;
                    int locationID = (int)cboLocation.SelectedValue;

                    // For example, with delimiter "|" and prefix "SL", the scan "ABC1|SLB4" gives
                    // part code "ABC1" and sub location code "B4".
                    var scanData = m_sInput.Split(new[] { m_oDataAccess.SchedulerConfiguration.ScanFormDelimiter }, StringSplitOptions.None);

                    var partCode = string.Empty;
                    var subLocationPrefix = m_oDataAccess.SchedulerConfiguration.SubLocationScanningPrefix;
                    var subLocationCode = string.Empty;
                    foreach (var data in scanData)
                    {
                        // A token equal to the prefix alone is not a sub location and may become
                        // the part code. Later sub location tokens overwrite earlier ones. An
                        // empty prefix would make every non-empty token a sub location code.
                        if (data.StartsWith(subLocationPrefix) &&
                            data.Length > subLocationPrefix.Length)
                        {
                            subLocationCode = data.Substring(subLocationPrefix.Length);
                        }
                        else if (!string.IsNullOrEmpty(data) &&
                            string.IsNullOrEmpty(partCode))
                        {
                            partCode = data;
                        }
                    }

                    var statusMsg = string.Empty;
                    bool bIsError = false;

                    // The scanned sub location only changes the cboSubLocation selection. A scan
                    // holding just a sub location code therefore selects it and reports no status.
                    if(!string.IsNullOrEmpty(subLocationCode))
                    {
                        var subLocationID = m_oDataAccess.GetSubLocationIDByCode(subLocationCode, locationID);
                        if (subLocationID != null)
                        {
                            bool found = false;
                            // Items are SubLocation objects after the blank entry added by
                            // cboLocation_SelectedIndexChanged. This loop therefore assumes every
                            // item has an ID value.
                            foreach (SubLocation subLocation in cboSubLocation.Items)
                            {
                                if (subLocation.ID.Value == subLocationID.Value)
                                {
                                    cboSubLocation.SelectedItem = subLocation;
                                    found = true;
                                    break;
                                }
                            }

                            if (!found)
                            {
                                statusMsg = "This sub location is not present for this location.";
                                bIsError = true;
                            }
                        }
                        else
                        {
                            statusMsg = "This sub location is not found for this location.";
                            bIsError = true;
                        }
                    }

                    if(!bIsError &&
                        !string.IsNullOrEmpty(partCode))
                    {
                        var dtPart = m_oDataAccess.GetInventoryCountPartsByPartCodeAndLocation(inventoryCountID, partCode, locationID);

                        // A null result means the count has no entry for this part at this
                        // location.
                        if (dtPart != null)
                        {
                            // just process the single found part
                            ProcessPart(dtPart, ref bIsError, ref statusMsg);
                        }
                        else
                        {
                            // Both the user's security right and a Yes answer are needed.
                            // Otherwise the scan fails with the not-found message below.
                            if (BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPScanDynamicAddToInventoryCount") &&
                                    MessageBox.Show("Do you want to add the scanned part code to the selected Inventory Count and Location?",
                                        "Confirmation", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                var part = m_oDataAccess.GetInventoryItemByCode(partCode);

                                if (part != null)
                                {
                                    var itemMasterIDs = new List<int>();
                                    itemMasterIDs.Add(part.ItemID);

                                    // New rows get local IDs counting down from 0. GetPartsToAdd
                                    // only fills rows that lack an InventoryCountPartID.
                                    int partID = 0;
                                    // BranchID of the selected location row is the same value as
                                    // locationID, because BranchID is cboLocation's ValueMember.
                                    var dtNewParts = GetPartsToAdd(itemMasterIDs, (int)((DataRowView)cboLocation.SelectedItem)["BranchID"], m_oDataAccess, ref partID);
                                    if (dtNewParts.Rows.Count > 0)
                                    {
                                        var countRow = ((DataRowView)cboCount.SelectedItem).Row;
                                        InventoryCountHelper.CheckToleranceForInventoryCountParts(countRow, dtNewParts);
                                        InventoryCountHelper.CheckUncountedParts(countRow, dtNewParts);

                                        var invCountPartTagsInformation = m_oDataAccess.GetInventoryCountPartsTags(inventoryCountID);

                                        // The new parts are checked against the count's tolerance
                                        // and uncounted rules, then saved with the count's
                                        // existing tag data before the part is looked up again.
                                        m_oDataAccess.SaveInventoryCount(countRow, dtNewParts, invCountPartTagsInformation);

                                        // Queried again so ProcessPart receives the stored row
                                        // with its real IDs rather than the local negative ones.
                                        dtPart = m_oDataAccess.GetInventoryCountPartsByPartCodeAndLocation(inventoryCountID, partCode, locationID);

                                        if (dtPart != null)
                                        {
                                            ProcessPart(dtPart, ref bIsError, ref statusMsg);
                                        }
                                        else
                                        {
                                            statusMsg = "Failed to add the part to selected inventory count and location.";
                                            bIsError = true;
                                        }
                                    }
                                    else
                                    {
                                        statusMsg = "The part was not found for this location.";
                                        bIsError = true;
                                    }
                                }
                                else
                                {
                                    statusMsg = "The part was not found.";
                                    bIsError = true;
                                }
                            }
                            else
                            {
                                statusMsg = "The part and location were not found for this count.";
                                bIsError = true;
                            }
                        }
                    }

                    // Any failed scan also empties the grid, which discards rows that were not yet
                    // confirmed.
                    if (bIsError)
                    {
                        Cursor = Cursors.Default;
                        ClearEverything();
                    }

                    this.scanStatusControl1.UpdateScanStatusLabel(statusMsg);
                    this.scanStatusControl1.UpdateScanStatusPanelColor(bIsError ? Color.Red : Color.White);

                    if (bIsError)
                    {
                        // Comes after ClearEverything, which blanks the picture, so the stop image
                        // is what remains shown.
                        SetErrorImage();
                        // error beep
                        if (m_oDataAccess.SchedulerConfiguration.ErrorBeep)
                        {
                            Scanning.MessageBeep(Resources.Warning);
                        }
                    }
                }
                else
                {
                    MessageBox.Show("Please select an inventory count and location before scanning your part.",
                       "Scan Inventory Count", MessageBoxButtons.OK);
                }

                // The buffer is reset after every Enter, whether or not the scan was processed.
                m_sInput = "";
                scanStatusControl1.UpdateInputLabel("Ready for entry");
                scanStatusControl1.Focus();
            }
            else
            {
                //if it isnt a control character, add it to the input string; a backspace removes the last one
                if (!char.IsControl(e.KeyChar))
                {
                    m_sInput += e.KeyChar.ToString();
                }
                else if (e.KeyChar == (char)Keys.Back &&
                            m_sInput.Length > 0)
                {
                    m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                }

                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
            }
        }

        /// <summary>
        /// For example, with the counter at 0 and three rows lacking an ID, the rows get 0, -1 and
        /// -2 and the counter ends at -3.
        /// </summary>
        private DataTable GetPartsToAdd(List<int> ItemMasterIDs, int BranchID, BaseDataAccess DataAccess, ref int InventoryCountPartsLocalAutoincrementValue)
        {
            DataTable dtNewParts = DataAccess.GetNewInventoryCountParts(ItemMasterIDs, BranchID);
            // set the local autoincrement negative id's
            foreach (DataRow row in dtNewParts.Rows)
            {
                // the negative ID's should only be set on the new rows
                if (row["InventoryCountPartID"] == DBNull.Value)
                {
                    row["InventoryCountPartID"] = InventoryCountPartsLocalAutoincrementValue;
                    InventoryCountPartsLocalAutoincrementValue--;
                }
            }
            return dtNewParts;
        }

        /// <summary>
        /// Holds characters typed or scanned since the last Enter.
        /// </summary>
        private string m_sInput = "";
        /// <summary>
        /// Adds three display and scan columns to the fresh lookup table. These columns must not
        /// already exist. Only the first row is used.
        /// </summary>
        private void ProcessPart(System.Data.DataTable dtPart, ref bool bIsError, ref string sStatusMessage)
        {
            dtPart.Columns.Add(new DataColumn("LocationDisplayText", typeof(string)));
            dtPart.Columns.Add(new DataColumn("SubLocationID", typeof(int)));
            dtPart.Columns.Add(new DataColumn("ScanTag", typeof(bool)));

            DataRow row = dtPart.Rows[0];

            var invCountPartID = Convert.ToInt32(row["InventoryCountPartID"]);
            var itemMasterID = Convert.ToInt32(row["ItemMasterID"]);
            var usesTags = row["UsesTags"];
            var partUsesTags = false;
            if (usesTags != DBNull.Value)
            {
                partUsesTags = Convert.ToBoolean(usesTags);
            }

            var hasInventoryInSubLocation = m_oDataAccess.HasAnyInventoryInSubLocation(itemMasterID, (int)cboLocation.SelectedValue);
            var useMasterTag = m_oDataAccess.InventoryCountPartUsesTags(invCountPartID, true);
            var useInstanceTag = m_oDataAccess.InventoryCountPartUsesTags(invCountPartID, false);

            // Index 0 is always the blank entry, so a value above 0 means a real sub location is
            // chosen.
            var withSubLocation = hasInventoryInSubLocation || useMasterTag || cboSubLocation.SelectedIndex > 0;
            row["ScanTag"] = withSubLocation;

            var locationText = ((DataRowView)cboLocation.SelectedItem)["Name"].ToString();
            if (withSubLocation)
            {
                var subLocationText =  cboSubLocation.SelectedIndex == 0 ? "No sublocation" : ((SubLocation)cboSubLocation.SelectedItem).Name;
                locationText = locationText + " (" + subLocationText + ")";

                // Counts taken by sub location start at 0 for the user to enter. For example,
                // location "Main" with nothing selected shows "Main (No sublocation)".
                row["PartCount"] = 0;
            }
            row["LocationDisplayText"] = locationText;

            if (cboSubLocation.SelectedIndex > 0)
            {
                row["SubLocationID"] = ((SubLocation)cboSubLocation.SelectedItem).ID.Value;
            }

            // A part counted by instance tags is only accepted in sub location mode. Otherwise it
            // is rejected before reaching the grid.
            if (!withSubLocation && useInstanceTag)
            {
                sStatusMessage = "This part and location cannot be scanned because tags are used to determine the count.";
                bIsError = true;
                return;
            }

            AddSuccessfulPartScan(row);

            bIsError = false;
            // The message repeats the whole trimmed scan, sub location token included.
            sStatusMessage = "Part code " + m_sInput + " found.";
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
        }

        private void tsbtnRemoveCount_Click(object sender, EventArgs e)
        {
            // Deleting through the row view marks the row Deleted, so ValidateCounts skips it and
            // the default view hides it.
            if (dgvParts.SelectedRows != null && dgvParts.SelectedRows.Count > 0)
            {
                ((DataRowView)dgvParts.SelectedRows[0].DataBoundItem).Delete();
            }
            scanStatusControl1.Focus();
        }

        private void tsbtnConfirmCount_Click(object sender, EventArgs e)
        {
            // Commits the cell being edited so a typed count reaches the table before validation.
            // If CellValidating rejects the value, nothing is confirmed.
            if (dgvParts != null && (!this.ValidateChildren() || !dgvParts.EndEdit()))
            {
                return;
            }

            ConfirmCounts();
            scanStatusControl1.Focus();
        }

        private void cboCount_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Ask to confirm the counts if any exist before changing the count.
            int countID = (int)cboCount.SelectedValue;
            // A Cancel answer or a failed confirm sets the combo back, which runs this handler
            // again. At that point countID equals m_iCurrentCountID, so the plain branch runs.
            if (m_iCurrentCountID != countID && dgvParts.Rows != null && dgvParts.Rows.Count > 0)
            {
                DialogResult dResult = AskToConfirmCount();

                if (dResult == DialogResult.Yes)
                {
                    // if they ok the count then change
                    if (ConfirmCounts())
                    {
                        m_iCurrentCountID = countID;
                    }
                    else
                    {
                        // if they fail to validate then stay on the current one
                        cboCount.SelectedValue = m_iCurrentCountID;
                    }
                }
                else if (dResult == DialogResult.No)
                {
                    m_iCurrentCountID = countID;
                    // Answering No discards the pending rows and keeps the new count.
                    ClearEverything();
                }
                else if (dResult == DialogResult.Cancel)
                {
                    // stay on current count
                    cboCount.SelectedValue = m_iCurrentCountID;
                }
            }
            else
            {
                m_iCurrentCountID = countID;
            }

            scanStatusControl1.Focus();
        }

        /// <summary>
        /// Answering No closes the form without saving. Yes closes only if the rows pass validation
        /// and are saved.
        /// </summary>
        private void FormScanInventoryCount_FormClosing(object sender, FormClosingEventArgs e)
        {
            if (dgvParts.Rows != null && dgvParts.Rows.Count > 0)
            {
                DialogResult dResult = AskToConfirmCount();

                if (dResult == DialogResult.Yes)
                {
                    // if they ok the count then close
                    if (!ConfirmCounts())
                    {
                        // if they fail to validate then stay 
                        e.Cancel = true;
                        scanStatusControl1.Focus();
                    }
                }
                else if (dResult == DialogResult.Cancel)
                {
                    // stay on form and cancel the close
                    e.Cancel = true;
                    scanStatusControl1.Focus();
                }
            }
        }

        private void dgvParts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // A blank cell is allowed here and caught later by ValidateCounts. Text that is not a
            // number, or a value of 100000000000000 or more, is rejected and keeps the cell in
            // edit mode.
            if (e.ColumnIndex == this.colCount.Index &&
                e.FormattedValue != null &&
                !string.IsNullOrEmpty(e.FormattedValue.ToString()))
            {
                decimal val = 0;
                if (!decimal.TryParse(e.FormattedValue.ToString(), out val) ||
                    val >= 100000000000000M)
                {
                    MessageBox.Show("Please enter a valid count value.",
                        "Inventory Count", MessageBoxButtons.OK);
                    e.Cancel = true;
                }
            }
        }

        private void dgvParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.ColumnIndex == cbcUom.Index)
            {
                // filter the uom values to only those for the selected row
                DataGridViewComboBoxCell cb = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                DataRowView row = (DataRowView)dgvParts.Rows[e.RowIndex].DataBoundItem;

                // The cell is pointed at the shared filtered source, which is then narrowed to the
                // row's item, for example "ItemMasterID = 42".
                cb.DataSource = m_bsFilteredUnitsOfMeasure;
                // filter the uoms
                m_bsFilteredUnitsOfMeasure.Filter = string.Format("ItemMasterID = {0}", row["ItemMasterID"]);
            }
        }

        private void dgvParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == cbcUom.Index)
            {
                // show all the uom rows now
                DataGridViewComboBoxCell cb = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                // Restores the full list because the filtered source is refiltered for whichever
                // row is edited next.
                cb.DataSource = m_bsUnfilteredUnitsOfMeasure;
            }
        }

        private void cboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The blank entry is always index 0, and ProcessPart reads index 0 as "No
            // sublocation".
            cboSubLocation.Items.Clear();
            cboSubLocation.Items.Add(SubLocation.GetBlankEntry());
            if (cboLocation.SelectedItem != null)
            {
                var locationID = System.Convert.ToInt32(cboLocation.SelectedValue);
                if (locationID > 0)
                {
                    var subLocations = m_oDataAccess.GetSubLocationsSorted(locationID);
                    foreach (var subLocation in subLocations)
                    {
                        cboSubLocation.Items.Add(subLocation);
                    }
                }
            }
            cboSubLocation.SelectedIndex = 0;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and lays out the controls. The grid columns bind by name to PartCode,
        /// LocationDisplayText and PartCount. Users cannot add rows to the grid, so its rows are
        /// only scanned parts. Image 0 of imageList1 is the stop picture. The form's KeyPress and
        /// FormClosing events are wired here to the scan and confirm handlers.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            ComponentResourceManager resources = new ComponentResourceManager(typeof(FormScanInventoryCount));
            this.lblCount = new Label();
            this.cboCount = new ComboBox();
            this.cboLocation = new ComboBox();
            this.lblLocation = new Label();
            this.lblDescription = new Label();
            this.txtDescription = new TextBox();
            this.toolStripContainer1 = new ToolStripContainer();
            this.dgvParts = new DataGridView();
            this.colPartCode = new DataGridViewTextBoxColumn();
            this.colLocation = new DataGridViewTextBoxColumn();
            this.colCount = new DataGridViewTextBoxColumn();
            this.cbcUom = new DataGridViewComboBoxColumn();
            this.tsParts = new ToolStrip();
            this.tsbtnConfirmCount = new ToolStripButton();
            this.tsbtnRemoveCount = new ToolStripButton();
            this.pnlBottom = new Panel();
            this.btnClose = new Button();
            this.pictureBox1 = new PictureBox();
            this.scanStatusControl1 = new ScanStatusControl();
            this.imageList1 = new ImageList(this.components);
            this.lblSubLocation = new Label();
            this.cboSubLocation = new ComboBox();
            this.toolStripContainer1.ContentPanel.SuspendLayout();
            this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer1.SuspendLayout();
            ((ISupportInitialize)this.dgvParts).BeginInit();
            this.tsParts.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            ((ISupportInitialize)this.pictureBox1).BeginInit();
            this.SuspendLayout();
            // 
            // lblCount
            // 
            this.lblCount.AutoSize = true;
            this.lblCount.Location = new Point(10, 92);
            this.lblCount.Name = "lblCount";
            this.lblCount.Size = new Size(38, 13);
            this.lblCount.TabIndex = 1;
            this.lblCount.Text = "Count:";
            // 
            // cboCount
            // 
            this.cboCount.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboCount.FormattingEnabled = true;
            this.cboCount.Location = new Point(81, 89);
            this.cboCount.Name = "cboCount";
            this.cboCount.Size = new Size(228, 21);
            this.cboCount.TabIndex = 2;
            this.cboCount.SelectedIndexChanged += new EventHandler(this.cboCount_SelectedIndexChanged);
            // 
            // cboLocation
            // 
            this.cboLocation.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboLocation.FormattingEnabled = true;
            this.cboLocation.Location = new Point(81, 116);
            this.cboLocation.Name = "cboLocation";
            this.cboLocation.Size = new Size(228, 21);
            this.cboLocation.TabIndex = 3;
            this.cboLocation.SelectedIndexChanged += new EventHandler(this.cboLocation_SelectedIndexChanged);
            // 
            // lblLocation
            // 
            this.lblLocation.AutoSize = true;
            this.lblLocation.Location = new Point(10, 119);
            this.lblLocation.Name = "lblLocation";
            this.lblLocation.Size = new Size(51, 13);
            this.lblLocation.TabIndex = 4;
            this.lblLocation.Text = "Location:";
            // 
            // lblDescription
            // 
            this.lblDescription.AutoSize = true;
            this.lblDescription.Location = new Point(10, 173);
            this.lblDescription.Name = "lblDescription";
            this.lblDescription.Size = new Size(63, 13);
            this.lblDescription.TabIndex = 6;
            this.lblDescription.Text = "Description:";
            // 
            // txtDescription
            // 
            this.txtDescription.Location = new Point(81, 170);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ReadOnly = true;
            this.txtDescription.ScrollBars = ScrollBars.Both;
            this.txtDescription.Size = new Size(228, 72);
            this.txtDescription.TabIndex = 7;
            // 
            // toolStripContainer1
            // 
            this.toolStripContainer1.ContentPanel.Controls.Add(this.dgvParts);
            this.toolStripContainer1.ContentPanel.Size = new Size(562, 218);
            this.toolStripContainer1.Dock = DockStyle.Bottom;
            this.toolStripContainer1.Location = new Point(0, 249);
            this.toolStripContainer1.Name = "toolStripContainer1";
            this.toolStripContainer1.Size = new Size(562, 243);
            this.toolStripContainer1.TabIndex = 8;
            this.toolStripContainer1.Text = "toolStripContainer1";
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.tsParts);
            // 
            // dgvParts
            // 
            this.dgvParts.AllowUserToAddRows = false;
            this.dgvParts.AllowUserToResizeRows = false;
            this.dgvParts.BackgroundColor = SystemColors.Window;
            this.dgvParts.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvParts.Columns.AddRange(new DataGridViewColumn[] {
                this.colPartCode,
                this.colLocation,
                this.colCount,
                this.cbcUom});
            this.dgvParts.Dock = DockStyle.Fill;
            this.dgvParts.EditMode = DataGridViewEditMode.EditOnEnter;
            this.dgvParts.Location = new Point(0, 0);
            this.dgvParts.Name = "dgvParts";
            this.dgvParts.RowHeadersVisible = false;
            this.dgvParts.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
            this.dgvParts.Size = new Size(562, 218);
            this.dgvParts.TabIndex = 0;
            this.dgvParts.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.dgvParts_CellBeginEdit);
            this.dgvParts.CellEndEdit += new DataGridViewCellEventHandler(this.dgvParts_CellEndEdit);
            this.dgvParts.CellValidating += new DataGridViewCellValidatingEventHandler(this.dgvParts_CellValidating);
            // 
            // colPartCode
            // 
            this.colPartCode.DataPropertyName = "PartCode";
            this.colPartCode.HeaderText = "Part Code";
            this.colPartCode.Name = "colPartCode";
            this.colPartCode.ReadOnly = true;
            this.colPartCode.Width = 150;
            // 
            // colLocation
            // 
            this.colLocation.DataPropertyName = "LocationDisplayText";
            this.colLocation.HeaderText = "Location";
            this.colLocation.Name = "colLocation";
            this.colLocation.ReadOnly = true;
            this.colLocation.Width = 150;
            // 
            // colCount
            // 
            this.colCount.DataPropertyName = "PartCount";
            this.colCount.HeaderText = "Count";
            this.colCount.Name = "colCount";
            // 
            // cbcUom
            // 
            this.cbcUom.DataPropertyName = "UnitID";
            this.cbcUom.HeaderText = "UOM";
            this.cbcUom.Name = "cbcUom";
            this.cbcUom.Resizable = DataGridViewTriState.True;
            this.cbcUom.SortMode = DataGridViewColumnSortMode.Automatic;
            this.cbcUom.Width = 110;
            // 
            // tsParts
            // 
            this.tsParts.Dock = DockStyle.None;
            this.tsParts.GripStyle = ToolStripGripStyle.Hidden;
            this.tsParts.Items.AddRange(new ToolStripItem[] {
                this.tsbtnConfirmCount,
                this.tsbtnRemoveCount});
            this.tsParts.Location = new Point(0, 0);
            this.tsParts.Name = "tsParts";
            this.tsParts.Size = new Size(562, 25);
            this.tsParts.Stretch = true;
            this.tsParts.TabIndex = 0;
            // 
            // tsbtnConfirmCount
            // 
            this.tsbtnConfirmCount.Image = Resources.XPChecked;
            this.tsbtnConfirmCount.ImageTransparentColor = Color.Magenta;
            this.tsbtnConfirmCount.Name = "tsbtnConfirmCount";
            this.tsbtnConfirmCount.Size = new Size(120, 22);
            this.tsbtnConfirmCount.Text = "Confirm Count(s)";
            this.tsbtnConfirmCount.Click += new EventHandler(this.tsbtnConfirmCount_Click);
            // 
            // tsbtnRemoveCount
            // 
            this.tsbtnRemoveCount.Image = Resources.XPDelete;
            this.tsbtnRemoveCount.ImageTransparentColor = Color.Magenta;
            this.tsbtnRemoveCount.Name = "tsbtnRemoveCount";
            this.tsbtnRemoveCount.Size = new Size(106, 22);
            this.tsbtnRemoveCount.Text = "Remove Count";
            this.tsbtnRemoveCount.Click += new EventHandler(this.tsbtnRemoveCount_Click);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnClose);
            this.pnlBottom.Dock = DockStyle.Bottom;
            this.pnlBottom.Location = new Point(0, 492);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new Size(562, 42);
            this.pnlBottom.TabIndex = 9;
            // 
            // btnClose
            // 
            this.btnClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
            this.btnClose.Location = new Point(475, 7);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new Size(75, 23);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new EventHandler(this.btnClose_Click);
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new Point(315, 89);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new Size(120, 153);
            this.pictureBox1.TabIndex = 5;
            this.pictureBox1.TabStop = false;
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.Dock = DockStyle.Top;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new Size(562, 83);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 0;
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = (ImageListStreamer)resources.GetObject("imageList1.ImageStream");
            this.imageList1.TransparentColor = Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "XPStop.jpg");
            // 
            // lblSubLocation
            // 
            this.lblSubLocation.AutoSize = true;
            this.lblSubLocation.Location = new Point(10, 146);
            this.lblSubLocation.Name = "lblSubLocation";
            this.lblSubLocation.Size = new Size(69, 13);
            this.lblSubLocation.TabIndex = 11;
            this.lblSubLocation.Text = "Sub location:";
            // 
            // cboSubLocation
            // 
            this.cboSubLocation.DropDownStyle = ComboBoxStyle.DropDownList;
            this.cboSubLocation.FormattingEnabled = true;
            this.cboSubLocation.Location = new Point(81, 143);
            this.cboSubLocation.Name = "cboSubLocation";
            this.cboSubLocation.Size = new Size(228, 21);
            this.cboSubLocation.TabIndex = 10;
            // 
            // FormScanInventoryCount
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(562, 534);
            this.Controls.Add(this.lblSubLocation);
            this.Controls.Add(this.cboSubLocation);
            this.Controls.Add(this.toolStripContainer1);
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.txtDescription);
            this.Controls.Add(this.lblDescription);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.lblLocation);
            this.Controls.Add(this.cboLocation);
            this.Controls.Add(this.cboCount);
            this.Controls.Add(this.lblCount);
            this.Controls.Add(this.scanStatusControl1);
            this.Icon = (Icon)resources.GetObject("$this.Icon");
            this.MinimumSize = new Size(563, 542);
            this.Name = "FormScanInventoryCount";
            this.StartPosition = FormStartPosition.CenterParent;
            this.Text = "Scan Inventory Count";
            this.FormClosing += new FormClosingEventHandler(this.FormScanInventoryCount_FormClosing);
            this.KeyPress += new KeyPressEventHandler(this.FormScanInventoryCount_KeyPress);
            this.toolStripContainer1.ContentPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.PerformLayout();
            this.toolStripContainer1.ResumeLayout(false);
            this.toolStripContainer1.PerformLayout();
            ((ISupportInitialize)this.dgvParts).EndInit();
            this.tsParts.ResumeLayout(false);
            this.tsParts.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            ((ISupportInitialize)this.pictureBox1).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
