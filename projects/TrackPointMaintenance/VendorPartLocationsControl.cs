using TormeVex;
using TormeVex.Purchasing;
using System;
using System.ComponentModel;
using System.Data;
using System.Windows.Forms;

namespace TrackPointMaintenance
{
    public partial class VendorPartLocationsControl : UserControl
    {
        #region " INITIALIZATION METHODS/CONSTRUCTOR "

        public VendorPartLocationsControl()
        {
            InitializeComponent();
        }

        public void Initialize(DataSet dsTrackPoint, BindingSource bsItemMasters, bool filterByItemMaster)
        {
            // Setting this flag keeps filter-change events raised during setup from running
            // SetVendorPartLocationFilters.
            m_bIsLoading = true; // Flag that we are loading so the latest & greatest for item masters doesn't override the nulls in here.

            m_dsTrackPoint = dsTrackPoint;

            m_oVendorPartLocationDataErrors = SharedFunctions.CreateErrorDataTable();// Prepare our data error table        

            dgvVendorPartLocations.AutoGenerateColumns = false;

            m_bsVendorPartLocations = new BindingSource();
            m_bFilterByItemMaster = filterByItemMaster;
            if (m_bFilterByItemMaster)
            {
                // Binding through the relation shows only the children of the current item master.
                m_bsVendorPartLocations.DataSource = bsItemMasters;
                m_bsVendorPartLocations.DataMember = "ItemMastersToVendorPartLocations";
                // Used to clear part instructions and data errors when the current item master
                // changes.
                m_bsVendorPartLocations.CurrentChanged += m_bsVendorPartLocations_CurrentChanged;
                tsContainerVendorPart.TopToolStripPanelVisible = false;
                // The code column is removed because every row shown here belongs to the same item
                // master.
                if (dgvVendorPartLocations.Columns.Contains(chVendorPartLocationItemMasterCode))
                    dgvVendorPartLocations.Columns.Remove(chVendorPartLocationItemMasterCode);
            }
            else
            {
                m_bsVendorPartLocations.DataSource = new DataView(m_dsTrackPoint.Tables["VendorPartLocations"]);
                SetupFilters();
                // The copy and paste context menu is attached only in the standalone view.
                this.ContextMenuStrip = cmsVendorPartLocations;
            }

            dgvVendorPartLocations.DataSource = m_bsVendorPartLocations;            

            SetupVendorPartLocationsGrid();// Setup UI elements
            SetupFilters();

            // Fills in default values on every new VendorPartLocations row, whether it comes from
            // the grid or from a paste.
            m_dsTrackPoint.Tables["VendorPartLocations"].TableNewRow += new DataTableNewRowEventHandler(VendorPartLocationsControl_TableNewRow);

            m_bIsLoading = false;
            // The filters are applied only in the standalone view. When filtering by item master,
            // rows come from the parent relation instead.
            if (!m_bFilterByItemMaster) SetVendorPartLocationFilters();

            m_oChanges = new InventoryChangeList();
        }

        public void CommitCurrentChanges()
        {
            // Validates the focused control first, then ends the edit on the grid's currency
            // manager so pending values reach the DataTable.
            Validate();
            dgvVendorPartLocations.EndEdit();
            if (dgvVendorPartLocations != null && dgvVendorPartLocations.DataSource != null)
                dgvVendorPartLocations.BindingContext[dgvVendorPartLocations.DataSource, dgvVendorPartLocations.DataMember].EndCurrentEdit();
        }

        /// <summary>
        /// Checks the changed vendor part locations for missing required fields and collects an error for each
        /// item master that has one.
        /// </summary>
        /// <remarks></remarks>
        public bool ValidateData(out DataTable vendorPartErrors)
        {
            bool changesAreValid = true;
            vendorPartErrors = SharedFunctions.CreateErrorDataTable();

            // If the grid has no rows, the table is not checked and the method returns true.
            if (dgvVendorPartLocations.Rows != null && dgvVendorPartLocations.Rows.Count > 0)
            {
                // Check VendorPartLocations for required fields that are missing
                foreach (DataRow oCurRow in m_dsTrackPoint.Tables["VendorPartLocations"].Rows)
                {
                    // Only added and modified rows are checked. Unchanged, deleted and detached
                    // rows are skipped.
                    if (oCurRow.RowState != DataRowState.Deleted && oCurRow.RowState != DataRowState.Detached && oCurRow.RowState != DataRowState.Unchanged)
                    {
                        // A branch or vendor of 0 counts as missing, the same as null.
                        if (oCurRow["BranchID"] == null || oCurRow["BranchID"] == DBNull.Value || (int)oCurRow["BranchID"] == 0 || oCurRow["VendorID"] == null || oCurRow["VendorID"] == DBNull.Value || (int)oCurRow["VendorID"] == 0 || oCurRow["VendorPartNumber"] == null || oCurRow["VendorPartNumber"] == DBNull.Value || string.IsNullOrEmpty(oCurRow["VendorPartNumber"].ToString()))
                        {
                            DataRow[] itemMasterRows = oCurRow["ItemMasterID"] == DBNull.Value ? new DataRow[0] : m_dsTrackPoint.Tables["ItemMasters"].Select("ID = " + oCurRow["ItemMasterID"].ToString());
                            if (itemMasterRows.Length > 0)
                            {
                                if (itemMasterRows[0]["Code"] != null && itemMasterRows[0]["Code"] != DBNull.Value)
                                {
                                    DataRow newRow = vendorPartErrors.NewRow();
                                    newRow["Identifier"] = itemMasterRows[0]["Code"];
                                    newRow["FieldName"] = "Vendor Parts";
                                    newRow["ErrorMessage"] = "The following fields are required: location, vendor, and vendor part number. ";
                                    // There is at most one message per item master code, whatever
                                    // the number of bad rows it has.
                                    if (!vendorPartErrors.Rows.Contains(new object[] { newRow["Identifier"], newRow["FieldName"] }))// Don't duplicate messages
                                        vendorPartErrors.Rows.Add(newRow);
                                }
                            }

                            // Record failure and set flag
                            changesAreValid = false;
                        }
                    }
                }
            }

            return changesAreValid;
        }
        #endregion

