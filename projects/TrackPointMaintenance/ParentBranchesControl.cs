/*
 * ParentBranchesControl edits the "ParentBranches" table of a shared DataSet in a grid, with combo
 * columns that map IDs to names from the Companies, MultiSites, Branches and ItemGroups tables of
 * the same DataSet. Initialize must run before anything else, because every other member reads the
 * stored DataSet and BindingSource. Grid events then check that Name is filled, keep at most one
 * Default Branch checked among the shown rows, and collect conversion errors into a table that a
 * toolbar button displays. Callers use CommitCurrentChanges to push pending edits into the
 * DataTable, then AllParentBranchesValid to check the added and modified rows.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Resources; 
using ZALDETIA.SchedulerNET;

namespace TrackPointMaintenance
{
    public partial class ParentBranchesControl : UserControl 
    {
        /// <summary>
        /// Tables are looked up by name, so "ParentBranches", "Companies", "MultiSites", "Branches"
        /// and "ItemGroups" must all exist in this DataSet before Initialize runs.
        /// </summary>
        private DataSet m_dsTrackPoint;
        private BindingSource m_bsParentBranches;
        private System.Drawing.Icon m_oAppIcon;
        /// <summary>
        /// DataError adds rows here and the View Data Errors button reads them. Each Identifier and
        /// FieldName pair is stored once, because Rows.Contains with two values needs a two-column
        /// primary key.
        /// </summary>
        private DataTable m_oParentBranchDataErrors;

        public ParentBranchesControl()
        {
            InitializeComponent();
        }
        
        public void Initialize(DataSet dsTrackPoint, SchedulerConfiguration oConfig, System.Drawing.Icon appIcon)
        {
            m_dsTrackPoint = dsTrackPoint;
            m_oAppIcon = appIcon;
            m_oParentBranchDataErrors = SharedFunctions.CreateErrorDataTable();

            dgvParentBranches.AutoGenerateColumns = false;
            // SetupColumns reads tables from m_dsTrackPoint, so it must follow the assignment
            // above. Turning AutoGenerateColumns off first means only the designer columns appear.
            SetupColumns();

            m_bsParentBranches = new BindingSource();
            m_bsParentBranches.DataSource = new DataView(m_dsTrackPoint.Tables["ParentBranches"]); //apply the view, so the child branches have the same default sorting as the parent branches
            // The Show Inactive button replaces this filter; unchecked, it sets this one again.
            m_bsParentBranches.Filter = "BranchID <> 0 AND IsActive = 1";
            // The grid is bound last, so the combo columns already have their lookup lists when
            // the rows arrive.
            dgvParentBranches.DataSource = m_bsParentBranches;

            if (!oConfig.Boneyard)
            {
                chBoneyardDefaultGroupID.Visible = false;
                chBoneyardDefaultLocationID.Visible = false;
            }
        }

        /// <summary>
        /// Validate runs validation on the focused control. EndEdit commits the open cell into its
        /// row, and EndCurrentEdit pushes the row view's edit into the DataTable. Without these
        /// steps, a half-typed row keeps its old RowState and AllParentBranchesValid skips it.
        /// </summary>
        public void CommitCurrentChanges()
        {
            this.Validate();
            dgvParentBranches.EndEdit();
            if (dgvParentBranches != null && dgvParentBranches.BindingContext != null)
            {
                dgvParentBranches.BindingContext[dgvParentBranches.DataSource, dgvParentBranches.DataMember].EndCurrentEdit();
            }
        }

        /// <summary>
        /// Scans the DataTable itself rather than the filtered view, so inactive rows are included
        /// in the loop. Only Added or Modified rows with IsActive true are checked. The loop stops
        /// at the first empty Name, so the result holds at most one error. For example, a modified
        /// active row with Name "  " trims to length 0, so "&lt;Empty&gt;"/"Name" is added and
        /// false is returned.
        /// </summary>
        public bool AllParentBranchesValid(out DataTable parentBranchErrors)
        {
            bool bIsValid = true;
            parentBranchErrors = SharedFunctions.CreateErrorDataTable();

            foreach (DataRow oDataRow in m_dsTrackPoint.Tables["ParentBranches"].Rows)
            {
                if (oDataRow.RowState != DataRowState.Deleted
                    && oDataRow.RowState != DataRowState.Detached
                    && oDataRow.RowState != DataRowState.Unchanged)
                {
                    if (oDataRow["IsActive"] != DBNull.Value && Convert.ToBoolean(oDataRow["IsActive"]))
                    {
                        if (oDataRow["Name"] == DBNull.Value || oDataRow["Name"].ToString().Trim().Length == 0)
                        {
                            DataRow oErrorRow = parentBranchErrors.NewRow();
                            oErrorRow["Identifier"] = "<Empty>";
                            oErrorRow["FieldName"] = "Name";
                            oErrorRow["ErrorMessage"] = "The " + "name" + " is required" + ".";
                            if (!parentBranchErrors.Rows.Contains(new object[] { oErrorRow["Identifier"], oErrorRow["FieldName"] }))
                            {
                                parentBranchErrors.Rows.Add(oErrorRow);
                            }

                            bIsValid = false;
                            break;
                        }
                    }
                }
            }

            return bIsValid;
        }

        /// <summary>
        /// Each combo column shows the DisplayMember text while storing the ValueMember ID in the
        /// bound row. The location list gets its own BindingSource over a new DataView of Branches,
        /// so its current position is kept apart from other bindings to that table.
        /// </summary>
        private void SetupColumns()
        {
            chCompanyID.DataSource = m_dsTrackPoint.Tables["Companies"];
            chCompanyID.DisplayMember = "Name";
            chCompanyID.ValueMember = "CompanyID";

            chMultiSiteID.DataSource = m_dsTrackPoint.Tables["MultiSites"];
            chMultiSiteID.DisplayMember = "MultiSiteName";
            chMultiSiteID.ValueMember = "MultiSiteID";

            BindingSource oBoneyardLocations = new BindingSource();
            oBoneyardLocations.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);
            chBoneyardDefaultLocationID.DataSource = oBoneyardLocations;
            chBoneyardDefaultLocationID.DisplayMember = "Name";
            chBoneyardDefaultLocationID.ValueMember = "BranchID";
            chBoneyardDefaultLocationID.DefaultCellStyle.NullValue = null;

            chBoneyardDefaultGroupID.DataSource = m_dsTrackPoint.Tables["ItemGroups"];
            chBoneyardDefaultGroupID.DisplayMember = "Name";
            chBoneyardDefaultGroupID.ValueMember = "GroupID";
            chBoneyardDefaultGroupID.DefaultCellStyle.NullValue = null;
        }

        /// <summary>
        /// Only the Name column has a rule; every other column passes and has its cell error
        /// cleared. For example, "   " trims to empty, so the cell shows "The Name is required",
        /// the row gets a row-level error, and false is returned.
        /// </summary>
        private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
        {
            bool bIsValid = true;
            string stError = "";

            if (iColumnIndex == chName.Index)
            {
                if (oValue == null || oValue == DBNull.Value || oValue.ToString().Trim().Length == 0)
                {
                    stError = "The " + "Name" + " is required";
                }
            }
            dgvParentBranches.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = stError;

            if (!string.IsNullOrEmpty(stError))
            {
                dgvParentBranches.Rows[iRowIndex].ErrorText = "This row is missing required data";
                bIsValid = false;
            }
            else
            {
                SharedFunctions.CheckRowErrorText(dgvParentBranches, iRowIndex);
            }
            return bIsValid;
        }

        /// <summary>
        /// Because this handler is attached, the grid raises this event instead of showing its
        /// default error dialog. Each error is recorded under the row's displayed Name and the
        /// column header. A bad "abc" in the Company column of row "North" becomes "Invalid value:
        /// abc". The same row and column pair is counted once, so the button's number shows
        /// distinct pairs.
        /// </summary>
        private void dgvParentBranches_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.Exception != null)
            {
                string stErrorRow = "Unknown";
                string stErrorColumn = "Unknown";
                string stErrorVal = string.Empty;
                if (dgvParentBranches.Rows[e.RowIndex].Cells[chName.Index].FormattedValue != null)
                {
                    stErrorRow = dgvParentBranches.Rows[e.RowIndex].Cells[chName.Index].FormattedValue.ToString();
                }
                if (dgvParentBranches.Columns.Count >= e.ColumnIndex)
                {
                    stErrorColumn = dgvParentBranches.Columns[e.ColumnIndex].HeaderText;
                }
                if (dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                {
                    stErrorVal = dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                }
                DataRow oErrorRow = m_oParentBranchDataErrors.NewRow();
                oErrorRow["Identifier"] = stErrorRow;
                oErrorRow["FieldName"] = stErrorColumn;
                oErrorRow["ErrorMessage"] = "Invalid value" + (stErrorVal != string.Empty ? ": " + stErrorVal : ".");
                if (!m_oParentBranchDataErrors.Rows.Contains(new object[] { oErrorRow["Identifier"], oErrorRow["FieldName"] }))
                {
                    m_oParentBranchDataErrors.Rows.Add(oErrorRow);
                    tsbtnViewDataErrors.Visible = true;
                    tsbtnViewDataErrors.Text = "View Data Errors (" + m_oParentBranchDataErrors.Rows.Count.ToString() + ")";
                }
            }
        }
        
        /// <summary>
        /// A new row starts active with CountryID 0. This means it passes the active filter, and
        /// AllParentBranchesValid checks it.
        /// </summary>
        private void dgvParentBranches_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            e.Row.Cells[chCountryID.Index].Value = 0;
            e.Row.Cells[chIsActive.Index].Value = true;
        }

        /// <summary>
        /// Runs the Name check each time a cell is formatted, so error marks reflect the stored
        /// data even in cells that were never edited. The blank new-row placeholder is skipped so
        /// it is not flagged.
        /// </summary>
        private void dgvParentBranches_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvParentBranches.Rows[e.RowIndex].IsNewRow)
            {
                CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);
                SharedFunctions.FormatModifiedRows(dgvParentBranches, e.RowIndex);
            }
        }

        /// <summary>
        /// Checks the text being committed. On failure, e.Cancel is not set, so focus can still
        /// leave the cell; the value becomes "" and the error text stays.
        /// </summary>
        private void dgvParentBranches_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!dgvParentBranches.Rows[e.RowIndex].IsNewRow && !CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue))
            {
                dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = "";
            }
        }
        
        /// <summary>
        /// When a row's Default Branch turns true, every other grid row is set false. This leaves
        /// one checked row among the rows the current filter shows.
        /// </summary>
        private void dgvParentBranches_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null
                && e.ColumnIndex == chDefaultBranch.Index && (bool)dgvParentBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].Value)
            {
                for (int rowCount = 0; rowCount < dgvParentBranches.Rows.Count;rowCount=rowCount + 1)
                {
                    if (rowCount != e.RowIndex)
                    {
                        dgvParentBranches.Rows[rowCount].Cells[e.ColumnIndex].Value = false;
                    }
                }
            }
        }
        
        /// <summary>
        /// A checkbox edit is otherwise committed only when the cell loses focus. Committing at
        /// once makes CellValueChanged fire on the click itself.
        /// </summary>
        private void dgvParentBranches_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (dgvParentBranches.CurrentCell.ColumnIndex == chDefaultBranch.Index)
            {
                dgvParentBranches.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void tsbtnCopy_Click(object sender, EventArgs e)
        {
            SharedFunctions.CopyFromDataGrid(dgvParentBranches);
        }

        private void tsbtnPaste_Click(object sender, EventArgs e)
        {
            // The table is passed along with the grid as the paste target.
            SharedFunctions.PasteToDataGrid(dgvParentBranches, m_dsTrackPoint.Tables["ParentBranches"]);
        }

        private void tsbtnSelectAll_Click(object sender, EventArgs e)
        {
            dgvParentBranches.SelectAll();
        }

        /// <summary>
        /// "BranchID &lt;&gt; 0" is kept in both filters, so a row with BranchID 0 is never shown.
        /// </summary>
        private void tsbtnShowInactive_Click(object sender, EventArgs e)
        {
            if(tsbtnShowInactive.Checked)
                m_bsParentBranches.Filter = "BranchID <> 0";
            else
                m_bsParentBranches.Filter = "BranchID <> 0 AND IsActive = 1";
        }

        private void tsbtnViewDataErrors_Click(object sender, EventArgs e)
        {
            // The dialog is shown only when HasData is true. It is disposed on both paths.
            FormViewErrors oFormViewErrors = new FormViewErrors(false);
            oFormViewErrors.Initialize(m_oAppIcon, "Data Errors", null, m_oParentBranchDataErrors, null, null, null, null, null, null, null, null);

            if (oFormViewErrors.HasData)
            {
                oFormViewErrors.ShowDialog();
            }
            oFormViewErrors.Dispose();
        }
    }
}
