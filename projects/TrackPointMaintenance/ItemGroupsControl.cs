/*
 * A grid for editing the rows of the shared DataSet's "ItemGroups" table, with the row whose
 * GroupID is 0 hidden. Initialize must run before anything else, because it stores the DataSet,
 * data access object and icon and binds the grid through a BindingSource over a DataView. On cell
 * formatting and validation, one rule (a name is required) sets cell and row error text. Grid
 * DataError events fill an error table whose count appears on a toolbar button.
 * AllItemGroupsAreValid checks the table's changed rows directly, and CommitCurrentChanges moves
 * pending grid edits into the table.
 */
using System;
using System.Data;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    public partial class ItemGroupsControl : UserControl
    {
        private DataSet m_dsTrackPoint;

        private TrackPointMaintenanceDataAccess m_oDataAccess;
        private System.Windows.Forms.BindingSource m_bsItemGroups;
        private System.Drawing.Icon m_oAppIcon;
        /// <summary>
        /// Collects DataError reports over the control's lifetime. Each report is looked up by its
        /// Identifier and FieldName pair, so a repeated pair is added only once.
        /// </summary>
        private DataTable m_oItemGroupDataErrors;

        public ItemGroupsControl()
        {
            InitializeComponent();
        }

        public void Initialize(DataSet dsTrackPoint, TrackPointMaintenanceDataAccess oDataAccess, System.Drawing.Icon appIcon)
        {
            m_dsTrackPoint = dsTrackPoint;
            m_oDataAccess = oDataAccess;
            m_oAppIcon = appIcon;

            m_oItemGroupDataErrors = SharedFunctions.CreateErrorDataTable();

            // Turned off so only the four designer columns appear, each bound through its
            // DataPropertyName.
            dgvItemGroups.AutoGenerateColumns = false;

            m_bsItemGroups = new BindingSource();
            m_bsItemGroups.DataSource = new DataView(m_dsTrackPoint.Tables["ItemGroups"]);
            // Hides rows with GroupID 0. AllItemGroupsAreValid skips the same rows, so grid and
            // validation agree.
            m_bsItemGroups.Filter = "GroupID <> 0";

            if (!m_oDataAccess.SchedulerConfiguration.ShowItemGroupIntegrationFields)
            {
                chGLAccountNumber.Visible = false;
            }

            // Bound last, after the filter and column visibility are set.
            dgvItemGroups.DataSource = m_bsItemGroups;
        }

        //Commit the edited data
        public void CommitCurrentChanges()
        {
            // Validate fires CellValidating for a cell still being typed in. EndEdit and
            // EndCurrentEdit then push the row into the DataTable. Without them, an edit in
            // progress would be missing from the table.
            this.Validate();
            dgvItemGroups.EndEdit();

            if (dgvItemGroups != null && dgvItemGroups.BindingContext != null)
            {
                dgvItemGroups.BindingContext[dgvItemGroups.DataSource, dgvItemGroups.DataMember].EndCurrentEdit();
            }
        }

        public bool AllItemGroupsAreValid(out DataTable itemGroupErrors)
        {
            bool returnValue = true;

            itemGroupErrors = SharedFunctions.CreateErrorDataTable();

            foreach (DataRow row in m_dsTrackPoint.Tables["ItemGroups"].Rows)
            {
                // Only Added or Modified rows are checked. Rows with GroupID 0 are skipped.
                if (row.RowState != DataRowState.Deleted && row.RowState != DataRowState.Detached
                    && row.RowState != DataRowState.Unchanged && Convert.ToInt32(row["GroupID"]) != 0)
                {
                    if (row["Name"] == DBNull.Value || row["Name"].ToString().Trim().Length == 0)
                    {
                        DataRow errorRow = itemGroupErrors.NewRow();
                        // A fixed placeholder is used because the name itself is empty. The break
                        // below stops at the first failing row, so two new rows with blank names
                        // give one error entry ("<Empty>", "Name").
                        errorRow["Identifier"] = "<Empty>";
                        errorRow["FieldName"] = "Name";
                        errorRow["ErrorMessage"]
                            = "The " + "name" + " is required" + ".";

                        if (!itemGroupErrors.Rows.Contains(
                            new object[] { errorRow["Identifier"], errorRow["FieldName"] }))
                        {
                            itemGroupErrors.Rows.Add(errorRow);
                        }
                        returnValue = false;
                        break;
                    }
                }
            }

            return returnValue;
        }

        private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
        {
            bool returnValue = true;

            string sCellError = "";

            // Name is the only column with a rule. For any other column the cell error text is
            // cleared.
            if (iColumnIndex == chName.Index)
            {
                if (oValue == null || oValue == DBNull.Value || oValue.ToString().Trim().Length == 0)
                {
                    sCellError = "The name is required";
                }
            }

            dgvItemGroups.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = sCellError;
            if (!string.IsNullOrEmpty(sCellError))
            {
                dgvItemGroups.Rows[iRowIndex].ErrorText = "This row is missing required data";
                returnValue = false;
            }
            else
            {
                // If the cell has no error, the row-level text is handed to
                // SharedFunctions.CheckRowErrorText instead of being set here.
                SharedFunctions.CheckRowErrorText(dgvItemGroups, iRowIndex);
            }

            return returnValue;
        }

        private void dgvItemGroups_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.Exception != null)
            {
                string identifier = "Unknown";
                string fieldName = "Unknown";
                string value = string.Empty;

                // The offending row is identified by its displayed name, or "Unknown" if it has
                // none.
                if (dgvItemGroups.Rows[e.RowIndex].Cells[chName.Index].FormattedValue != null)
                {
                    identifier = dgvItemGroups.Rows[e.RowIndex].Cells[chName.Index].FormattedValue.ToString();
                }
                if (dgvItemGroups.Columns.Count >= e.ColumnIndex)
                {
                    fieldName = dgvItemGroups.Columns[e.ColumnIndex].HeaderText;
                }
                if (dgvItemGroups.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null
                    && dgvItemGroups.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                {
                    value = dgvItemGroups.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                }

                DataRow errorRow = m_oItemGroupDataErrors.NewRow();
                errorRow["Identifier"] = identifier;
                errorRow["FieldName"] = fieldName;
                // For example, a bad value "abc" gives "Invalid value: abc", and an empty value
                // gives "Invalid value."
                errorRow["ErrorMessage"] = "Invalid value" + (value != string.Empty ? ": " + value : ".");

                if (!m_oItemGroupDataErrors.Rows.Contains(
                    new object[] { errorRow["Identifier"], errorRow["FieldName"] }))
                {
                    m_oItemGroupDataErrors.Rows.Add(errorRow);
                    // The button is shown and its count refreshed only when a new pair is added.
                    tsbtnViewDataErrors.Visible = true;
                    tsbtnViewDataErrors.Text = "View Data Errors (" + m_oItemGroupDataErrors.Rows.Count.ToString() + ")";
                }
            }
        }

        //Default new rows for default fields
        private void dgvItemGroups_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            // A new row starts with "" rather than DBNull. CheckColumnValues treats both as a
            // missing name.
            e.Row.Cells[chName.Index].Value = "";
        }

        private void dgvItemGroups_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            // Header cells (index -1) and the new-row placeholder are skipped. Error text is
            // re-checked each time a cell is formatted for display.
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvItemGroups.Rows[e.RowIndex].IsNewRow)
            {
                CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);
                SharedFunctions.FormatModifiedRows(dgvItemGroups, e.RowIndex);
            }
        }

        private void dgvItemGroups_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // A failing name is replaced with "" instead of cancelling the edit, so the user can
            // leave the cell while the error text stays.
            if (!dgvItemGroups.Rows[e.RowIndex].IsNewRow &&
                !CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue))
            {
                if (e.ColumnIndex == chName.Index)
                {
                    dgvItemGroups.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = "";
                }
            }
        }

        #region toolstrip events

        //Copy the selected data
        private void tsbtnCopy_Click(object sender, EventArgs e)
        {
            SharedFunctions.CopyFromDataGrid(dgvItemGroups);
        }

        //Paste data into the grid
        private void tsbtnPaste_Click(object sender, EventArgs e)
        {
            SharedFunctions.PasteToDataGrid(dgvItemGroups, m_dsTrackPoint.Tables["ItemGroups"]);
        }

        //Select all the data on the current screen
        private void tsbtnSelectAll_Click(object sender, EventArgs e)
        {
            dgvItemGroups.SelectAll();
        }

        private void tsbtnViewDataErrors_Click(object sender, EventArgs e)
        {
            FormViewErrors frmViewErrors = new FormViewErrors(false);
            // Only the item group error table is passed. The dialog opens only if it has data, and
            // is disposed either way.
            frmViewErrors.Initialize(m_oAppIcon, "Data Errors", null, null, null, null, m_oItemGroupDataErrors, null, null, null, null, null);
            if (frmViewErrors.HasData)
            {
                frmViewErrors.ShowDialog();
            }
            frmViewErrors.Dispose();
        }

        #endregion
    }
}
