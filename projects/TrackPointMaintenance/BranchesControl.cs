using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    /// <summary>
    /// The branches tab (no given file holds it): the Branches table in a grid, as the parent branches
    /// tab shows its own, with copy and paste, the name of each active branch required before
    /// export, and Add Item Locations, which hands the selected branches to the item masters tab.
    /// </summary>
    public class BranchesControl : UserControl
    {
        public event AddItemLocationsHandler AddItemLocations;

        private DataSet m_dsTrackPoint;
        private readonly DataGridView dgvBranches = new DataGridView { Dock = DockStyle.Fill, ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText };
        private readonly ToolStrip tsBranches = new ToolStrip();

        public BranchesControl()
        {
            tsBranches.Items.Add("Copy", Properties.Resources.XPCopy, (s, e) => SharedFunctions.CopyFromDataGrid(dgvBranches));
            tsBranches.Items.Add("Paste", Properties.Resources.XPPaste, (s, e) => SharedFunctions.PasteToDataGrid(dgvBranches, m_dsTrackPoint.Tables["Branches"]));
            tsBranches.Items.Add("Select All", Properties.Resources.XPSelect, (s, e) => dgvBranches.SelectAll());
            tsBranches.Items.Add("Add Item Locations", null, (s, e) => OnAddItemLocations());
            dgvBranches.CellFormatting += (s, e) => { if (e.RowIndex >= 0 && !dgvBranches.Rows[e.RowIndex].IsNewRow) SharedFunctions.FormatModifiedRows(dgvBranches, e.RowIndex); };
            dgvBranches.DataError += (s, e) => { dgvBranches.Rows[e.RowIndex].Cells[e.ColumnIndex].ErrorText = "Invalid value"; };
            Controls.Add(dgvBranches);
            Controls.Add(tsBranches);
        }

        public void Initialize(DataSet dsTrackPoint, System.Drawing.Icon appIcon)
        {
            m_dsTrackPoint = dsTrackPoint;
            dgvBranches.DataSource = new BindingSource { DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]) };
        }

        public void CommitCurrentChanges()
        {
            this.Validate();
            dgvBranches.EndEdit();
            if (dgvBranches.DataSource != null && dgvBranches.BindingContext != null)
            {
                dgvBranches.BindingContext[dgvBranches.DataSource, dgvBranches.DataMember].EndCurrentEdit();
            }
        }

        /// <summary>Each added or changed branch that is active needs a name.</summary>
        public bool AllBranchesValid(out DataTable branchErrors)
        {
            branchErrors = SharedFunctions.CreateErrorDataTable();
            foreach (DataRow row in m_dsTrackPoint.Tables["Branches"].Rows)
            {
                if ((row.RowState == DataRowState.Added || row.RowState == DataRowState.Modified)
                    && row["IsActive"] != DBNull.Value && Convert.ToBoolean(row["IsActive"])
                    && (row["Name"] == DBNull.Value || row["Name"].ToString().Trim().Length == 0))
                {
                    if (!branchErrors.Rows.Contains(new object[] { "<Empty>", "Name" }))
                        branchErrors.Rows.Add("<Empty>", "Name", "The name is required.");
                }
            }
            return branchErrors.Rows.Count == 0;
        }

        /// <summary>Raises AddItemLocations with the IDs of the active branches whose cells are selected (the maintenance's item locations offer only active branches).</summary>
        private void OnAddItemLocations()
        {
            List<int> branchIDs = new List<int>();
            foreach (DataGridViewCell cell in dgvBranches.SelectedCells)
            {
                DataRowView view = dgvBranches.Rows[cell.RowIndex].DataBoundItem as DataRowView;
                if (view != null && view["BranchID"] != DBNull.Value && view["IsActive"] != DBNull.Value && Convert.ToBoolean(view["IsActive"]) && !branchIDs.Contains(Convert.ToInt32(view["BranchID"])))
                    branchIDs.Add(Convert.ToInt32(view["BranchID"]));
            }
            if (AddItemLocations != null)
                AddItemLocations(this, new AddItemLocationsEventArgs(branchIDs));
        }
    }
}