        #region " GRID-RELATED EVENT-HANDLING METHODS/HELPER FUNCTIONS "
        public void CopySelected()
        {
            SharedFunctions.CopyFromDataGrid(dgvVendorPartLocations);
        }

        public void PasteToGrid()
        {
            SharedFunctions.PasteToDataGrid(dgvVendorPartLocations, m_dsTrackPoint.Tables["VendorPartLocations"]);
        }

        public void SelectAll()
        {
            dgvVendorPartLocations.SelectAll();
        }

        private void SetupVendorPartLocationsGrid()
        {
            if (dgvVendorPartLocations.Columns.Contains(chVendorPartLocationItemMasterCode))
            {
                // Use a view on the datatable so we don't get blank/empty records issue
                BindingSource bsItemMasterLinkCode = new BindingSource();
                bsItemMasterLinkCode.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);
                chVendorPartLocationItemMasterCode.DataSource = bsItemMasterLinkCode;
                chVendorPartLocationItemMasterCode.DisplayMember = "Code";
                chVendorPartLocationItemMasterCode.ValueMember = "ID";
            }

            m_bsBranchesUnFiltered = new BindingSource();
            m_bsBranchesFiltered = new BindingSource();
            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsBranchesUnFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);
            m_bsBranchesFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);
            chLocation.DataSource = m_bsBranchesUnFiltered;
            chLocation.DisplayMember = "Name";
            chLocation.ValueMember = "BranchID";

            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsVendorsFiltered = new BindingSource();
            m_bsVendorsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Vendors"]);
            m_bsVendorsUnFiltered = new BindingSource();
            m_bsVendorsUnFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Vendors"]);
            chVendor.DataSource = m_bsVendorsUnFiltered;
            chVendor.DisplayMember = "Name";
            chVendor.ValueMember = "VendorID";
            // With NullValue set to null, a row with no vendor displays blank.
            chVendor.DefaultCellStyle.NullValue = null;

            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsMaxOrderQuantityUnitsFiltered = new BindingSource();
            m_bsMaxOrderQuantityUnitsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            m_bsMaxOrderQuantityUnitsUnfiltered = new BindingSource();
            m_bsMaxOrderQuantityUnitsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            chMaxOrderQuantityUnitID.DataSource = m_bsMaxOrderQuantityUnitsUnfiltered;
            chMaxOrderQuantityUnitID.DisplayMember = "UnitName";
            chMaxOrderQuantityUnitID.ValueMember = "UnitID";

            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsMinReorderQuantityUnitsFiltered = new BindingSource();
            m_bsMinReorderQuantityUnitsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            m_bsMinReorderQuantityUnitsUnfiltered = new BindingSource();
            m_bsMinReorderQuantityUnitsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            chMinReorderQuantityUnitID.DataSource = m_bsMinReorderQuantityUnitsUnfiltered;
            chMinReorderQuantityUnitID.DisplayMember = "UnitName";
            chMinReorderQuantityUnitID.ValueMember = "UnitID";

            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsFixedReorderQuantityUnitsFiltered = new BindingSource();
            m_bsFixedReorderQuantityUnitsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            m_bsFixedReorderQuantityUnitsUnfiltered = new BindingSource();
            m_bsFixedReorderQuantityUnitsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            chFixedReorderQuantityUnitID.DataSource = m_bsFixedReorderQuantityUnitsUnfiltered;
            chFixedReorderQuantityUnitID.DisplayMember = "UnitName";
            chFixedReorderQuantityUnitID.ValueMember = "UnitID";

            // Use a view on the datatable so we don't get blank/empty records issue
            m_bsBaseCostUnitsFiltered = new BindingSource();
            m_bsBaseCostUnitsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            m_bsBaseCostUnitsUnfiltered = new BindingSource();
            m_bsBaseCostUnitsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);
            chBaseCostUnitID.DataSource = m_bsBaseCostUnitsUnfiltered;
            chBaseCostUnitID.DisplayMember = "UnitName";
            chBaseCostUnitID.ValueMember = "UnitID";

            DataTable purchaseOrderGroupingDT = PurchaseLib.GetPurchaseOrderGroupingMethodsDataTable();
            // The grouping column gets a data source only when the library returns rows.
            if (purchaseOrderGroupingDT.Rows.Count > 0)
            {
                chPurchaseOrderGroupingMethod.DisplayMember = "DisplayName";
                chPurchaseOrderGroupingMethod.ValueMember = "Value";
                chPurchaseOrderGroupingMethod.DataSource = purchaseOrderGroupingDT;
            }
        }

        private void SetupFilters()
        {
            BindingSource bs = new BindingSource();
            bs.DataSource = m_dsTrackPoint.Tables["Branches"];
            tscboLocation.ComboBox.DataSource = bs;
            tscboLocation.ComboBox.DisplayMember = "Name";
            tscboLocation.ComboBox.ValueMember = "BranchID";

            bs = new BindingSource();
            bs.DataSource = m_dsTrackPoint.Tables["Vendors"];
            tscboVendor.ComboBox.DataSource = bs;
            tscboVendor.ComboBox.DisplayMember = "Name";
            tscboVendor.ComboBox.ValueMember = "VendorID";
        }

        /// <summary>
        /// Checks/validates the value in the specified column index with the specified value.
        /// </summary>
        /// <param name="iRowIndex">The row index of the cell being checked.</param>
        /// <param name="iColumnIndex">The column index of the cell being checked.</param>
        /// <param name="oValue">The value to check.</param>
        /// <returns></returns>
        /// <remarks></remarks>
        private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
        {
            string errorText = "";
            bool valuesAreValid = true;

            // Check required fields
            if (iColumnIndex == chLocation.Index)
            {
                if (oValue == null || oValue.ToString().Trim().Length == 0)
                {
                    errorText = string.Format("The {0} is required", "location");
                }
            }
            else if (iColumnIndex == chVendor.Index)
            {
                if (oValue == null || oValue.ToString().Trim().Length == 0)
                {
                    errorText = string.Format("The {0} is required", "vendor");
                }
            }
            else if (iColumnIndex == chVendorPartNumber.Index)
            {
                if (oValue == null || string.IsNullOrEmpty(oValue.ToString().Trim()))
                {
                    errorText = string.Format("The {0} is required", "vendor part number");
                }
            }
            else if (iColumnIndex == chLeadTime.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsIntGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be an integer value greater than or equal to zero", "lead time");
                }
            }
            else if (iColumnIndex == chBaseCost.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "base cost");
                }
            }
            else if (iColumnIndex == chMaxOrderQuantity.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "maximum order quantity");
                }
            }
            else if (iColumnIndex == chMinReorderQuantity.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "minimum reorder quantity");
                }
            }
            else if (iColumnIndex == chFixedReorderQuantity.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "fixed reorder quantity");
                }
            }
            else if (iColumnIndex == chMaxPurchaseOrderCost.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" && !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorText = string.Format("The {0} must be a numeric value greater than or equal to zero", "maximum purchase order cost");
                }
            }

            // The cell error text is always written, so a valid value clears any earlier error.
            dgvVendorPartLocations.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = errorText;

            // Set row to error if cell has error
            if (!string.IsNullOrEmpty(errorText))
            {
                dgvVendorPartLocations.Rows[iRowIndex].ErrorText = "This row is missing required data";
                valuesAreValid = false;
            }
            else SharedFunctions.CheckRowErrorText(dgvVendorPartLocations, iRowIndex);

            return valuesAreValid;
        }

        /// <summary>
        /// Sets the values of the VendorPartLocations binding source filter using the values of the filter drop-downs.
        /// </summary>
        /// <remarks></remarks>
        public void SetVendorPartLocationFilters()
        {
            // Does nothing while Initialize is still running, or before the binding source exists.
            // The filter is applied once at the end of Initialize instead.
            if (!m_bIsLoading && m_bsVendorPartLocations != null)//Check to prevent exception when user cancels out of saving changes
            {
                // Commits the current cell edit before the filter changes. Without this, the row
                // being edited could be hidden while its edit is still pending.
                CommitCurrentChanges();

                string filter = null;
                if (tscboLocation.ComboBox.SelectedValue != null)
                {
                    int branchID = -1;
                    // Only a parsed ID above zero adds a branch condition. A selection of 0, a
                    // negative value or text that is not a number leaves branch unfiltered.
                    if (int.TryParse(tscboLocation.ComboBox.SelectedValue.ToString(), out branchID) && branchID > 0)
                    {
                        filter = filter + "BranchID = " + branchID.ToString() + " ";
                    }
                }
                if (tscboVendor.ComboBox.SelectedValue != null)
                {
                    int vendorID = -1;
                    // The vendor condition follows the same rule as the branch condition. "AND "
                    // is added only when a branch condition already exists.
                    if (int.TryParse(tscboVendor.ComboBox.SelectedValue.ToString(), out vendorID) && vendorID > 0)
                    {
                        if (!string.IsNullOrEmpty(filter)) filter += "AND ";
                        filter = filter + "VendorID = " + vendorID.ToString() + " ";
                    }
                }

                DataTable oItemMastersCopy = null;
                string itemMastersFilter = null;
                string itemMastersFilterID = null;
                if (tstxtCode.Text != null && tstxtCode.Text.Trim().Length > 0)
                {
                    // Selects against a copy, so the shared ItemMasters table is only read here.
                    oItemMastersCopy = m_dsTrackPoint.Tables["ItemMasters"].Copy();
                    // This is a prefix match: the trimmed text is followed by '%'. Item masters
                    // flagged deleted are left out.
                    itemMastersFilter = "Code LIKE '" + SQLHelper.MakeSQLSafeWithWildcards(tstxtCode.Text.Trim()) + "%' AND (IsDeleted = 0 OR IsDeleted IS NULL) ";
                    DataRow[] selectedRows = oItemMastersCopy.Select(itemMastersFilter);

                    // Compare the number of matches against the total number of rows required, see if we should invert the filter
                    string condition = "IN";
                    // Inverts the list when more than half the item masters match, so the IN list
                    // stays short. For example, with 1000 item masters and 800 matches, the filter
                    // lists the 200 others with NOT IN.
                    if (selectedRows.Length > (0.5 * oItemMastersCopy.Rows.Count))
                    {
                        itemMastersFilter = "NOT(" + itemMastersFilter + ")";

                        selectedRows = oItemMastersCopy.Select(itemMastersFilter);
                        condition = "NOT IN";
                    }

                    foreach (DataRow dr in selectedRows)
                    {
                        // The "ItemMasterID IN (" or "ItemMasterID NOT IN (" prefix is added only
                        // once, before the first ID. Every ID after that is followed by a comma.
                        if (itemMastersFilterID == null) itemMastersFilterID += "ItemMasterID " + condition + " (";
                        itemMastersFilterID += Convert.ToString(dr["ID"]) + ",";
                    }

                    if (itemMastersFilterID != null)
                    {
                        // Drops the trailing comma and closes the list. For example, "ItemMasterID
                        // IN (3,7," becomes "ItemMasterID IN (3,7) ".
                        itemMastersFilterID = itemMastersFilterID.Substring(0, itemMastersFilterID.Length - 1) + ") ";
                        if (filter == null) filter += itemMastersFilterID;
                        else filter = filter + "AND " + itemMastersFilterID;
                    }
                    else if (condition == "IN")
                    {
                        // This replaces any branch or vendor filter built above. No rows can pass
                        // it anyway.
                        filter = "1 = 0";  // We didn't find any matches: filter out all rows
                    }
                }
                else
                {
                    if (oItemMastersCopy == null) oItemMastersCopy = m_dsTrackPoint.Tables["ItemMasters"].Copy();

                    // With no code typed, only rows belonging to item masters that are not deleted
                    // are shown.
                    itemMastersFilter = "(IsDeleted = 0 OR IsDeleted IS NULL) ";
                    DataRow[] selectedRows = oItemMastersCopy.Select(itemMastersFilter);

                    // Compare the number of matches against the total number of rows required, see if we should invert the filter
                    string condition = "IN";
                    // Uses the same inversion rule as the code filter. If most item masters are
                    // not deleted, the filter lists the deleted ones with NOT IN instead.
                    if (selectedRows.Length > (0.5 * oItemMastersCopy.Rows.Count))
                    {
                        itemMastersFilter = "NOT(" + itemMastersFilter + ")";

                        selectedRows = oItemMastersCopy.Select(itemMastersFilter);
                        condition = "NOT IN";
                    }

                    foreach (DataRow dr in selectedRows)
                    {
                        if (itemMastersFilterID == null) itemMastersFilterID += "ItemMasterID " + condition + " (";
                        itemMastersFilterID += Convert.ToString(dr["ID"]) + ",";
                    }

                    if (itemMastersFilterID != null)
                    {
                        itemMastersFilterID = itemMastersFilterID.Substring(0, itemMastersFilterID.Length - 1) + ") ";
                        if (filter == null) filter += itemMastersFilterID;
                        else filter = filter + " AND " + itemMastersFilterID;
                    }
                    else if (condition == "IN")
                    {
                        filter = "1 = 0";  // We didn't find any matches: filter out all rows
                    }
                }

                m_bsVendorPartLocations.Filter = filter;
            }
        }

        private void dgvVendorPartLocations_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            // Make sure we had data to work with
            if (e.Exception != null)
            {
                string sColumnName = "Unknown";
                string sRowIdentifier = "Unknown";
                string sBadValue = string.Empty;

                // Get the column name from the column index
                if (dgvVendorPartLocations.Columns.Count >= e.ColumnIndex)
                {
                    sColumnName = dgvVendorPartLocations.Columns[e.ColumnIndex].HeaderText;
                }

                // Get the rows identifier
                if (e.Context != DataGridViewDataErrorContexts.Formatting && dgvVendorPartLocations.Rows.Count >= e.RowIndex && dgvVendorPartLocations.Rows[e.RowIndex].Cells[chVendorPartNumber.Index].FormattedValue != null)
                {
                    sRowIdentifier = dgvVendorPartLocations.Rows[e.RowIndex].Cells[chVendorPartNumber.Index].FormattedValue.ToString();
                }

                // Get the bad value
                if (dgvVendorPartLocations.Rows.Count >= e.RowIndex && dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                {
                    // During formatting the raw value is shown, since the formatted value is what
                    // failed. In other contexts the formatted value is shown.
                    if ((e.Context & DataGridViewDataErrorContexts.Formatting) == DataGridViewDataErrorContexts.Formatting)
                    {
                        sBadValue = dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                    }
                    else sBadValue = dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].FormattedValue.ToString();
                }

                // Add a row to represent the parameters 
                DataRow oNewErrorRow = m_oVendorPartLocationDataErrors.NewRow();
                oNewErrorRow["Identifier"] = sRowIdentifier;
                oNewErrorRow["FieldName"] = sColumnName;
                oNewErrorRow["ErrorMessage"] = "Invalid value" + (sBadValue != string.Empty ? ": " + sBadValue : ".");
                // There is one message per identifier and column. The parent is notified only when
                // a new message is added.
                if (!m_oVendorPartLocationDataErrors.Rows.Contains(new object[] { oNewErrorRow["Identifier"], oNewErrorRow["FieldName"] }))// Don't duplicate messages
                {
                    m_oVendorPartLocationDataErrors.Rows.Add(oNewErrorRow);

                    if (DataErrors != null)
                        DataErrors(m_oVendorPartLocationDataErrors, TrackPointMaintenanceTabs.VendorPartLocations);
                }
            }
        }

        /// <summary>
        /// Occurs before a cell is about to be rendered as a string for display in the grid.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to check for cells with invalid data and mark the offending row/cell, and to format modified rows.
        /// </remarks>
        private void dgvVendorPartLocations_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvVendorPartLocations.Rows[e.RowIndex].IsNewRow)
            {
                // Runs every time a cell is formatted, so error marks stay current as rows are
                // repainted. The new-row placeholder is skipped.
                CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);
                SharedFunctions.FormatModifiedRows(dgvVendorPartLocations, e.RowIndex);
            }
        }

        /// <summary>
        /// Occurs when a cell's value is being validated.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks></remarks>
        private void dgvVendorPartLocations_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!dgvVendorPartLocations.Rows[e.RowIndex].IsNewRow)
            {
                ValidationCancel = false;

                // A missing required value only marks the cell. Only a bad numeric value keeps the
                // user in the cell.
                if (!CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue))
                {
                    // Reject an invalid numeric value
                    if (e.ColumnIndex == chLeadTime.Index || e.ColumnIndex == chBaseCost.Index || e.ColumnIndex == chMaxOrderQuantity.Index || e.ColumnIndex == chMinReorderQuantity.Index || e.ColumnIndex == chFixedReorderQuantity.Index || e.ColumnIndex == chMaxPurchaseOrderCost.Index)
                    {
                        MessageBox.Show("Please enter a properly formatted numeric value", "Maintenance", MessageBoxButtons.OK);
                        e.Cancel = true;
                        // Lets callers see that the last validation was cancelled.
                        ValidationCancel = true;
                    }
                }
            }
        }

        private void dgvVendorPartLocations_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            if (!dgvVendorPartLocations.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell cell = dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                // Records the value before the edit. The same text is passed as both arguments.
                m_oChanges.Add(dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvVendorPartLocations.Columns[e.ColumnIndex].HeaderText, cell.EditedFormattedValue.ToString(), cell.EditedFormattedValue.ToString());
            }

            bool isMinReorderQuantityUnitColumn = (e.ColumnIndex == chMinReorderQuantityUnitID.Index);
            bool isFixedReorderQuantityUnitColumn = (e.ColumnIndex == chFixedReorderQuantityUnitID.Index);
            bool isMaxOrderQuantityUnitColumn = (e.ColumnIndex == chMaxOrderQuantityUnitID.Index);
            bool isBaseCostUnitColumn = (e.ColumnIndex == chBaseCostUnitID.Index);

            if (e.ColumnIndex == chLocation.Index)
            {
                // Allow only locations that have an item location for the item master
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsBranchesFiltered;
                if (dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != null && dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != DBNull.Value)
                {
                    int itemMasterID = Convert.ToInt32(dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value);
                    string filter = "ItemMasterID = " + itemMasterID.ToString();
                    DataRow[] foundRows = m_dsTrackPoint.Tables["ItemLocations"].Select(filter);
                    if (foundRows.Length == 0) filter = "1=0";
                    else
                    {
                        // The list starts with 0, so a row whose BranchID is still 0 keeps a
                        // matching entry. For example, branches 4 and 9 give "BranchID IN
                        // (0,4,9)".
                        filter = "0";
                        for (int i = 0; i < foundRows.Length; i++)
                        {
                            if (filter.Length > 0) filter += ",";
                            filter += foundRows[i]["BranchID"].ToString();
                        }
                    }
                    m_bsBranchesFiltered.Filter = "BranchID IN (" + filter + ")";
                }
            }
            // Allow only vendors that are not deleted
            else if (e.ColumnIndex == chVendor.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsVendorsFiltered;
                // Vendor 0 is kept in the list with the vendors that are not deleted, so a row
                // that has no vendor yet still displays.
                m_bsVendorsFiltered.Filter = "VendorID = 0 OR IsDeleted IS NULL OR IsDeleted = 0";
            }
            else if (isMinReorderQuantityUnitColumn || isFixedReorderQuantityUnitColumn || isMaxOrderQuantityUnitColumn || isBaseCostUnitColumn)
            {
                DataGridViewComboBoxCell oDrvCboCell = (DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex];

                if (isMinReorderQuantityUnitColumn)
                    oDrvCboCell.DataSource = m_bsMinReorderQuantityUnitsFiltered;
                else if (isFixedReorderQuantityUnitColumn)
                    oDrvCboCell.DataSource = m_bsFixedReorderQuantityUnitsFiltered;
                else if (isMaxOrderQuantityUnitColumn)
                    oDrvCboCell.DataSource = m_bsMaxOrderQuantityUnitsFiltered;
                else
                    oDrvCboCell.DataSource = m_bsBaseCostUnitsFiltered;

                // Allow only units of measures for the selected item master, or 0
                int itemMasterID = dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value == DBNull.Value ? 0 : Convert.ToInt32(dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value);
                string itemMasterUnitsFilter = string.Empty;
                DataRow[] itemMasterUnitRows = m_dsTrackPoint.Tables["UnitsOfMeasure"].Select("ItemMasterID = " + itemMasterID.ToString());
                if (itemMasterUnitRows.Length > 0)
                {
                    foreach (DataRow dr in itemMasterUnitRows)
                    {
                        if (itemMasterUnitsFilter != string.Empty) itemMasterUnitsFilter += ",";
                        itemMasterUnitsFilter += dr["UnitID"].ToString();
                    }
                    // The cell is re-enabled here because an earlier edit may have set it to
                    // read-only.
                    oDrvCboCell.ReadOnly = false;
                }
                else
                {
                    // With no units of measure defined for the item master, only unit 0 is offered
                    // and the cell is made read-only.
                    itemMasterUnitsFilter += "0";
                    oDrvCboCell.ReadOnly = true;
                }

                dgvVendorPartLocations.EndEdit();
                if (isMinReorderQuantityUnitColumn)
                    m_bsMinReorderQuantityUnitsFiltered.Filter = "UnitID IN (" + itemMasterUnitsFilter + ") AND Status = 1";
                else if (isFixedReorderQuantityUnitColumn)
                    m_bsFixedReorderQuantityUnitsFiltered.Filter = "UnitID IN (" + itemMasterUnitsFilter + ") AND Status = 1";
                else if (isMaxOrderQuantityUnitColumn)
                    m_bsMaxOrderQuantityUnitsFiltered.Filter = "UnitID IN (" + itemMasterUnitsFilter + ") AND Status = 1";
                else
                    m_bsBaseCostUnitsFiltered.Filter = "UnitID IN (" + itemMasterUnitsFilter + ") AND Status = 1";

                // The base cost unit cannot be edited while the row has a non-blank part
                // instruction.
                if (isBaseCostUnitColumn)
                {
                    DataRowView row = dgvVendorPartLocations.Rows[e.RowIndex].DataBoundItem as DataRowView;
                    if (row != null)
                    {
                        object value = row["BaseCostPartInstruction"];
                        if (value != null && value != DBNull.Value && value.ToString().Trim().Length != 0)
                        {
                            e.Cancel = true;
                        }
                    }
                }
            }
            else if (e.ColumnIndex == chBaseCostPartInstruction.Index)
            {
                DataRowView row = dgvVendorPartLocations.Rows[e.RowIndex].DataBoundItem as DataRowView;
                if (row != null)
                {
                    DataRow itemMasterRow = row.Row.GetParentRow("ItemMastersToVendorPartLocations");
                    object specialOrder = itemMasterRow != null ? itemMasterRow["SpecialOrder"] : DBNull.Value;
                    // The part instruction can be edited only when the parent item master has
                    // SpecialOrder set to true. DBNull counts as not set.
                    if (specialOrder == DBNull.Value || !(bool)specialOrder)
                    {
                        e.Cancel = true;
                    }
                }
            }
        }

        private void dgvVendorPartLocations_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (!dgvVendorPartLocations.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell cell = dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                if (dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != null && dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value != DBNull.Value)
                {
                    // Records the value after the edit, only when the row has an ItemMasterID.
                    m_oChanges.Add(dgvVendorPartLocations.Rows[e.RowIndex].Cells[chItemMasterID.Index].Value.ToString(), dgvVendorPartLocations.Columns[e.ColumnIndex].HeaderText, cell.EditedFormattedValue.ToString(), cell.EditedFormattedValue.ToString());
                }
            }

            // Allow all locations and vendors
            if (e.ColumnIndex == chLocation.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsBranchesUnFiltered;
                m_bsBranchesFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chVendor.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsVendorsUnFiltered;
                m_bsVendorsFiltered.RemoveFilter();
            }
            // Allow all units of measure
            else if (e.ColumnIndex == chMinReorderQuantityUnitID.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsMinReorderQuantityUnitsUnfiltered;
                m_bsMinReorderQuantityUnitsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chMaxOrderQuantityUnitID.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsMaxOrderQuantityUnitsUnfiltered;
                m_bsMaxOrderQuantityUnitsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chFixedReorderQuantityUnitID.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsFixedReorderQuantityUnitsUnfiltered;
                m_bsFixedReorderQuantityUnitsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chBaseCostUnitID.Index)
            {
                ((DataGridViewComboBoxCell)dgvVendorPartLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsBaseCostUnitsUnfiltered;
                m_bsBaseCostUnitsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chBaseCostPartInstruction.Index)
            {
                object value = dgvVendorPartLocations.Rows[e.RowIndex].Cells[chBaseCostPartInstruction.Index].Value;
                if (value != null && value != DBNull.Value)
                {                    
                    // Trims the instruction. If the result is blank, the bound value is stored as
                    // DBNull rather than an empty string.
                    string instruction = value.ToString().Trim();
                    dgvVendorPartLocations.Rows[e.RowIndex].Cells[chBaseCostPartInstruction.Index].Value = instruction;
                    if (instruction.Length == 0)
                    {
                        DataRowView gridRow = dgvVendorPartLocations.Rows[e.RowIndex].DataBoundItem as DataRowView;
                        if (gridRow != null)
                        {
                            gridRow["BaseCostPartInstruction"] = DBNull.Value;
                        }
                    }
                }
            }
        }

        private void dgvVendorPartLocations_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            // There are instances where Validation doesn't catch a value change (such as for Combo boxes, which auto-commit
            // their value change) and some edits happen with direct input in the cell rather than with a value change, but
            // still garauntee a change has happened.
            // If the value changes and we are no longer Validating, set the HasDataChanged flag.
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0 && dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
            {
                // Combo box and check box cells commit as soon as they change, so a change made
                // while in edit mode is counted. Text cells are counted only after their edit
                // ends.
                DataGridViewCell changedCell = dgvVendorPartLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                if (changedCell.GetType() == typeof(DataGridViewComboBoxCell) || changedCell.GetType() == typeof(DataGridViewCheckBoxCell))
                {
                    if (changedCell.IsInEditMode)
                    {
                        SharedFunctions.UpdateDataGridRowChanged(dgvVendorPartLocations);
                    }
                }
                else if (changedCell.GetType() == typeof(DataGridViewTextBoxCell) && !changedCell.IsInEditMode)
                {
                    SharedFunctions.UpdateDataGridRowChanged(dgvVendorPartLocations);
                }
            }
        }
        #endregion

        public bool ValidationCancel { get; set; }

        public InventoryChangeList ChangeList
        {
            get { return m_oChanges; }
            set { this.m_oChanges = value; }
        }

        #region " ITEM LOCATIONS EVENT-HANDLING METHODS "

        /// <summary>
        /// Occurs when a new DataRow needs to be created for the table.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to initialize a new [VendorPartLocations] row with default values, using the current
        /// item master and the selected location and vendor filters.
        /// </remarks>
        private void VendorPartLocationsControl_TableNewRow(object sender, DataTableNewRowEventArgs e)
        {
            CurrencyManager vendorPartManager = m_bsVendorPartLocations.CurrencyManager;

            // Get the id and reference it when we initilize a new row.
            if (vendorPartManager.Position >= 0 && m_bFilterByItemMaster)
            {
                // When filtering by item master, a new row takes its ItemMasterID from the current
                // row of the parent binding source.
                e.Row[chItemMasterID.DataPropertyName] = ((DataRowView)(vendorPartManager.Current)).Row[chItemMasterID.DataPropertyName];
            }

            int filterBranchID = 0;
            int filterVendorID = -1;

            if (tscboLocation.ComboBox.SelectedValue != null)
            {
                int.TryParse(tscboLocation.ComboBox.SelectedValue.ToString(), out filterBranchID);
            }
            if (tscboVendor.ComboBox.SelectedValue != null)
            {
                int.TryParse(tscboVendor.ComboBox.SelectedValue.ToString(), out filterVendorID);
            }
            // New rows get the branch and vendor currently selected in the filter drop-downs.
            // Branch defaults to 0. Vendor stays at -1 only when no vendor is selected; if the
            // selected value fails to parse, TryParse sets it to 0.
            e.Row[chLocation.DataPropertyName] = filterBranchID;
            e.Row[chVendor.DataPropertyName] = filterVendorID;
            e.Row[chVendorPartNumber.DataPropertyName] = "";
            e.Row[chLeadTime.DataPropertyName] = 0;
            e.Row[chBaseCost.DataPropertyName] = 0;
            e.Row[chPartDescription.DataPropertyName] = "";
            // New rows start with no purchase order grouping. Lead time and base cost start at 0,
            // and the text fields start empty.
            e.Row[chPurchaseOrderGroupingMethod.DataPropertyName] = PurchaseOrderGroupingMethod.NoGrouping;
        }
        #endregion

        #region " ITEM-FILTER-RELATED EVENT-HANDLING METHODS "
        /// <summary>
        /// Occurs when the selected INDEX value of the location filter drop-down changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to filter the grid to display only rows that match the location selected.
        /// </remarks>
        private void tscboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetVendorPartLocationFilters();
        }

        /// <summary>
        /// Occurs when the selected INDEX value of the vendor filter drop-down changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to filter the grid to display only rows that match the vendor selected.
        /// </remarks>
        private void tscboVendor_SelectedIndexChanged(object sender, EventArgs e)
        {
            SetVendorPartLocationFilters();
        }

        /// <summary>
        /// Occurs when the text property value of the code filter changes.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to filter the grid to display only rows whose item master code
        /// begins with the value contained in the code filter textbox.
        /// </remarks>
        private void tstxtCode_TextChanged(object sender, EventArgs e)
        {
            SetVendorPartLocationFilters();
        }

        #endregion

        #region " MENU EVENT-HANDLING METHODS "
        /// <summary>
        /// Occurs on the ItemLocation menu "Copy" item click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to copy the selected rows to the clipboard.
        /// </remarks>
        private void tsbtnCopyItemLocation_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        /// <summary>
        /// Occurs on the ItemLocation menu "Paste" item click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to paste rows from the clipboard into the grid.
        /// </remarks>
        private void tsbtnPasteItemLocation_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        /// <summary>
        /// Occurs on the ItemLocation menu "Select All" item click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to select all rows in the grid.
        /// </remarks>
        private void tsbtnSelectAllItemLocation_Click(object sender, EventArgs e)
        {
            SelectAll();
        }

        /// <summary>
        /// Occurs on the ItemLocation context menu "Copy" item click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to copy the selected rows to the clipboard.
        /// </remarks>
        private void tsmnuCopy_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        /// <summary>
        /// Occurs on the ItemLocation context menu "Paste" item click.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        /// <remarks>
        /// This event is used to paste rows from the clipboard into the grid.
        /// </remarks>
        private void tsmnuPaste_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }
        #endregion

        #region _BINDING SOURCE EVENTS 

        private void m_bsVendorPartLocations_CurrentChanged(object sender, EventArgs e)
        {
            if (m_bsVendorPartLocations.Current != null)
            {
                DataRowView dataRowView = m_bsVendorPartLocations.Current as DataRowView;
                if (dataRowView != null && dataRowView.Row["ItemMasterID"] != DBNull.Value)
                {
                    // NOTE: BaseCostPartInstruction values and data errors need updating
                    // only on an ItemMasterID switch

                    int itemMasterID = Convert.ToInt32(dataRowView.Row["ItemMasterID"]);
                    // The first current row only records its item master. Nothing is cleared.
                    if (!m_iCurrentItemMasterID.HasValue)
                    {
                        m_iCurrentItemMasterID = itemMasterID;
                    }

                    if (m_iCurrentItemMasterID != itemMasterID)
                    {
                        string filter = "ID = " + Convert.ToString(itemMasterID) + " AND (SpecialOrder IS NULL OR SpecialOrder = 1)";

                        // If the item master is not flagged as a 'special order' item,
                        // clear the 'Base Cost Part Instruction' from all the child vendor parts
                        if (m_dsTrackPoint.Tables["ItemMasters"].Select(filter).Length == 0)
                        {
                            DataRow itemMasterRow = dataRowView.Row.GetParentRow("ItemMastersToVendorPartLocations");
                            DataRow[] childRows = itemMasterRow.GetChildRows("ItemMastersToVendorPartLocations");
                            for (int i = 0; i < childRows.Length; i++)
                            {
                                DataRow row = childRows[i];
                                object value = row["BaseCostPartInstruction"];
                                if (value != DBNull.Value)
                                {
                                    row["BaseCostPartInstruction"] = DBNull.Value;
                                }
                            }
                        }

                        m_iCurrentItemMasterID = itemMasterID;
                        // Data errors belong to one item master, so they are cleared and the
                        // parent is notified on each switch.
                        m_oVendorPartLocationDataErrors.Clear();

                        if (DataErrors != null) DataErrors(m_oVendorPartLocationDataErrors, TrackPointMaintenanceTabs.VendorPartLocations);
                    }
                }
            }
        }
        #endregion

        protected override void Dispose(bool disposing)
        {
            // Detaches the text handler before disposing, so disposing the box cannot raise a
            // filter update on a control being torn down.
            if (tstxtCode != null)
            {
                tstxtCode.TextChanged -= new System.EventHandler(this.tstxtCode_TextChanged);
                tstxtCode.Dispose();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region _VARIABLES 
        /// <summary>
        /// A reference to the TrackPoint dataset containing the vendor part locations to edit.
        /// </summary>
        /// <remarks></remarks>
        private DataSet m_dsTrackPoint;

        /// <summary>
        /// A reference to the 'VendorPartLocations' BindingSource.
        /// </summary>
        /// <remarks></remarks>
        private BindingSource m_bsVendorPartLocations;

        /// <summary>
        /// A reference to the unfiltered 'Branches' BindingSource.
        /// </summary>
        /// <remarks></remarks>
        private BindingSource m_bsBranchesUnFiltered;

        /// <summary>
        /// A reference to the filtered 'Branches' BindingSource.
        /// </summary>
        /// <remarks></remarks>
        private BindingSource m_bsBranchesFiltered;

        /// <summary>
        /// A reference to the unfiltered 'Vendors' BindingSource.
        /// </summary>
        /// <remarks></remarks>
        private BindingSource m_bsVendorsUnFiltered;

        /// <summary>
        /// A reference to the filtered 'Vendors' BindingSource.
        /// </summary>
        /// <remarks></remarks>
        private BindingSource m_bsVendorsFiltered;

        private BindingSource m_bsMaxOrderQuantityUnitsUnfiltered;
        private BindingSource m_bsMaxOrderQuantityUnitsFiltered;
        private BindingSource m_bsMinReorderQuantityUnitsUnfiltered;
        private BindingSource m_bsMinReorderQuantityUnitsFiltered;
        private BindingSource m_bsFixedReorderQuantityUnitsUnfiltered;
        private BindingSource m_bsFixedReorderQuantityUnitsFiltered;
        private BindingSource m_bsBaseCostUnitsFiltered;
        private BindingSource m_bsBaseCostUnitsUnfiltered;

        private int? m_iCurrentItemMasterID;

        /// <summary>
        /// A collection of vendor part location data errors encountered in the grid.
        /// </summary>
        /// <remarks></remarks>
        private DataTable m_oVendorPartLocationDataErrors;

        // For Filtering Parts By Item Masters
        public bool m_bFilterByItemMaster;

        // Set while initializing so the filters are not applied yet
        private bool m_bIsLoading;

        public InventoryChangeList m_oChanges;

        /// <summary>
        /// An event that is used to report errors to the parent control.
        /// </summary>
        /// <remarks></remarks>
        public event DataErrorHandler DataErrors;

        #endregion
    }
}
