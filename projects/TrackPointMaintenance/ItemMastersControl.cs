/*
 * Shows the ItemMasters table of the shared DataSet in a grid and logs edits made to saved item
 * masters. Initialize must run before the paste button or any other member reads the DataSet. The
 * begin-edit handler stores the cell's shown text in a field, and the end-edit handler compares
 * against that text, so the two run as a pair. ValidateData reads row states and values straight
 * from the table, so it sees a pending grid edit only after CommitCurrentChanges has run.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    /// <summary>
    /// The item masters tab (no given file holds it): the ItemMasters table in a grid, as the other tabs
    /// show theirs, with copy and paste, the edits logged to the item's change list, the required
    /// code checked before export, and item locations added for the branches the branches tab picks.
    /// </summary>
    public class ItemMastersControl : UserControl
    {
        private DataSet m_dsTrackPoint;
        private BindingSource m_bsItemMasters;
        /// <summary>
        /// Edits to saved rows are appended here. Initialize and the ChangeList setter both replace
        /// the list.
        /// </summary>
        private InventoryChangeList m_oChanges = new InventoryChangeList();
        /// <summary>
        /// Shared by the begin-edit and end-edit handlers, it holds the text of the one cell being
        /// edited.
        /// </summary>
        private string m_sValueBeforeEdit;
        private readonly DataGridView dgvItemMasters = new DataGridView { Dock = DockStyle.Fill, AllowUserToAddRows = true, ClipboardCopyMode = DataGridViewClipboardCopyMode.EnableWithoutHeaderText };
        private readonly ToolStrip tsItemMasters = new ToolStrip();

        public ItemMastersControl()
        {
            tsItemMasters.Items.Add("Copy", Properties.Resources.XPCopy, (s, e) => SharedFunctions.CopyFromDataGrid(dgvItemMasters));
            tsItemMasters.Items.Add("Paste", Properties.Resources.XPPaste, (s, e) => SharedFunctions.PasteToDataGrid(dgvItemMasters, m_dsTrackPoint.Tables["ItemMasters"]));
            tsItemMasters.Items.Add("Select All", Properties.Resources.XPSelect, (s, e) => dgvItemMasters.SelectAll());
            dgvItemMasters.CellBeginEdit += dgvItemMasters_CellBeginEdit;
            dgvItemMasters.CellEndEdit += dgvItemMasters_CellEndEdit;
            // Header cells (row -1) and the empty new row are left out of the modified-row
            // formatting.
            dgvItemMasters.CellFormatting += (s, e) => { if (e.RowIndex >= 0 && !dgvItemMasters.Rows[e.RowIndex].IsNewRow) SharedFunctions.FormatModifiedRows(dgvItemMasters, e.RowIndex); };
            // Handling DataError keeps the grid from showing its own error dialog, and the bad
            // cell is flagged instead.
            dgvItemMasters.DataError += (s, e) => { dgvItemMasters.Rows[e.RowIndex].Cells[e.ColumnIndex].ErrorText = "Invalid value"; };
            Controls.Add(dgvItemMasters);
            Controls.Add(tsItemMasters);
        }

        public void Initialize(DataSet dsTrackPoint, TrackPointMaintenanceDataAccess oDataAccess, System.Drawing.Icon appIcon)
        {
            m_dsTrackPoint = dsTrackPoint;
            m_bsItemMasters = new BindingSource();
            m_bsItemMasters.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);
            dgvItemMasters.DataSource = m_bsItemMasters;
            // Starts a fresh change list, so any list set before this call is dropped.
            m_oChanges = new InventoryChangeList();
        }

        public bool ValidationCancel { get; set; }

        public InventoryChangeList ChangeList
        {
            get { return m_oChanges; }
            set { m_oChanges = value; }
        }

        public void CommitCurrentChanges()
        {
            // Validate commits the cell being edited, and EndCurrentEdit then pushes the row edit
            // into the DataTable, so RowState is current when ValidateData reads it.
            this.Validate();
            dgvItemMasters.EndEdit();
            if (dgvItemMasters.DataSource != null && dgvItemMasters.BindingContext != null)
            {
                dgvItemMasters.BindingContext[dgvItemMasters.DataSource, dgvItemMasters.DataMember].EndCurrentEdit();
            }
        }

        /// <summary>Every added or changed item master needs a code that no other item master has.</summary>
        public bool ValidateData(out DataTable itemMasterErrors)
        {
            itemMasterErrors = SharedFunctions.CreateErrorDataTable();
            // Keys ignore case, so "ab1" and "AB1" count as the same code.
            Dictionary<string, int> codes = new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);
            foreach (DataRow row in m_dsTrackPoint.Tables["ItemMasters"].Rows)
            {
                // Counts every row that is not deleted, unchanged ones included, so a new code
                // that clashes with a saved one is caught.
                if (row.RowState != DataRowState.Deleted && row["Code"] != DBNull.Value)
                {
                    string code = row["Code"].ToString().Trim();
                    codes[code] = codes.ContainsKey(code) ? codes[code] + 1 : 1;
                }
            }
            foreach (DataRow row in m_dsTrackPoint.Tables["ItemMasters"].Rows)
            {
                // Only added or changed rows are reported. With codes "A1", "a1 " and "B2", where
                // only the second is new, the counts are {A1: 2, B2: 1} and one error names "a1".
                if (row.RowState == DataRowState.Added || row.RowState == DataRowState.Modified)
                {
                    // A DBNull or all-blank code counts as empty.
                    string code = row["Code"] == DBNull.Value ? string.Empty : row["Code"].ToString().Trim();
                    if (code.Length == 0)
                        AddError(itemMasterErrors, "<Empty>", "Code", "The code is required.");
                    else if (codes[code] > 1)
                        AddError(itemMasterErrors, code, "Code", "The code is used by another item master.");
                }
            }
            // True only when no row produced an error.
            return itemMasterErrors.Rows.Count == 0;
        }

        private static void AddError(DataTable errors, string identifier, string field, string message)
        {
            // Rows.Contains with two values relies on the error table having a two-column primary
            // key, so each code and field pair is listed once, however many rows share it.
            if (!errors.Rows.Contains(new object[] { identifier, field }))
            {
                errors.Rows.Add(identifier, field, message);
            }
        }

        /// <summary>Gives each selected item master that is not deleted (the maintenance's tabs hide deleted ones) an item location at each branch it has none at.</summary>
        public void AddNewItemLocationsToSelectedItemMasters(List<int> BranchIDs)
        {
            DataTable itemLocations = m_dsTrackPoint.Tables["ItemLocations"];
            List<DataRow> itemMasters = new List<DataRow>();
            // A row with several selected cells comes up once per cell, so rows are collected into
            // a list without repeats.
            foreach (DataGridViewCell cell in dgvItemMasters.SelectedCells)
            {
                DataRowView view = dgvItemMasters.Rows[cell.RowIndex].DataBoundItem as DataRowView;
                if (view != null && !itemMasters.Contains(view.Row) && (view.Row["IsDeleted"] == DBNull.Value || !Convert.ToBoolean(view.Row["IsDeleted"])))
                    itemMasters.Add(view.Row);
            }
            foreach (DataRow itemMaster in itemMasters)
            {
                foreach (int branchID in BranchIDs)
                {
                    bool found = false;
                    // Checks the item master's existing locations through the
                    // ItemMastersToItemLocations relation.
                    foreach (DataRow location in itemMaster.GetChildRows("ItemMastersToItemLocations"))
                        found |= Convert.ToInt32(location["BranchID"]) == branchID;
                    if (!found)
                    {
                        // For example, an item master with a location at branch 1 and BranchIDs
                        // [1, 2] gets one new row, for branch 2. An empty BranchIDs list adds
                        // nothing.
                        DataRow location = itemLocations.NewRow();
                        location["ItemMasterID"] = itemMaster["ID"];
                        location["BranchID"] = branchID;
                        itemLocations.Rows.Add(location);
                    }
                }
            }
        }

        private void dgvItemMasters_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            // The shown text is kept rather than the stored value, so the end-edit comparison is
            // by display text.
            m_sValueBeforeEdit = dgvItemMasters.Rows[e.RowIndex].Cells[e.ColumnIndex].FormattedValue.ToString();
        }

        /// <summary>A changed cell of a saved item master goes to its change list (the item's history on export).</summary>
        private void dgvItemMasters_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            DataGridViewRow row = dgvItemMasters.Rows[e.RowIndex];
            DataRowView view = row.DataBoundItem as DataRowView;
            string value = row.Cells[e.ColumnIndex].FormattedValue.ToString();
            // Skips the placeholder new row, rows with no ID yet, and edits that leave the text
            // unchanged, such as "10" retyped as "10".
            if (!row.IsNewRow && view != null && view["ID"] != DBNull.Value && value != m_sValueBeforeEdit)
            {
                // Logs the row ID as text, the column's header text, and the display text before
                // and after the edit.
                m_oChanges.Add(view["ID"].ToString(), dgvItemMasters.Columns[e.ColumnIndex].HeaderText, m_sValueBeforeEdit, value);
            }
        }
    }
}
