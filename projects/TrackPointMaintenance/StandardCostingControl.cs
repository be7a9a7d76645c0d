using System;
using System.Data;
using System.Windows.Forms;
using TormeVex;

namespace TrackPointMaintenance
{
    public partial class StandardCostingControl : UserControl
    {
        private DataSet m_dsTrackPoint;
        private BindingSource m_bsStandardCosting;
        private DataTable m_oStandardCostDataErrors;
        private Int32? m_iCurrentItemMasterID;
        public event DataErrorHandler DataErrors;
        private bool m_bIsLoading;

        public bool m_bFilterByItemMaster;
        public InventoryChangeList m_oChanges;

        public StandardCostingControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Initializes this instance.
        /// </summary>
        public void Initialize(DataSet dsTrackPoint, BindingSource bsItemMasters, bool filterByItemMaster)
        {
            m_bIsLoading = true;
            m_dsTrackPoint = dsTrackPoint;
            m_oStandardCostDataErrors = SharedFunctions.CreateErrorDataTable();
            dgvStandardCosting.AutoGenerateColumns = false;

            m_bsStandardCosting = new BindingSource();
            m_bFilterByItemMaster = filterByItemMaster;
            if (m_bFilterByItemMaster)
            {
                // In per-item mode the costs follow the current item through the
                // ItemMasters-to-costs relation. The filter toolbar and the Code column are then
                // not used.
                m_bsStandardCosting.DataSource = bsItemMasters;
                m_bsStandardCosting.DataMember = "ItemMastersToItemMasterStandardCosting";
                m_bsStandardCosting.CurrentChanged += new EventHandler(m_bsStandardCosting_CurrentChanged);
                this.tsContainerStandardCosting.TopToolStripPanelVisible = false;

                // The Code column is removed instead of hidden. SetupStandardCostingGrid checks
                // Columns.Contains to decide whether to bind the dropdown.
                if (dgvStandardCosting.Columns.Contains(chStandardCostItemMasterCode))
                {
                    dgvStandardCosting.Columns.Remove(chStandardCostItemMasterCode);
                }
            }
            else
            {
                // In all-items mode the grid binds to a view over the whole table, and the code
                // filter limits the rows it shows.
                m_bsStandardCosting.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasterStandardCosting"]);
                this.ContextMenuStrip = this.cmsStandardCosting;
            }

            dgvStandardCosting.DataSource = m_bsStandardCosting;
            SetupStandardCostingGrid();
            
            // New cost rows get their defaults from StandardCostingControl_TableNewRow, which
            // handles every new row of the table, whatever creates it.
            m_dsTrackPoint.Tables["ItemMasterStandardCosting"].TableNewRow += new DataTableNewRowEventHandler(StandardCostingControl_TableNewRow);
            m_bIsLoading = false;
            // The filter is applied only after m_bIsLoading is cleared, because
            // SetStandardCostingFilters does nothing while loading.
            if (!filterByItemMaster) { this.SetStandardCostingFilters(); }

            this.m_oChanges = new InventoryChangeList();
        }

        /// <summary>
        /// Commits any changes out in the view to the dataset.
        /// </summary>
        public void CommitCurrentChanges()
        {
            // Validate runs first so the cell being edited commits its value before the binding's
            // current edit is ended.
            this.Validate();
            dgvStandardCosting.EndEdit();
            
            if (dgvStandardCosting != null && dgvStandardCosting.DataSource != null)
            {
                // EndCurrentEdit pushes the pending row edit into the underlying DataRow.
                dgvStandardCosting.BindingContext[dgvStandardCosting.DataSource, dgvStandardCosting.DataMember].EndCurrentEdit();
            }
        }

        /// <summary>
        /// Copies the selected cells to the clipboard.
        /// </summary>
        public void CopySelected()
        {
            SharedFunctions.CopyFromDataGrid(dgvStandardCosting);
        }

        /// <summary>
        /// Pastes the to grid.
        /// </summary>
        public void PasteToGrid()
        {
            SharedFunctions.PasteToDataGrid(dgvStandardCosting, m_dsTrackPoint.Tables["ItemMasterStandardCosting"]);
        }

        /// <summary>
        /// Selects all the data in the grid.
        /// </summary>
        public void SelectAll()
        {
            dgvStandardCosting.SelectAll();
        }

        public bool ValidationCancel { get; set; }

        public InventoryChangeList ChangeList
        {
            get { return m_oChanges; }
            set { m_oChanges = value; }
        }

        /// <summary>
        /// Set-up the columns of the Standard Cost data grid.
        /// </summary>
        private void SetupStandardCostingGrid()
        {
            // Setup the item master code dropdown (if we aren't filtering per item anyway)
            if (dgvStandardCosting.Columns.Contains(chStandardCostItemMasterCode))
            {
                // Each item code dropdown gets its own view over ItemMasters, so it does not share
                // position or filter with other bindings of that table. It shows Code and stores
                // ID.
                BindingSource bs = new BindingSource();
                bs.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);
                chStandardCostItemMasterCode.DataSource = bs;
                chStandardCostItemMasterCode.DisplayMember = "Code";
                chStandardCostItemMasterCode.ValueMember = "ID";
            }
        }

