/*
 * Edits the non-Quantity vendor discount filters of a caller-supplied list in a two-tab grid
 * dialog, with one tab for Item filters and one for Range filters. Initialize must run first: it
 * takes the list, builds the grid columns, and copies each non-Quantity filter into a DataTable. A
 * BindingSource then narrows that table to the rows of the current tab. All editing happens on
 * that table; Accept validates every row and rebuilds the list from the kept Quantity filters plus
 * the table rows, while Cancel leaves the list untouched. Switching tabs and pressing Accept both
 * run the same whole-table validation.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Provides a visual interface for adding, editing and deleting 
    /// VendorDiscountFilters from a list of filters provided by the parent 
    /// application.
    /// </summary>
    public partial class FormVendorDiscountFilters : Form
    {
        /// <summary>
        /// Created in the constructor and attached to the form, so help requests on the form open
        /// the topic below from the named help file.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Add_Edit_Filters_Form.htm";

        /// <summary>
        /// Set by Initialize; in this class it is only read for the grid's alternate row color.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        /// <summary>
        /// Sits between m_oFilters and the grid. Its Filter string hides rows whose FilterType
        /// differs from m_eFilterType, so both tabs share one table and one grid.
        /// </summary>
        private BindingSource m_bsFilters = new BindingSource();  // Source of data for the DataGridView

        /// <summary>
        /// Rebuilt by PopulateFiltersGrid and holds the rows of both tabs. User edits live only
        /// here until Accept copies them back to m_alFilters.
        /// </summary>
        private DataTable m_oFilters;                             // Holds the Filter data for display in the DVG
        /// <summary>
        /// Starts at the enum's default value and is changed only by
        /// tabControl1_SelectedIndexChanged; tsbAddFilter_Click stamps it onto each new row.
        /// </summary>
        private VendorDiscountFilterType m_eFilterType;           // Used to filter the data source on the DGV, depending on the tab being viewed.
        /// <summary>
        /// After Initialize this is the caller's own list instance, not a copy, so the Clear and
        /// Add calls in btnAccept_Click change the caller's list directly.
        /// </summary>
        private List<VendorDiscountFilter> m_alFilters = new List<VendorDiscountFilter>();
        /// <summary>
        /// Written by ValidRow when a check fails and shown by ValidTable, which resets it at the
        /// start of each call.
        /// </summary>
        private string m_sErrorMessage = string.Empty;

        /// <summary>
        /// Class constructor
        /// </summary>
        public FormVendorDiscountFilters()
        {
            InitializeComponent();

            // The provider shows the topic through HelpNavigator.Topic whenever help is requested
            // on the form.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

        }

        /// <summary>
        /// Initializes the form
        /// </summary>
        /// <param name="DataAccess">Interface object used to access the data source.</param>
        /// <param name="Icon">Icon used to indentify the application que the user.</param>
        /// <param name="Filters">The list of existing Filters to be edited.</param>
        public void Initialize(BaseDataAccess DataAccess, Icon Icon, List<VendorDiscountFilter> Filters)
        {
            // DataAccess must not be null, because its SchedulerConfiguration is read below.
            this.Icon = Icon;
            m_oDataAccess = DataAccess;

            // Lookup the existing filters 
            m_alFilters = Filters;

            // Setup the alternate row color for the filter datagridview.
            dgvFilters.AlternatingRowsDefaultCellStyle.BackColor = m_oDataAccess.SchedulerConfiguration.AlternateRowColor;

            // SetupColumns runs first so the columns exist before the grid gets its data source.
            // The bound DataTable columns are then matched through the DataPropertyName set on
            // each grid column.
            SetupColumns();
            PopulateFiltersGrid();
        }

        /// <summary>
        /// Gets the List of current filters.
        /// </summary>
        public List<VendorDiscountFilter> Filters
        {
            // Returns the same list passed to Initialize. After Accept it holds the Quantity
            // filters first, followed by one filter per table row in table order.
            get { return m_alFilters; }
        }

        /// <summary>
        /// Populates the Filters datagridview with the appropriate Filters.
        /// </summary>
        private void PopulateFiltersGrid()
        {
            // Clear the rows
            m_oFilters = SetupFiltersTable();
            // Existing grid rows are cleared before the freshly built table is bound.
            dgvFilters.Rows.Clear();
            m_bsFilters.DataSource = m_oFilters;
            // The expression compares the byte column with the numeric enum value, so only the
            // current tab's rows show. For example, a type whose value is 2 gives "FilterType =
            // 2".
            m_bsFilters.Filter = "FilterType = " + ((byte)m_eFilterType).ToString();
            dgvFilters.DataSource = m_bsFilters;
        }

        /// <summary>
        /// Generates the data table used to populate the datagridview.
        /// </summary>
        /// <returns></returns>
        private DataTable SetupFiltersTable()
        {
            // Columns without an explicit DataType are strings, so Name, ItemFilterValue, RangeMin
            // and RangeMax hold text. Range values are converted to numbers only in ValidRow and
            // btnAccept_Click.
            DataTable dt = new DataTable();
            dt.Columns.Add("Name");
            dt.Columns.Add("FilterType");
            dt.Columns["FilterType"].DataType = typeof(byte);
            dt.Columns.Add("ItemFilterType");
            dt.Columns["ItemFilterType"].DataType = typeof(byte);
            dt.Columns.Add("ItemFilterValue");
            dt.Columns.Add("RangeFilterMethod");
            dt.Columns["RangeFilterMethod"].DataType = typeof(byte);
            dt.Columns.Add("RangeMin");
            dt.Columns.Add("RangeMax");

            // Quantity filters are left out of the table. btnAccept_Click carries them over from
            // m_alFilters instead, so they survive the edit unchanged.
            foreach (VendorDiscountFilter filter in m_alFilters)
            {
                // Hide the Quantity filter.
                if (filter.FilterType != VendorDiscountFilterType.Quantity)
                {
                    DataRow dr = dt.NewRow();
                    dr["Name"] = filter.Name;
                    dr["FilterType"] = (byte)filter.FilterType;
                    dr["ItemFilterType"] = (byte)filter.ItemFilterType;
                    dr["ItemFilterValue"] = filter.ItemFilterValue;
                    dr["RangeFilterMethod"] = (byte)filter.RangeFilterMethod;

                    // A missing bound leaves the cell DBNull, which both validation and Accept
                    // treat as no bound.
                    if (filter.RangeMin.HasValue)
                    {
                        dr["RangeMin"] = filter.RangeMin;
                    }

                    if (filter.RangeMax.HasValue)
                    {
                        dr["RangeMax"] = filter.RangeMax;
                    }

                    dt.Rows.Add(dr);
                }
            }
            return dt;
        }

        /// <summary>
        /// Sets up the columns on the datagridview.
        /// </summary>
        private void SetupColumns()
        {
            // Setup the Name column
            dgvFilters.Columns.Add("Name", "Name");
            dgvFilters.Columns["Name"].DataPropertyName = "Name";
            dgvFilters.Columns["Name"].Width = 100;

            // Create a ComboBox cell to hold a list of item filter types.
            Dictionary<byte, string> filterTypeList = new Dictionary<byte, string>();
            // The combo lists every enum member keyed by its byte value, so the selected key
            // matches the table's byte column. Members that share a byte value would collapse into
            // one entry, and the last description would win.
            foreach (VendorDiscountItemFilterType value in Enum.GetValues(typeof(VendorDiscountItemFilterType)))
            {
                filterTypeList[(byte)value] = LandedCostLib.GetEnumDescription(value);
            }

            // Setup the ItemFilterType column
            DataGridViewComboBoxColumn dgvTypeComboBoxColumn = new DataGridViewComboBoxColumn();
            // Wrapping the dictionary in a BindingSource exposes its KeyValuePair entries, so
            // Value is displayed and Key is stored in the cell.
            dgvTypeComboBoxColumn.DataSource = new BindingSource(filterTypeList, null);
            dgvTypeComboBoxColumn.DisplayMember = "Value";
            dgvTypeComboBoxColumn.ValueMember = "Key";
            dgvTypeComboBoxColumn.Name = "ItemFilterType";
            dgvTypeComboBoxColumn.HeaderText = "Type";
            dgvTypeComboBoxColumn.DataPropertyName = "ItemFilterType";
            dgvFilters.Columns.Add(dgvTypeComboBoxColumn);
            dgvFilters.Columns["ItemFilterType"].Width = 100;

            // Setup the ItemFilterValue column
            dgvFilters.Columns.Add("ItemFilterValue", "Value");
            dgvFilters.Columns["ItemFilterValue"].DataPropertyName = "ItemFilterValue";
            dgvFilters.Columns["ItemFilterValue"].Width = 125;

            // Create a ComboBox cell to hold a list of range filter methods
            Dictionary<byte, string> filterMethodList = new Dictionary<byte, string>();
            foreach (VendorDiscountRangeFilterMethod method in Enum.GetValues(typeof(VendorDiscountRangeFilterMethod)))
            {
                filterMethodList[(byte)method] = LandedCostLib.GetEnumDescription(method);
            }

            // Setup the RangeFilterMethod column
            DataGridViewComboBoxColumn dgvMethodComboBoxColumn = new DataGridViewComboBoxColumn();
            dgvMethodComboBoxColumn.DataSource = new BindingSource(filterMethodList, null);
            dgvMethodComboBoxColumn.DisplayMember = "Value";
            dgvMethodComboBoxColumn.ValueMember = "Key";
            dgvMethodComboBoxColumn.Name = "RangeFilterMethod";
            dgvMethodComboBoxColumn.HeaderText = "Method";
            dgvMethodComboBoxColumn.DataPropertyName = "RangeFilterMethod";
            dgvFilters.Columns.Add(dgvMethodComboBoxColumn);
            dgvFilters.Columns["RangeFilterMethod"].Width = 125;
            // Range columns start hidden to match the Item tab at index 0;
            // tabControl1_SelectedIndexChanged swaps column visibility when the tab changes.
            dgvFilters.Columns["RangeFilterMethod"].Visible = false;

            // Setup the RangeMin column
            dgvFilters.Columns.Add("RangeMin", "Min");
            dgvFilters.Columns["RangeMin"].DataPropertyName = "RangeMin";
            dgvFilters.Columns["RangeMin"].Width = 50;
            dgvFilters.Columns["RangeMin"].Visible = false;

            // Setup the RangeMax column
            dgvFilters.Columns.Add("RangeMax", "Max");
            dgvFilters.Columns["RangeMax"].DataPropertyName = "RangeMax";
            dgvFilters.Columns["RangeMax"].Width = 50;
            dgvFilters.Columns["RangeMax"].Visible = false;

            // Create the FilterType column (Hidden)
            dgvFilters.Columns.Add("FilterType", "FilterType");
            dgvFilters.Columns["FilterType"].DataPropertyName = "FilterType";
            // FilterType is bound but hidden. Rows are already split by tab through m_bsFilters,
            // and tsbAddFilter_Click sets this value for new rows.
            dgvFilters.Columns["FilterType"].Visible = false;
        }

        /// <summary>
        /// Validates all records in the FilterTable.
        /// </summary>
        /// <returns></returns>
        private bool ValidTable()
        {
            // An empty table counts as valid.
            bool valid = true;
            m_sErrorMessage = string.Empty;

            if (m_oFilters.Rows != null)
            {
                this.Cursor = Cursors.WaitCursor;
                // Iterates the whole table rather than the filtered view, so an invalid row on the
                // other tab also fails validation. The loop stops at the first failing row, so the
                // message describes that row only.
                foreach (DataRow row in m_oFilters.Rows)
                {
                    valid = ValidRow(row);
                    if (valid == false)
                    {
                        break; // exit the loop
                    }
                }

                // Give the user some feedback if the validation fails.
                this.Cursor = Cursors.Default;
                // Only one message box is shown, carrying the message set by the first failing
                // row.
                if (valid == false)
                {
                    MessageBox.Show(m_sErrorMessage, "Discount Template Filters", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                }
            }
            return valid;
        }

        /// <summary>
        /// Validates that the provided row contains valid data.
        /// </summary>
        /// <param name="Row"></param>
        /// <returns></returns>
        private bool ValidRow(DataRow Row)
        {
            bool valid = true;

            // Rows marked Deleted are skipped, because their values can no longer be read.
            if (Row.RowState != DataRowState.Deleted)
            {
                // Every row made here has FilterType set, either when loaded from a filter or by
                // tsbAddFilter_Click, so this conversion does not meet DBNull for those rows.
                if (Convert.ToByte(Row["FilterType"]) != (byte)CommonLibrary.Purchasing.VendorDiscountFilterType.Quantity)
                {
                    if (Row["Name"].ToString().Length == 0)
                    {
                        valid = false;
                        m_sErrorMessage = "Please enter a name for each filter.";
                    }
                }

                // The Item and Range checks run only if the name check passed, so a name error is
                // the only message recorded for such a row.
                if (valid && Convert.ToByte(Row["FilterType"]) == (byte)CommonLibrary.Purchasing.VendorDiscountFilterType.Item)
                {
                    if (Row["ItemFilterType"] == DBNull.Value || Convert.ToByte(Row["ItemFilterType"]) < 0)
                    {
                        valid = false;
                        m_sErrorMessage = "Select a filter type for each Item Filter.";
                    }
                    else if (Row["ItemFilterValue"].ToString().Length == 0)
                    {
                        valid = false;
                        m_sErrorMessage = "Please enter a value for each Item Filter.";
                    }
                }
                else if (valid && Convert.ToByte(Row["FilterType"]) == (byte)CommonLibrary.Purchasing.VendorDiscountFilterType.Range)
                {
                    // Both range checks run even after the first one fails, so the later message
                    // replaces the earlier one. For example, a row with no method, Min 10 and Max
                    // 5 reports only the Max/Min message.
                    if (Row["RangeFilterMethod"] == DBNull.Value || Convert.ToByte(Row["RangeFilterMethod"]) < 0)
                    {
                        valid = false;
                        m_sErrorMessage = "Please select a filter method for each Range Filter.";
                    }

                    // The order check applies only when both bounds are given, so an open-ended
                    // range passes. Values are compared as double: Min "10" and Max "5" gives 5 <
                    // 10, and the row fails.
                    if (Row["RangeMax"] != DBNull.Value && Row["RangeMin"] != DBNull.Value)
                    {
                        if (Convert.ToDouble(Row["RangeMax"]) < Convert.ToDouble(Row["RangeMin"]))
                        {
                            valid = false;
                            m_sErrorMessage = "Range Max cannot be less than range Min.";
                        }
                    }
                }
            }
            return valid;
        }

        /// <summary>
        /// Removes the selected filter from the datagridview.
        /// </summary>
        private void tsbDeleteFilter_Click(object sender, EventArgs e)
        {
            // CurrentRow is null when the grid shows no rows, for example on an empty tab, and the
            // click then does nothing. Removing a bound grid row goes through the binding to the
            // underlying table row.
            if (dgvFilters.CurrentRow != null)
            {
                dgvFilters.Rows.Remove(dgvFilters.CurrentRow);
            }
        }

        /// <summary>
        /// Adds a new row to the filters datagridview.
        /// </summary>
        private void tsbAddFilter_Click(object sender, EventArgs e)
        {
            // NewRow only creates a detached row; Rows.Add appends it, so the last index below is
            // this row.
            m_oFilters.Rows.Add(m_oFilters.NewRow());

            // Populate the filter type of the new row.
            int index = m_oFilters.Rows.Count - 1;
            // Until FilterType is set, the row does not match m_bsFilters' filter and stays
            // hidden. Once it is set to the current tab's type, the row appears in the grid.
            m_oFilters.Rows[index]["FilterType"] = (byte)m_eFilterType;

            // Place the cursor in the cell of the newly added row.
            dgvFilters.Focus();
            // Relies on the new row being last in the filtered grid, which holds because the view
            // has no sort and keeps table order.
            dgvFilters.CurrentCell = dgvFilters.Rows[dgvFilters.Rows.Count - 1].Cells["Name"];
        }

        /// <summary>
        /// Saves the current filter list to the m_alFilters member and closes the form.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (ValidTable())
            {
                this.Cursor = Cursors.WaitCursor;

                // Remove any non-Quantity filters.
                List<VendorDiscountFilter> removeFilters = new List<VendorDiscountFilter>();
                // Only filters of type Quantity are collected here. They were never in the table,
                // so they must be carried over before the list is refilled from the rows.
                foreach (VendorDiscountFilter filter in m_alFilters)
                {
                    if (filter.FilterType == VendorDiscountFilterType.Quantity)
                    {
                        removeFilters.Add(filter);
                    }
                }
                // Clearing and re-adding keeps the same list instance the caller holds.
                m_alFilters.Clear();
                m_alFilters.AddRange(removeFilters);

                // Add the remainging items.
                foreach (DataRow dr in m_oFilters.Rows)
                {
                    // Each row becomes a new filter object, and only non-DBNull cells are copied.
                    // Empty cells keep the filter's own defaults; for example, an Item row keeps
                    // the default range fields.
                    VendorDiscountFilter vdfFilter = new VendorDiscountFilter();

                    if (dr["Name"] != DBNull.Value)
                    {
                        vdfFilter.Name = dr["Name"].ToString();
                    }

                    if (dr["FilterType"] != DBNull.Value)
                    {
                        vdfFilter.FilterType = (VendorDiscountFilterType)Convert.ToByte(dr["FilterType"]);
                    }

                    if (dr["ItemFilterType"] != DBNull.Value)
                    {
                        vdfFilter.ItemFilterType = (VendorDiscountItemFilterType)Convert.ToByte(dr["ItemFilterType"]);
                    }

                    if (dr["ItemFilterValue"] != DBNull.Value)
                    {
                        vdfFilter.ItemFilterValue = dr["ItemFilterValue"].ToString();
                    }

                    if (dr["RangeFilterMethod"] != DBNull.Value)
                    {
                        vdfFilter.RangeFilterMethod = (VendorDiscountRangeFilterMethod)Convert.ToByte(dr["RangeFilterMethod"]);
                    }

                    // The range text already passed CellValidating and is converted to decimal
                    // here, so "12.5" becomes 12.5m.
                    if (dr["RangeMin"] != DBNull.Value)
                    {
                        vdfFilter.RangeMin = Convert.ToDecimal(dr["RangeMin"]);
                    }

                    if (dr["RangeMax"] != DBNull.Value)
                    {
                        vdfFilter.RangeMax = Convert.ToDecimal(dr["RangeMax"]);
                    }

                    m_alFilters.Add(vdfFilter);
                }
                this.Cursor = Cursors.Default;

                // Setting DialogResult lets a caller using ShowDialog read OK; Close then ends the
                // dialog.
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        /// <summary>
        /// Cancels the edit by closing the form.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Edits lived only in m_oFilters, so closing here leaves m_alFilters exactly as it was
            // passed in.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The tab index is compared with the numeric value of the Range type. The tab at that
            // index shows the range columns and sets Range; any other tab is treated as Item.
            if (tabControl1.SelectedIndex == (int)CommonLibrary.Purchasing.VendorDiscountFilterType.Range)
            {
                m_eFilterType = VendorDiscountFilterType.Range;
                dgvFilters.Columns["ItemFilterType"].Visible = false;
                dgvFilters.Columns["ItemFilterValue"].Visible = false;
                dgvFilters.Columns["RangeFilterMethod"].Visible = true;
                dgvFilters.Columns["RangeMin"].Visible = true;
                dgvFilters.Columns["RangeMax"].Visible = true;
            }
            else
            {
                m_eFilterType = VendorDiscountFilterType.Item;
                dgvFilters.Columns["ItemFilterType"].Visible = true;
                dgvFilters.Columns["ItemFilterValue"].Visible = true;
                dgvFilters.Columns["RangeFilterMethod"].Visible = false;
                dgvFilters.Columns["RangeMin"].Visible = false;
                dgvFilters.Columns["RangeMax"].Visible = false;
            }
            // Runs only after tabControl1_Selecting allowed the change, and re-filters the shared
            // table so only rows of the new type show.
            m_bsFilters.Filter = "FilterType = " + ((int)m_eFilterType).ToString();
        }

        /// <summary>
        /// Validates that non-empty values in the range dgvColumns are numeric.
        /// </summary>
        private void dgvFilters_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            // Only Min and Max cells are checked. Empty text is allowed and leaves that bound
            // unset.
            if (dgvFilters.Columns[e.ColumnIndex].Name == "RangeMin" ||
                dgvFilters.Columns[e.ColumnIndex].Name == "RangeMax")
            {
                if (e.FormattedValue.ToString().Length > 0)
                {
                    if (LandedCostLib.IsNumeric(e.FormattedValue) == false)
                    {
                        MessageBox.Show("Range values must be numeric.", "Discount Filter Setup", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        // Cancelling keeps focus in the cell until the user enters text that
                        // LandedCostLib.IsNumeric accepts, or clears the cell.
                        e.Cancel = true;
                    }
                }
            }
        }

        /// <summary>
        /// Validates the rows on the current tab before switching to the other tab.
        /// </summary>
        private void tabControl1_Selecting(object sender, TabControlCancelEventArgs e)
        {
            // Blocks the tab change while any row in the whole table fails ValidRow, so
            // SelectedIndexChanged does not run.
            if (!ValidTable())
            {
                e.Cancel = true;
            }
        }

        private void dgvFilters_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            // Entering an empty ItemFilterType or RangeFilterMethod cell fills it with 0. The
            // combo then shows a selection, and the row no longer fails the DBNull check in
            // ValidRow.
            if (e.ColumnIndex == dgvFilters.Columns["ItemFilterType"].Index ||
                e.ColumnIndex == dgvFilters.Columns["RangeFilterMethod"].Index)
            {
                if (dgvFilters[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
                {
                    dgvFilters[e.ColumnIndex, e.RowIndex].Value = 0;
                }
            }
        }
    }
}
