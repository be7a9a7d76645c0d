/*
 * Shows vendor discount templates in a grid bound to a DataTable from BaseDataAccess, where the
 * user can add, edit and mark them deleted, and then saves the whole table back. Initialize must
 * run before the form is shown, because Load uses m_oDataAccess and every cell lookup by column
 * name depends on the columns that SetupColumns adds. Cell events keep RateType, Amount and
 * PartInstructionForRateType editable or read-only to match each row's discount and rate types.
 * Stored rows marked deleted are only flagged and hidden until the next save. A click on Filters
 * saves an unsaved row first, so the filter dialog gets a real template ID.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Windows.Forms;
using System.Drawing;
using TormeVex;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormVendorDiscountTemplates : Form
    {
        #region fields

        /// <summary>
        /// Shows the F1 help topic below for this form, using the compiled help file named next.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Vendor_Discount_Templates_Form.htm";

        /// <summary>
        /// Set by Initialize; every load, save and the filter dialog go through it.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Table behind the grid. Its DefaultView carries the active/inactive filter, but
        /// validation and saving walk its Rows, so rows hidden by that filter are checked and saved
        /// too.
        /// </summary>
        private DataTable m_oDiscounts;
        /// <summary>
        /// Written by ValidTemplate on the first failing check and read by its callers for their
        /// message boxes.
        /// </summary>
        private string m_sErrorMessage;
        /// <summary>
        /// IDs of stored templates marked deleted since the last load; HideDeletedTemplates hides
        /// grid rows whose ID is listed, and PopulateDiscountTemplates clears the list.
        /// </summary>
        private List<int> m_alDeletedTemplateIDs = new List<int>();

        #endregion

        #region constructor

        public FormVendorDiscountTemplates()
        {
            // The designer controls must exist before the help provider is attached to the form.
            InitializeComponent();

            //Setup the F1 help
            hpHelpProvider = new HelpProvider();
            // Shows the caption help button beside the F1 key help.
            HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
        }

        #endregion

        #region public functions

        /// <summary>
        /// Call once, before the form is shown: it sets the data access that Load needs and adds
        /// the grid columns.
        /// </summary>
        public void Initialize(BaseDataAccess DataAccess, Icon Icon)
        {
            this.Icon = Icon;
            m_oDataAccess = DataAccess;
            // The alternating row color comes from the scheduler configuration, not from the
            // designer.
            dgvTemplates.AlternatingRowsDefaultCellStyle.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

            // Columns are added here, before any DataSource is set, so bound data fills these
            // named columns by DataPropertyName.
            SetupColumns();
        }

        #endregion

        #region private functions

        private void PopulateDiscountTemplates()
        {
            // A fresh load holds no pending deletions, so any hidden-row IDs from before are
            // dropped.
            m_alDeletedTemplateIDs.Clear();
            m_oDiscounts = m_oDataAccess.GetVendorDiscountTemplates();
            dgvTemplates.DataSource = m_oDiscounts;

            // Sets each loaded row's cell states from its stored discount type; later edits go
            // through EnableAppropriateCells instead.
            foreach (DataGridViewRow Row in dgvTemplates.Rows)
            {
                // Rows with no discount type keep the column defaults; any type other than Auto
                // locks RateType.
                if (Row.Cells["DiscountType"].Value != DBNull.Value && Convert.ToByte(Row.Cells["DiscountType"].Value) != (byte)VendorDiscountType.Auto)
                {
                    Row.Cells["RateType"].ReadOnly = true;
                    Row.Cells["RateType"].ToolTipText = "This field is disabled when the discount type is not Auto";

                    // Manual also locks Amount and writes DBNull into it, which ValidTemplate
                    // accepts because it skips the amount check for Manual.
                    if (Convert.ToByte(Row.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Manual)
                    {
                        Row.Cells["Amount"].Style.BackColor = Color.LightGray;
                        Row.Cells["Amount"].ToolTipText = "This field is disabled when the discount type is Manual";
                        Row.Cells["Amount"].Value = DBNull.Value;
                        Row.Cells["Amount"].ReadOnly = true;
                    }
                }
            }
        }

        /// <summary>
        /// Builds all grid columns by hand; each bound column maps to a table field through
        /// DataPropertyName, while Filters is an unbound button column.
        /// </summary>
        private void SetupColumns()
        {
            // Template ID
            dgvTemplates.Columns.Add("TemplateNumber", "Template #");
            dgvTemplates.Columns["TemplateNumber"].DataPropertyName = "VendorDiscountTemplateID";
            dgvTemplates.Columns["TemplateNumber"].Width = 75;
            dgvTemplates.Columns["TemplateNumber"].ReadOnly = true;

            // Name
            dgvTemplates.Columns.Add("Name", "Name");
            dgvTemplates.Columns["Name"].DataPropertyName = "Name";
            dgvTemplates.Columns["Name"].Width = 100;

            // Description
            dgvTemplates.Columns.Add("Description", "Description");
            dgvTemplates.Columns["Description"].DataPropertyName = "Description";
            dgvTemplates.Columns["Description"].Width = 150;

            // Discount Type
            Dictionary<byte, string> DiscountTypeChoices = new Dictionary<byte, string>();
            // Each enum value becomes a combo entry keyed by its byte value and shown by its
            // description text.
            foreach (VendorDiscountType tmpCostType in Enum.GetValues(typeof(VendorDiscountType)))
            {
                DiscountTypeChoices[(byte)tmpCostType] = LandedCostLib.GetEnumDescription(tmpCostType);
            }

            DataGridViewComboBoxColumn DiscountTypeColumn = new DataGridViewComboBoxColumn();
            // A BindingSource over the dictionary lists KeyValuePair items, so Key is the stored
            // byte and Value is the shown text.
            DiscountTypeColumn.DataSource = new BindingSource(DiscountTypeChoices, null);
            DiscountTypeColumn.DisplayMember = "Value";
            DiscountTypeColumn.ValueMember = "Key";
            DiscountTypeColumn.Name = "DiscountType";
            DiscountTypeColumn.HeaderText = "Discount Type";
            DiscountTypeColumn.DataPropertyName = "DiscountType";
            dgvTemplates.Columns.Add(DiscountTypeColumn);
            dgvTemplates.Columns["DiscountType"].Width = 100;

            // Amount
            dgvTemplates.Columns.Add("Amount", "Amount");
            dgvTemplates.Columns["Amount"].DataPropertyName = "Amount";
            // The cell holds the user's text, so a leading "$" can reach CellValidating, which
            // checks the text without it.
            dgvTemplates.Columns["Amount"].ValueType = typeof(string);
            dgvTemplates.Columns["Amount"].Width = 64;
            dgvTemplates.Columns["Amount"].DefaultCellStyle.Format = "c4";

            // Rate Type
            Dictionary<byte, string> RateTypeChoices = new Dictionary<byte, string>();
            foreach (VendorDiscountRateType tmpCostType in Enum.GetValues(typeof(VendorDiscountRateType)))
            {
                RateTypeChoices[(byte)tmpCostType] = LandedCostLib.GetEnumDescription(tmpCostType);
            }

            DataGridViewComboBoxColumn RateTypeColumn = new DataGridViewComboBoxColumn();
            RateTypeColumn.DataSource = new BindingSource(RateTypeChoices, null);
            RateTypeColumn.DisplayMember = "Value";
            RateTypeColumn.ValueMember = "Key";
            RateTypeColumn.Name = "RateType";
            RateTypeColumn.HeaderText = "Rate Type";
            RateTypeColumn.DataPropertyName = "RateType";
            dgvTemplates.Columns.Add(RateTypeColumn);
            dgvTemplates.Columns["RateType"].Width = 100;
            // The whole column starts read-only; single cells are opened or closed per row by
            // PopulateDiscountTemplates and EnableAppropriateCells.
            dgvTemplates.Columns["RateType"].ReadOnly = true;



            // Instruction for PartInstruction with RateType

            dgvTemplates.Columns.Add("PartInstructionForRateType", "Rate Type Instruction");
            dgvTemplates.Columns["PartInstructionForRateType"].DataPropertyName = "PartInstructionForRateType";

            // Edited as text; CellFormatting and CellLeave decide per row whether it can be
            // edited.
            dgvTemplates.Columns["PartInstructionForRateType"].ValueType = typeof(string);
            dgvTemplates.Columns["PartInstructionForRateType"].Width = 100;

            // Order
            dgvTemplates.Columns.Add("Order", "Order");
            dgvTemplates.Columns["Order"].DataPropertyName = "DiscountOrder";
            // Held as text so CellValidating sees exactly what was typed and can turn a blank
            // entry into -1.
            dgvTemplates.Columns["Order"].ValueType = typeof(string);
            dgvTemplates.Columns["Order"].Width = 50;
            // The custom format has a positive section and a negative one that is an empty
            // literal, so the "no order" value -1 is shown blank, and 3 is shown as "3".
            dgvTemplates.Columns["Order"].DefaultCellStyle.Format = "##;''";

            // Filters button
            DataGridViewButtonColumn FilterButtonColumn = new DataGridViewButtonColumn();
            FilterButtonColumn.HeaderText = "Filters";
            FilterButtonColumn.Name = "Filters";
            FilterButtonColumn.Text = "Filters...";
            // All buttons show the same caption; CellClick tells the rows apart by the current
            // row.
            FilterButtonColumn.UseColumnTextForButtonValue = true;
            dgvTemplates.Columns.Add(FilterButtonColumn);
            dgvTemplates.Columns["Filters"].Width = 75;

            // Effective Date
            CalendarColumn EffectiveDateColumn = new CalendarColumn();
            EffectiveDateColumn.HeaderText = "Effective Date";
            EffectiveDateColumn.Name = "EffectiveDate";
            EffectiveDateColumn.DataPropertyName = "EffectiveDate";
            // The custom calendar column is cast back to reach ShowCheckbox, so a date can be left
            // unset.
            dgvTemplates.Columns.Add(EffectiveDateColumn);
            (dgvTemplates.Columns["EffectiveDate"] as CalendarColumn).ShowCheckbox = true;

            // Expiration Date
            CalendarColumn ExpirationDateColumn = new CalendarColumn();
            ExpirationDateColumn.HeaderText = "Expiration Date";
            ExpirationDateColumn.Name = "ExpirationDate";
            ExpirationDateColumn.DataPropertyName = "ExpirationDate";
            dgvTemplates.Columns.Add(ExpirationDateColumn);
            (dgvTemplates.Columns["ExpirationDate"] as CalendarColumn).ShowCheckbox = true;

            // Always Apply
            DataGridViewCheckBoxColumn AlwaysApplyCheckColumn = new DataGridViewCheckBoxColumn();
            AlwaysApplyCheckColumn.Name = "AlwaysApply";
            AlwaysApplyCheckColumn.HeaderText = "Always Apply";
            AlwaysApplyCheckColumn.DataPropertyName = "AlwaysApply";
            dgvTemplates.Columns.Add(AlwaysApplyCheckColumn);
            dgvTemplates.Columns["AlwaysApply"].Width = 50;

            // Calculate across shipments
            DataGridViewCheckBoxColumn CalculateAcrossShipmentCheckColumn = new DataGridViewCheckBoxColumn();
            CalculateAcrossShipmentCheckColumn.Name = "CalculateAcrossShipment";
            CalculateAcrossShipmentCheckColumn.HeaderText = "Calculate Across Shipment";
            CalculateAcrossShipmentCheckColumn.DataPropertyName = "CalculateAcrossShipment";
            dgvTemplates.Columns.Add(CalculateAcrossShipmentCheckColumn);
            dgvTemplates.Columns["CalculateAcrossShipment"].Width = 100;

            // IsDeleted
            dgvTemplates.Columns.Add("IsDeleted", "IsDeleted");
            // Bound but hidden, so tsbDelete can flag a stored row through its cell without
            // removing it from the table.
            dgvTemplates.Columns["IsDeleted"].DataPropertyName = "IsDeleted";
            dgvTemplates.Columns["IsDeleted"].Visible = false;
        }

        /// <summary>
        /// The first failing check sets m_sErrorMessage and wins. Stored rows flagged deleted skip
        /// the field checks, as the landed cost templates' deleted rows do, so an incomplete
        /// template can still be removed; every other row goes through them all.
        /// Convert.ToBoolean throws on DBNull, so IsDeleted must be set on every row, which
        /// tsbAdd_Click does.
        /// </summary>
        private bool ValidTemplate(DataRow Row)
        {
            // Starts valid; a failing branch flips it, and reaching the RateType branch without an
            // Auto discount type leaves it true.
            bool Valid = true;
            // A stored row marked deleted needs both a non-null and a non-empty ID to skip the
            // checks; an unsaved row is checked normally.
            if (Convert.ToBoolean(Row["IsDeleted"]) && Row["VendorDiscountTemplateID"] != DBNull.Value && (Row["VendorDiscountTemplateID"].ToString() != string.Empty))
            {
                Valid = true;
            }
            else if (Row["Name"].ToString().Length == 0)
            {
                Valid = false;
                m_sErrorMessage = "Please enter a name for each template.";
            }
            else if (Row["Description"].ToString().Length == 0)
            {
                Valid = false;
                m_sErrorMessage = "Please enter a description for each template.";
            }
            else if ((Row["DiscountType"] == DBNull.Value || Convert.ToByte(Row["DiscountType"]) < (byte)0))
            {
                Valid = false;
                m_sErrorMessage = "Please select a discount type for each template.";
            }
            else if (!(Row["Amount"].ToString().Length > 0 && LandedCostLib.IsNumeric(Row["Amount"])) && Convert.ToByte(Row["DiscountType"]) != (byte)VendorDiscountType.Manual)
            {
                Valid = false;
                m_sErrorMessage = "Please enter a valid numeric amount for each template.";
            }
            else if ((Row["RateType"] == DBNull.Value || Convert.ToByte(Row["RateType"]) < (byte)0))
            {
                if (Convert.ToByte(Row["DiscountType"]) == (byte)VendorDiscountType.Auto)
                {
                    Valid = false;
                    m_sErrorMessage = "Please select a rate type for each template with a cost type of Auto.";
                }
            }
            return Valid;
        }

        /// <summary>
        /// Works on the grid's current row, so callers must run it while the edited row is current;
        /// it is called after a DiscountType edit and on a RateType click.
        /// </summary>
        private void EnableAppropriateCells()
        {
            // Auto opens RateType for editing and clears its tooltip.
            if (dgvTemplates.CurrentRow.Cells["DiscountType"].Value != null 
                && dgvTemplates.CurrentRow.Cells["DiscountType"].Value != DBNull.Value 
                && Convert.ToByte(dgvTemplates.CurrentRow.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Auto)
            {
                dgvTemplates.CurrentRow.Cells["RateType"].ReadOnly = false;
                dgvTemplates.CurrentRow.Cells["RateType"].ToolTipText = "";
            }
            else
            {
                // Any other type, including none, clears the stored rate type as it locks the
                // cell, so no outdated rate type is saved.
                dgvTemplates.CurrentRow.Cells["RateType"].Value = DBNull.Value;
                dgvTemplates.CurrentRow.Cells["RateType"].ReadOnly = true;
                dgvTemplates.CurrentRow.Cells["RateType"].ToolTipText = "This field is disabled when the cost type is not Auto";
            }

            // Manual empties and grays Amount; any other type reopens it with the normal
            // background.
            if (dgvTemplates.CurrentRow.Cells["DiscountType"].Value != null 
                && dgvTemplates.CurrentRow.Cells["DiscountType"].Value != DBNull.Value 
                && Convert.ToByte(dgvTemplates.CurrentRow.Cells["DiscountType"].Value) == (byte)VendorDiscountType.Manual)
            {
                dgvTemplates.CurrentRow.Cells["Amount"].Value = DBNull.Value;
                dgvTemplates.CurrentRow.Cells["Amount"].ReadOnly = true;
                dgvTemplates.CurrentRow.Cells["Amount"].Style.BackColor = Color.LightGray;
                dgvTemplates.CurrentRow.Cells["Amount"].ToolTipText = "This field is disabled when the discount type is Manual";
            }
            else
            {
                dgvTemplates.CurrentRow.Cells["Amount"].ReadOnly = false;
                dgvTemplates.CurrentRow.Cells["Amount"].Style.BackColor = SystemColors.Window;
                dgvTemplates.CurrentRow.Cells["Amount"].ToolTipText = "";
            }
        }

        private void ToggleInactive()
        {
            // Commits the open cell edit and every row's pending edit before the view is filtered
            // again, so typed values reach the table first.
            dgvTemplates.EndEdit();
            foreach (DataRow Row in m_oDiscounts.Rows)
            {
                Row.EndEdit();
            }

            if (tsbShowInactive.Checked)
            {
                // Checked shows every row, inactive ones too.
                m_oDiscounts.DefaultView.RowFilter = string.Empty;
            }
            else
            {
                // A DataView filter reads a #...# date literal as month/day/year, hence the
                // invariant MM/dd/yyyy text. A row shows when its effective date is empty or not
                // after today and its expiration date is empty or not before today.
                m_oDiscounts.DefaultView.RowFilter = "(EffectiveDate IS NULL OR EffectiveDate <= #" + DateTime.Today.Date.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#)"
                                      + " AND (ExpirationDate IS NULL OR ExpirationDate >= #" + DateTime.Today.Date.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#)";
            }

            dgvTemplates.DataSource = m_oDiscounts;
        }

        /// <summary>
        /// Validates every row before saving any, so one bad row stops the whole save; with
        /// CloseForm true, a good save also closes the dialog with OK.
        /// </summary>
        private bool SaveTemplates(bool CloseForm)
        {
            bool b_Valid = true;
            m_sErrorMessage = string.Empty;

            Cursor = Cursors.WaitCursor;
            foreach (DataRow Row in m_oDiscounts.Rows)
            {
                // Stops at the first invalid row, leaving its message in m_sErrorMessage.
                b_Valid = ValidTemplate(Row);
                if (!b_Valid)
                {
                    break;
                }
            }

            if (b_Valid)
            {
                foreach (DataRow Row in m_oDiscounts.Rows)
                {
                    // Pending row edits are committed only once all rows have passed.
                    Row.EndEdit();
                }

                // Sends the whole table at once, including stored rows flagged deleted.
                m_oDataAccess.SaveVendorDiscountTemplates(m_oDiscounts);
                if (CloseForm)
                {
                    DialogResult = DialogResult.OK;
                    Close();
                }
            }
            // The cursor goes back before any error box, so the user isn't left with the wait
            // cursor while reading it.
            Cursor = Cursors.Default;

            if (!b_Valid)
            {
                MessageBox.Show(m_sErrorMessage, "Vendor Discount Templates", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
            return b_Valid;
        }

        /// <summary>
        /// Hides each grid row whose template ID is in m_alDeletedTemplateIDs; the rows stay in the
        /// table, flagged in IsDeleted.
        /// </summary>
        private void HideDeletedTemplates()
        {
            //this function will hide a deleted row after a save has occurred
            foreach (DataGridViewRow oDGVRow in dgvTemplates.Rows)
            {
                // Unsaved rows have no ID and are never hidden here.
                if (oDGVRow.Cells["TemplateNumber"].Value != DBNull.Value && (m_alDeletedTemplateIDs.Contains(Convert.ToInt32(oDGVRow.Cells["TemplateNumber"].Value))))
                {
                    dgvTemplates.CurrentCell = null; // Need to specifically end the row edit, Set the current cell to null to noly kill the row being edited. 
                    oDGVRow.Visible = false;
                }
            }
        }
        #endregion

        #region events

        private void tsbAdd_Click(object sender, EventArgs e)
        {
            // Added straight to the table, so the bound grid shows the new row at once.
            m_oDiscounts.Rows.Add(m_oDiscounts.NewRow());
            // ValidTemplate reads IsDeleted with Convert.ToBoolean, so a new row needs a value
            // there.
            m_oDiscounts.Rows[m_oDiscounts.Rows.Count - 1]["IsDeleted"] = false;
            // -1 stands for no order, the same value a blank Order cell is turned into.
            m_oDiscounts.Rows[m_oDiscounts.Rows.Count - 1]["DiscountOrder"] = -1;

            // Called again so that rows marked deleted earlier stay hidden once the grid takes in
            // the new row.
            HideDeletedTemplates();
        }

        /// <summary>
        /// A stored template is only flagged and hidden, so its deletion is saved later; a template
        /// never saved is removed from the table at once.
        /// </summary>
        private void tsbDelete_Click(object sender, EventArgs e)
        {
            if (dgvTemplates.CurrentRow != null)
            {
                if (dgvTemplates.CurrentRow.Index > -1)
                {
                    if (dgvTemplates.CurrentRow.Cells["TemplateNumber"].Value != DBNull.Value)
                    {
                        int iTemplateID = Convert.ToInt32(dgvTemplates.CurrentRow.Cells["TemplateNumber"].Value);
                        // The ID is added once even if the row is deleted again.
                        if (!m_alDeletedTemplateIDs.Contains(iTemplateID))
                        {
                            m_alDeletedTemplateIDs.Add(iTemplateID);
                        }
                        dgvTemplates.CurrentRow.Cells["IsDeleted"].Value = true;
                        dgvTemplates.CurrentRow.Selected = false;
                        dgvTemplates.CurrentCell = null; // Need to specifically end the row edit, Set the current cell to null to noly kill the row being edited. 

                        HideDeletedTemplates();

                        // Returns at once so the stored row is only flagged, never removed from
                        // the table.
                        return;
                    }
                    else
                    {
                        // If it is a new template, it is safe to call row deleted. 
                        ((DataRowView)dgvTemplates.CurrentRow.DataBoundItem).Delete();
                    }
                }
            }
        }

        /// <summary>
        /// Saves and closes only when every template is valid; otherwise the form stays open with
        /// the error shown.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            SaveTemplates(true);
        }

        /// <summary>
        /// Closes without saving; unsaved grid edits are lost.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void dgvTemplates_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            // The Filters column needs a template ID, so an unsaved row is checked and saved alone
            // first.
            if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["Filters"]))
            {
                int TemplateID = 0;
                // check if this template has been saved yet -- if not, we need to save it first, so we can add filters
                if (dgvTemplates.CurrentRow.Cells["TemplateNumber"].Value == DBNull.Value)
                {
                    // Commits pending edits so the row is checked with the values the user just
                    // typed.
                    foreach (DataRow Row in m_oDiscounts.Rows)
                    {
                        Row.EndEdit();
                    }

                    m_sErrorMessage = string.Empty;

                    DataRow ThisRow = (dgvTemplates.CurrentRow.DataBoundItem as DataRowView).Row;
                    if (!ValidTemplate(ThisRow))
                    {
                        MessageBox.Show("This template must be saved before filters are added. "
                                        + m_sErrorMessage, "Vendor Discount Templates", MessageBoxButtons.OK, MessageBoxIcon.Error);
                        m_sErrorMessage = string.Empty;
                        return;
                    }

                    // Clone copies only the table's columns, so the save below gets just this one
                    // row.
                    DataTable Discounts = m_oDiscounts.Clone();
                    Discounts.Rows.Clear();
                    Discounts.ImportRow(ThisRow);

                    // Only this row is sent; the other rows keep their unsaved edits in the grid.
                    m_oDataAccess.SaveVendorDiscountTemplates(Discounts);

                    // The new template's ID is the highest stored one that no row of the grid
                    // holds yet. The row takes it and counts as saved, so the grid keeps its
                    // filter and the other unsaved edits, and Save does not add the template again.
                    foreach (DataRow Saved in m_oDataAccess.GetVendorDiscountTemplates().Rows)
                    {
                        // Stored IDs already held by a grid row are skipped; for example, if the
                        // grid holds 3 and 5 and the store returns 3, 5 and 8, then 8 is taken.
                        // When no new ID turns up, it stays 0.
                        if (m_oDiscounts.Select("VendorDiscountTemplateID = " + Saved["VendorDiscountTemplateID"]).Length == 0)
                        {
                            TemplateID = Math.Max(TemplateID, Convert.ToInt32(Saved["VendorDiscountTemplateID"]));
                        }
                    }
                    ThisRow["VendorDiscountTemplateID"] = TemplateID;
                    ThisRow.AcceptChanges();
                }
                else
                {
                    // A saved row already has its ID in the TemplateNumber cell.
                    TemplateID = Convert.ToInt32(dgvTemplates.Rows[e.RowIndex].Cells["TemplateNumber"].Value);
                }

                // The filter dialog is modal and is disposed once it closes.
                FormVendorDiscountTemplateFilters Form = new FormVendorDiscountTemplateFilters();
                Form.Initialize(m_oDataAccess, Icon, TemplateID);
                Form.ShowDialog();
                Form.Dispose();
            }
            else if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["RateType"]))
            {
                // Clicking RateType rechecks the row first, so the cell opens when the row's type
                // is Auto.
                EnableAppropriateCells();
            }
        }

        private void dgvTemplates_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            // Only a committed DiscountType change updates the dependent cells.
            if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["DiscountType"]))
            {
                EnableAppropriateCells();
            }
        }

        /// <summary>
        /// Loads the data, then applies the inactive filter, which the unchecked toolbar button
        /// turns on at start.
        /// </summary>
        private void FormVendorDiscountTemplates_Load(object sender, EventArgs e)
        {
            PopulateDiscountTemplates();
            ToggleInactive();
        }

        private void dgvTemplates_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Read-only Amount cells, such as those of Manual rows, are not checked.
            if (e.ColumnIndex == dgvTemplates.Columns["Amount"].Index && !dgvTemplates[e.ColumnIndex, e.RowIndex].ReadOnly)
            {
                string sNewValue = e.FormattedValue.ToString();
                // An empty entry is allowed; one leading "$" is removed before the numeric check,
                // so "$12.50" and "12.50" pass, while "12a" or "$x" is rejected and focus stays in
                // the cell.
                if (sNewValue.Length > 0 && ((sNewValue.StartsWith("$") && !LandedCostLib.IsNumeric(sNewValue.Substring(1))) || !sNewValue.StartsWith("$") && !LandedCostLib.IsNumeric(sNewValue)))
                {
                    MessageBox.Show("Amount values must be numeric.", "Template Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
            else if (e.ColumnIndex == dgvTemplates.Columns["Order"].Index)
            {
                string sNewValue = e.FormattedValue.ToString();
                int i = 0;
                // A blank order is stored as -1, meaning no order, and the edit is accepted.
                if (sNewValue == string.Empty)
                {
                    dgvTemplates[e.ColumnIndex, e.RowIndex].Value = -1;
                    return;
                }
                else if (!int.TryParse(sNewValue, out i) || i < 1)
                {
                    MessageBox.Show("Order values must be positive integers (leave blank for no order).", "Template Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
        }

        private void dgvTemplates_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Entering an editable, empty DiscountType or RateType cell fills it with byte 0, so
            // the combo box starts with a value.
            if (e.ColumnIndex == dgvTemplates.Columns["DiscountType"].Index || e.ColumnIndex == dgvTemplates.Columns["RateType"].Index)
            {
                if (!dgvTemplates[e.ColumnIndex, e.RowIndex].ReadOnly
                    && dgvTemplates[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
                {
                    dgvTemplates[e.ColumnIndex, e.RowIndex].Value = (byte)0;
                }
            }
        }

        /// <summary>
        /// Runs each time a cell is painted, so the instruction cell's state follows the row's
        /// current rate type even before CellLeave runs.
        /// </summary>
        private void dgvTemplates_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == dgvTemplates.Columns["PartInstructionForRateType"].Index && dgvTemplates.Columns["PartInstructionForRateType"].Visible)
            {
                // A DBNull rate type or any rate type other than PartNumber locks and grays the
                // instruction; a null value falls to the else branch and leaves it editable.
                if (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value == DBNull.Value
                    || (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != null
                    && dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != DBNull.Value
                    && Convert.ToByte(dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value) != (byte)VendorDiscountRateType.PartNumber))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = Color.LightGray;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = SystemColors.Window;
                }
            }
        }

        private void tsbShowInactive_Click(object sender, EventArgs e)
        {
            ToggleInactive();
        }

        private void btnSave_Click(object sender, EventArgs e)
        {
            // Save the templates
            if (SaveTemplates(false))
            {
                // Then reload the data to make sure everything is consistent
                PopulateDiscountTemplates();
                ToggleInactive();
            }
        }

        private void dgvTemplates_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == dgvTemplates.Columns["RateType"].Index)
            {
                // Commits the combo choice first, so the cell value read below is the newly picked
                // rate type.
                dgvTemplates.EndEdit();
                if (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value == DBNull.Value
                    || (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != null
                    && dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != DBNull.Value
                    && Convert.ToByte(dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value) != (byte)VendorDiscountRateType.PartNumber))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = Color.LightGray;
                    // Unlike CellFormatting, leaving the cell also clears instruction text that no
                    // longer applies.
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Value = string.Empty;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = SystemColors.Window;
                }
            }
        }

        #endregion
    }
}
