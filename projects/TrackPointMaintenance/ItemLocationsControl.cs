/*
 * Edits the rows of the dataset's ItemLocations table in a grid, either as a child list of the
 * current item master (bound through the ItemMastersToItemLocations relation) or as a standalone
 * list with location, code and show-deleted filters. Initialize must run first: it stores the
 * dataset and configuration and builds the binding sources, lookup lists and column setup that
 * every handler reads. While a combo cell is edited, CellBeginEdit moves that cell onto a narrowed
 * BindingSource and CellEndEdit moves it back and clears the filter. CellFormatting and
 * CellValidating share CheckColumnValues for error text, and grid DataError events collect in an
 * error table that is reported through the DataErrors event.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.InventoryManager;
using ZALDETIA.SchedulerNET;

namespace TrackPointMaintenance
{
    // Delegate definition for all the DataError events
    public delegate void DataErrorHandler(DataTable tblErrors, TrackPointMaintenanceTabs maintenanceTab);

    public partial class ItemLocationsControl : UserControl
    {
        #region Private Members...

        // State Variables...
        bool m_IsLoading;

        //Binding Sources...
        private DataSet m_dsTrackPoint;
        /// <summary>
        /// The BindingSource the grid is bound to. Its DataSource is either the caller's
        /// item-master BindingSource with a relation DataMember, or a DataView over ItemLocations;
        /// ApplyCurrentFilters writes its Filter, and Initialize calls it only in the second case.
        /// </summary>
        BindingSource m_bsItemLocations;
        /// <summary>
        /// Lookup list for the Code combo column. It is created only while that column is still in
        /// the grid, so it stays null in the filter-by-item-master mode, which is why every use
        /// checks for null first.
        /// </summary>
        private BindingSource _bsItemMastersForColumn;
        /// <summary>
        /// Each lookup has a pair of sources over separate DataViews of the same table: the
        /// unfiltered one is the column's shared list so every row can display its stored value,
        /// and the filtered one is given to a single cell only while that cell is being edited.
        /// </summary>
        BindingSource m_bsDefaultVendorsUnfiltered;
        BindingSource m_bsDefaultVendorsFiltered;
        /// <summary>
        /// Branch lists for the Location column, paired in the same unfiltered and filtered way.
        /// </summary>
        BindingSource m_bsLocationUnfiltered;
        BindingSource m_bsLocationFiltered;
        /// <summary>
        /// Branch lists for the Source Location column; both stay null unless the configuration
        /// enables InventoryTransferRequest.
        /// </summary>
        BindingSource m_bsSourceLocationUnfiltered;
        BindingSource m_bsSourceLocationFiltered;
        /// <summary>
        /// Sub-location lists shared by both the source and the target sub-location columns; like
        /// the source location pair, they are created only when InventoryTransferRequest is
        /// enabled.
        /// </summary>
        BindingSource m_bsBranchSubLocationsUnfiltered;
        BindingSource m_bsBranchSubLocationsFiltered;
        /// <summary>
        /// Unit lists for the reorder point UoM column; the filtered one is narrowed to the row's
        /// item master units during an edit.
        /// </summary>
        BindingSource m_bsReorderPointUnitsUnfiltered;
        BindingSource m_bsReorderPointUnitsFiltered;
        /// <summary>
        /// Read by SetupItemLocationsGrid and CheckColumnValues for the InventoryTransferRequest
        /// switch, so Initialize must receive a non-null configuration before the grid setup
        /// dereferences it.
        /// </summary>
        SchedulerConfiguration m_oSchedulerConfiguration;

        /// <summary>
        /// Icon handed to the error viewer dialog as its window icon.
        /// </summary>
        System.Drawing.Icon m_oAppIcon;

        /// <summary>
        /// Collected grid data errors with Identifier, FieldName and ErrorMessage columns;
        /// Rows.Contains is called with two values, so the table's key is the pair of Identifier
        /// and FieldName.
        /// </summary>
        private DataTable m_oItemLocationDataErrors;

        /// <summary>
        /// Item master ID last seen by m_bsItemLocations_CurrentChanged; null until the first
        /// current row with an ItemMasterID arrives, and used to detect a switch to another item
        /// master.
        /// </summary>
        private int? m_iCurrentItemMasterID;
        #endregion Private Members...

        #region Public Members...

        /// <summary>
        /// True when the grid shows only the locations of the current item master; it decides which
        /// columns, filters, defaults and one-default-location rule apply.
        /// </summary>
        public bool m_FilterByItemMaster;
        /// <summary>
        /// Change log filled by CellBeginEdit and CellEndEdit; Initialize replaces it with a new
        /// list at its end.
        /// </summary>
        public InventoryChangeList m_oChanges;
        #endregion Public Members...

        /// <summary>
        /// Raised with the whole error table each time a new error row is added, and again with the
        /// emptied table when the item master changes.
        /// </summary>
        public event DataErrorHandler DataErrors;

        #region Public Methods...

        // Constructor...
        public ItemLocationsControl()
        {
            // Builds only the designer layout; the grid has no data, lookups or filters until
            // Initialize is called.
            InitializeComponent();
        }

        /// <summary>
        /// Binds the grid in one of two modes: with filterByItemMaster, bsItemMasters plus the
        /// relation supply the rows of the current item master; otherwise a DataView over the
        /// dataset's ItemLocations table supplies all rows, filtered by the toolbar controls.
        /// </summary>
        public void Initialize(DataSet dsTrackPoint, BindingSource bsItemMasters, bool filterByItemMaster,
                               SchedulerConfiguration oConfig)
        {
            // The loading flag makes ApplyCurrentFilters return at once, so events raised while
            // sources are bound (such as the filter combo changing selection) do not filter a
            // half-built grid.
            m_IsLoading = true;
            m_dsTrackPoint = dsTrackPoint;

            m_oSchedulerConfiguration = oConfig;
            // Without this, binding would add a column for every table field next to the designer
            // columns.
            dgvItemLocations.AutoGenerateColumns = false;

            m_bsItemLocations = new BindingSource();
            // A fresh error table per Initialize, so errors from an earlier binding are not kept.
            m_oItemLocationDataErrors = SharedFunctions.CreateErrorDataTable();

            m_FilterByItemMaster = filterByItemMaster;

            if (filterByItemMaster)
            {
                // Filter the control by the Item Master binding source. Hide some UI related to that by itself filter.
                m_bsItemLocations.DataSource = bsItemMasters;
                // The CurrentChanged hook exists only in this mode; it clears the collected errors
                // when the user moves to another item master.
                m_bsItemLocations.CurrentChanged += m_bsItemLocations_CurrentChanged;
                // DataMember is set after DataSource so the relation name is resolved against the
                // item-master list, making this a child list of the current item master's
                // locations.
                m_bsItemLocations.DataMember = "ItemMastersToItemLocations";
                tsContainerMain.TopToolStripPanelVisible = false; // Hide the filters toolStrip.
                // The Code column is removed because every row here belongs to the same item
                // master; later code tests Columns.Contains on it to know which mode's columns are
                // present.
                if (dgvItemLocations.Columns.Contains(chItemLocationItemMasterCode))
                {
                    dgvItemLocations.Columns.Remove(chItemLocationItemMasterCode);
                }
            }
            else
            {
                // Do not filter by Item Master, get error tracking that is specific to ItemLocations...
                m_bsItemLocations.DataSource = new DataView(m_dsTrackPoint.Tables["ItemLocations"]);
                // Only the standalone mode gets the location filter combo bound, since the filter
                // toolbar is hidden in the other mode.
                SetupFilters();
                // The context menu carries the Ctrl+C and Ctrl+V shortcuts for copy and paste, and
                // is attached only in the standalone mode.
                this.ContextMenuStrip = cmsItemLocations;
            }

            dgvItemLocations.DataSource = m_bsItemLocations;
            // Column lookups are set up after the grid has its DataSource.
            SetupItemLocationsGrid();

            // The handler is attached to the table itself, so it runs for every new ItemLocations
            // DataRow, however it is created; Dispose detaches it because the dataset can outlive
            // the control.
            m_dsTrackPoint.Tables["ItemLocations"].TableNewRow += ItemLocationsControl_TableNewRow;

            // Cleared before ApplyCurrentFilters, which would otherwise do nothing.
            m_IsLoading = false;

            //Setup the data filters based on the local using parameters
            if (!filterByItemMaster)
            {
                // Applies the default filters once, which hides locations of deleted item masters
                // while Show Deleted is unchecked.
                ApplyCurrentFilters();
            }

            m_oChanges = new InventoryChangeList();
        }

        /// <summary>
        /// Validate validates the focused control, EndEdit pushes the grid cell's edit into the
        /// bound row, and EndCurrentEdit on the grid's currency manager ends the pending row edit
        /// in the DataView. ApplyCurrentFilters calls this before refiltering so an edit in
        /// progress is not lost when its row leaves the view.
        /// </summary>
        public void CommitCurrentChanges()
        {
            Validate();
            dgvItemLocations.EndEdit();

            // The grid's DataSource is null until Initialize binds it, and the BindingContext
            // lookup needs a data source.
            if (dgvItemLocations != null && dgvItemLocations.DataSource != null)
                dgvItemLocations.BindingContext[dgvItemLocations.DataSource, dgvItemLocations.DataMember].EndCurrentEdit();
        }

        public void CopySelected()
        {
            // Copy is handed to SharedFunctions with the grid as its only argument.
            SharedFunctions.CopyFromDataGrid(dgvItemLocations);
        }

        public void PasteToGrid()
        {
            // Paste is handed to SharedFunctions with both the grid and the dataset's
            // ItemLocations table.
            SharedFunctions.PasteToDataGrid(dgvItemLocations, m_dsTrackPoint.Tables["ItemLocations"]);
        }

        public void SelectAll()
        {
            // Selects every cell of the grid, which is what the Copy button then works on.
            dgvItemLocations.SelectAll();
        }

        /// <summary>
        /// Set true by CellValidating when it rejects a numeric cell and reset false at the start
        /// of each validation of an existing row, so callers can read it after committing to see
        /// whether the last validation was cancelled.
        /// </summary>
        public bool ValidationCancel { get; set; }

        /// <summary>
        /// Exposes the change log; a list set here before Initialize is replaced by the one
        /// Initialize creates.
        /// </summary>
        public InventoryChangeList ChangeList
        {
            get
            {
                return m_oChanges;
            }
            set
            {
                m_oChanges = value;
            }
        }


        #endregion Public Methods...


        #region Private Methods...

        /// <summary>
        /// The location filter combo gets its own DataView over Branches, so filtering the grid's
        /// lookup lists never changes it. Its values are BranchIDs, and ApplyCurrentFilters treats
        /// a selected value of 0 as no location filter.
        /// </summary>
        private void SetupFilters()
        {
            BindingSource bs = new BindingSource();
            bs.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);
            tscboLocation.ComboBox.DataSource = bs;
            tscboLocation.ComboBox.DisplayMember = "Name";
            tscboLocation.ComboBox.ValueMember = "BranchID";
            tscboLocation.ComboBox.MaxDropDownItems = 15;
        }

        /// <summary>
        /// Builds one RowFilter expression for m_bsItemLocations from the location combo, the code
        /// text and the Show Deleted button, and does nothing while loading. The code and deleted
        /// tests are run against a copy of ItemMasters and then turned into an ItemMasterID list,
        /// so the locations view is filtered only by BranchID and ItemMasterID.
        /// </summary>
        public void ApplyCurrentFilters()
        {
            // Applies the current filter(s) (from the local filtering toolstrip) to th local BindingSource (m_bsItemLocations).

            if (!m_IsLoading)
            {
                // Pending edits are committed before the filter changes, because the edited row
                // may drop out of the view.
                CommitCurrentChanges();

                // The filter starts as null; += on a null string appends to an empty string, so
                // the first condition needs no special case, and a null filter at the end removes
                // any row filter.
                string filter = null;

                // Apply Filter for Location (if one is selected)
                if (tscboLocation.ComboBox.SelectedValue != null && Convert.ToInt32(tscboLocation.ComboBox.SelectedValue) != 0)
                {
                    filter += "BranchID = " + tscboLocation.ComboBox.SelectedValue.ToString();
                }

                // Get ItemMasters data from local dataset, assuming it's not empty
                DataTable tblItemMasters = null;
                string idIn = null;
                string filterItemMasters = null;

                // For the Code filter we will handle filtering in the ItemMasters table and then use that table to have
                // the resulting ItemLocations dataview filter in the allowed ItemMasterIDs.
                if (tstxtCode.Text.Trim().Length > 0)
                {
                    // The code and deleted conditions are evaluated with DataTable.Select on a
                    // copy of the ItemMasters table.
                    tblItemMasters = m_dsTrackPoint.Tables["ItemMasters"].Copy();
                    // A prefix match: typing ABC yields Code LIKE 'ABC%', with the trimmed text
                    // passed through SQLHelper.MakeSQLSafeWithWildcards before it is quoted.
                    filterItemMasters = "Code LIKE '" + SQLHelper.MakeSQLSafeWithWildcards(tstxtCode.Text.Trim()) + "%'";
                    
                    // Now; if we are supposed to filter out the deleted ones, make sure to include that filter.
                    if (!tsbtnShowDeleted.Checked)
                        filterItemMasters += " AND (IsDeleted = 0 OR IsDeleted IS NULL) ";

                    // Keeps the Code column's lookup list consistent with the grid.
                    if (_bsItemMastersForColumn != null)
                        _bsItemMastersForColumn.Filter = tsbtnShowDeleted.Checked ? "" : "(IsDeleted = 0 OR IsDeleted IS NULL)";

                    var rows = tblItemMasters.Select(filterItemMasters);
                    string operatorIN = "IN";

                    // If the results of this filter string is more than 50% then do a NOT in and select the opposite rows for matches.
                    if (rows.Length > tblItemMasters.Rows.Count * .5)
                    {
                        filterItemMasters = "NOT(" + filterItemMasters + ")";
                        rows = tblItemMasters.Select(filterItemMasters);
                        operatorIN = "NOT IN";
                    }
                    // The first row adds the prefix, each row adds its ID and a comma, giving for
                    // example "ItemMasterID IN (3,8,12,".
                    foreach (DataRow row in rows)
                    {
                        if (idIn == null)
                            idIn += "ItemMasterID " + operatorIN + " (";

                        idIn += Convert.ToString(row["ID"]) + ",";
                    }
                    if (idIn != null)
                    {
                        // The trailing comma is replaced by the closing parenthesis, giving
                        // "ItemMasterID IN (3,8,12) "; with a location selected the result is
                        // "BranchID = 7 AND ItemMasterID IN (3,8,12) ".
                        idIn = idIn.Substring(0, idIn.Length - 1) + ") ";
                        if (filter == null)
                            filter += idIn;
                        else
                            filter += " AND " + idIn;
                    }
                    else if (operatorIN == "IN") // If the rows and idIn are both null, then there are no matching rows in ItemLocations so set the filter to 1 = 0.
                    {
                        filter = "1 = 0";
                    }
                }
                else if (!tsbtnShowDeleted.Checked)
                {
                    if (tblItemMasters == null)
                        tblItemMasters = m_dsTrackPoint.Tables["ItemMasters"].Copy();

                    filterItemMasters = "(IsDeleted = 0 OR IsDeleted IS NULL) ";
                    var rows = tblItemMasters.Select(filterItemMasters);
                    string operatorIN = "IN";

                    // If the results of this filter string is more than 50% then do a NOT in and select the opposite rows for matches.
                    if (rows.Length > tblItemMasters.Rows.Count * .5)
                    {
                        filterItemMasters = "NOT(" + filterItemMasters + ")";
                        rows = tblItemMasters.Select(filterItemMasters);
                        operatorIN = "NOT IN";
                    }
                    foreach (DataRow row in rows)
                    {
                        if (idIn == null)
                            idIn += "ItemMasterID " + operatorIN + " (";

                        idIn += Convert.ToString(row["ID"]) + ",";
                    }
                    if (idIn != null)
                    {
                        idIn = idIn.Substring(0, idIn.Length - 1) + ") ";
                        if (filter == null)
                            filter += idIn;
                        else
                            filter += " AND " + idIn;
                    }
                    else if (operatorIN == "IN") // If the rows and idIn are both null, then there are no matching rows in ItemLocations so set the filter to 1 = 0.
                    {
                        filter = "1 = 0";
                    }

                    // The Code lookup hides deleted item masters to match the grid.
                    if (_bsItemMastersForColumn != null)
                        _bsItemMastersForColumn.Filter = "(IsDeleted = 0 OR IsDeleted IS NULL)";
                }
                else
                {
                    // Show Deleted is checked, so we're not filtering out the deleted items.
                    if (_bsItemMastersForColumn != null)
                        _bsItemMastersForColumn.Filter = "";
                }

                // Final Applying of real filter string.
                m_bsItemLocations.Filter = filter;

            }
        }

        /// <summary>
        /// Binds each combo column to its unfiltered list and builds a second source over a
        /// separate DataView for CellBeginEdit to narrow, so a narrowed edit list never hides the
        /// values other rows display. Transfer-request columns are bound only when
        /// InventoryTransferRequest is on and are hidden otherwise, and the stock quantity columns
        /// are made read-only.
        /// </summary>
        private void SetupItemLocationsGrid()
        {
            // Branches...
            m_bsLocationFiltered = new BindingSource();
            m_bsLocationFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);

            //create container to hold dataview ,this because the data view will be filtered when is necesary
            m_bsLocationUnfiltered = new BindingSource();
            m_bsLocationUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);

            // The column list is unfiltered so every row's stored BranchID finds a display name; a
            // combo value missing from its list makes the grid raise DataError.
            chLocation.DataSource = m_bsLocationUnfiltered;
            chLocation.DisplayMember = "Name";
            chLocation.ValueMember = "BranchID";
            chLocation.MaxDropDownItems = 15;

            // Default Vendor
            m_bsDefaultVendorsUnfiltered = new BindingSource();
            m_bsDefaultVendorsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Vendors"]);

            m_bsDefaultVendorsFiltered = new BindingSource();
            m_bsDefaultVendorsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Vendors"]);

            chILDefaultVendorID.DataSource = m_bsDefaultVendorsUnfiltered;
            chILDefaultVendorID.DisplayMember = "Name";
            chILDefaultVendorID.ValueMember = "VendorID";
            // A null vendor shows as an empty cell.
            chILDefaultVendorID.DefaultCellStyle.NullValue = null;
            

            // Reorder Point UOM
            m_bsReorderPointUnitsUnfiltered = new BindingSource();
            m_bsReorderPointUnitsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);

            m_bsReorderPointUnitsFiltered = new BindingSource();
            m_bsReorderPointUnitsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["UnitsOfMeasure"]);

            chILReorderPointUnitID.DataSource = m_bsReorderPointUnitsUnfiltered;
            chILReorderPointUnitID.DisplayMember = "UnitName";
            chILReorderPointUnitID.ValueMember = "UnitID";
           
            // Only this branch creates the source location and sub-location sources; in the else
            // branch those fields stay null.
            if (m_oSchedulerConfiguration.InventoryTransferRequest)
            {
                // Request Methods...
                DataTable tblInventoryRequestMethods = SharedFunctions.ConvertEnumIntoDataTable(typeof(InventoryRequestMethods),
                                                                                                "TypeName", "TypeValue",
                                                                                                false);
                chInventoryRequestMethod.DataSource = tblInventoryRequestMethods;
                chInventoryRequestMethod.DisplayMember = "TypeName";
                chInventoryRequestMethod.ValueMember = "TypeValue";

                // Request Triggers...
                DataTable tblInventoryRequestTriggers = SharedFunctions.ConvertEnumIntoDataTable(typeof(InventoryRequestTrigger),
                                                                                                 "TypeName", "TypeValue",
                                                                                                 false);
                chRequestTrigger.DataSource = tblInventoryRequestTriggers;
                chRequestTrigger.DisplayMember = "TypeName";
                chRequestTrigger.ValueMember = "TypeValue";

                // Request Source Branch...
                m_bsSourceLocationFiltered = new BindingSource();
                m_bsSourceLocationFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);

                //create container to hold dataview ,this because the data view will be filtered when is necesary
                m_bsSourceLocationUnfiltered = new BindingSource();
                m_bsSourceLocationUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Branches"]);

                chSourceLocation.DataSource = m_bsSourceLocationUnfiltered;
                chSourceLocation.DisplayMember = "Name";
                chSourceLocation.ValueMember = "BranchID";

                // Source and Target Branch SubLocations...
                m_bsBranchSubLocationsFiltered = new BindingSource();
                m_bsBranchSubLocationsFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["BranchSubLocations"]);

                //create container to hold dataview ,this because the data view will be filtered when is necesary
                m_bsBranchSubLocationsUnfiltered = new BindingSource();
                m_bsBranchSubLocationsUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["BranchSubLocations"]);

                // Source and target sub-location columns share one unfiltered and one filtered
                // source; only one cell is edited at a time, so the filter set in CellBeginEdit
                // always belongs to the cell being edited.
                chSourceSubLocation.DataSource = m_bsBranchSubLocationsUnfiltered;
                chTargetSubLocation.DataSource = m_bsBranchSubLocationsUnfiltered;

                chSourceSubLocation.DisplayMember = "Name";
                chTargetSubLocation.DisplayMember = "Name";
                chSourceSubLocation.ValueMember = "ID";
                chTargetSubLocation.ValueMember = "ID";
            }
            else
            {
                // Hide the columns/controls related to transfer requests; the feature isn't being used.
                chInventoryRequestMethod.Visible = false;
                chRequestTrigger.Visible = false;
                chSourceLocation.Visible = false;
                chSourceSubLocation.Visible = false;
                chTargetSubLocation.Visible = false;
                chReplenishAmount.Visible = false;
                chKanBanMaxQty.Visible = false;
                chKanBanMinQty.Visible = false;
                chAutoReleaseIR.Visible = false;
            }

            // ItemCode Column...
            if (dgvItemLocations.Columns.Contains(chItemLocationItemMasterCode))
            {
                _bsItemMastersForColumn = new BindingSource();
                _bsItemMastersForColumn.DataSource = new DataView(m_dsTrackPoint.Tables["ItemMasters"]);
                chItemLocationItemMasterCode.DataSource = _bsItemMastersForColumn;
                // Deleted item masters are left out of the Code list by default, matching the
                // default of ApplyCurrentFilters.
                _bsItemMastersForColumn.Filter = "(IsDeleted = 0 OR IsDeleted IS NULL)";
                chItemLocationItemMasterCode.DisplayMember = "Code";
                chItemLocationItemMasterCode.ValueMember = "ID";
            }

            // The columns are looked up by their designer Name strings; these stock quantities can
            // be shown but not typed in.
            dgvItemLocations.Columns["chILAvailableQuantity"].ReadOnly = true;
            dgvItemLocations.Columns["chOnHandQuantity"].ReadOnly = true;
            dgvItemLocations.Columns["chILWIPQuantity"].ReadOnly = true;
            dgvItemLocations.Columns["chILCommitedQuantity"].ReadOnly = true;
            dgvItemLocations.Columns["chILOrderedQuantity"].ReadOnly = true;
            dgvItemLocations.Columns["chILScrapQty"].ReadOnly = true;
        }

        /// <summary>
        /// Checks one value for one column, writes the message into the cell's ErrorText (an empty
        /// message clears it), and returns false when a message was produced. Columns not listed
        /// here produce no message, so the call only refreshes the row error text. Callers pass the
        /// raw value from CellFormatting or the formatted value from CellValidating.
        /// </summary>
        private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
        {
            bool isValid = true;
            string errorMessage = "";
            decimal decValue = 0;

            // Duplicate check: counts this item master's ItemLocations rows whose BranchID equals
            // the row's branch. The count includes the row itself, so a count above 1 is a
            // duplicate; for item 5 with two rows at branch 2 the count is 2, the message is set
            // and the cell goes back to 0. Branch 0 is never reported as a duplicate.
            if (iColumnIndex == chLocation.Index)
            {
                if (dgvItemLocations.Rows[iRowIndex].Cells[chItemLocationItemMasterID.Index].Value != null &&
                    dgvItemLocations.Rows[iRowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                {
                    int itemMasterId =
                        Convert.ToInt32(dgvItemLocations.Rows[iRowIndex].Cells[chItemLocationItemMasterID.Index].Value);
                    int locationId = 0;

                    if (dgvItemLocations.Rows[iRowIndex].Cells[chLocation.Index].Value != null &&
                        dgvItemLocations.Rows[iRowIndex].Cells[chLocation.Index].Value != DBNull.Value)
                    {
                        locationId =
                            Convert.ToInt32(dgvItemLocations.Rows[iRowIndex].Cells[chLocation.Index].Value);
                    }

                    DataRow[] rowsFound = m_dsTrackPoint.Tables["ItemLocations"].Select("ItemMasterID = " +
                                                                                        itemMasterId);

                    int count = 0;
                    if (rowsFound.Length != 0)
                    {
                        for (int i = 0; i < rowsFound.Length; i++)
                        {
                            // The cast expects every row of that item master to hold a non-null
                            // int BranchID.
                            if ((int)rowsFound[i]["BranchID"] == locationId)
                            {
                                count++;
                            }
                        }
                    }

                    if (count > 1 && locationId != 0)
                    {
                        errorMessage = "The entered branch has already been selected for this ItemMaster, Please choose another";
                        // 0 is the no-location value that TableNewRow also gives new rows.
                        dgvItemLocations.Rows[iRowIndex].Cells[chLocation.Index].Value = 0;
                    }
                }
                // The required test runs after the duplicate test and overwrites its message; it
                // looks only at the text of the value passed in, so a value of 0 passes it.
                if (oValue == null || oValue.ToString().Trim().Length == 0)
                {
                    errorMessage = string.Format("The {0} is required", "location");
                }
            }

            // The numeric columns share one rule: null, DBNull or empty text is allowed, and any
            // other text must pass SharedFunctions.IsDecimalGreaterThanOrEqualTo0, so 2.5 passes
            // and -1 or abc gets the message.
            if (iColumnIndex == chILReorderPoint.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "reorder point");
                }
            }
            else if (iColumnIndex == chILUsagePerWeek.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "usage per week");
                }
            }
            else if (iColumnIndex == chReplenishAmount.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "replenish amount");
                }
            }
            else if (iColumnIndex == chKanBanMaxQty.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "KanBan max quantity");
                }
            }
            else if (iColumnIndex == chKanBanMinQty.Index)
            {
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "KanBan min quantity");
                }
            }
            else if (iColumnIndex == chSourceLocation.Index)
            {
                // A source location is required only when the transfer-request feature is on and
                // the row's request method is Transfer.
                if (m_oSchedulerConfiguration.InventoryTransferRequest)
                {
                    if (dgvItemLocations.Rows[iRowIndex].Cells[chInventoryRequestMethod.Index].Value != null &&
                        dgvItemLocations.Rows[iRowIndex].Cells[chInventoryRequestMethod.Index].Value != DBNull.Value &&
                        (InventoryRequestMethods)dgvItemLocations.Rows[iRowIndex].Cells[chInventoryRequestMethod.Index].Value ==
                        InventoryRequestMethods.Transfer &&
                        (oValue == null || oValue == DBNull.Value || oValue.ToString() == " "))
                    {
                        errorMessage = "A source location is required for a request method of transfer";
                    }
                }
            }

            else if (iColumnIndex == chServiceLevel.Index)
            {
                // decValue stays 0 for an empty value, so a blank service level passes; abc gets
                // the numeric message; 0.95 passes; 1 or 1.5 is rejected by the less-than-1 test.
                if (oValue != null && oValue != DBNull.Value && oValue.ToString() != "" &&
                    !Decimal.TryParse(oValue.ToString(), out decValue))
                {
                    errorMessage = string.Format("The {0} must be a numeric value greater than or equal to zero",
                                                "service level");
                }
                else
                if ( decValue >= 1)
                {
                    errorMessage = string.Format("Please enter a decimal value less than 1",
                                                 "Service Level");
                }

            }
  
            // The cell's error text is always rewritten, so a corrected value clears its old
            // message.
            dgvItemLocations.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = errorMessage;
            if (!string.IsNullOrEmpty(errorMessage))
            {
                // The row carries one generic message, however many of its cells have errors.
                dgvItemLocations.Rows[iRowIndex].ErrorText = "This row is missing required data";
                isValid = false;
            }
            else
            {
                // With no message here, the row's error text is left to
                // SharedFunctions.CheckRowErrorText.
                SharedFunctions.CheckRowErrorText(dgvItemLocations, iRowIndex);
            }
            return isValid;
        }

        #endregion Private Methods...


        #region Private Event Handlers...
        /// <summary>
        /// Gives every new ItemLocations DataRow its starting values. In the filter-by-item-master
        /// mode it copies ItemMasterID from the row that is current in m_bsItemLocations, which in
        /// that mode lists only the current item master's locations; Position is -1 when that list
        /// is empty, and then no ID is copied.
        /// </summary>
        private void ItemLocationsControl_TableNewRow(object sender, DataTableNewRowEventArgs e)
        {
            CurrencyManager masterCM = m_bsItemLocations.CurrencyManager;
            if (masterCM.Position >= 0 && m_FilterByItemMaster)
            {
                e.Row[chItemLocationItemMasterID.DataPropertyName] =
                    ((DataRowView) (masterCM.Current)).Row[chItemLocationItemMasterID.DataPropertyName];
            }
            // BranchID 0 stands for no location yet, and CheckColumnValues never reports 0 as a
            // duplicate.
            e.Row[chLocation.DataPropertyName] = 0;
            e.Row[chILAvailableQuantity.DataPropertyName] = 0;
            e.Row[chOnHandQuantity.DataPropertyName] = 0;
            e.Row[chILOrderedQuantity.DataPropertyName] = 0;
            e.Row[chILCommitedQuantity.DataPropertyName] = 0;
            e.Row[chILAllocatedQuantity.DataPropertyName] = 0;
            e.Row[chILReorderPoint.DataPropertyName] = 0;
            e.Row[chILUsagePerWeek.DataPropertyName] = 0;
            e.Row[chILRecentCost.DataPropertyName] = 0;
            e.Row[chILDefaultLocation.DataPropertyName] = false;
            e.Row[chILMaximumOnHandQuantity.DataPropertyName] = 0;
            e.Row[chILWIPQuantity.DataPropertyName] = 0;
            e.Row[chILReceivedQuantity.DataPropertyName] = 0;
            e.Row[chILGLAccountNumber.DataPropertyName] = "";
            e.Row[chILFixedReorderQuantity.DataPropertyName] = 0;
            e.Row[chILMinimumReorderQuantity.DataPropertyName] = 0;
            e.Row[chILScrapQty.DataPropertyName] = 0;
            // The optional lookups start as DBNull so their combos display blank.
            e.Row[chILReorderPointUnitID.DataPropertyName] = DBNull.Value;
            // Both request enums start at None, which keeps the dependent cells locked in
            // CellBeginEdit until a method and a trigger are chosen.
            e.Row[chInventoryRequestMethod.DataPropertyName] = InventoryRequestMethods.None;
            e.Row[chSourceLocation.DataPropertyName] = DBNull.Value;
            e.Row[chSourceSubLocation.DataPropertyName] = DBNull.Value;
            e.Row[chTargetSubLocation.DataPropertyName] = DBNull.Value;
            e.Row[chRequestTrigger.DataPropertyName] = InventoryRequestTrigger.None;
            e.Row[chReplenishAmount.DataPropertyName] = 0;
            e.Row[chKanBanMaxQty.DataPropertyName] = 0;
            e.Row[chKanBanMinQty.DataPropertyName] = 0;

            e.Row[chAutoReleaseIR.DataPropertyName] = false;
        }

        /// <summary>
        /// Turns grid data errors, such as a combo value missing from its list, into rows of the
        /// error table; because the event is handled, the grid does not show its default error
        /// dialog. Each new Identifier and FieldName pair adds one row, updates the button count
        /// and raises DataErrors.
        /// </summary>
        private void dgvItemLocations_DataError(object sender, DataGridViewDataErrorEventArgs e)
        {
            if (e.Exception != null)
            {
                // The column's header text names the field in the error row.
                string fieldName = "";
                if (dgvItemLocations.Columns != null && dgvItemLocations.Columns.Count >= e.ColumnIndex)
                {
                    fieldName = dgvItemLocations.Columns[e.ColumnIndex].HeaderText;
                }
                string value = "";
                if (dgvItemLocations.Rows != null && dgvItemLocations.Rows.Count >= e.RowIndex &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                {
                    value = dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
                }
                // Get a humen readable identifier
                string sIdentifier = string.Empty;
                // The identifier is built from the Code column's displayed text, when present, and
                // the location. In a formatting error the location's raw BranchID is used instead
                // of its formatted text, giving for example "7" rather than a branch name.
                if ((e.Context & DataGridViewDataErrorContexts.Formatting) == 0 && dgvItemLocations.Columns.Contains(chItemLocationItemMasterCode) &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterCode.Index].FormattedValue != null)
                    sIdentifier = dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterCode.Index].FormattedValue.ToString();
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != null)
                {
                    if (sIdentifier != string.Empty)
                        sIdentifier += " - ";
                    if ((e.Context & DataGridViewDataErrorContexts.Formatting) == DataGridViewDataErrorContexts.Formatting)      
                        sIdentifier += dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value.ToString();
                    else
                        sIdentifier += dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].FormattedValue.ToString();
                }

               
                DataRow dataError = m_oItemLocationDataErrors.NewRow();
                dataError["Identifier"] = sIdentifier;
                dataError["FieldName"] = fieldName;
                // The message reads "Invalid value: xyz", or "Invalid value." when the cell is
                // empty.
                dataError["ErrorMessage"] = "Invalid value" + (value != string.Empty ? ": " + value : ".");

                // Validate no duplicate errors
                if (!m_oItemLocationDataErrors.Rows.Contains(new object[] { dataError["Identifier"], dataError["FieldName"] }))
                {
                    m_oItemLocationDataErrors.Rows.Add(dataError);

                    // Update button
                    tsbtnViewDataErrors.Visible = true;
                    tsbtnViewDataErrors.Text = "View Data Errors (" + m_oItemLocationDataErrors.Rows.Count.ToString() + ")";

                    if (DataErrors != null)
                        DataErrors(m_oItemLocationDataErrors, TrackPointMaintenanceTabs.ItemLocations);
                }
            }
        }

        /// <summary>
        /// Runs CheckColumnValues on every painted cell of existing rows, so error icons appear and
        /// clear as rows come into view, and lets SharedFunctions.FormatModifiedRows style changed
        /// rows. The new-row placeholder is skipped so its empty required cells are not flagged.
        /// </summary>
        private void dgvItemLocations_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            //Format cells and set values for ones in rows not being editted
            if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && !dgvItemLocations.Rows[e.RowIndex].IsNewRow)
            {
                //Check the column values for validity and make sure required columns are populated:
                CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);

                // Check if it's a modified data row:
                SharedFunctions.FormatModifiedRows(dgvItemLocations, e.RowIndex);
            }
        }

        /// <summary>
        /// Uses e.FormattedValue, the text the user is committing. A failure cancels the edit,
        /// keeping the user in the cell, only for the numeric columns listed below; a failed
        /// location check leaves error text but lets the user move on.
        /// </summary>
        private void dgvItemLocations_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (!dgvItemLocations.Rows[e.RowIndex].IsNewRow)
            {
                ValidationCancel = false;
                if (!CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue))
                {
                    // Trap any numeric column errors here: 
                    if (e.ColumnIndex == chOnHandQuantity.Index || e.ColumnIndex == chILOrderedQuantity.Index || 
                        e.ColumnIndex == chILCommitedQuantity.Index || e.ColumnIndex == chILReorderPoint.Index || 
                        e.ColumnIndex == chILUsagePerWeek.Index || e.ColumnIndex == chILWIPQuantity.Index ||
                        e.ColumnIndex == chILAvailableQuantity.Index || e.ColumnIndex == chILScrapQty.Index ||
                        e.ColumnIndex == chReplenishAmount.Index || e.ColumnIndex == chKanBanMaxQty.Index ||
                        e.ColumnIndex == chKanBanMinQty.Index || e.ColumnIndex == chServiceLevel.Index)
                    {
                        MessageBox.Show("Please enter a properly formatted numeric value", "Maintenance", MessageBoxButtons.OK);
                        e.Cancel = true;
                        ValidationCancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// After a cell value changes: keeps one default location per item master, clears the
        /// fields that depend on trigger and method when they become None, unlocks dependent cells,
        /// forces AutoReleaseIR off when its conditions fail, and tells SharedFunctions that the
        /// row changed for combo and check edits and for pastes.
        /// </summary>
        private void dgvItemLocations_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            if (e.RowIndex >= 0 && e.ColumnIndex >= 0)
            {
                // If the cell is Default Location, only one location can be the default for each item
                // so reset all other locations to false.
                if (dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
                {
                    // Only in the child mode, where every row belongs to the same item master;
                    // rows of the standalone grid span many item masters, so the rule is not
                    // applied there.
                    if (m_FilterByItemMaster && e.ColumnIndex == chILDefaultLocation.Index)
                    {
                        bool dflLoc = false;
                        if (dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                            dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                        {
                            dflLoc = (bool) dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
                        }
                        if (dflLoc)
                        {
                            for (int i = 0; i < dgvItemLocations.Rows.Count; i++)
                            {
                                if (i != e.RowIndex)
                                {
                                    // Each of these writes raises CellValueChanged for that row,
                                    // but with false, so the clearing loop does not run again.
                                    dgvItemLocations.Rows[i].Cells[e.ColumnIndex].Value = false;
                                }
                            }
                        }
                    }
                }

                // GetParentItemMasterManufacturedType reads the grid's CurrentRow, not the row
                // given by e.RowIndex.
                ManufacturedType parentType = GetParentItemMasterManufacturedType();
                InventoryRequestTrigger reqTrigger = InventoryRequestTrigger.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != DBNull.Value)
                {
                    // Stored numbers are converted with Convert.ToInt32 and narrowed to byte
                    // before the enum cast; null or DBNull leaves None.
                    reqTrigger =
                        (InventoryRequestTrigger)
                        (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value);
                }
                InventoryRequestMethods reqMethod = InventoryRequestMethods.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != DBNull.Value)
                {
                    reqMethod =
                        (InventoryRequestMethods)
                        (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value);
                }
                if (e.ColumnIndex == chRequestTrigger.Index)
                {
                    // Trigger None clears the replenish and KanBan amounts; any other trigger
                    // unlocks those cells, which CellBeginEdit locks while the trigger is None.
                    if (reqTrigger == InventoryRequestTrigger.None)
                    {
                        dgvItemLocations.Rows[e.RowIndex].Cells[chReplenishAmount.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMinQty.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMaxQty.Index].Value = DBNull.Value;
                    }
                    else
                    {
                        dgvItemLocations.Rows[e.RowIndex].Cells[chReplenishAmount.Index].ReadOnly = false;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMinQty.Index].ReadOnly = false;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMaxQty.Index].ReadOnly = false;
                    }              
                }
                else if (e.ColumnIndex == chInventoryRequestMethod.Index)
                {
                    // Method None clears the source and sub-locations, the trigger and the
                    // amounts; AsRequired clears only the location fields; other methods keep
                    // them.
                    if (reqMethod == InventoryRequestMethods.None)
                    {
                        dgvItemLocations.Rows[e.RowIndex].Cells[chSourceLocation.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chSourceSubLocation.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chTargetSubLocation.Index].Value = DBNull.Value;

                        // When the value changes, clearing the trigger raises CellValueChanged for
                        // the trigger column, whose None branch clears the amounts as well.
                        dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMaxQty.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chKanBanMinQty.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chReplenishAmount.Index].Value = DBNull.Value;
                    }
                    else if (reqMethod == InventoryRequestMethods.AsRequired)
                    {
                        dgvItemLocations.Rows[e.RowIndex].Cells[chSourceLocation.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chSourceSubLocation.Index].Value = DBNull.Value;
                        dgvItemLocations.Rows[e.RowIndex].Cells[chTargetSubLocation.Index].Value = DBNull.Value;
                    }

                    // Any method other than None unlocks the trigger cell, which CellBeginEdit
                    // locks while the method is None.
                    if (reqMethod != InventoryRequestMethods.None)
                    {
                        dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].ReadOnly = false;
                    }
                }

                // Disable the AutoReleaseIR if there aren't enough inputs to keep it enabled.
                if (reqTrigger == InventoryRequestTrigger.MinMax && reqMethod == InventoryRequestMethods.AsRequired &&
                    parentType == ManufacturedType.Manufactured)
                {
                    dgvItemLocations.Rows[e.RowIndex].Cells[chAutoReleaseIR.Index].ReadOnly = false;
                }
                else if (dgvItemLocations.Rows[e.RowIndex].Cells[chAutoReleaseIR.Index].Value != null &&
                         dgvItemLocations.Rows[e.RowIndex].Cells[chAutoReleaseIR.Index].Value != DBNull.Value &&
                         (bool) dgvItemLocations.Rows[e.RowIndex].Cells[chAutoReleaseIR.Index].Value)
                {
                    dgvItemLocations.Rows[e.RowIndex].Cells[chAutoReleaseIR.Index].Value = false;
                }


                //End editing for comboboxes and checkboxes
                if (dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
                {
                    DataGridViewCell changedCell = dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                    if (changedCell.GetType() == typeof (DataGridViewComboBoxCell) ||
                        changedCell.GetType() == typeof (DataGridViewCheckBoxCell))
                    {
                        if (changedCell.IsInEditMode)
                        {
                            SharedFunctions.UpdateDataGridRowChanged(dgvItemLocations);
                        }
                    }
                    else if (changedCell.GetType() == typeof(DataGridViewTextBoxCell) && !changedCell.IsInEditMode)
                    {
                        // Catch pastes:
                        SharedFunctions.UpdateDataGridRowChanged(dgvItemLocations);
                    }
                }
            }

        }

        /// <summary>
        /// Check box cells only commit when the user leaves the cell; committing on the dirty state
        /// makes CellValueChanged fire on the click itself, so the default-location and
        /// AutoReleaseIR rules apply at once.
        /// </summary>
        private void dgvItemLocations_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            if (dgvItemLocations.CurrentCell.ColumnIndex == chILDefaultLocation.Index ||
                dgvItemLocations.CurrentCell.ColumnIndex == chAutoReleaseIR.Index)
            {
                dgvItemLocations.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        /// <summary>
        /// Before a cell edit starts: logs the change, then per column either narrows the cell's
        /// drop-down to valid choices or locks the cell and cancels the edit based on the row's
        /// method, trigger and parent item master.
        /// </summary>
        private void dgvItemLocations_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
        {
            //Track changes
            if (!dgvItemLocations.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell cell = dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                // The change entry is keyed by the row's ItemMasterID text and holds the column
                // header and the current formatted value twice.
                m_oChanges.Add(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value.ToString(),
                               dgvItemLocations.Columns[e.ColumnIndex].HeaderText, cell.EditedFormattedValue.ToString(),
                               cell.EditedFormattedValue.ToString());
            }

            // Filter the Default Vendor combo box when it is edited (managed here to ensure that a valid vendor is selected)
            if (e.ColumnIndex == chILDefaultVendorID.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsDefaultVendorsFiltered;

                //empty the filter of vendorId
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != null &&
                dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                {
                    // the user must choose which is the location  for filter with location
                    // the location 0 is equivalent to all locations 
                    int itemMasterId =
                        Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value);
                    int locationId = 0;

                    if (dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != null)
                    {
                        locationId =
                            Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value);
                    }

                    string filter = "ItemMasterID = " + itemMasterId + " AND (ApplyToAllLocationsForItemMaster = 1 OR " +
                                    locationId + "=0 OR BranchID = " + locationId + ")"; ;
                    DataRow[] rowsFound = m_dsTrackPoint.Tables["VendorPartLocations"].Select(filter);
                    if (rowsFound.Length == 0)
                    {
                        filter = "0";
                    }
                    else
                    {
                        filter = "";
                        for (int i = 0; i < rowsFound.Length; i++)
                        {
                            if (filter.Length > 0)
                            {
                                filter += ",";
                            }
                            filter += rowsFound[i]["VendorID"].ToString();
                        }
                        // 0 stays in the list so the empty vendor remains selectable.
                        filter += ",0"; //add zero for empty vendor
                    }
                    m_bsDefaultVendorsFiltered.Filter = "VendorID IN (" + filter + ")";
                }
            }
            else if (e.ColumnIndex == chLocation.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource = m_bsLocationFiltered;

                //empty the filter of vendorId
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != null &&
                dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                {
                    int itemMasterId =
                        Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value);
                    int locationId = 0;

                    if (dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != null &&
                        dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != DBNull.Value)
                    {
                        locationId =
                            Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value);
                    }

                    string filter = "";
                    DataRow[] rowsFound = m_dsTrackPoint.Tables["ItemLocations"].Select("ItemMasterID = " +
                                                                                        itemMasterId);
                    if (rowsFound.Length != 0)
                    {
                        for (int i = 0; i < rowsFound.Length; i++)
                        {
                            if ((int)rowsFound[i]["BranchID"] != locationId)
                            {
                                if (filter.Length > 0)
                                {
                                    filter += ",";
                                }
                                filter += rowsFound[i]["BranchID"].ToString();
                            }
                        }
                    }
                    if (filter.Length > 0)
                    {
                        filter = "(IsActive = 1 OR BranchID = 0) AND  (BranchID = " + locationId + " OR BranchID NOT IN ( " + filter + "))";
                    }
                    else
                    {
                        // Without other rows only the active and the 0 rule remains.
                        filter = "IsActive = 1 OR BranchID = 0"; 
                    }
                    m_bsLocationFiltered.Filter = filter;
                }
            }
            else if (e.ColumnIndex == chSourceLocation.Index)
            {
                // With method None the cell is locked and the edit cancelled; otherwise the list
                // is limited to 0 and the branches where this item master has other location rows.
                // For item 5 with rows at branches 2 (being edited), 4 and 6 the filter is
                // "BranchID IN ( 0,4,6)".
                bool methodIsNone = InventoryRequestMethodIsNone(e.RowIndex);
                dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = methodIsNone;
                if (methodIsNone)
                {
                    e.Cancel = true;
                    return;
                }
                ((DataGridViewComboBoxCell) dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsSourceLocationFiltered;

                //empty the filter of vendorId
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                {
                    // the user must choose which is the target location for filter with source location
                    // the location 0 is equivalent to all locations 
                    int itemMasterId =
                        Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value);
                    int locationId = 0;

                    if (dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != null &&
                        dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value != DBNull.Value)
                    {
                        locationId =
                            Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chLocation.Index].Value);
                    }

                    string filter = "0";
                    DataRow[] rowsFound = m_dsTrackPoint.Tables["ItemLocations"].Select("ItemMasterID = " +
                                                                                        itemMasterId);
                    if (rowsFound.Length != 0)
                    {
                        for (int i = 0; i < rowsFound.Length; i++)
                        {
                            if ((int)rowsFound[i]["BranchID"] != locationId)
                            {
                                if (filter.Length > 0)
                                {
                                    filter += ",";
                                }
                                filter += rowsFound[i]["BranchID"].ToString();
                            }
                        }
                    }
                    if (filter.Length > 0)
                    {
                        filter = "BranchID IN ( " + filter + ")";
                    }
                    else
                    {
                        filter = "BranchID = 0";
                    }
                    m_bsSourceLocationFiltered.Filter = filter;
                }
            }
            else if (e.ColumnIndex == chInventoryRequestMethod.Index || e.ColumnIndex == chRequestTrigger.Index)
            {
                // The trigger cannot be edited while the method is None. Both cells become
                // editable only when the parent item master, found through the relation, is marked
                // Manufactured or Purchase; otherwise they are locked and the edit is cancelled.
                // Without a parent row the cell's state is left as it is.
                InventoryRequestMethods method = InventoryRequestMethods.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != DBNull.Value)
                   method =
                        (InventoryRequestMethods) (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value);

                if (e.ColumnIndex == chRequestTrigger.Index &&
                    method == InventoryRequestMethods.None)
                {
                    dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].ReadOnly =
                        method == InventoryRequestMethods.None;
                    e.Cancel = true;
                    return;
                }
                // Only set the cell to read only if the parent Item Master is not enabled to release material or manufacture.
                if (dgvItemLocations.Rows[e.RowIndex].DataBoundItem != null &&
                    ((DataRowView) dgvItemLocations.Rows[e.RowIndex].DataBoundItem) != null &&
                    ((DataRowView) dgvItemLocations.Rows[e.RowIndex].DataBoundItem).Row != null)
                {
                    DataRow parentRow =
                        ((DataRowView) dgvItemLocations.Rows[e.RowIndex].DataBoundItem).Row.GetParentRow(
                            "ItemMastersToItemLocations");
                    if (parentRow != null)
                    {
                        if ((parentRow["Manufactured"] != null && parentRow["Manufactured"] != DBNull.Value &&
                             (bool) parentRow["Manufactured"]) ||
                            (parentRow["Purchase"] != null && parentRow["Purchase"] != DBNull.Value &&
                             (bool) parentRow["Purchase"]))
                        {
                            dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = false;
                        }
                        else
                        {
                            dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = true;
                            e.Cancel = true;
                        }
                    }
                }

            }
            else if (e.ColumnIndex == chReplenishAmount.Index || e.ColumnIndex == chKanBanMinQty.Index ||
                     e.ColumnIndex == chKanBanMaxQty.Index)
            {
                // The replenish and KanBan amounts are editable only while the row's trigger is
                // not None; the cell's read-only flag is set to match.
                InventoryRequestTrigger reqTrigger = InventoryRequestTrigger.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != DBNull.Value)
                {
                    reqTrigger =
                        (InventoryRequestTrigger) (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value);
                }
                dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex].ReadOnly = reqTrigger == InventoryRequestTrigger.None;
                if (reqTrigger == InventoryRequestTrigger.None)
                {
                    e.Cancel = true;
                    return;
                }
            }
            else if (e.ColumnIndex == chILReorderPointUnitID.Index)
            {
                // The unit list is limited to UnitsOfMeasure rows of this item master with Status
                // = 1. Units 3 and 9 give "UnitID IN (3,9) AND Status = 1"; with no units the
                // filter becomes "UnitID IN (0) AND Status = 1" and the cell is locked.
                DataGridViewComboBoxCell cell =
                    (DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex];

                cell.DataSource = m_bsReorderPointUnitsFiltered;

                //empty the filter of unit
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != null &&
                dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                {
                    int itemMasterId =
                        Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value);
                    string filter = string.Empty;
                    DataRow[] rowsFound = m_dsTrackPoint.Tables["UnitsOfMeasure"].Select("ItemMasterID = " +
                                                                                        itemMasterId);
                    if (rowsFound.Length != 0)
                    {
                        foreach (DataRow row in rowsFound)
                        {
                            if (filter != string.Empty)
                            {
                                filter += ",";
                            }
                        
                            filter += row["UnitID"].ToString();                             
                        }
                        cell.ReadOnly = false;
                    }
                    else  //No units available, make cell read-only
                    {
                        filter+="0"; 
                        cell.ReadOnly = true;                        
                    }
                    dgvItemLocations.EndEdit();                    
                    m_bsReorderPointUnitsFiltered.Filter = "UnitID IN (" + filter + ") AND Status = 1";

                    
                }
            }
            else if (e.ColumnIndex == chAutoReleaseIR.Index)
            {

                // The same rule as in CellValueChanged: the check box can be edited only for a
                // MinMax trigger, the AsRequired method and a manufactured parent, so in every
                // other case the edit is cancelled.
                ManufacturedType parentType = GetParentItemMasterManufacturedType();
                InventoryRequestTrigger reqTrigger = InventoryRequestTrigger.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value != DBNull.Value)
                {
                    reqTrigger =
                        (InventoryRequestTrigger)
                        (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chRequestTrigger.Index].Value);
                }
                InventoryRequestMethods reqMethod = InventoryRequestMethods.None;
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != null &&
                    dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value != DBNull.Value)
                {
                    reqMethod =
                        (InventoryRequestMethods)
                        (byte)Convert.ToInt32(dgvItemLocations.Rows[e.RowIndex].Cells[chInventoryRequestMethod.Index].Value);
                }

                // Disable the AutoReleaseIR if there aren't enough inputs to keep it enabled.
                if (!(reqTrigger == InventoryRequestTrigger.MinMax && reqMethod == InventoryRequestMethods.AsRequired && parentType == ManufacturedType.Manufactured))
                {
                    e.Cancel = true;
                }
            }
            else if (e.ColumnIndex == chSourceSubLocation.Index || e.ColumnIndex == chTargetSubLocation.Index)
            {
                // With method None the cell is locked and the edit cancelled. Otherwise the source
                // sub-location list follows the row's source location and the target list follows
                // the row's own location, always plus 0; source location 4 gives "BranchID IN
                // (4,0,0)" style lists as "BranchID IN (4,0)", and an empty branch gives "BranchID
                // IN (0,0)".
                bool methodIsNone = InventoryRequestMethodIsNone(e.RowIndex);
                DataGridViewComboBoxCell cell = (DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex];

                cell.ReadOnly = methodIsNone;
                if (methodIsNone)
                {
                    e.Cancel = true;
                    return;
                }
                cell.DataSource = m_bsBranchSubLocationsFiltered;

                var cellObj = dgvItemLocations.Rows[e.RowIndex].Cells[(e.ColumnIndex == chSourceSubLocation.Index ? chSourceLocation.Index : chLocation.Index)].Value;
                
                m_bsBranchSubLocationsFiltered.Filter =
                    "BranchID IN (" +
                    (cellObj != null && cellObj != DBNull.Value
                         ? Convert.ToInt32(cellObj).ToString()
                         : "0") + ",0)";
            }
        }

        /// <summary>
        /// True when the row's method cell is null, DBNull or the number 0.
        /// </summary>
        private bool InventoryRequestMethodIsNone(int RowIndex)
        {
            object value = dgvItemLocations.Rows[RowIndex].Cells[chInventoryRequestMethod.Index].Value;
            return
                 (value == null
                 || value == DBNull.Value
                 || (byte)Convert.ToInt32(value) == 0);
        }

        /// <summary>
        /// After a cell edit: logs the change with the value after editing, then hands the cell
        /// back its column's unfiltered list and clears the filtered source, so the next edit
        /// starts from a full list. Unlike CellBeginEdit, the log entry is skipped when the row has
        /// no ItemMasterID.
        /// </summary>
        private void dgvItemLocations_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            //Track changes
            if (!dgvItemLocations.Rows[e.RowIndex].IsNewRow)
            {
                DataGridViewCell cell = dgvItemLocations.Rows[e.RowIndex].Cells[e.ColumnIndex];
                if (dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != null && dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value != DBNull.Value)
                    m_oChanges.Add(dgvItemLocations.Rows[e.RowIndex].Cells[chItemLocationItemMasterID.Index].Value.ToString(),
                                   dgvItemLocations.Columns[e.ColumnIndex].HeaderText,
                                   cell.EditedFormattedValue.ToString(),
                                   cell.EditedFormattedValue.ToString());
            }
           
            // Reset row filter
            if (e.ColumnIndex == chILDefaultVendorID.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsDefaultVendorsUnfiltered;
                m_bsDefaultVendorsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chLocation.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsLocationUnfiltered;
                m_bsLocationFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chSourceLocation.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsSourceLocationUnfiltered;
                m_bsSourceLocationFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chILReorderPointUnitID.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsReorderPointUnitsUnfiltered;
                m_bsReorderPointUnitsFiltered.RemoveFilter();
            }
            else if (e.ColumnIndex == chSourceSubLocation.Index || e.ColumnIndex == chTargetSubLocation.Index)
            {
                ((DataGridViewComboBoxCell)dgvItemLocations[e.ColumnIndex, e.RowIndex]).DataSource =
                    m_bsBranchSubLocationsUnfiltered;
                m_bsBranchSubLocationsFiltered.RemoveFilter();
            }
        }
        #endregion Private Event Handlers...

        /// <summary>
        /// In the child mode, when the grid holds a single row, the new-row placeholder of an item
        /// master with no locations yet, that first location is marked as the default.
        /// </summary>
        private void dgvItemLocations_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
        {
            // The default Location column should default as checked IIF the parent ItemMaster is hidden (filtered by ItemMasters)
            // and this is the first (or perhaps only) location in the list.
            if (m_FilterByItemMaster && e.Row.Index >= 0)
            {
                if (dgvItemLocations.Rows.Count == 1)
                {
                    e.Row.Cells[chILDefaultLocation.Index].Value = true;

                }
            }
        }

        private void tsbtnSelectAllItemLocation_Click(object sender, EventArgs e)
        {
            SelectAll();
        }

        private void tsbtnCopyItemLocation_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        private void tsbtnPasteItemLocation_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }

        /// <summary>
        /// Each filter control change reapplies all three filters together.
        /// </summary>
        private void tscboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            ApplyCurrentFilters();
        }

        private void tstxtCode_TextChanged(object sender, EventArgs e)
        {
            ApplyCurrentFilters();
        }

        private void tsbtnShowDeleted_Click(object sender, EventArgs e)
        {
            ApplyCurrentFilters();
        }

        private void tsmnuCopy_Click(object sender, EventArgs e)
        {
            CopySelected();
        }

        private void tsmnuPaste_Click(object sender, EventArgs e)
        {
            PasteToGrid();
        }    

        /// <summary>
        /// Shows the collected errors in a dialog only when the viewer reports data, and disposes
        /// the viewer in either case.
        /// </summary>
        private void tsbtnViewDataErrors_Click(object sender, EventArgs e)
        {
            FormViewErrors viewErrors = new FormViewErrors(false);
            viewErrors.Initialize(m_oAppIcon, "Data Errors", null, null, null, null, null, m_oItemLocationDataErrors, null, null, null, null);

            if (viewErrors.HasData)
                viewErrors.ShowDialog();
            viewErrors.Dispose();
        }

        /// <summary>
        /// In the child mode, clears the collected errors when the current row belongs to another
        /// item master than the last one seen; the first row only records its ID. DataErrors is
        /// raised with the emptied table so listeners can clear what they show.
        /// </summary>
        private void m_bsItemLocations_CurrentChanged(object sender, EventArgs e)
        {
            if (m_bsItemLocations.Current != null)
            {
                DataRowView dataRowView;

                dataRowView = m_bsItemLocations.Current as DataRowView;

                if (dataRowView != null && dataRowView.Row["ItemMasterID"] != DBNull.Value)
                {
                    int currentItem = Convert.ToInt32(dataRowView.Row["ItemMasterID"]);

                    if (!m_iCurrentItemMasterID.HasValue)
                        m_iCurrentItemMasterID = currentItem;

                    if (m_iCurrentItemMasterID != currentItem)
                    {
                        m_iCurrentItemMasterID = currentItem;

                        m_oItemLocationDataErrors.Clear();
                        tsbtnViewDataErrors.Visible = false;

                        if (DataErrors != null)
                            DataErrors(m_oItemLocationDataErrors, TrackPointMaintenanceTabs.ItemLocations);
                    }
                }
            }
        }

        /// <summary>
        /// Follows the grid's current row to its parent item master through the relation and
        /// returns its ManufacturedType. A bool column value is converted with Convert.ToByte, so
        /// true becomes 1 and false 0 before the cast. Neither is returned when there is no current
        /// row, no parent row, or a null value.
        /// </summary>
        private ManufacturedType GetParentItemMasterManufacturedType()
        {
            DataRowView dataRowView = null;
            if (dgvItemLocations != null && dgvItemLocations.CurrentRow != null &&
                dgvItemLocations.CurrentRow.DataBoundItem != null)
            {
                dataRowView =
                    (DataRowView)
                    dgvItemLocations.CurrentRow.DataBoundItem;
            }
            if (dataRowView != null && dataRowView.Row != null)
            {
                DataRow row = dataRowView.Row;
                DataRow parentRow = row.GetParentRow("ItemMastersToItemLocations");
                if (parentRow != null && parentRow["ManufacturedType"] != null &&
                    parentRow["ManufacturedType"] != DBNull.Value)
                {
                    if (parentRow["ManufacturedType"].GetType() == typeof(bool))
                        return (ManufacturedType)Convert.ToByte(parentRow["ManufacturedType"]);
                    else
                        return (ManufacturedType)parentRow["ManufacturedType"];
                }
            }
            return ManufacturedType.Neither;
        }

        /// <summary>
        /// Detaches the TableNewRow handler from the dataset's table so the longer-lived dataset no
        /// longer calls into this control, and detaches and disposes the code box; both steps run
        /// whether or not disposing is true, before the designer components are released.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (m_dsTrackPoint != null)
                m_dsTrackPoint.Tables["ItemLocations"].TableNewRow -= ItemLocationsControl_TableNewRow;
            if (tstxtCode != null)
            {
                tstxtCode.TextChanged -= tstxtCode_TextChanged;
                tstxtCode.Dispose();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
}
}