        /// <summary>
        /// Sets the standard costing code filter.
        /// </summary>
        public void SetStandardCostingFilters()
        {
            // During Initialize the binding source is not yet complete, so filtering is skipped
            // until loading has finished.
            if (!m_bIsLoading && m_bsStandardCosting != null)
            {
                // Pending cell edits are pushed to the dataset first so that changing the filter
                // does not drop an in-progress edit.
                CommitCurrentChanges();

                string sFilter = null;
                DataTable dt = null;
                string sCodeFilter = null;
                string sFindFilter = " (IsDeleted = 0 OR IsDeleted IS NULL) ";

                if (tstxtCode.Text.Trim().Length > 0)
                {
                    // Selecting from a copy leaves the dataset's own ItemMasters table untouched.
                    dt = m_dsTrackPoint.Tables["ItemMasters"].Copy();
                    // The typed text is a prefix match on Code. It has to go through
                    // MakeSQLSafeWithWildcards because it is pasted inside a quoted LIKE literal.
                    sFindFilter = "Code LIKE '" + SQLHelper.MakeSQLSafeWithWildcards(tstxtCode.Text.Trim()) + "%' AND " + sFindFilter;

                    DataRow[] rows = dt.Select(sFindFilter);
                    string sOperator = "IN";
                    // When more than half of the matching item masters pass, the test is inverted
                    // so the ItemMasterID list holds the smaller set. For example, 900 matches out
                    // of 1000 items gives "NOT IN" with the 100 non-matching IDs instead of "IN"
                    // with 900.
                    if (rows.Length > 0.5 * dt.Rows.Count)
                    {
                        // NOT(...) over the whole expression also lists rows whose IsDeleted is
                        // set, so their costs stay hidden under "NOT IN".
                        sFindFilter = "NOT(" + sFindFilter + ")";
                        rows = dt.Select(sFindFilter);
                        sOperator = "NOT IN";
                    }

                    foreach (DataRow row in rows)
                    {
                        if (sCodeFilter == null)
                            sCodeFilter += "ItemMasterID " + sOperator + " (";
                        sCodeFilter += Convert.ToString(row["ID"]) + ",";
                    }

                    if (sCodeFilter != null)
                    {
                        // This drops the trailing comma: "ItemMasterID IN (3,7," becomes
                        // "ItemMasterID IN (3,7) ".
                        sCodeFilter = sCodeFilter.Substring(0, sCodeFilter.Length - 1) + ") ";
                        if (sFilter == null)
                            sFilter += sCodeFilter;
                        else
                            sFilter += " AND " + sCodeFilter;
                    }
                    else if (sOperator == "IN")
                        sFilter = "1 = 0";
                }
                else
                {
                    // Even with no code typed, the filter is still built from item masters so that
                    // costs of deleted items stay hidden.
                    if (dt == null)
                        dt = m_dsTrackPoint.Tables["ItemMasters"].Copy();

                    DataRow[] rows = dt.Select(sFindFilter);
                    string sOperator = "IN";
                    if (rows.Length > 0.5 * dt.Rows.Count)
                    {
                        sFindFilter = "NOT(" + sFindFilter + ")";
                        rows = dt.Select(sFindFilter);
                        sOperator = "NOT IN";
                    }

                    foreach (DataRow row in rows)
                    {
                        if (sCodeFilter == null)
                            sCodeFilter += "ItemMasterID " + sOperator + " (";
                        sCodeFilter += Convert.ToString(row["ID"]) + ",";
                    }

                    if (sCodeFilter != null)
                    {
                        sCodeFilter = sCodeFilter.Substring(0, sCodeFilter.Length - 1) + ") ";
                        if (sFilter == null)
                            sFilter += sCodeFilter;
                        else
                            sFilter += " AND " + sCodeFilter;
                    }
                    else if (sOperator == "IN")
                        sFilter = "1 = 0";
                }

                //Set the filter.
                m_bsStandardCosting.Filter = sFilter;
            }
        }

