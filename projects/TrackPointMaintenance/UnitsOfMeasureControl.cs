/*
 * A Windows Forms control that shows unit-of-measure rows from a shared DataSet in a grid and
 * edits them in one of two modes. In master-filtered mode it follows the current item master
 * through a relation; in stand-alone mode it lists every unit and filters by a code prefix and by
 * active status. Initialize must run once after construction, because it binds the grid, attaches
 * the table events and creates the change list that the edit handlers write to. Grid events
 * validate the name and conversion factor, keep the four flag columns exclusive per item master,
 * turn deletes of saved rows into deactivation, and log edits to the change list. Bad cell data is
 * gathered into an error table that subscribers receive through DataErrors, and unit changes
 * refresh the linked parts of their master through the data access object.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace TrackPointMaintenance
{
    public class UnitsOfMeasureControl : UserControl
    {
        /// <summary>
        /// Shared DataSet. It must hold the UnitsOfMeasure and ItemMasters tables and the
        /// ItemMastersToUnitsOfMeasure and ItemMastersToParadigmPlusParts relations, since each is
        /// looked up by name below.
        /// </summary>
        private DataSet m_dsTrackPoint;
        private BindingSource m_bsUnitsOfMeasure;
        private TrackPointMaintenanceDataAccess m_oDataAccess;
        /// <summary>
        /// Collected grid data errors, one row per Identifier and FieldName pair. The Rows.Contains
        /// call in the DataError handler relies on the table being keyed on those two columns.
        /// </summary>
        private DataTable m_oUnitOfMeasureDataErrors;
        /// <summary>
        /// Null until the first current unit row with an ItemMasterID is seen. After that it holds
        /// the master of the current row, so a move to a new master can be detected.
        /// </summary>
        private int? m_iCurrentItemMasterID;
        /// <summary>
        /// True only while Initialize runs, and during that time SetUnitsOfMeasureFilters does
        /// nothing.
        /// </summary>
        private bool m_bIsLoading;
        /// <summary>
        /// Copy of the filterByItemMaster argument. It decides how new rows are defaulted and which
        /// rows the exclusive-flag logic unchecks.
        /// </summary>
        public bool m_bFilterByItemMaster;
        /// <summary>
        /// Change log filled by CellBeginEdit and CellEndEdit. Initialize replaces it with a new
        /// list, so a list assigned through ChangeList before Initialize is discarded.
        /// </summary>
        public InventoryChangeList m_oChanges; 

        /// <summary>
        /// Raised with the whole error table whenever a new error is added, and again when the
        /// table is cleared after the current master changes.
        /// </summary>
        public event DataErrorHandler DataErrors;

        public UnitsOfMeasureControl()
        {
            InitializeComponent();
        }

        /// <summary>
        /// bsItemMasters is used only in master-filtered mode. DataAccess is kept and later
        /// disposed along with this control.
        /// </summary>
        public void Initialize(DataSet dsTrackPoint, BindingSource bsItemMasters, TrackPointMaintenanceDataAccess DataAccess, bool filterByItemMaster)
        {
            m_bIsLoading = true;
           
            //  Store the dataset
            m_dsTrackPoint = dsTrackPoint;
            m_oDataAccess = DataAccess;

            //  Setup the error tables
            m_oUnitOfMeasureDataErrors = SharedFunctions.CreateErrorDataTable();

            //  Setup the grid(s)
            dgvUnitsOfMeasure.AutoGenerateColumns = false;

            //  Create the binding sources and the data view
            m_bsUnitsOfMeasure = new BindingSource();
            m_bFilterByItemMaster = filterByItemMaster;
            //  Populate the binding source
            if (filterByItemMaster)
            {
                // In master-filtered mode the units follow the current master through the
                // relation. The toolbar and the Code column are hidden because every row shares
                // that master.
                m_bsUnitsOfMeasure.DataSource = bsItemMasters;
                m_bsUnitsOfMeasure.DataMember = "ItemMastersToUnitsOfMeasure";
                // The current-row handler is attached only in this mode, so errors are cleared on
                // a master change only here.
                m_bsUnitsOfMeasure.CurrentChanged += new EventHandler(m_bsUnitsOfMeasure_CurrentChanged);
                tsContainerUnits.TopToolStripPanelVisible = false;
                // With the Code column removed, SetupUnitsOfMeasureGrid skips its lookup setup.
                // CellValueChanged does not read this column in this mode either, because its
                // check short-circuits on m_bFilterByItemMaster.
                if (dgvUnitsOfMeasure.Columns.Contains(chUnitsItemMasterCode))
                {
                    dgvUnitsOfMeasure.Columns.Remove(chUnitsItemMasterCode);
                }
            }
            else
            {
                // The view starts unfiltered over the whole table. SetUnitsOfMeasureFilters
                // narrows it later through the binding source Filter.
                m_bsUnitsOfMeasure.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
                // The copy and paste context menu is attached only in stand-alone mode.
                ContextMenuStrip = cmsUnits;
            }
            dgvUnitsOfMeasure.DataSource = m_bsUnitsOfMeasure;
            
            SetupUnitsOfMeasureGrid();

            // The table events are attached after the grid is set up and removed again in Dispose.
            // The table outlives this control, so a handler left attached would keep the control
            // alive.
            m_dsTrackPoint.Tables["UnitsOfMeasure"].TableNewRow += new DataTableNewRowEventHandler(UnitsOfMeasureControl_TableNewRow);
            m_dsTrackPoint.Tables["UnitsOfMeasure"].RowChanged += new DataRowChangeEventHandler(UnitsOfMeasureControl_RowChanged);
            // Loading is cleared before the filters are applied, because SetUnitsOfMeasureFilters
            // does nothing while loading.
            m_bIsLoading = false;
            
            //if this is a stand alone Uom and not filtering by code , apply filters
            if (!m_bFilterByItemMaster)
            {
                SetUnitsOfMeasureFilters();
            }
          //Creating new change list
            m_oChanges = new InventoryChangeList();
        }

        /// <summary>
        /// Pushes any grid edit in progress into the DataTable. SetUnitsOfMeasureFilters calls it,
        /// and a host can call it before reading the data.
        /// </summary>
        public void CommitCurrentChanges()
        {
            // Validate runs the pending cell validation before EndCurrentEdit pushes the row into
            // the DataTable.
            Validate();
            dgvUnitsOfMeasure.EndEdit();

            if (dgvUnitsOfMeasure != null && dgvUnitsOfMeasure.DataSource != null)
            {
                // EndCurrentEdit on the currency manager for the grid's own DataSource and
                // DataMember ends the pending DataRowView edit, so the change is written to the
                // row.
                dgvUnitsOfMeasure.BindingContext[dgvUnitsOfMeasure.DataSource, dgvUnitsOfMeasure.DataMember].EndCurrentEdit();
            }
        }

        public void CopySelected()
        {
            SharedFunctions.CopyFromDataGrid(dgvUnitsOfMeasure);
        }

        public void PasteToGrid()
        {
            // Passing the table lets pasted data land in UnitsOfMeasure rows, and new rows created
            // there raise TableNewRow and take its defaults.
            SharedFunctions.PasteToDataGrid(dgvUnitsOfMeasure, m_dsTrackPoint.Tables["UnitsOfMeasure"]);
        }

        public void SelectAll()
        {
            dgvUnitsOfMeasure.SelectAll();
        }

        /// <summary>
        /// oRow must carry an int ItemMasterID, which the cast requires. The search runs over the
        /// whole table, not the filtered view, so units hidden by the grid filter still count. For
        /// master 7 with a single active row that has IsStockUoM = 1 the result is true; if that
        /// row is inactive the result is false.
        /// </summary>
        public bool CheckForUnitOfStock(DataRow oRow)
        {
            bool bHasUnit = true;
            int iID = (int)oRow["ItemMasterID"];

            // True only if the master has an active unit flagged as stock. The ID comes from the
            // row as an int and is put straight into the filter expression.
            DataRow[] drsUnits = m_dsTrackPoint.Tables["UnitsOfMeasure"].Select("ItemMasterID = " + iID + " AND IsStockUoM = 1 AND Status = 1");

            if (drsUnits == null || drsUnits.Length == 0)
            {
                bHasUnit = false;
            }

            return bHasUnit;
        }

        /// <summary>
        /// Works the same way as CheckForUnitOfStock, with DefaultPurchaseUoM in place of the stock
        /// flag.
        /// </summary>
        public bool CheckForDefaultPurchase(DataRow oRow)
        {
            bool bHasDefault = true;
            int iID = (int)oRow["ItemMasterID"];

            // True only if the master has an active unit flagged as default purchase.
            DataRow[] drsUnits = m_dsTrackPoint.Tables["UnitsOfMeasure"].Select("ItemMasterID = " + iID + " AND DefaultPurchaseUoM = 1 AND Status = 1");

            if (drsUnits == null || drsUnits.Length == 0)
            {
                bHasDefault = false;
            }

            return bHasDefault;
        }

        /// <summary>
        /// Reset to false on each validated cell of an existing row, and set to true when a bad
        /// conversion factor cancels validation. A host can read it to tell whether focus was kept
        /// in the grid.
        /// </summary>
        public bool ValidationCancel
        {
            get;
            set;
        }

        public InventoryChangeList ChangeList
        {
            get { return m_oChanges; }
            set { m_oChanges = value; }
        }

        #region Private Methods
        /// <summary>
        /// Only the stand-alone grid still has the Code column. There the combo shows each master's
        /// Code and stores its ID in the row's ItemMasterID.
        /// </summary>
        private void SetupUnitsOfMeasureGrid()
        {
            //  Setup the code column
            if (dgvUnitsOfMeasure.Columns.Contains(chUnitsItemMasterCode))
            {
                BindingSource bsItemMasters = new BindingSource();
                DataView dvItemMasters = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);
                // The Code drop-down offers only masters that are not deleted.
                dvItemMasters.RowFilter = "(IsDeleted = 0 OR IsDeleted IS NULL) ";

                bsItemMasters.DataSource = dvItemMasters;

                chUnitsItemMasterCode.DataSource = bsItemMasters;
                chUnitsItemMasterCode.DisplayMember = "Code";
                chUnitsItemMasterCode.ValueMember = "ID";
            }
        }

        /// <summary>
        /// Only the name and conversion factor columns are checked, and any other column is valid.
        /// The cell's ErrorText is set, the row's ErrorText is set or rechecked, and the method
        /// returns false when invalid. CellFormatting passes the stored value and CellValidating
        /// passes the typed text. For example, a name of "   " trims to empty and gives "The name
        /// is required".
        /// </summary>
        private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
        {
            bool bIsValid = true;

            string strErrorText = "";

            if (iColumnIndex == chUnitName.Index)
            {
                if (oValue == null || string.IsNullOrEmpty(oValue.ToString().Trim()))
                {
                    strErrorText = string.Format("The {0} is required", "name");
                }
            }
            else if (iColumnIndex == chConversionFactor.Index)
            {
                // Empty and null conversion factors are allowed. Only a non-empty value that is
                // not a decimal of at least zero is rejected.
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    strErrorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "conversion factor");
                }
            }

            // The cell error is always rewritten, so a valid value clears an earlier message.
            dgvUnitsOfMeasure.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = strErrorText;

            if (!string.IsNullOrEmpty(strErrorText))
            {
                dgvUnitsOfMeasure.Rows[iRowIndex].ErrorText = "This row is missing required data";
                bIsValid = false;
            }
            else
            {
                // On success the row-level error is rechecked rather than cleared, since other
                // cells of the row may still be in error.
                SharedFunctions.CheckRowErrorText(dgvUnitsOfMeasure, iRowIndex);
            }

            return bIsValid;
        }


        /// <summary>
        /// Builds the binding source filter from the Show Inactive toggle and the Code text. It is
        /// run by Initialize in stand-alone mode, by the inactive button, and on every keystroke in
        /// the code box. The code match is done against the ItemMasters table, and the matching
        /// master IDs are turned into an ItemMasterID IN or NOT IN clause.
        /// </summary>
        public void SetUnitsOfMeasureFilters()
        {
            // Skipped while Initialize is still wiring up, and before the binding source exists.
            if (!m_bIsLoading && m_bsUnitsOfMeasure != null)
            {
                // Pending grid edits are committed before the filter changes, because refiltering
                // can hide the row being edited.
                CommitCurrentChanges();

                string strFilters = null;
                DataTable dtItemMasterCopy = null;
                
                string strItemMasterId = null;
                string strItemMasterIdFilter = null;

                //  Handle active and inactive records
                if (!tsbtnShowInactive.Checked)
                {
                    // With inactive rows hidden, only units whose Status is 1 remain. With them
                    // shown, strFilters stays null until the ID clause is added.
                    strFilters = "Status = 1";
                }

                //  Handle filter by ItemMaster Code value
                dtItemMasterCopy = m_dsTrackPoint.Tables["ItemMasters"].Copy();

                strItemMasterIdFilter = "(IsDeleted = 0 OR IsDeleted IS NULL) ";

                // For example, typing "AB" gives the condition "(IsDeleted = 0 OR IsDeleted IS
                // NULL) AND Code LIKE 'AB%'", which matches masters whose code starts with AB.
                if (tstxtCode.Text.Trim().Length > 0)
                {
                    // The typed code is escaped before it goes into the LIKE expression, and the
                    // trailing % makes it a prefix match.
                    strItemMasterIdFilter += "AND Code LIKE '" + SQLHelper.MakeSQLSafeWithWildcards(tstxtCode.Text.Trim()) + "%' ";
                }

                //  Determine if it will be more efficient to use IN ( ... ) or NOT IN ( ... )
                DataRow[] aMasterRows = dtItemMasterCopy.Select(strItemMasterIdFilter);
                string strNotIn = "IN";
                // Filtering on the masters that fail the code filter is cheaper when most masters
                // pass it. With 100 masters of which 80 match, the filter becomes NOT IN over the
                // 20 non-matching IDs instead of IN over the 80 matching ones.
                if (aMasterRows.Length > 0.5 * dtItemMasterCopy.Rows.Count)
                {
                    strItemMasterIdFilter = "NOT(" + strItemMasterIdFilter + ")";
                    // The condition is negated as a whole, so the NOT IN list holds every master
                    // outside the original match, deleted masters among them.
                    aMasterRows = dtItemMasterCopy.Select(strItemMasterIdFilter);
                    strNotIn = "NOT IN";
                }

                //  Build the list of item masters id's used for filtering
                foreach (DataRow drRow in aMasterRows)
                {
                    // The first ID opens the clause with IN or NOT IN, and every ID is followed by
                    // a comma.
                    if (strItemMasterId == null)
                    {
                        strItemMasterId += "ItemMasterID " + strNotIn + " (";
                    }

                    strItemMasterId += Convert.ToString(drRow["ID"]) + ",";
                }

                if (strItemMasterId != null)
                {
                    // Drops the trailing comma before closing the list. For IDs 4 and 9 the clause
                    // is "ItemMasterID IN (4,9) ".
                    strItemMasterId = strItemMasterId.Substring(0, strItemMasterId.Length - 1) + ") ";

                    if (strFilters == null)
                    {
                        // strFilters is null here, and appending to a null string yields just the
                        // appended text.
                        strFilters += strItemMasterId;
                    }
                    else
                    {
                        strFilters += " AND " + strItemMasterId;
                    }
                }
                else if (strNotIn == "IN")
                {
                    // No master matched, so nothing may be shown. "1 = 0" is a filter
                    // that matches no row, whereas a null filter would show every unit.
                    strFilters = "1 = 0";
                }

                // If the NOT IN list came out empty, every master passed the code filter and only
                // the status part applies. In that case, with inactive rows shown, Filter becomes
                // null and all units appear. If the table holds no masters at all, the IN branch
                // applies and "1 = 0" hides every unit.
                m_bsUnitsOfMeasure.Filter = strFilters;
            }
        }
        #endregion

        #region DataGridView Events

        /// <summary>
        /// Turns a grid data error into an error-table row. The row is labelled with the unit name,
        /// the column header and the cell value, and any part that cannot be read stays "Unknown"
        /// or empty. The unit name is not read when the error came from formatting.
        /// </summary>
        private void dgvUnitsOfMeasure_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.Exception != null)
            {
                string strIdentifier = "Unknown";
                string strColumnName = "Unknown";
                string strValue = string.Empty;

                //  Get the Identifier, if we can
                if (e.Context != DataGridViewDataErrorContexts.Formatting && dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chUnitName.Index].FormattedValue != null)
                {
                    strIdentifier = dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chUnitName.Index].FormattedValue.ToString();
                }

                //  Get the FieldName, if we can
                if (dgvUnitsOfMeasure.Columns.Count >= e.ColumnIndex)
                {
                    strColumnName = dgvUnitsOfMeasure.Columns[e.ColumnIndex].HeaderText;
                }

                //  Get the Value, if we can
                if (dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null && dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                {
                    strValue = dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                }

                DataRow drError = m_oUnitOfMeasureDataErrors.NewRow();
                drError["Identifier"] = strIdentifier;
                drError["FieldName"] = strColumnName;
                // A cell holding abc gives "Invalid value: abc", and an empty or DBNull cell gives
                // "Invalid value.".
                drError["ErrorMessage"] = "Invalid value" + (strValue != string.Empty ? ": " + strValue : ".");

                //  We don't want to add duplicate rows
                if (!m_oUnitOfMeasureDataErrors.Rows.Contains(new object[] { drError["Identifier"], drError["FieldName"] }))
                {
                    m_oUnitOfMeasureDataErrors.Rows.Add(drError);

                    if (DataErrors != null)
                    {
                        DataErrors(m_oUnitOfMeasureDataErrors, TrackPointMaintenanceTabs.UnitsOfMeasure);
                    }
                }
            }
        }

        /// <summary>
        /// Running the checks while formatting marks bad loaded data without any editing. The
        /// new-row placeholder and header cells are skipped.
        /// </summary>
        private void dgvUnitsOfMeasure_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvUnitsOfMeasure.Rows[e.RowIndex].IsNewRow)
            {
                CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);
                SharedFunctions.FormatModifiedRows(dgvUnitsOfMeasure, e.RowIndex);
            }
        }

        /// <summary>
        /// Validation uses the typed text, so a bad value is caught before it is committed to the
        /// row.
        /// </summary>
        private void dgvUnitsOfMeasure_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!dgvUnitsOfMeasure.Rows[e.RowIndex].IsNewRow)
            {
                ValidationCancel = false;

                if (!CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue))
                {
                    // Only a bad conversion factor keeps focus in the cell. A missing name is
                    // flagged but the user may leave the cell.
                    if (e.ColumnIndex == chConversionFactor.Index)
                    {
                        MessageBox.Show("Please enter a properly formatted numeric value", "Maintenance", MessageBoxButtons.OK);

                        e.Cancel = true;
                        ValidationCancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Ignores header cells and cells whose value is null. The flag and change-tracking logic
        /// below runs for each committed value change.
        /// </summary>
        private void dgvUnitsOfMeasure_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
            {
                if (e.ColumnIndex == chIsStockUOM.Index || e.ColumnIndex == chDefaultPurchaseUOM.Index || e.ColumnIndex == chIsResellUoM.Index || e.ColumnIndex == chIsCutLengthUoM.Index)
                {
                    // The flag columns are exclusive per item master. Checking one row clears the
                    // same flag on the other rows; unchecking a row changes nothing else.
                    if ((bool)dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].Value == true)
                    {
                        //  Uncheck all rows except for the current.  Only for the same ItemMasterID if not filtering by ItemMaster.
                        for (int i = 0; i < dgvUnitsOfMeasure.Rows.Count; i++)
                        {
                            if (i != e.RowIndex)
                            {
                                // In stand-alone mode the grid holds units for many masters, so
                                // only rows with the same ItemMasterID are unchecked. When
                                // filtered by master every row belongs to the same master.
                                if (m_bFilterByItemMaster || (!m_bFilterByItemMaster && dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chUnitsItemMasterCode.Index].Value.Equals(dgvUnitsOfMeasure.Rows[i].Cells[chUnitsItemMasterCode.Index].Value)))
                                {
                                    // This assignment raises CellValueChanged again for row i.
                                    // There the value is false, so the unchecking loop does not
                                    // run again.
                                    dgvUnitsOfMeasure.Rows[i].Cells[e.ColumnIndex].Value = false;

                                    if (e.ColumnIndex == chIsStockUOM.Index)
                                    {
                                        // A row that loses the stock flag may have its conversion
                                        // factor edited again.
                                        dgvUnitsOfMeasure.Rows[i].Cells[chConversionFactor.Index].ReadOnly = false;
                                    }
                                }
                            }
                        }

                        if (e.ColumnIndex == chIsStockUOM.Index)
                        {
                            //  Conversion factor is 1 if stock UOM, no editing
                            dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chConversionFactor.Index].Value = 1;
                            dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chConversionFactor.Index].ReadOnly = true;
                        }
                    }
                }

                // Combo and check cells count as changed while still in edit mode. Text cells
                // count as changed only after the edit has been committed.
                DataGridViewCell changedCell = dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex];
                if (changedCell.GetType() == typeof(DataGridViewComboBoxCell) || changedCell.GetType() == typeof(DataGridViewCheckBoxCell))
                {
                    if (changedCell.IsInEditMode)
                    {
                        SharedFunctions.UpdateDataGridRowChanged(dgvUnitsOfMeasure);
                    }
                }
                else if (changedCell.GetType() == typeof(DataGridViewTextBoxCell) && !changedCell.IsInEditMode)
                {
                    SharedFunctions.UpdateDataGridRowChanged(dgvUnitsOfMeasure);
                }
            }
        }

        /// <summary>
        /// Status is committed at once as well, even though it is not exclusive, so each toggle
        /// counts as a change straight away.
        /// </summary>
        private void dgvUnitsOfMeasure_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (dgvUnitsOfMeasure.CurrentCell.ColumnIndex == chIsStockUOM.Index ||
                dgvUnitsOfMeasure.CurrentCell.ColumnIndex == chDefaultPurchaseUOM.Index ||
                dgvUnitsOfMeasure.CurrentCell.ColumnIndex == chIsResellUoM.Index ||
                dgvUnitsOfMeasure.CurrentCell.ColumnIndex == chStatus.Index ||
                dgvUnitsOfMeasure.CurrentCell.ColumnIndex == chIsCutLengthUoM.Index)
            {
                // Check box toggles are committed right away so that CellValueChanged fires on
                // each click rather than only when the cell loses focus. Without this the
                // exclusive-flag logic would lag behind the click.
                dgvUnitsOfMeasure.CommitEdit(DataGridViewDataErrorContexts.Commit); //  This allows events to fire while toggling
            }
        }

        /// <summary>
        /// For example, pressing Delete on a row loaded from the database leaves it in place but
        /// inactive, with all four flags cleared. A row that was just typed in (Added) is removed
        /// as usual.
        /// </summary>
        private void dgvUnitsOfMeasure_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
        {
            DataRowView drView = (DataRowView)e.Row.DataBoundItem;

            // Saved rows are never deleted. They are deactivated instead, with every flag cleared,
            // and the delete is cancelled. Rows that were added or never attached are really
            // removed.
            if (drView.Row.RowState != DataRowState.Added && drView.Row.RowState != DataRowState.Detached)
            {
                e.Row.Cells[chStatus.Index].Value = false;
                e.Row.Cells[chIsStockUOM.Index].Value = false;
                e.Row.Cells[chDefaultPurchaseUOM.Index].Value = false;
                e.Row.Cells[chIsResellUoM.Index].Value = false;
                e.Row.Cells[chIsCutLengthUoM.Index].Value = false;

                e.Cancel = true;
            }
        }

        /// <summary>
        /// Logs the value before editing to the change list under the row's ItemMasterID and column
        /// header, passing that value as both value arguments. It then blocks conversion factor
        /// edits on stock rows.
        /// </summary>
        private void dgvUnitsOfMeasure_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (!dgvUnitsOfMeasure.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell dgvCurrentValue = dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex];
                ////Add the first inventory change item to the destination tabls for the unit of measure changes
                m_oChanges.Add(dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvUnitsOfMeasure.Columns[e.ColumnIndex].HeaderText, dgvCurrentValue.EditedFormattedValue.ToString(), dgvCurrentValue.EditedFormattedValue.ToString());
            }
            
            //  Cancel edits if the stock UOM is checked, just making the dgv read only doesn't work
            if (e.RowIndex >= 0 && e.ColumnIndex == chConversionFactor.Index)
            {
                bool bIsStockUOM = false;

                if (dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chIsStockUOM.Index].Value != null && dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chIsStockUOM.Index].Value != DBNull.Value)
                {
                    bIsStockUOM = (bool)dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chIsStockUOM.Index].Value;
                }

                // For example, on a row whose Stock UOM is checked, clicking the conversion factor
                // cell is cancelled and the cell stays at the 1 set in CellValueChanged.
                if (bIsStockUOM)
                {
                    dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = true;
                    e.Cancel = true;
                }
                else
                {
                    dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = false;
                }
            }
        }

        /// <summary>
        /// Logs the value after editing, again passing it as both value arguments, so each edited
        /// cell adds a before entry and an after entry.
        /// </summary>
        private void dgvUnitsOfMeasure_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (!dgvUnitsOfMeasure.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell dgCurrentValue = dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[e.ColumnIndex];
                // A row whose ItemMasterID is still empty is not recorded, since the change list
                // is keyed by that ID.
                if (dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != null &&
                    dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != DBNull.Value)
                {
                    ////Add remaining changes to the destination tabls for the unit of measure changes
                    m_oChanges.Add(dgvUnitsOfMeasure.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvUnitsOfMeasure.Columns[e.ColumnIndex].HeaderText, dgCurrentValue.EditedFormattedValue.ToString(), dgCurrentValue.EditedFormattedValue.ToString());
                }
            }
        }

        #endregion

        #region Control Events

        /// <summary>
        /// Runs for every new row of the shared table, whether it comes from the grid, from paste
        /// or from other code. Name, flags and Status are always defaulted, so a new unit starts
        /// active with no flags set.
        /// </summary>
        private void UnitsOfMeasureControl_TableNewRow(object sender, DataTableNewRowEventArgs e)
        {
            CurrencyManager bmItems = m_bsUnitsOfMeasure.CurrencyManager;
            ////Do not include ItemMasterID  for new record in stand alone UOM screen.
            if (bmItems.Position >= 0 && m_bFilterByItemMaster)
            {
                e.Row[chItemMasterID.DataPropertyName] = ((DataRowView)bmItems.Current).Row[chItemMasterID.DataPropertyName];
            }

            //  Set some default values
            e.Row[chUnitName.DataPropertyName] = "";
            e.Row[chIsStockUOM.DataPropertyName] = false;
            e.Row[chDefaultPurchaseUOM.DataPropertyName] = false;
            e.Row[chIsResellUoM.DataPropertyName] = false;
            e.Row[chStatus.DataPropertyName] = true;
            e.Row[chIsCutLengthUoM.DataPropertyName] = false;
        }

        /// <summary>
        /// Runs for every change to any UnitsOfMeasure row. After AcceptChanges the RowState is
        /// Unchanged, so commits do not start part updates.
        /// </summary>
        private void UnitsOfMeasureControl_RowChanged(object sender, DataRowChangeEventArgs e)
        {
            // Any change to a unit refreshes every linked part of its item master. Unchanged rows
            // are skipped, and nothing happens without a parts connection.
            if (m_oDataAccess.HasParadigmPlusPartsConnection && e.Row.RowState != DataRowState.Unchanged)
            {
                // drUnit holds the parent item master row, not a unit. It is null for a unit with
                // no matching master, and then nothing is updated.
                DataRow drUnit = e.Row.GetParentRow("ItemMastersToUnitsOfMeasure");

                if (drUnit != null)
                {
                    // A copy of the child rows is iterated, so updating parts cannot alter the
                    // collection being looped over.
                    DataRow[] drParts = (DataRow[])drUnit.GetChildRows("ItemMastersToParadigmPlusParts").Clone();

                    if (drParts != null)
                    {
                        for (int i = 0; i < drParts.Length; i++)
                        {
                            DataRow drPart = drParts[i];

                            // drPart is passed by ref, so the call may replace the local
                            // reference. The array itself is left as it was.
                            m_oDataAccess.UpdateParadigmPlusPartFromItemMaster(ref drPart, m_dsTrackPoint, false);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Clears collected errors when the current unit belongs to a different master than before.
        /// Rows without an ItemMasterID, and a null Current, are ignored.
        /// </summary>
        private void m_bsUnitsOfMeasure_CurrentChanged(object sender, EventArgs e)
        {
            if (m_bsUnitsOfMeasure.Current != null)
            {
                DataRowView oRow = m_bsUnitsOfMeasure.Current as DataRowView;

                if (oRow != null && oRow.Row["ItemMasterID"] != DBNull.Value)
                {
                    int iItemMasterID = Convert.ToInt32(oRow.Row["ItemMasterID"]);

                    // The first current row only records the master. Errors are cleared only when
                    // the current row moves to a different master.
                    if (!m_iCurrentItemMasterID.HasValue)
                    {
                        m_iCurrentItemMasterID = iItemMasterID;
                    }

                    // For example, moving from a unit of master 3 to a unit of master 5 clears the
                    // errors. Moving between two units of master 3 keeps them.
                    if (m_iCurrentItemMasterID != iItemMasterID)
                    {
                        m_iCurrentItemMasterID = iItemMasterID;
                        // Data errors belong to one item master, so they are cleared and
                        // subscribers told when the master changes.
                        m_oUnitOfMeasureDataErrors.Clear();

                        if (DataErrors != null)
                        {
                            DataErrors(m_oUnitOfMeasureDataErrors, TrackPointMaintenanceTabs.UnitsOfMeasure);
                        }
                    }
                }
            }
        }

        private void tsbtnShowInactive_Click(object sender, EventArgs e)
        {
            SetUnitsOfMeasureFilters();
        }

        /// <summary>
        /// The filter is rebuilt on every keystroke, and each rebuild first commits the pending
        /// grid edit.
        /// </summary>
        private void tstxtCode_TextChanged(object sender, EventArgs e)
        {
            SetUnitsOfMeasureFilters();
        }
        #endregion

        #region Toolstrip Button Event Handlers
        private void tsbtnCopyUnitOfMeasure_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        private void tsbtnPasteUnitOfMeasure_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        private void tsbtnSelectAllUnitOfMeasure_Click(object sender, EventArgs e)
        {
            SelectAll();
        }

        /// <summary>
        /// The context menu items, with Ctrl+C and Ctrl+V shortcuts, call the same methods as the
        /// toolbar buttons.
        /// </summary>
        private void tsmnuCopy_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        private void tsmnuPaste_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }
        #endregion
        #region Dispose
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            //  Just to make sure, since setting parent to null in Unassoc actually causes an exception
            if (m_dsTrackPoint != null)
            {
                // Detaching here is what lets the control be collected while the shared table
                // stays alive.
                m_dsTrackPoint.Tables["UnitsOfMeasure"].TableNewRow -= new DataTableNewRowEventHandler(UnitsOfMeasureControl_TableNewRow);
                m_dsTrackPoint.Tables["UnitsOfMeasure"].RowChanged -= new DataRowChangeEventHandler(UnitsOfMeasureControl_RowChanged);
            }

            // The code box handler is detached before the box is disposed, so disposal cannot
            // start a refilter.
            if (tstxtCode != null)
            {
                tstxtCode.TextChanged -= new EventHandler(tstxtCode_TextChanged);
                tstxtCode.Dispose();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }

            // The data access object passed to Initialize is disposed here, so the host must not
            // use it after this control is disposed.
            if (m_oDataAccess != null)
            {
                m_oDataAccess.Dispose();
            }

            base.Dispose(disposing);
        }
        #endregion

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(UnitsOfMeasureControl));
            this.dgvUnitsOfMeasure = new System.Windows.Forms.DataGridView();
            this.chUnitsItemMasterCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chUnitName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chConversionFactor = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chIsStockUOM = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chDefaultPurchaseUOM = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chIsResellUoM = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chIsCutLengthUoM = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chStatus = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chUnitID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsContainerUnits = new System.Windows.Forms.ToolStripContainer();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.lblInformation = new System.Windows.Forms.Label();
            this.tsUnits = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopyUnitOfMeasure = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPasteUnitOfMeasure = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAllUnitOfMeasure = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsUnitsFilters = new System.Windows.Forms.ToolStrip();
            this.tslblCode = new System.Windows.Forms.ToolStripLabel();
            this.tstxtCode = new System.Windows.Forms.ToolStripTextBox();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tsbtnShowInactive = new System.Windows.Forms.ToolStripButton();
            this.cmsUnits = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnitsOfMeasure)).BeginInit();
            this.tsContainerUnits.ContentPanel.SuspendLayout();
            this.tsContainerUnits.TopToolStripPanel.SuspendLayout();
            this.tsContainerUnits.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.tsUnits.SuspendLayout();
            this.tsUnitsFilters.SuspendLayout();
            this.cmsUnits.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvUnitsOfMeasure
            // 
            this.dgvUnitsOfMeasure.AllowUserToResizeRows = false;
            this.dgvUnitsOfMeasure.BackgroundColor = System.Drawing.Color.White;
            this.dgvUnitsOfMeasure.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvUnitsOfMeasure.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvUnitsOfMeasure.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chUnitsItemMasterCode,
            this.chUnitName,
            this.chConversionFactor,
            this.chIsStockUOM,
            this.chDefaultPurchaseUOM,
            this.chIsResellUoM,
            this.chIsCutLengthUoM,
            this.chStatus,
            this.chUnitID,
            this.chItemMasterID});
            this.dgvUnitsOfMeasure.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvUnitsOfMeasure.Location = new System.Drawing.Point(0, 0);
            this.dgvUnitsOfMeasure.Name = "dgvUnitsOfMeasure";
            this.dgvUnitsOfMeasure.Size = new System.Drawing.Size(868, 210);
            this.dgvUnitsOfMeasure.TabIndex = 5;
            this.dgvUnitsOfMeasure.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvUnitsOfMeasure_CellValueChanged);
            this.dgvUnitsOfMeasure.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.dgvUnitsOfMeasure_UserDeletingRow);
            this.dgvUnitsOfMeasure.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvUnitsOfMeasure_CellBeginEdit);
            this.dgvUnitsOfMeasure.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvUnitsOfMeasure_CellEndEdit);
            this.dgvUnitsOfMeasure.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvUnitsOfMeasure_CellFormatting);
            this.dgvUnitsOfMeasure.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvUnitsOfMeasure_CellValidating);
            this.dgvUnitsOfMeasure.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvUnitsOfMeasure_CurrentCellDirtyStateChanged);
            this.dgvUnitsOfMeasure.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvUnitsOfMeasure_DataError);
            // 
            // chUnitsItemMasterCode
            // 
            this.chUnitsItemMasterCode.DataPropertyName = "ItemMasterID";
            this.chUnitsItemMasterCode.Frozen = true;
            this.chUnitsItemMasterCode.HeaderText = "Code";
            this.chUnitsItemMasterCode.Name = "chUnitsItemMasterCode";
            this.chUnitsItemMasterCode.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chUnitsItemMasterCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chUnitsItemMasterCode.Width = 120;
            // 
            // chUnitName
            // 
            this.chUnitName.DataPropertyName = "UnitName";
            this.chUnitName.HeaderText = "Unit Name";
            this.chUnitName.MaxInputLength = 50;
            this.chUnitName.Name = "chUnitName";
            this.chUnitName.Width = 120;
            // 
            // chConversionFactor
            // 
            this.chConversionFactor.DataPropertyName = "ConversionFactor";
            this.chConversionFactor.HeaderText = "Conversion Factor";
            this.chConversionFactor.Name = "chConversionFactor";
            // 
            // chIsStockUOM
            // 
            this.chIsStockUOM.DataPropertyName = "IsStockUOM";
            this.chIsStockUOM.HeaderText = "Stock UOM";
            this.chIsStockUOM.Name = "chIsStockUOM";
            this.chIsStockUOM.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chIsStockUOM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chIsStockUOM.Width = 80;
            // 
            // chDefaultPurchaseUOM
            // 
            this.chDefaultPurchaseUOM.DataPropertyName = "DefaultPurchaseUoM";
            this.chDefaultPurchaseUOM.HeaderText = "Default Purchase UOM";
            this.chDefaultPurchaseUOM.Name = "chDefaultPurchaseUOM";
            this.chDefaultPurchaseUOM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // chIsResellUoM
            // 
            this.chIsResellUoM.DataPropertyName = "IsResellUoM";
            this.chIsResellUoM.HeaderText = "Resell UOM";
            this.chIsResellUoM.Name = "chIsResellUoM";
            this.chIsResellUoM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chIsResellUoM.Width = 80;
            // 
            // chIsCutLengthUoM
            // 
            this.chIsCutLengthUoM.DataPropertyName = "IsCutLengthUoM";
            this.chIsCutLengthUoM.HeaderText = "Is Cut Length UOM";
            this.chIsCutLengthUoM.Name = "chIsCutLengthUoM";
            this.chIsCutLengthUoM.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // chStatus
            // 
            this.chStatus.DataPropertyName = "Status";
            this.chStatus.HeaderText = "Active";
            this.chStatus.Name = "chStatus";
            this.chStatus.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chStatus.Width = 60;
            // 
            // chUnitID
            // 
            this.chUnitID.DataPropertyName = "UnitID";
            this.chUnitID.HeaderText = "UnitID";
            this.chUnitID.Name = "chUnitID";
            this.chUnitID.ReadOnly = true;
            this.chUnitID.Visible = false;
            // 
            // chItemMasterID
            // 
            this.chItemMasterID.DataPropertyName = "ItemMasterID";
            this.chItemMasterID.HeaderText = "ItemMasterID";
            this.chItemMasterID.Name = "chItemMasterID";
            this.chItemMasterID.ReadOnly = true;
            this.chItemMasterID.Visible = false;
            // 
            // tsContainerUnits
            // 
            this.tsContainerUnits.ContentPanel.Controls.Add(this.dgvUnitsOfMeasure);
            this.tsContainerUnits.ContentPanel.Controls.Add(this.pnlBottom);
            this.tsContainerUnits.ContentPanel.Size = new System.Drawing.Size(868, 227);
            this.tsContainerUnits.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerUnits.Location = new System.Drawing.Point(0, 0);
            this.tsContainerUnits.Name = "tsContainerUnits";
            this.tsContainerUnits.Size = new System.Drawing.Size(868, 277);
            this.tsContainerUnits.TabIndex = 6;
            this.tsContainerUnits.Text = "toolStripContainer1";
            // 
            // tsContainerUnits.TopToolStripPanel
            // 
            this.tsContainerUnits.TopToolStripPanel.Controls.Add(this.tsUnits);
            this.tsContainerUnits.TopToolStripPanel.Controls.Add(this.tsUnitsFilters);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.lblInformation);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 210);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(868, 17);
            this.pnlBottom.TabIndex = 7;
            // 
            // lblInformation
            // 
            this.lblInformation.AutoSize = true;
            this.lblInformation.Location = new System.Drawing.Point(3, 0);
            this.lblInformation.Name = "lblInformation";
            this.lblInformation.Size = new System.Drawing.Size(256, 13);
            this.lblInformation.TabIndex = 0;
            this.lblInformation.Text = "* Stock UOM and a Default Purchase unit is required";
            // 
            // tsUnits
            // 
            this.tsUnits.Dock = System.Windows.Forms.DockStyle.None;
            this.tsUnits.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsUnits.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopyUnitOfMeasure,
            this.tsbtnPasteUnitOfMeasure,
            this.toolStripSeparator2,
            this.tsbtnSelectAllUnitOfMeasure,
            this.tsbtnViewDataErrors});
            this.tsUnits.Location = new System.Drawing.Point(3, 0);
            this.tsUnits.Name = "tsUnits";
            this.tsUnits.Size = new System.Drawing.Size(194, 25);
            this.tsUnits.TabIndex = 8;
            // 
            // tsbtnCopyUnitOfMeasure
            // 
            this.tsbtnCopyUnitOfMeasure.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsbtnCopyUnitOfMeasure.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnCopyUnitOfMeasure.Name = "tsbtnCopyUnitOfMeasure";
            this.tsbtnCopyUnitOfMeasure.Size = new System.Drawing.Size(55, 22);
            this.tsbtnCopyUnitOfMeasure.Text = "Copy";
            this.tsbtnCopyUnitOfMeasure.Click += new System.EventHandler(this.tsbtnCopyUnitOfMeasure_Click);
            // 
            // tsbtnPasteUnitOfMeasure
            // 
            this.tsbtnPasteUnitOfMeasure.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsbtnPasteUnitOfMeasure.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPasteUnitOfMeasure.Name = "tsbtnPasteUnitOfMeasure";
            this.tsbtnPasteUnitOfMeasure.Size = new System.Drawing.Size(55, 22);
            this.tsbtnPasteUnitOfMeasure.Text = "Paste";
            this.tsbtnPasteUnitOfMeasure.Click += new System.EventHandler(this.tsbtnPasteUnitOfMeasure_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbtnSelectAllUnitOfMeasure
            // 
            this.tsbtnSelectAllUnitOfMeasure.Image = global::TrackPointMaintenance.Properties.Resources.XPSelect;
            this.tsbtnSelectAllUnitOfMeasure.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSelectAllUnitOfMeasure.Name = "tsbtnSelectAllUnitOfMeasure";
            this.tsbtnSelectAllUnitOfMeasure.Size = new System.Drawing.Size(75, 22);
            this.tsbtnSelectAllUnitOfMeasure.Text = "Select All";
            this.tsbtnSelectAllUnitOfMeasure.Click += new System.EventHandler(this.tsbtnSelectAllUnitOfMeasure_Click);
            // 
            // tsbtnViewDataErrors
            // 
            this.tsbtnViewDataErrors.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tsbtnViewDataErrors.Image = global::TrackPointMaintenance.Properties.Resources.HardError;
            this.tsbtnViewDataErrors.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnViewDataErrors.Name = "tsbtnViewDataErrors";
            this.tsbtnViewDataErrors.Size = new System.Drawing.Size(112, 22);
            this.tsbtnViewDataErrors.Text = "View Data Errors";
            this.tsbtnViewDataErrors.Visible = false;
            // 
            // tsUnitsFilters
            // 
            this.tsUnitsFilters.Dock = System.Windows.Forms.DockStyle.None;
            this.tsUnitsFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsUnitsFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblCode,
            this.tstxtCode,
            this.tslblFilters,
            this.tsbtnShowInactive});
            this.tsUnitsFilters.Location = new System.Drawing.Point(3, 25);
            this.tsUnitsFilters.Name = "tsUnitsFilters";
            this.tsUnitsFilters.Size = new System.Drawing.Size(304, 25);
            this.tsUnitsFilters.TabIndex = 0;
            // 
            // tslblCode
            // 
            this.tslblCode.Name = "tslblCode";
            this.tslblCode.Size = new System.Drawing.Size(38, 22);
            this.tslblCode.Text = "Code:";
            // 
            // tstxtCode
            // 
            this.tstxtCode.Name = "tstxtCode";
            this.tstxtCode.Size = new System.Drawing.Size(100, 25);
            this.tstxtCode.TextChanged += new System.EventHandler(this.tstxtCode_TextChanged);
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
            // 
            // tsbtnShowInactive
            // 
            this.tsbtnShowInactive.CheckOnClick = true;
            this.tsbtnShowInactive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbtnShowInactive.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnShowInactive.Image")));
            this.tsbtnShowInactive.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnShowInactive.Name = "tsbtnShowInactive";
            this.tsbtnShowInactive.Size = new System.Drawing.Size(89, 22);
            this.tsbtnShowInactive.Text = "Show Inactive?";
            this.tsbtnShowInactive.Click += new System.EventHandler(this.tsbtnShowInactive_Click);
            // 
            // cmsUnits
            // 
            this.cmsUnits.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsUnits.Name = "cmsItemMasters";
            this.cmsUnits.Size = new System.Drawing.Size(145, 48);
            // 
            // tsmnuCopy
            // 
            this.tsmnuCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsmnuCopy.Name = "tsmnuCopy";
            this.tsmnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.tsmnuCopy.Size = new System.Drawing.Size(144, 22);
            this.tsmnuCopy.Text = "Copy";
            this.tsmnuCopy.Click += new System.EventHandler(this.tsmnuCopy_Click);
            // 
            // tsmnuPaste
            // 
            this.tsmnuPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsmnuPaste.Name = "tsmnuPaste";
            this.tsmnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.tsmnuPaste.Size = new System.Drawing.Size(144, 22);
            this.tsmnuPaste.Text = "Paste";
            this.tsmnuPaste.Click += new System.EventHandler(this.tsmnuPaste_Click);
            // 
            // UnitsOfMeasureControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerUnits);
            this.Name = "UnitsOfMeasureControl";
            this.Size = new System.Drawing.Size(868, 277);
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnitsOfMeasure)).EndInit();
            this.tsContainerUnits.ContentPanel.ResumeLayout(false);
            this.tsContainerUnits.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerUnits.TopToolStripPanel.PerformLayout();
            this.tsContainerUnits.ResumeLayout(false);
            this.tsContainerUnits.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.tsUnits.ResumeLayout(false);
            this.tsUnits.PerformLayout();
            this.tsUnitsFilters.ResumeLayout(false);
            this.tsUnitsFilters.PerformLayout();
            this.cmsUnits.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private IContainer components;
        private DataGridView dgvUnitsOfMeasure;
        private ToolStripContainer tsContainerUnits;
        private ToolStrip tsUnitsFilters;
        private ToolStripLabel tslblFilters;
        private ToolStripButton tsbtnShowInactive;
        private Panel pnlBottom;
        /// <summary>
        /// Its text states a rule that the grid does not enforce. CheckForUnitOfStock and
        /// CheckForDefaultPurchase let the host test that rule for a given master.
        /// </summary>
        private Label lblInformation;
        private ToolStrip tsUnits;
        private ToolStripButton tsbtnCopyUnitOfMeasure;
        private ToolStripButton tsbtnPasteUnitOfMeasure;
        private ToolStripSeparator toolStripSeparator2;
        private ToolStripButton tsbtnSelectAllUnitOfMeasure;
        private ToolStripButton tsbtnViewDataErrors;
        private ContextMenuStrip cmsUnits;
        private ToolStripMenuItem tsmnuCopy;
        private ToolStripMenuItem tsmnuPaste;
        /// <summary>
        /// Bound to ItemMasterID and filled by SetupUnitsOfMeasureGrid. It is removed from the grid
        /// in master-filtered mode.
        /// </summary>
        private DataGridViewComboBoxColumn chUnitsItemMasterCode;
        private DataGridViewTextBoxColumn chUnitName;
        private DataGridViewTextBoxColumn chConversionFactor;
        private DataGridViewCheckBoxColumn chIsStockUOM;
        private DataGridViewCheckBoxColumn chDefaultPurchaseUOM;
        private DataGridViewCheckBoxColumn chIsResellUoM;
        private DataGridViewCheckBoxColumn chIsCutLengthUoM;
        private DataGridViewCheckBoxColumn chStatus;
        private DataGridViewTextBoxColumn chUnitID;
        /// <summary>
        /// Hidden and read-only. Its value keys the change-list entries and is checked before each
        /// CellEndEdit entry is logged.
        /// </summary>
        private DataGridViewTextBoxColumn chItemMasterID;
        private ToolStripLabel tslblCode;
        private ToolStripTextBox tstxtCode;
    }
}
