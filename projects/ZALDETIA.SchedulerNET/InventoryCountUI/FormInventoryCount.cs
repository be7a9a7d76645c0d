/*
 * Edits one inventory count, meaning a header row with a name, dates and a closed flag plus a grid
 * of part rows, and saves them through the data-access object. Initialize loads lookup tables and
 * the stored parts and tags, then divides each part count by its unit factor so the grid shows
 * display units. Grid events validate and parse typed values and recalculate the actual-tolerance
 * cell and row highlight. Accept validates, multiplies counts back to stock units and saves the
 * header, parts and tags together. The tags dialog rebuilds part counts from tag rows, and the
 * negative ID counter links new parts to their tags until they are saved.
 */
using ZALDETIA.ApplicationObject;
using ZALDETIA.Errorhandler;
using ZALDETIA.InventoryManager;
using ZALDETIA.InventoryManager.CommonLibrary;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ItemMasterControl;
using ZALDETIA.ItemMasterControl.Properties;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace InventoryCountUI
{
    public partial class FormInventoryCount : Form
    {
        #region Define Variables

        // OnLine help
        private HelpProvider hpHelpProvider;
        /// <summary>
        /// Help file and topic that the HelpProvider set up in the constructor opens for this form.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Inventory_Manager/Inventory_Count_Form.htm";

        // This is the DataAccess object bring passed from the client.
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Header row of the count: either the row passed to Initialize or a new detached row made
        /// from the GetInventoryCounts table. Accept writes Name, Closed, StartDate and EndDate
        /// into it before saving, and the InventoryCount property hands it back to the caller.
        /// </summary>
        private DataRow m_oInventoryCount;
        private clsApplicationObject m_oParadigmConfig;
        /// <summary>
        /// Closed state as loaded, not as currently checked. When true, Initialize puts the form in
        /// read-only mode. ValidateData also uses it to show the closing confirmation only when an
        /// open count is being closed.
        /// </summary>
        private bool m_IsClosedCount;

        /// <summary>
        /// Source of temporary negative InventoryCountPartID values for part rows that have none
        /// yet. Each use takes the value and then decrements it, so three new rows get -1, -2 and
        /// -3 and the counter ends at -4. It is passed by ref to GetPartsToAdd and
        /// UpdatePartsAfterEditTags so IDs stay unique across every path that adds parts. Tag rows
        /// copy these IDs, and m_dtParts_RowDeleting matches on them.
        /// </summary>
        private int m_iInventoryCountPartsLocalAutoincrementValue = -1;

        /// <summary>
        /// Part rows bound to the grid. While the form is open, PartCount holds display-unit
        /// values, and ConvertUoM(true) turns them back into stock units only on Accept.
        /// </summary>
        private DataTable m_dtParts;
        /// <summary>
        /// Tag rows for the count. Each live row carries the item in its ID column, a BranchID, a
        /// TagCount and the InventoryCountPartID of the part row it feeds. It stays null until
        /// Initialize loads a saved count or the tags button loads an empty table.
        /// </summary>
        private DataTable m_dtPartsTags;
        // True if this user should be able to see/edit tolerances and the "Variance Reason" field.
        private bool m_IsInventoryCountConfirmer;

        /// <summary>
        /// Two views over the same variance-reason table. The unfiltered one is the column's normal
        /// source, so a stored reason always finds its display text. The filtered one is swapped
        /// into a single cell only while that cell is being edited.
        /// </summary>
        private BindingSource m_bsUnFilteredVarianceReasons;
        private BindingSource m_bsFilteredVarianceReasons;


        /// <summary>
        /// Unit rows per item with UnitID, UnitName, ItemMasterID and ConversionFactor.
        /// GetUomInformation keys them on UnitID plus ItemMasterID, which MergeUnitsOfMeasure
        /// relies on to skip rows already present.
        /// </summary>
        private DataTable m_dtUnitsOfMeasure;
        /// <summary>
        /// Branch rows that supply the Location column's display names and the name-to-ID lookup
        /// used when pasting.
        /// </summary>
        private DataTable m_dtLocations;
        /// <summary>
        /// Variance reasons loaded with GetInventoryCountVarianceReasons(true). The Active column
        /// drives the edit-time filter, and the Reason column is used for paste lookups.
        /// </summary>
        private DataTable m_dtVarianceReasons;

        /// <summary>
        /// Views over m_dtUnitsOfMeasure, created empty in SetupComboBoxes and given data in
        /// GetUomInformation and after adds. The filtered one is narrowed to a single item only
        /// while a UOM cell is edited.
        /// </summary>
        private BindingSource m_bsFilteredUnitsOfMeasure;
        private BindingSource m_bsUnfilteredUnitsOfMeasure;
        private const int uomColumnIndex = 11;

        /// <summary>
        /// Last chosen display unit per part, keyed as ItemMasterID + "-" + BranchID; for example,
        /// item 42 at branch 3 uses the key "42-3". It is rebuilt by InitializePreviousUoM and
        /// updated when a UOM cell edit ends.
        /// </summary>
        private Dictionary<string, int> previousUoM;

        #endregion

        /// <summary>
        /// Builds the designer controls and attaches context help for the form. No data is loaded
        /// here, so Initialize must run before the user interacts with the form, because every
        /// handler uses the data-access object it stores.
        /// </summary>
        public FormInventoryCount()
        {
            InitializeComponent();

            // Instantiate the help provider and attach it to the form.
            this.hpHelpProvider = new HelpProvider();

            // Enables the caption help button and points the HelpProvider at the topic page of the
            // help file for the whole form.
            this.HelpButton = true;
            this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            this.hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Overload for callers without a parts table. An existing count still gets its stored
        /// parts, because Initialize reloads them whenever the header has an InventoryCountID.
        /// </summary>
        public void Initialize(BaseDataAccess oDataAccess, clsApplicationObject oParadigmConfig, DataRow oInventoryCount)
        {
            Initialize(oDataAccess, oParadigmConfig, oInventoryCount, null);
        }

        /// <summary>
        /// Loads everything the form shows, in a fixed order. First come the lookups and column
        /// bindings, then the header fields and part rows. Then come the unit factors, the
        /// conversion to display units and the grid binding, and finally the tolerance highlight
        /// and the column security.
        /// </summary>
        public void Initialize(BaseDataAccess oDataAccess, clsApplicationObject oParadigmConfig, DataRow oInventoryCount, DataTable dtParts)
        {
            m_oDataAccess = oDataAccess;
            m_oParadigmConfig = oParadigmConfig;
            m_dtParts = dtParts;

            // Without this, binding the table would add a column for every data column next to the
            // designer columns.
            dgvParts.AutoGenerateColumns = false;

            // Users without this right get the tolerance, variance, WIP, skip and closed controls
            // hidden by SetSecurityToForm at the end.
            this.m_IsInventoryCountConfirmer = BaseDataAccess.GetUserSecurity(m_oDataAccess.User, "MPInventoryCountConfirmer");
            
            m_dtLocations = m_oDataAccess.GetBranches();

            m_dtVarianceReasons = m_oDataAccess.GetInventoryCountVarianceReasons(true);

            // Must run before GetUomInformation below, which writes into the binding sources
            // created there.
            SetupComboBoxes();

            // The "p" format multiplies by 100 for display, so a stored 0.05 shows as about 5 %.
            // This is why CellParsing and PasteClipboard divide typed values by 100.
            chMinTolerance.DefaultCellStyle.Format = "p";
            chMaxTolerance.DefaultCellStyle.Format = "p";
            chActualTolerance.DefaultCellStyle.Format = "p";

            if (oInventoryCount != null)
            {
                m_oInventoryCount = oInventoryCount;

                // A DBNull Closed value leaves the count open.
                if (m_oInventoryCount["Closed"] != DBNull.Value)
                    m_IsClosedCount = Convert.ToBoolean(m_oInventoryCount["Closed"]);

                if (m_IsClosedCount)
                {
                    // UI will be in Read-Only Mode
                    txtName.Enabled = false;
                    chkClosed.Enabled = false;
                    // If the count is closed  then the dates should not be changeable.
                    dtpEndDate.Enabled = false;
                    dtpStartDate.Enabled = false;
                    dgvParts.ReadOnly = true;
                    tsParts.Enabled = false;
                    btnAccept.Visible = false;
                    btnCancel.Text = "&Close";
                }
            }
            else
            {
                // new Inventory Count
                DataTable dt = m_oDataAccess.GetInventoryCounts(false, false);
                // NewRow gives a detached row with that table's columns. The header fields below
                // are copied into the controls only when the row holds values for them.
                m_oInventoryCount = dt.NewRow();
            }
            this.Cursor = Cursors.WaitCursor;
            if (m_oInventoryCount["Name"] != DBNull.Value)
                txtName.Text = m_oInventoryCount["Name"].ToString();

            if (m_oInventoryCount["StartDate"] != DBNull.Value)
                dtpStartDate.Value = Convert.ToDateTime(m_oInventoryCount["StartDate"]);

            if (m_oInventoryCount["EndDate"] != DBNull.Value)
                dtpEndDate.Value = Convert.ToDateTime(m_oInventoryCount["EndDate"]);

            chkClosed.Checked = m_IsClosedCount;

            // Rows supplied by the caller that lack a part ID get negative IDs from the counter.
            // Deleted and detached rows are skipped because their values cannot be read or
            // written.
            if (m_dtParts != null)
            {
                foreach (DataRow dr in m_dtParts.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted
                        && dr.RowState != DataRowState.Detached
                        && dr["InventoryCountPartID"] == DBNull.Value)
                    {
                        dr["InventoryCountPartID"] = m_iInventoryCountPartsLocalAutoincrementValue;
                        m_iInventoryCountPartsLocalAutoincrementValue--;
                    }
                }
            }

            // A count that already has an ID replaces any parts table passed in with the stored
            // parts, and also loads its stored tags.
            object countIDObject = m_oInventoryCount["InventoryCountID"];
            if (countIDObject != DBNull.Value)
            {
                int iInventoryCountID = Convert.ToInt32(countIDObject);
                m_dtParts = m_oDataAccess.GetInventoryCountParts(iInventoryCountID, false);

                m_dtPartsTags = m_oDataAccess.GetInventoryCountPartsTags(iInventoryCountID);
            }
            if (m_dtParts != null)
            {
                // Collects the item of every part row, duplicates included, so the unit table
                // covers each part's possible display units.
                List<int> itemMasterIDs = new List<int>();
                foreach (DataRow dr in m_dtParts.Rows)
                {
                    int sItemMasterID = Convert.ToInt32(dr["ItemMasterID"]);
                    itemMasterIDs.Add(sItemMasterID);
                }

                GetUomInformation(itemMasterIDs);
                cbcUom.DataSource = m_dtUnitsOfMeasure;
            }

            // Divides each PartCount by its display unit's factor, so a stored 24 with a factor of
            // 12 shows as 2. It must follow GetUomInformation, because without a factor row the
            // factor falls back to 1 and the value stays unchanged. It must run exactly once
            // before Accept's ConvertUoM(true), or counts would be scaled twice.
            ConvertUoM(false);
            InitializePreviousUoM();

            // Binding happens after the conversion so the grid's first display already shows
            // display units. Binding also subscribes the tag cascade on row deletion.
            SetPartsGridDataSource();

            RecalculateAndHighlightActualToleranceForAllParts();

            this.Cursor = Cursors.Default;
            SetSecurityToForm();
        }

        /// <summary>
        /// The header row as edited. After Accept it holds the saved name, dates and closed flag.
        /// </summary>
        public DataRow InventoryCount
        {
            get { return m_oInventoryCount; }
        }

        /// <summary>
        /// Runs the per-row recalculation for every grid row. It is needed after binding, loading,
        /// sorting and tag edits, because row colors and read-only cells belong to grid rows and
        /// are not stored in the data.
        /// </summary>
        private void RecalculateAndHighlightActualToleranceForAllParts()
        {
            if ((dgvParts.Rows != null) &&
                 (dgvParts.Rows.Count > 0))
            {
                foreach (DataGridViewRow dr in dgvParts.Rows)
                {
                    RecalculateAndHighlightActualTolerance(dr.Index, true);
                }
            }
        }

        /// <summary>
        /// Binds the parts table and subscribes the handler that deletes a part's tags when the
        /// part row is deleted. FormClosed removes that subscription.
        /// </summary>
        private void SetPartsGridDataSource()
        {
            dgvParts.DataSource = m_dtParts;
            if (m_dtParts != null)
                m_dtParts.RowDeleting += new DataRowChangeEventHandler(m_dtParts_RowDeleting);
        }

        /// <summary>
        /// Hides the controls a confirmer uses. The rest of the code still reads and writes those
        /// columns, so their data is kept unchanged.
        /// </summary>
        private void SetSecurityToForm()
        {
            if (!m_IsInventoryCountConfirmer)
            {
                chkClosed.Visible = false;
                chOnHandQuantity.Visible = false;
                chMinTolerance.Visible = false;
                chMaxTolerance.Visible = false;
                chActualTolerance.Visible = false;
                chVarianceReason.Visible = false;
                chIncludeWIPQuantity.Visible = false;
                chSkipCount.Visible = false;
            }
        }

        /// <summary>
        /// Binds the lookup columns. Location and variance reasons get their tables now. The UOM
        /// column gets only its member names, because unit rows depend on the parts and arrive
        /// later.
        /// </summary>
        private void SetupComboBoxes()
        {
            // Locations
            chLocation.DataSource = m_dtLocations;
            chLocation.ValueMember = "BranchID";
            chLocation.DisplayMember = "Name";

            // Variance Reasons
            m_bsFilteredVarianceReasons = new BindingSource();
            m_bsUnFilteredVarianceReasons = new BindingSource();

            m_bsFilteredVarianceReasons.DataSource = new DataView(this.m_dtVarianceReasons);
            m_bsUnFilteredVarianceReasons.DataSource = new DataView(this.m_dtVarianceReasons);

            chVarianceReason.ValueMember = "InventoryCountVarianceReasonID";
            chVarianceReason.DisplayMember = "Reason";
            chVarianceReason.DataSource = m_bsUnFilteredVarianceReasons;

            cbcUom.ValueMember = "UnitID";
            cbcUom.DisplayMember = "UnitName";
            // Points the UOM column at the part's display unit, replacing the designer's UnitID
            // binding. ConvertUoM and RecalculateAndHighlightActualTolerance read the same
            // DisplayUnitOfMeasureID field.
            cbcUom.DataPropertyName = "DisplayUnitOfMeasureID";

            m_bsFilteredUnitsOfMeasure = new BindingSource();
            m_bsUnfilteredUnitsOfMeasure = new BindingSource();
        }

        /// <summary>
        /// Checks the header fields and, when closing, every part. It stops at the first failing
        /// check and returns false, so a failed check never saves. The error icon on each checked
        /// control is set or cleared as it goes.
        /// </summary>
        private bool ValidateData()
        {
            // Validate the Name
            if (txtName.Text.Trim().Length == 0)
            {
                MessageBox.Show("The name for the count is required.", "Inventory Count",
                   MessageBoxButtons.OK);
                txtName.Focus();

                errorProvider1.SetError(txtName, "The name is required");
                return false;
            }
            else
                errorProvider1.SetError(txtName, "");

            // Validate the start and end date
            // The start date is allowed to be the same as the end date
            DateTime endDate = dtpEndDate.Value;
            // Only the date parts are compared, so a start at 14:00 and an end at 09:00 on the
            // same day pass.
            endDate = endDate.Date;
            if (endDate.CompareTo(dtpStartDate.Value.Date) < 0)
            {
                MessageBox.Show("The start date must be before the end date.", "Inventory Count",
                    MessageBoxButtons.OK);
                dtpStartDate.Focus();

                errorProvider1.SetError(dtpStartDate, "The start date must be before the end date");
                return false;
            }
            else
                errorProvider1.SetError(dtpStartDate, "");

            // in case the user closing the inventory count
            // all parts must have a variance reason
            if (chkClosed.Checked)
            {
                // Part codes in first-seen order. The Contains checks keep a code from appearing
                // twice when two rows share it.
                List<string> partsMissingVarianceReason = new List<string>();
                foreach (DataGridViewRow dr in dgvParts.Rows)
                {
                    DataRow drPart = ((DataRowView)(dr.DataBoundItem)).Row;
                    string partCode = drPart["PartCode"].ToString();
                    bool partBelowMinTolerance = false;
                    bool partCountZero = false;
                    bool partOutsideAllowableTolerances = false;

                    // We'll find the index of the cell that contains InventoryCountVarianceReason,
                    // and use that to index into the DataGridView cells, in case the order
                    // of the columns has been changed by the user
                    int errorRow = 0;
                    // Finds the first column whose bound field contains "Variance", so the error
                    // icon lands on the variance reason cell even if columns were reordered. If
                    // none matches, errorRow stays 0 and the first cell gets the icon.
                    for(int i = 0; i < dr.Cells.Count; i++)
                    {
                        if(dr.Cells[i].OwningColumn.DataPropertyName.IndexOf("Variance", StringComparison.InvariantCultureIgnoreCase) >= 0)
                        {
                            errorRow = i;
                            i = dr.Cells.Count;
                        }
                    }

                    // Clears marks from an earlier attempt, so rows that now pass show no error.
                    drPart.RowError = string.Empty;
                    dr.Cells[errorRow].ErrorText = string.Empty;
                    // Checking each part to see if it's below the minimum tolerance
                    if (InventoryCountHelper.IsPartAProblemPart(
                        drPart,
                        ref partBelowMinTolerance,
                        ref partCountZero,
                        ref partOutsideAllowableTolerances))
                    {
                        // When the helper reports a problem part, the first flag that is set picks
                        // the message, checked in this order: below minimum, zero count, outside
                        // tolerance. Each case records the code and marks both the data row and
                        // the variance cell.
                        if (partBelowMinTolerance)
                        {
                            if (!partsMissingVarianceReason.Contains(partCode))
                            {
                                partsMissingVarianceReason.Add(partCode);
                            }
                            drPart.RowError = "A variance reason is required for skipped count parts";
                            dr.Cells[errorRow].ErrorText = "A variance reason is required for skipped count parts";
                        }
                        else if (partCountZero)
                        {
                            if (!partsMissingVarianceReason.Contains(partCode))
                            {
                                partsMissingVarianceReason.Add(partCode);
                            }
                            drPart.RowError = "A variance reason is required for uncounted parts";
                            dr.Cells[errorRow].ErrorText = "A variance reason is required for uncounted parts"; 
                        }
                        else if (partOutsideAllowableTolerances)
                        {
                            if (!partsMissingVarianceReason.Contains(partCode))
                            {
                                partsMissingVarianceReason.Add(partCode);
                            }
                            drPart.RowError = "A variance reason is required for a part that exceeds the threshold";
                            dr.Cells[errorRow].ErrorText = "A variance reason is required for a part that exceeds the threshold";
                        }
                    }
                }

                // if there are parts missing the variance reason, show it to the user
                if (partsMissingVarianceReason.Count > 0)
                {
                    string message = "Variance reasons are required for uncounted parts, skipped counts, or parts that exceed the threshold.\r\n" +
                        "The following part(s) are missing a variance reason: ";
                    // Joins the codes with commas and no spaces, so codes A and B give "A,B".
                    string partMissingVarianceReasonList = "";
                    foreach (string partCode in partsMissingVarianceReason)
                    {
                        if (partMissingVarianceReasonList.Length > 0)
                            partMissingVarianceReasonList += "," + partCode;
                        else
                            partMissingVarianceReasonList = partCode;
                    }
                    MessageBox.Show(message + partMissingVarianceReasonList, "Inventory Count", MessageBoxButtons.OK);
                    return false;
                }

                // We need to verify everything is okay, and then if the user wants to close this out, then give them one final notice about what closing it does.
                if (chkClosed.Checked
                    && m_IsClosedCount == false)
                {
                    string strMessage = "When you close a count, the total on hand quantity at the location, " +
                    "or at the sub location only are adjusted," +
                    "depending on the Count all at Locations option. " +
                    "You will not be able to modify the count after closing it. " +
                    "Review the count before closing it.\nPress OK to close the count. Press Cancel to return.";
                    // Now message to the user asking if they want to proceed or cancel out of the screen.
                    if (MessageBox.Show(this, strMessage, "Confirm close inventory count",  
                        MessageBoxButtons.OKCancel, MessageBoxIcon.Warning) != DialogResult.OK)
                        return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Sets whether a row's tolerance cells are editable and colors the row by how far the
        /// count is from on hand. The count is first converted to stock units with the row's
        /// display-unit factor. When RecalculateActual is true, the actual-tolerance cell is
        /// recomputed; otherwise its current value is used. Writing cell values raises
        /// CellValueChanged, which calls this method again, and the bCellFormatted flag makes that
        /// nested call return at once.
        /// </summary>
        private void RecalculateAndHighlightActualTolerance(int iRowIndex, bool RecalculateActual)
        {
            // iRowIndex is the index into the dgvParts.
            DataGridViewRow dgvPartsRow = dgvParts.Rows[iRowIndex];

            DataGridViewTextBoxCell cellOnHandQuantity = (DataGridViewTextBoxCell)dgvPartsRow.Cells[chOnHandQuantity.Index];
            DataGridViewTextBoxCell cellCount = (DataGridViewTextBoxCell)dgvPartsRow.Cells[chCount.Index];
            DataGridViewComboBoxCell cellUom = (DataGridViewComboBoxCell)dgvPartsRow.Cells[cbcUom.Index];
            DataGridViewTextBoxCell cellMinTolerance = (DataGridViewTextBoxCell)dgvPartsRow.Cells[chMinTolerance.Index];
            DataGridViewTextBoxCell cellMaxTolerance = (DataGridViewTextBoxCell)dgvPartsRow.Cells[chMaxTolerance.Index];
            DataGridViewTextBoxCell cellActualTolerance = (DataGridViewTextBoxCell)dgvPartsRow.Cells[chActualTolerance.Index];
            DataGridViewComboBoxCell cellVarianceReason = (DataGridViewComboBoxCell)dgvPartsRow.Cells[chVarianceReason.Index];
            DataGridViewCheckBoxCell cellCountAtLocations = (DataGridViewCheckBoxCell)dgvPartsRow.Cells[chkCountAllSubLocations.Index];

            if (bCellFormatted == false)
            {
                bCellFormatted = true;
                try
                {
                    // The Min Tolerance, Max Tolerance and Actual Tolerance are
                    // not used when 'Count all at location' is selected. To make that 
                    // more obvious, we want to make them ReadOnly and light gray.
                    if (cellCountAtLocations.Value == null ||
                        Convert.ToBoolean(cellCountAtLocations.Value) == false)
                    {
                        cellMinTolerance.ReadOnly = true;
                        cellMinTolerance.Style.BackColor = Color.LightGray;
                        cellMaxTolerance.ReadOnly = true;
                        cellMaxTolerance.Style.BackColor = Color.LightGray;

                        // When counting for SubLocations only - there is no on hand quantity.
                        cellOnHandQuantity.Style.BackColor = Color.LightGray;
                        cellActualTolerance.Value = DBNull.Value;
                        cellActualTolerance.ReadOnly = true;
                        cellActualTolerance.Style.BackColor = Color.LightGray;

                        dgvPartsRow.DefaultCellStyle.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                        dgvPartsRow.ErrorText = "";
                        return;
                    }
                    else
                    {
                        cellMinTolerance.ReadOnly = false;
                        cellMinTolerance.Style.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                        cellMaxTolerance.ReadOnly = false;
                        cellMaxTolerance.Style.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                        cellOnHandQuantity.Style.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                        cellActualTolerance.ReadOnly = false;
                        cellActualTolerance.Style.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                    }

                    decimal dCount = 0;
                    decimal dMinTolerance = 0;
                    decimal dMaxTolerance = 0;
                    decimal dActualTolerane = 0;
                    decimal dOnHand = 0;

                    decimal conversionFactor = 1;

                    // The factor comes from the unit row matching the selected unit and this row's
                    // item. A unit value that is not an integer, or a missing unit row, leaves the
                    // factor at 1.
                    int selectedUnitID = 0;
                    if (int.TryParse(cellUom.Value.ToString(), out selectedUnitID))
                    {
                        conversionFactor = GetConversionFactorForUnitOfMeasureID(selectedUnitID, Convert.ToInt32(((DataRowView)dgvPartsRow.DataBoundItem).Row["ItemMasterID"]));
                    }

                    // A value that fails to parse leaves its tolerance at 0, so any nonzero
                    // deviation in that direction is highlighted.
                    if (cellMinTolerance.Value != null)
                        decimal.TryParse(cellMinTolerance.Value.ToString(), out dMinTolerance);

                    if (cellMaxTolerance.Value != null)
                        decimal.TryParse(cellMaxTolerance.Value.ToString(), out dMaxTolerance);

                    if (RecalculateActual)
                    {
                        if (cellOnHandQuantity.Value != null)
                            decimal.TryParse(cellOnHandQuantity.Value.ToString(), out dOnHand);

                        // For example, a count of 2 in a unit with factor 12 against 20 on hand
                        // gives (24 - 20) / 20 = 0.2, shown as 20 %. With 0 on hand, the cell
                        // keeps its previous value.
                        if (cellCount.Value != null && cellCount.Value != DBNull.Value)
                        {
                            decimal.TryParse(cellCount.Value.ToString(), out dCount);
                            // Avoid dividing by zero when there is no on hand quantity
                            if (dOnHand != 0)
                                cellActualTolerance.Value = ((dCount * conversionFactor) - dOnHand) / dOnHand;
                        }
                        else
                        {
                            bCellFormatted = true;
                            cellActualTolerance.Value = DBNull.Value;
                            bCellFormatted = false;
                        }
                    }

                    if (cellActualTolerance.Value != null && cellActualTolerance.Value != DBNull.Value)
                        decimal.TryParse(cellActualTolerance.Value.ToString(), out dActualTolerane);

                    // Here is where we check to see if we need to highlight in red if outside of our tolerances
                    if (dActualTolerane < 0)
                    {
                        if (Math.Abs(dActualTolerane) > dMinTolerance)
                            dgvPartsRow.DefaultCellStyle.BackColor = Color.Salmon;
                        else
                        {
                            dgvPartsRow.DefaultCellStyle.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                            dgvPartsRow.ErrorText = "";
                        }
                    }
                    else if (dActualTolerane > 0)
                    {
                        if (dActualTolerane > dMaxTolerance)
                            dgvPartsRow.DefaultCellStyle.BackColor = Color.Salmon;
                        else
                        {
                            dgvPartsRow.DefaultCellStyle.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                            dgvPartsRow.ErrorText = "";
                        }
                    }
                    else
                    {
                        // Here the actual tolerance is 0, and we don't want to highlight as a problem item
                        dgvPartsRow.DefaultCellStyle.BackColor = this.dgvParts.DefaultCellStyle.BackColor;
                        dgvPartsRow.ErrorText = "";
                    }
                }
                finally
                {
                    bCellFormatted = false;
                }
            }
        }


        /// <summary>
        /// Gets DataTable comprised of DataRows from <paramref name="DataAccess"/> that pertain to the specified <paramref name="ItemMasterIDs"/> and <paramref name="BranchID"/>.
        /// </summary>
        private static DataTable GetPartsToAdd(List<int> ItemMasterIDs, int BranchID, BaseDataAccess DataAccess, ref int InventoryCountPartsLocalAutoincrementValue)
        {
            DataTable dt = DataAccess.GetNewInventoryCountParts(ItemMasterIDs, BranchID);
            foreach (DataRow dr in dt.Rows)
            {
                if (dr["InventoryCountPartID"] == DBNull.Value)
                {
                    dr["InventoryCountPartID"] = InventoryCountPartsLocalAutoincrementValue;
                    InventoryCountPartsLocalAutoincrementValue--;
                }
            }
            return dt;
        }

        /// <summary>
        /// Linear scan for the first live row with this item and branch. It returns null when no
        /// row matches or the table is null. Deleted and detached rows are skipped because their
        /// current values cannot be read.
        /// </summary>
        private static DataRow FindPart(DataTable Parts, int ItemMasterID, int BranchID)
        {
            DataRow ret = null;
            if (Parts != null)
            {
                foreach (DataRow dr in Parts.Rows)
                {
                    if (dr.RowState != DataRowState.Detached && dr.RowState != DataRowState.Deleted)
                    {
                        int iItemMasterID = Convert.ToInt32(dr["ItemMasterID"]);
                        int iBranchID = Convert.ToInt32(dr["BranchID"]);

                        if ((iItemMasterID == ItemMasterID)
                            && (iBranchID == BranchID))
                        {
                            ret = dr;
                            break;
                        }
                    }
                }
            }
            return ret;
        }

        /// <summary>
        /// Pastes tab-separated clipboard text into the grid, starting at the top-left selected
        /// cell. Lookup columns take display names and convert them to IDs. Tolerance columns take
        /// numbers or percentages and divide them by 100. A text that does not parse as a number
        /// raises FormatException, which ends the paste with a message. Cells already written
        /// before that point keep their pasted values.
        /// </summary>
        private void PasteClipboard()
        {
            try
            {
                var returnChar = System.Convert.ToChar(Keys.Return);
                var linefeedChar = System.Convert.ToChar(Keys.LineFeed);
                // Line breaks split rows and tabs split cells, and empty entries are dropped. For
                // example, "A\t1\r\nB\t2\r\n" gives two rows of two cells each.
                string[] clipboardrows = Clipboard.GetText().TrimEnd('\n').TrimEnd('\r').Split(new char[2] { returnChar, linefeedChar }, StringSplitOptions.RemoveEmptyEntries);
                if (clipboardrows == null || clipboardrows.Length == 0)
                    return;

                // Validation for when multiple cells are selected
                if (dgvParts.SelectedCells.Count > 1 && dgvParts.SelectedCells.Count % clipboardrows.Length != 0 && dgvParts.SelectedRows.Count > 0 && dgvParts.SelectedRows.Count != clipboardrows.Length)
                {
                    MessageBox.Show(string.Format("The number of selected rows differs than the number of rows in the Clipboard. \r\nRows seleted: {0}\r\nRows in Clipboard: {1}", dgvParts.SelectedRows.Count, clipboardrows.Length));
                    return;
                }

                // Validation for when a partially selected row is pasted over (Ex. When you select two cells on a row)
                if (dgvParts.SelectedCells.Count > 1 && dgvParts.SelectedColumns.Count != 0 && (
                        dgvParts.SelectedColumns.Count != clipboardrows[0].Split(Convert.ToChar(Keys.Tab)).Count()
                    )
                )
                {
                    MessageBox.Show(string.Format("The number of selected columns differs than the number of columns in the Clipboard. \r\nColumns seleted: {0}\r\nColumns in Clipboard: {1}", dgvParts.SelectedColumns.Count, clipboardrows[0].Split(Convert.ToChar(Keys.Tab)).Count()));
                    return;
                }

                //Pasting date from the first cell of the grid.
                int selectedRowStart = dgvParts.SelectedCells[0].RowIndex;
                int selectedColumnStart = dgvParts.SelectedCells[0].ColumnIndex;

                //Find Starting Point for Paster selection
                foreach (DataGridViewCell item in dgvParts.SelectedCells)
                {
                    if (item.RowIndex < selectedRowStart)
                    {
                        selectedRowStart = item.RowIndex;
                    }
                    if (item.ColumnIndex < selectedColumnStart)
                    {
                        selectedColumnStart = item.ColumnIndex;
                    }
                }

                // If we don't have enough rows for paste clear away
                if (dgvParts.Rows.Count < selectedRowStart + clipboardrows.Length)
                {
                    MessageBox.Show("Paste Values Will be Outside of Grid");
                    return;
                }

                //Paste Row by Row
                bool haveIPastedAnything = false;
                List<string> readOnlyColumns = new List<string>();
                for (int i = 0; i < clipboardrows.Length; i++)
                {
                    string[] cells = clipboardrows[i].Split(Convert.ToChar(Keys.Tab));
                    for (int j = 0; j < cells.Length; j++)
                    {
                        int cell_col = selectedColumnStart + j;

                        // With the switch to the new row selection method, some users may have just
                        // selected entire rows to paste in tag values, when in fact they don't want to paste in tag values.
                        // So we allow users to paste into the "more" columns that can be read only when they are turned off.
                        // Any columns in use that are read only - we won't allow them to paste into.
                        // By doing this - we don't have to worry about messy code if another column gets read only.

                        if (dgvParts.ColumnCount - 1 >= cell_col)
                        {
                            DataGridViewCell c = dgvParts.Rows[selectedRowStart + i].Cells[cell_col];
                            if (cell_col == chPartCode.Index)
                            {
                                if (!haveIPastedAnything && c.ReadOnly)
                                    readOnlyColumns.Add(chPartCode.HeaderText);
                                else if (!c.ReadOnly)
                                    c.Value = cells[j];
                            }
                            else if (cell_col == chOnHandQuantity.Index)
                            {
                                if (!haveIPastedAnything && c.ReadOnly)
                                    readOnlyColumns.Add(chOnHandQuantity.HeaderText);
                                else if (!c.ReadOnly)
                                    c.Value = cells[j];
                            }
                            else if (cell_col == chLocation.Index)
                            {
                                if (!haveIPastedAnything && c.ReadOnly)
                                    readOnlyColumns.Add(chLocation.HeaderText);
                                else if (!c.ReadOnly)
                                {
                                    // An ID of 0 or below from the lookup means the name was not
                                    // found. A blank cell clears the location, and an unknown name
                                    // shows a message and leaves the cell unchanged.
                                    int index = InventoryCountHelper.GetIDFieldValueByNameFromDataTable(m_dtLocations, "BranchID", "Name", cells[j]);
                                    if (string.IsNullOrWhiteSpace(cells[j]))
                                        c.Value = DBNull.Value;
                                    else if (index <= 0)
                                        MessageBox.Show(string.Format("\"{0}\" is not a valid Location.", cells[j]));
                                    else
                                        c.Value = index;
                                }
                            }
                            else if (cell_col == cbcUom.Index)
                            {
                                // The UOM and variance cells are written without a read-only
                                // check. Blank text leaves them unchanged, and an unknown name
                                // shows one message per cell.
                                int index = InventoryCountHelper.GetIDFieldValueByNameFromDataTable(m_dtUnitsOfMeasure, "UnitID", "UnitName", cells[j]);
                                if (!string.IsNullOrWhiteSpace(cells[j]))
                                {
                                    if (index <= 0)
                                        MessageBox.Show(string.Format("\"{0}\" is not a valid UOM.", cells[j]));
                                    else
                                        c.Value = index;
                                }
                            }
                            else if (cell_col == chVarianceReason.Index)
                            {
                                int index = InventoryCountHelper.GetIDFieldValueByNameFromDataTable(m_dtVarianceReasons, "InventoryCountVarianceReasonID", "Reason", cells[j]);
                                if (!string.IsNullOrWhiteSpace(cells[j]))
                                {
                                    if (index <= 0)
                                        MessageBox.Show(string.Format("\"{0}\" is not a valid Variance Reason.", cells[j]));
                                    else
                                        c.Value = index;
                                }
                            }
                            else if (cell_col == chActualTolerance.Index || cell_col == chMinTolerance.Index || cell_col == chMaxTolerance.Index)
                            {
                                // Not picking the string from the cells here because we need to convert %50 to 50/100
                                if (!string.IsNullOrWhiteSpace(cells[j]))
                                    c.Value = (cells[j].EndsWith("%") ? Convert.ToDecimal(cells[j].Replace("%", "")) : Convert.ToDecimal(cells[j])) / 100;
                            }
                            else if (!c.ReadOnly)
                            {
                                // The Count cell of a tag-based row is skipped, because its value
                                // is the sum of the row's tags.
                                object usesTags = ((DataRowView)dgvParts.Rows[selectedRowStart + i].DataBoundItem).Row["UsesTags"];
                                if (cell_col != chCount.Index || usesTags == null || usesTags == DBNull.Value || !Convert.ToBoolean(usesTags))
                                    c.Value = cells[j];
                            }
                        }
                    }
                    haveIPastedAnything = true;
                }
                if (readOnlyColumns != null && readOnlyColumns.Count > 0)
                    MessageBox.Show(string.Format("The column(s) are ReadOnly: {0}", string.Join(", ", readOnlyColumns.ToArray())));
            }
            catch (FormatException)
            {
                MessageBox.Show("The data you pasted is in wrong format for the cells.");
                return;
            }
        }

        /// <summary>
        /// Ctrl+Insert and Shift+Insert paste here. Ctrl+V is the shortcut of the context menu's
        /// Paste item, which calls the same method.
        /// </summary>
        private void dgvParts_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.Control && e.KeyCode == Keys.Insert ||
                e.Shift && e.KeyCode == Keys.Insert)
            {
                PasteClipboard();
            }
        }

        private void pasteToolStripMenuItem_Click(object sender, EventArgs e)
        {
            PasteClipboard();
        }

        /// <summary>
        /// Adds the items picked in the search dialog at the chosen location. The new rows get
        /// negative part IDs and are merged into the bound table, or become the table if none is
        /// bound yet. Their unit rows are then loaded or merged, and the UOM column and both views
        /// are rebound to the updated unit table. previousUoM is rebuilt last so it includes the
        /// new rows.
        /// </summary>
        private void tsbAdd_Click(object sender, EventArgs e)
        {
            FormSearch frmSearch = new FormSearch(m_oDataAccess, CallMenuTypes.FormInventoryCount);
            if (frmSearch.ShowDialog() == DialogResult.OK)
            {
                List<int> alSelectedItemMasterID = frmSearch.SelectedItemMasterIDs;

                int iLocationID = frmSearch.LocationID;

                DataTable dtPartsToAdd = FormInventoryCount.GetPartsToAdd(
                    alSelectedItemMasterID,
                    iLocationID,
                    m_oDataAccess,
                    ref m_iInventoryCountPartsLocalAutoincrementValue);

                if (dgvParts.DataSource != null)
                {
                    InventoryCountHelper.MergePartList((DataTable)(dgvParts.DataSource), dtPartsToAdd);
                }
                else
                {
                    m_dtParts = dtPartsToAdd;
                    SetPartsGridDataSource();
                }

                // A UOM column with no data source yet means no unit table was loaded, so the
                // units are fetched fresh instead of merged.
                if (cbcUom.DataSource == null)
                {
                    GetUomInformation(alSelectedItemMasterID);
                }
                else
                {
                    MergeUnitsOfMeasure(alSelectedItemMasterID);
                }

                this.m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                this.m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                cbcUom.DataSource = this.m_bsUnfilteredUnitsOfMeasure.DataSource;

                InitializePreviousUoM();
            }
        }

        /// <summary>
        /// Adds unit rows for the given items that are not already present, matched on UnitID and
        /// ItemMasterID. Contains needs the primary key that GetUomInformation set. When the table
        /// is empty, it reloads it instead, which replaces the table object.
        /// </summary>
        private void MergeUnitsOfMeasure(List<int> alItemMasterIDs)
        {
            if (m_dtUnitsOfMeasure.Rows.Count > 0)
            {
                DataTable newUomTable = m_oDataAccess.GetUomInformationForItems(alItemMasterIDs);
                if ((newUomTable != null) &&
                    (newUomTable.Rows.Count > 0))
                {
                    DataColumn[] primaryKeyColumns = new DataColumn[2];
                    primaryKeyColumns[0] = newUomTable.Columns["UnitID"];
                    primaryKeyColumns[1] = newUomTable.Columns["ItemMasterID"];
                    newUomTable.PrimaryKey = primaryKeyColumns;

                    foreach (DataRow dr in newUomTable.Rows)
                    {
                        object[] primaryKeyValues = new object[2];
                        primaryKeyValues[0] = dr["UnitID"];
                        primaryKeyValues[1] = dr["ItemMasterID"];
                        if (!m_dtUnitsOfMeasure.Rows.Contains(primaryKeyValues))
                            m_dtUnitsOfMeasure.ImportRow(dr);
                    }
                }
            }
            else
            {
                GetUomInformation(alItemMasterIDs);
            }

        }

        /// <summary>
        /// Replaces the unit table with rows for the given items and points both views at it. The
        /// primary key and the new views are set only when rows came back, so an empty result
        /// leaves the views on the previous table.
        /// </summary>
        private void GetUomInformation(List<int> alItemMasterIDs)
        {
            m_dtUnitsOfMeasure = m_oDataAccess.GetUomInformationForItems(alItemMasterIDs);
            if ((m_dtUnitsOfMeasure != null) &&
                    (m_dtUnitsOfMeasure.Rows.Count > 0))
            {
                DataColumn[] primaryKeyColumns = new DataColumn[2];
                primaryKeyColumns[0] = m_dtUnitsOfMeasure.Columns["UnitID"];
                primaryKeyColumns[1] = m_dtUnitsOfMeasure.Columns["ItemMasterID"];

                m_dtUnitsOfMeasure.PrimaryKey = primaryKeyColumns;

                m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
            }

        }

        /// <summary>
        /// Deletes every row that has at least one selected cell. Indexes are handled from highest
        /// to lowest, so deleting one row does not shift the rows still waiting; selected cells in
        /// rows 2, 5 and 2 give [5, 2]. Delete removes added rows outright and marks stored ones as
        /// deleted for the save. Either way, RowDeleting first deletes the part's tags.
        /// </summary>
        private void tsbRemove_Click(object sender, EventArgs e)
        {
            if (dgvParts.SelectedCells != null 
                && dgvParts.SelectedCells.Count > 0)
            {
                // Collect the rows first, since removing a row changes the selection
                List<int> rowIndexes = new List<int>();
                for(int i = 0; i < dgvParts.SelectedCells.Count; i++)
                {
                    int index = dgvParts.SelectedCells[i].RowIndex;
                    if (index >= 0 && !rowIndexes.Contains(index))
                        rowIndexes.Add(index);
                }
                rowIndexes.Sort();
                rowIndexes.Reverse();

                foreach (int index in rowIndexes)
                {
                    DataRow dr = ((DataRowView)dgvParts.Rows[index].DataBoundItem).Row;
                    int iInventoryCountPartID = Convert.ToInt32(dr["InventoryCountPartID"]);

                    // Only remove it from the grid and the datatable here.
                    // The deleted rows are saved after the user presses accept.
                    dr.Delete();
                }
            }
        }

        /// <summary>
        /// Saves only after validation passes. Counts are multiplied back to stock units first, so
        /// the helper checks and the save see stock quantities. The header fields are copied from
        /// the controls just before SaveInventoryCount writes the header, parts and tags together.
        /// Setting DialogResult closes the modal form.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (ValidateData())
            {
                ConvertUoM(true);

                InventoryCountHelper.CheckToleranceForInventoryCountParts(m_oInventoryCount, m_dtParts);
                InventoryCountHelper.CheckUncountedParts(m_oInventoryCount, (DataTable)dgvParts.DataSource);
                m_oInventoryCount["Name"] = txtName.Text;
                m_oInventoryCount["Closed"] = chkClosed.Checked;
                m_oInventoryCount["StartDate"] = dtpStartDate.Value.Date;
                m_oInventoryCount["EndDate"] = dtpEndDate.Value.Date;
                m_oDataAccess.SaveInventoryCount(m_oInventoryCount, m_dtParts, m_dtPartsTags);
                this.DialogResult = DialogResult.OK;
            }

        }

        private void btnEnterInventoryTags_Click(object sender, EventArgs e)
        {
            // Without a saved count there is no tags table yet, so a table is fetched for ID -1 to
            // give the dialog something to fill.
            if (m_dtPartsTags == null)
            {
                m_dtPartsTags = m_oDataAccess.GetInventoryCountPartsTags(-1);
            }

            // The dialog gets the grid's read-only state, so a closed count's tags can be viewed
            // but not changed.
            using (FormInventoryCountTags frm = new FormInventoryCountTags(m_oDataAccess, m_dtPartsTags, this.Icon, this.dgvParts.ReadOnly))
            {
                if (frm.ShowDialog(this) == DialogResult.OK)
                {
                    m_dtPartsTags = frm.NewTagInfo;
                    // Rebuilds part counts from the returned tags in display units. It may also
                    // create the parts table, which is why the grid is bound afterwards when it
                    // had no source.
                    UpdatePartsAfterEditTags(ref m_dtParts, m_dtPartsTags, m_oDataAccess, ref m_iInventoryCountPartsLocalAutoincrementValue);

                    if ((dgvParts.DataSource == null) && (m_dtParts != null))
                    {
                        SetPartsGridDataSource();
                    }

                    RecalculateAndHighlightActualToleranceForAllParts();

                    // Items are taken from the tags' ID column, so every part a tag created also
                    // gets its unit rows.
                    List<int> itemMasterIDs = new List<int>();
                    foreach (DataRow dr in m_dtPartsTags.Rows)
                    {
                        if (dr.RowState != DataRowState.Deleted
                            && dr.RowState != DataRowState.Detached)
                        {
                            int sItemMasterID = Convert.ToInt32(dr["ID"]);
                            itemMasterIDs.Add(sItemMasterID);
                        }
                    }

                    if (cbcUom.DataSource == null)
                    {
                        GetUomInformation(itemMasterIDs);
                        cbcUom.DataSource = m_dtUnitsOfMeasure;
                    }
                    else
                    {
                        MergeUnitsOfMeasure(itemMasterIDs);
                        this.m_bsFilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                        this.m_bsUnfilteredUnitsOfMeasure.DataSource = new DataView(m_dtUnitsOfMeasure);
                    }
                
                    dgvParts.Refresh();
                    InitializePreviousUoM();
                }
            }
        }

        /// <summary>
        /// <para>Updates <paramref name="Parts"/> so the part-pair (i.e. "Location_i") from the rows in <paramref name="PartsTags"/> are reflected.</para>
        /// <para>If <paramref name="Parts"/> does not contain a pair from <paramref name="PartsTags"/> then a new pair will be added.</para>
        /// </summary>
        public static void UpdatePartsAfterEditTags(ref DataTable Parts, DataTable PartsTags, BaseDataAccess DataAccess, ref int PartsLocalAutoincrementValue, bool InDisplayUnits = true)
        {
            Dictionary<DataRow, decimal> newPartCounts = new Dictionary<DataRow, decimal>();
            foreach (DataRow drTag in PartsTags.Rows)
            {
                if (drTag.RowState != DataRowState.Detached
                    && drTag.RowState != DataRowState.Deleted)
                {
                    int tagItemMasterID = Convert.ToInt32(drTag["ID"]);
                    int tagBranchID = Convert.ToInt32(drTag["BranchID"]);

                    DataRow p = FindPart(Parts, tagItemMasterID, tagBranchID);
                    if (p == null)
                    {
                        // Missing pairs are fetched one at a time. If the data access returns
                        // nothing, the tag is skipped and keeps its old part ID.
                        DataTable dt = GetPartsToAdd(new List<int> { { tagItemMasterID } }, tagBranchID, DataAccess, ref PartsLocalAutoincrementValue);
                        if (dt == null
                            || dt.Rows.Count == 0)
                        {
                            continue;
                        }
                        p = dt.Rows[0];
                        if (Parts == null)
                            Parts = dt;
                        else
                        {
                            // ImportRow copies the row, so p is re-pointed to the copy in Parts.
                            // Later writes must go to the row that Parts holds.
                            Parts.ImportRow(p);
                            p = Parts.Rows[Parts.Rows.Count - 1];
                        }
                    }

                    drTag["InventoryCountPartID"]= p["InventoryCountPartID"];

                    // The dictionary is keyed by row reference. A part already seen leaves
                    // partCount at its running sum, and a new part starts at 0.
                    if (!newPartCounts.TryGetValue(p, out decimal partCount))
                    {
                        p["PartCount"] = 0;
                        p["UsesTags"] = true;
                        newPartCounts[p] = 0;
                    }
                    object tagCountObj = drTag["TagCount"];
                    if (tagCountObj != null
                        && tagCountObj != DBNull.Value)
                    {
                        decimal conversionFactor = 1;

                        // Default UOM in ItemLocation
                        var UOMInformationTable = DataAccess.GetUomInformationForItem(Convert.ToInt32(p["ItemMasterID"]));
                        int selectedUomID = 0;
                        if (InDisplayUnits && int.TryParse(p["DisplayUnitOfMeasureID"].ToString(), out selectedUomID))
                        {
                            foreach (DataRow row in UOMInformationTable.Rows)
                            {
                                int unitId = Convert.ToInt32(row["UnitID"]);
                                if (selectedUomID == unitId)
                                {
                                    conversionFactor = Convert.ToDecimal(row["ConversionFactor"]);
                                    break;
                                }
                            }
                        }

                        // Tag counts are summed in display units: each TagCount is divided by the
                        // factor of the part's display UOM. For example, tags of 10 and 14 with a
                        // factor of 12 give 2. ConvertUoM(true) turns this back into 24 on accept.
                        // The counts list saves the parts as they are, so it sums stock units.
                        partCount += (Convert.ToDecimal(tagCountObj) / conversionFactor);
                    }
                    newPartCounts[p] = partCount;
                }
            }
            // Totals are written only after all tags are summed, so a part fed by several tags
            // ends with their sum.
            foreach (KeyValuePair<DataRow, decimal> kvp in newPartCounts)
            {
                kvp.Key["PartCount"] = kvp.Value;
            }
            if (Parts != null)
            {
                // Parts still marked as using tags but not reached by any live tag are deleted, so
                // removing a part's last tag also removes the part.
                foreach (DataRow drPart in Parts.Rows)
                {
                    if (drPart.RowState != DataRowState.Deleted
                        && drPart.RowState != DataRowState.Detached)
                    {
                        object usesTagsObj = drPart["UsesTags"];
                        if (usesTagsObj != DBNull.Value
                            && Convert.ToBoolean(usesTagsObj)
                            && !newPartCounts.ContainsKey(drPart))
                        {
                            drPart.Delete();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The parts table may be the caller's own table, so the handler is detached. Later
        /// deletions on that table then no longer delete tag rows through this closed form.
        /// </summary>
        private void FormInventoryCount_FormClosed(object sender, FormClosedEventArgs e)
        {
            if (m_dtParts != null)
            {
                m_dtParts.RowDeleting -= m_dtParts_RowDeleting;
            }
        }

        /// <summary>
        /// Set on Load. CellValueChanged checks it, so the many value changes made while Initialize
        /// binds and converts data skip per-cell recalculation; Initialize and Load each do one
        /// full pass instead.
        /// </summary>
        bool m_Loaded = false;
        private void FormInventoryCount_Load(object sender, EventArgs e)
        {
            m_Loaded = true;
            RecalculateAndHighlightActualToleranceForAllParts();
        }

        private void FormInventoryCount_Shown(object sender, EventArgs e)
        {
            // Forces a full repaint once the form is visible, so the highlights set during Load
            // are drawn.
            this.Refresh();
        }

        /// <summary>
        /// Returns the factor of the row with this UnitID for this item.
        /// Returns 1 when no table exists or no row matches.
        /// </summary>
        private decimal GetConversionFactorForUnitOfMeasureID(int unitID, int itemMasterID)
        {
            // Multiplying a display-unit count by this factor gives stock units, as
            // ConvertUoM(true) does. A factor of 12 turns 2 into 24.
            if (m_dtUnitsOfMeasure != null)
            {
                foreach (DataRow dr in m_dtUnitsOfMeasure.Rows)
                {
                    if (Convert.ToInt32(dr["UnitID"]) == unitID
                        && Convert.ToInt32(dr["ItemMasterID"]) == itemMasterID)
                    {
                        return Convert.ToDecimal(dr["ConversionFactor"]);
                    }
                }
            }

            return 1;
        }

        /// <summary>
        /// Scales PartCount between stock and display units for every live part. true multiplies by
        /// the factor and false divides. Rows whose count or display unit do not parse are left as
        /// they are; for example, a DBNull count becomes "" and fails the parse. The two directions
        /// must alternate, once on load and once on accept.
        /// </summary>
        private void ConvertUoM(bool convertToStock)
        {
            if (m_dtParts != null)
            {
                foreach (DataRow dr in m_dtParts.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted && dr.RowState != DataRowState.Detached)
                    {
                        decimal dPartCount = 0;
                        int iUoMID;
                        if ((decimal.TryParse((dr["PartCount"].ToString()), out dPartCount))
                            && (int.TryParse(dr["DisplayUnitOfMeasureID"].ToString(), out iUoMID)))
                        {
                            decimal conversionFactor = 1;

                            conversionFactor = GetConversionFactorForUnitOfMeasureID(iUoMID, Convert.ToInt32(dr["ItemMasterID"]));

                            if (convertToStock)
                                dr["PartCount"] = dPartCount * conversionFactor;
                            else
                                dr["PartCount"] = dPartCount / conversionFactor;
                        }
                    }
                }
            }            
        }

        /// <summary>
        /// Rebuilds the unit snapshot from the live parts that have a display unit. Add throws on a
        /// repeated key, so two live rows with the same item and branch would make it fail.
        /// </summary>
        private void InitializePreviousUoM()
        {
            previousUoM = new Dictionary<string, int>();

            if (m_dtParts != null)
            {
                foreach (DataRow dr in m_dtParts.Rows)
                {
                    if (dr.RowState != DataRowState.Deleted 
                        && dr.RowState != DataRowState.Detached
                        && !string.IsNullOrEmpty(dr["DisplayUnitOfMeasureID"].ToString()))
                    {
                        int iUoMID = Convert.ToInt32(dr["DisplayUnitOfMeasureID"].ToString());
                        string strItemMasterID = dr["ItemMasterID"].ToString();
                        string strBranchID = dr["BranchID"].ToString();
                        previousUoM.Add(strItemMasterID + "-" + strBranchID, iUoMID);
                    }
                }
            }
        }
        #region Data Grid Event handler

        /// <summary>
        /// Rejects typed values before they are stored. For a tolerance, the % sign is removed and
        /// the rest must parse as a decimal below 100000000000000, so "12.5%" passes while blank or
        /// non-numeric text keeps the cell in edit. Negative values pass. A blank count is allowed.
        /// A non-blank count on a part that does not use tags is refused when the item has
        /// inventory in a sub location, and otherwise must parse and stay below the same limit.
        /// </summary>
        private void dgvParts_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Decimal separator of the current culture
            string decimalSepartor = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator;
            // This is a Validating event
            if ((e.ColumnIndex == chMinTolerance.Index) || (e.ColumnIndex == chMaxTolerance.Index))
            {
                if (e.FormattedValue != null)
                {
                    // Allow % in the text and just parse to value
                    {
                        string tolerance = e.FormattedValue.ToString();
                        if (tolerance.Contains("%"))
                        {
                            tolerance = tolerance.Replace("%", "");
                        }
                        decimal val = 0;
                        if (!decimal.TryParse(tolerance.ToString(), out val) || val >= 100000000000000)
                        {
                            MessageBox.Show("The value entered needs to be a decimal less than 18 digits.", "Inventory Count",
                          MessageBoxButtons.OK);
                            e.Cancel = true;
                            return;
                        }
                    }
                }
            }
            else if (e.ColumnIndex == chCount.Index)
            {
                if (e.FormattedValue != null && !string.IsNullOrEmpty(e.FormattedValue.ToString()))
                {
                    DataRow dr = ((DataRowView)dgvParts.Rows[e.RowIndex].DataBoundItem).Row;

                    // The field will be readonly if we are tracking by Tag, so there is no need to run validation.
                    object usesTags = dr["UsesTags"];
                    if (usesTags == null ||
                        usesTags == DBNull.Value ||
                        !Convert.ToBoolean(usesTags))
                    {
                        // validate that we don't have any sublocations
                        bool blnHasSubLocations;
                        // If the sub-location lookup throws, the error is shown and the edit stays
                        // open instead of accepting an unchecked count.
                        try
                        {
                            blnHasSubLocations = m_oDataAccess.HasAnyInventoryInSubLocation(Convert.ToInt32(dr["ItemMasterID"]), Convert.ToInt32(dr["BranchID"]));
                        }
                        catch (Exception exc)
                        {
                            using (ErrorHandler err = new ErrorHandler(exc))
                            {
                                err.ShowDialog(this);
                            }
                            e.Cancel = true;
                            return;
                        }

                        if (blnHasSubLocations)
                        {
                            MessageBox.Show("This item location uses sub locations, so the count must be specified per sub location.", "Item Location Uses Sub Locations");
                            e.Cancel = true;
                            return;
                        }
                        else
                        {
                            decimal val = 0;
                            if (!decimal.TryParse((e.FormattedValue.ToString()), out val) || val >= 100000000000000)
                            {
                                MessageBox.Show("Please enter a valid count value.", "Inventory Count",
                           MessageBoxButtons.OK);
                                e.Cancel = true;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Sets up the cell just before an edit starts. A variance cell switches to the filtered
        /// view, which shows only active reasons plus the reason already stored. A count cell
        /// refuses edits on tag-based parts. A UOM cell is limited to the row's item units, or
        /// refuses edits when the part uses tags. CellEndEdit undoes these cell changes, and the
        /// shared filters must be cleared there because one view serves every row.
        /// </summary>
        private void dgvParts_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (e.ColumnIndex == chVarianceReason.Index)
            {
                // We only want parts to display inactive variance reasons if that is the existing value that the users clicks into
                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                cell.DataSource = m_bsFilteredVarianceReasons;

                // With no stored reason, the ID used in the filter is 0, which leaves only active
                // reasons. A stored ID of 7 gives "Active = 1 OR InventoryCountVarianceReasonID =
                // 7".
                string val = @"0";
                if (dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                    val = dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();

                m_bsFilteredVarianceReasons.Filter = "Active = 1 OR InventoryCountVarianceReasonID = " + val;
            }
            else if (e.ColumnIndex == this.chCount.Index)
            {
                // For tag parts - we don't want to allow the users to edit this cell.
                object usesTags = ((DataRowView)dgvParts.Rows[e.RowIndex].DataBoundItem).Row["UsesTags"];
                e.Cancel = (usesTags != null &&
                            usesTags != DBNull.Value &&
                            Convert.ToBoolean(usesTags) == true);
            }
            else if (e.ColumnIndex == cbcUom.Index)
            {
                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                var RowData = (DataRowView)this.dgvParts.Rows[e.RowIndex].DataBoundItem;

                {
                    bool usesTags;
                    // UsesTags is parsed from its text form, so DBNull becomes "" and fails the
                    // parse. That case falls to the else branch and is filtered like a part
                    // without tags.
                    if (bool.TryParse(RowData.Row["UsesTags"].ToString(), out usesTags))
                    {
                        if (usesTags)
                        {
                            cell.DataSource = m_bsUnfilteredUnitsOfMeasure;
                            m_bsFilteredUnitsOfMeasure.RemoveFilter();
                            e.Cancel = true;
                        }
                        else
                        {
                            cell.DataSource = m_bsFilteredUnitsOfMeasure;
                            m_bsFilteredUnitsOfMeasure.Filter = string.Format(@"ItemMasterID = {0}", RowData["ItemMasterID"]);
                            if (m_bsFilteredUnitsOfMeasure.Count > 0)
                            {
                                cell.ValueMember = "UnitID";
                                cell.DisplayMember = "UnitName";
                            }
                        }
                    }
                    else
                    {
                        cell.DataSource = m_bsFilteredUnitsOfMeasure;
                        m_bsFilteredUnitsOfMeasure.Filter = string.Format(@"ItemMasterID = {0}", RowData["ItemMasterID"]);
                    }
                }
            }
        }

        /// <summary>
        /// Follows each edit. A count change recalculates the row. A variance cell returns to the
        /// unfiltered view, and choosing a reason with a positive ID clears the row's error text. A
        /// UOM cell returns to the unfiltered view, records the new unit in previousUoM and
        /// recalculates with the new factor.
        /// </summary>
        private void dgvParts_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if ((e.RowIndex >= 0) &&
                (e.ColumnIndex == chCount.Index))
            {
                RecalculateAndHighlightActualTolerance(e.RowIndex, true);
            }
            else if (e.ColumnIndex == chVarianceReason.Index)
            {
                // If you pick something different, then we don't want to display the 
                // highlight for missing variance reason on this row.
                if (dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                    dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value &&
                    (int)dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value > 0)
                {
                    dgvParts.Rows[e.RowIndex].ErrorText = "";
                }

                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                cell.DataSource = m_bsUnFilteredVarianceReasons;
                this.m_bsFilteredVarianceReasons.RemoveFilter();
            }
            else if (e.ColumnIndex == cbcUom.Index)
            {
                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)dgvParts[e.ColumnIndex, e.RowIndex];
                cell.DataSource = this.m_bsUnfilteredUnitsOfMeasure;
                var RowData = (DataRowView)this.dgvParts.Rows[e.RowIndex].DataBoundItem;

                string strItemMasterID = RowData.Row["itemMasterID"].ToString();
                string strBranchID = RowData.Row["BranchID"].ToString();
                int iCurrentUoMID;
                if (int.TryParse(cell.Value.ToString(), out iCurrentUoMID))
                {
                    previousUoM[strItemMasterID + "-" + strBranchID] = iCurrentUoMID;
                }

                this.m_bsFilteredUnitsOfMeasure.RemoveFilter();

                RecalculateAndHighlightActualTolerance(e.RowIndex, true);
            }
        }

        /// <summary>
        /// Re-entrancy guard for RecalculateAndHighlightActualTolerance. While it is true, the
        /// value changes that method makes do not start another recalculation through
        /// CellValueChanged.
        /// </summary>
        bool bCellFormatted = false;

        /// <summary>
        /// Runs after CellValidating has accepted the text. It turns "15%" or "15" into 0.15 for
        /// the tolerance columns, so the stored fraction matches the "p" display format.
        /// </summary>
        private void dgvParts_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
        {
            if ((e.RowIndex >= 0) &&
                ((e.ColumnIndex == chMinTolerance.Index) || (e.ColumnIndex == chMaxTolerance.Index)))
            {
                if (e.Value != null)
                {
                    string tolerance = e.Value.ToString();
                    if (tolerance.Contains("%"))
                    {
                        tolerance = tolerance.Replace("%", "");
                    }
                    decimal val = 0;
                    decimal.TryParse(tolerance, out val);
                    val /= 100;
                    e.Value = val;
                    e.ParsingApplied = true;
                }
            }
        }

        /// <summary>
        /// A WIP checkbox change rewrites the row's on-hand value from the item-location
        /// quantities. With ILOnHandQuantity 100 and ILWIPQuantity 15, excluding WIP gives 85 and
        /// including it gives 100. Those columns are cast to double, so they must hold doubles.
        /// After Load, any cell change recalculates the row.
        /// </summary>
        private void dgvParts_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
            {
                if (e.ColumnIndex == chIncludeWIPQuantity.Index)
                {
                    var rowView = (DataRowView)dgvParts.Rows[e.RowIndex].DataBoundItem;


                    if ((bool)dgvParts.Rows[e.RowIndex].Cells[e.ColumnIndex].Value == true)
                    {
                        // Include WIP
                        rowView.Row["OnHandQuantity"] = (double)rowView.Row["ILOnHandQuantity"];
                    }
                    else
                    {
                        // Exclude WIP
                        rowView.Row["OnHandQuantity"] = (double)rowView.Row["ILOnHandQuantity"] - (double)rowView.Row["ILWIPQuantity"];
                    }
                    dgvParts.Invalidate();
                }

                if (m_Loaded)
                {
                    RecalculateAndHighlightActualTolerance(e.RowIndex, true);
                }
            }
        }

        private void dgvParts_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            // A checkbox edit would otherwise commit only when the cell loses focus. Committing on
            // the click raises CellValueChanged right away for the WIP and "count all" columns.
            int col = dgvParts.CurrentCell.ColumnIndex;
            if (col == chIncludeWIPQuantity.Index ||
                col == chkCountAllSubLocations.Index)
            {
                dgvParts.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void dgvParts_ColumnSorted(object sender, EventArgs e)
        {
            // Row colors and read-only cells are set on grid rows, so they are reapplied once
            // sorting has put other data in each row.
            RecalculateAndHighlightActualToleranceForAllParts();
        }

        #endregion

        /// <summary>
        /// Deletes the tag rows that feed the part being deleted, matched on InventoryCountPartID,
        /// including negative temporary IDs. The matches are collected first, because deleting an
        /// added tag row removes it from the collection being enumerated.
        /// </summary>
        private void m_dtParts_RowDeleting(object sender, DataRowChangeEventArgs e)
        {
            if (m_dtPartsTags != null)
            {
                object iCountPartIDObject = e.Row["InventoryCountPartID"];
                if (iCountPartIDObject != null && iCountPartIDObject != DBNull.Value)
                {
                    int iCountPartID = Convert.ToInt32(iCountPartIDObject);

                    List<DataRow> rowsToDelete = new List<DataRow>();
                    foreach (DataRow drTag in m_dtPartsTags.Rows)
                    {
                        if (drTag.RowState != DataRowState.Deleted
                            && drTag.RowState != DataRowState.Detached
                            && Convert.ToInt32(drTag["InventoryCountPartID"]) == iCountPartID)
                        {
                            rowsToDelete.Add(drTag);
                        }
                    }
                    foreach (DataRow dr in rowsToDelete)
                    {
                        dr.Delete();
                    }
                }
            }
        }
    }
}