        /// <summary>
        /// Handles the CellValueChanged event of the dgvStandardCosting control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Windows.Forms.DataGridViewCellEventArgs"/> instance containing the event data.</param>
        private void dgvStandardCosting_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // Header cells (index -1) and null values are ignored.
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dgvStandardCosting.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
            {
                // Combo and check box cells report a value change while still in edit mode, so the
                // row is marked then. Text box cells change outside edit mode only through paste
                // or code, because typed changes are handled on end edit.
                DataGridViewCell changedCell = dgvStandardCosting.Rows[e.RowIndex].Cells[e.ColumnIndex];
                if (changedCell.GetType() == typeof(DataGridViewComboBoxCell) ||
                    changedCell.GetType() == typeof(DataGridViewCheckBoxCell))
                {
                    if (changedCell.IsInEditMode)
                    {
                        SharedFunctions.UpdateDataGridRowChanged(dgvStandardCosting);
                    }
                }
                else if (changedCell.GetType() == typeof(DataGridViewTextBoxCell))
                {
                    // if the cell is not yet in edit mode, then the value modifed is not from direct data entry.
                    if (!changedCell.IsInEditMode)
                    {
                        SharedFunctions.UpdateDataGridRowChanged(dgvStandardCosting);
                    }
                }
            }
        }

        private void dgvStandardCosting_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (!dgvStandardCosting.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell dataCell = dgvStandardCosting.Rows[e.RowIndex].Cells[e.ColumnIndex];
                // The value at begin edit is logged as both the old and the new value, so that the
                // entry records what the cell held before editing.
                m_oChanges.Add(dgvStandardCosting.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvStandardCosting.Columns[e.ColumnIndex].HeaderText, dataCell.EditedFormattedValue.ToString(), dataCell.EditedFormattedValue.ToString());
            }
        }

        private void dgvStandardCosting_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (!dgvStandardCosting.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell dataCell = dgvStandardCosting.Rows[e.RowIndex].Cells[e.ColumnIndex];
                // The row's ItemMasterID may still be null or DBNull on a row with no item chosen
                // yet. In that case no change is logged.
                if (dgvStandardCosting.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != null && dgvStandardCosting.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != DBNull.Value)
                {
                    m_oChanges.Add(dgvStandardCosting.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvStandardCosting.Columns[e.ColumnIndex].HeaderText, dataCell.EditedFormattedValue.ToString(), dataCell.EditedFormattedValue.ToString());
                }
            }
        }

        /// <summary>
        /// Handles the TableNewRow event of the StandardCostingControl control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.Data.DataTableNewRowEventArgs"/> instance containing the event data.</param>
        private void StandardCostingControl_TableNewRow(object sender, DataTableNewRowEventArgs e)
        {
            CurrencyManager cm = m_bsStandardCosting.CurrencyManager;
            // When filtering per item, the current row belongs to the selected item, so the new
            // cost row inherits its ItemMasterID. In all-items mode the ID is left for the user to
            // pick.
            if (cm.Position >= 0 && m_bFilterByItemMaster)
            {
                e.Row[chItemMasterID.DataPropertyName] = ((DataRowView)cm.Current).Row[chItemMasterID.DataPropertyName];
            }

            // Every new row starts with a cost of 0, effective today.
            e.Row[chStandardCost.DataPropertyName] = 0;
            e.Row[chEffectiveDate.DataPropertyName] = DateTime.Today;
        }

        /// <summary>
        /// Handles the CurrentChanged event of the m_bsStandardCosting control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void m_bsStandardCosting_CurrentChanged(object sender, EventArgs e)
        {
            if (m_bsStandardCosting.Current != null)
            {
                DataRowView drv = m_bsStandardCosting.Current as DataRowView;
                if (drv != null && drv.Row["ItemMasterID"] != DBNull.Value)
                {
                    Int32 iItemMasterID = Convert.ToInt32(drv.Row["ItemMasterID"]);
                    // The first item seen only sets the baseline. Errors are cleared only when the
                    // current item actually changes.
                    if (!m_iCurrentItemMasterID.HasValue)
                    {
                        m_iCurrentItemMasterID = iItemMasterID;
                    }

                    if (m_iCurrentItemMasterID != iItemMasterID)
                    {
                        m_iCurrentItemMasterID = iItemMasterID;

                        // Data errors belong to one item, so they are cleared and re-published
                        // whenever a different item becomes current.
                        m_oStandardCostDataErrors.Clear();
                        if (DataErrors != null)
                            DataErrors(m_oStandardCostDataErrors, TrackPointMaintenanceTabs.StandardCosts);
                    }
                }
            }
        }

        /// <summary>
        /// Handles the Click event of the tsbtnCopyStandardCosting control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void tsbtnCopyStandardCosting_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        /// <summary>
        /// Handles the Click event of the tsbtnPasteStandardCosting control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void tsbtnPasteStandardCosting_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        /// <summary>
        /// Handles the Click event of the tsbtnSelectAllStandardCosting control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void tsbtnSelectAllStandardCosting_Click(object sender, EventArgs e)
        {
            SelectAll();
        }

        /// <summary>
        /// Handles the Click event of the tsmnuCopy control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void tsmnuCopy_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        /// <summary>
        /// Handles the Click event of the tsmnuPaste control.
        /// </summary>
        /// <param name="sender">The source of the event.</param>
        /// <param name="e">The <see cref="System.EventArgs"/> instance containing the event data.</param>
        private void tsmnuPaste_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        /// <summary>
        /// Code filter textbox
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void tstxtCode_TextChanged(object sender, EventArgs e)
        {
            SetStandardCostingFilters();
        }
    }
}
