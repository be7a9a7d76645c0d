/*
 * Edits landed cost templates in a grid bound to a DataTable, which is loaded from the
 * LandedCostTemplates table through one open connection and a SqlDataAdapter whose insert, update
 * and delete commands come from a SqlCommandBuilder. Initialize must run before the form loads: it
 * stores the configuration that supplies the connection string and builds the grid columns, and
 * Load then fills the table and applies the date filter. Add inserts a row in the database at once
 * with Verified false. Delete only clears Status and hides the row, and Accept validates every
 * row, marks all rows verified and writes the table back. Cancel, after an Add, removes from the
 * database the rows that are still unverified. Cell events lock or open the rate type, cost and
 * the two part instruction cells to match the chosen cost type, rate type and distribution method.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Globalization;

using ZALDETIA.ApplicationObject;
using ZALDETIA.SchedulerNET;
using ZALDETIA.Errorhandler;
using TormeVex;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
    public partial class FormLandedCostTemplates : System.Windows.Forms.Form
    {
        HelpProvider hpHelpProvider; // need a help provider to link the form with a help file
        const string HELP_FILE_NAME = "CalnoVio.chm"; // help file name
        const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Landed_Costs_Templates_Form.htm"; // help file topic

        /// <summary>
        /// Source of the SchedulerConfiguration, and also passed on to the Filters dialog.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// Supplies the alternate row color and the connection string; it is set in Initialize, so
        /// GetFENMEROConn works only after Initialize has run.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// Created by GetLandedCostTemplates; its generated insert, update and delete commands
        /// carry every write the form makes, from Add, Accept and Cancel.
        /// </summary>
        private SqlDataAdapter m_oDataAdapter;
        private SqlConnection m_oSqlConnection;
        /// <summary>
        /// The grid's data source; it is null if loading failed, which is why Add, Accept and
        /// ToggleInactive return early on null.
        /// </summary>
        private DataTable m_oDataTable;
        private SqlCommandBuilder m_oCommandBuilder;
        /// <summary>
        /// Holds the message for the first row ValidRow rejects; Accept resets it before each
        /// validation pass.
        /// </summary>
        private string m_sErrorMessage;
        /// <summary>
        /// Set only by Add; it tells Cancel that the database may hold inserted rows Accept never
        /// verified, which must be removed.
        /// </summary>
        private bool m_HasUnverifiedRows;

        public FormLandedCostTemplates()
        {
            InitializeComponent();

            // set up the help key system
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true; // create the help button in the corner

            // set the appropriate properties to enable this form for F1 help - specifically, indicate what file in the helpNamespace
            // property will be displayed. *KEEP THIS LINE OF CODE BEFORE THE ONES FOLLOWING!
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;

            // indicate that help is supported for this form, and specify the topic
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);

            // set this to control how the help topic is shown
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);

            // tell the provider that help goes with this form
            hpHelpProvider.SetShowHelp(this, true);
        }

        /// <summary>
        /// Must be called before the form is shown, because Load reads the connection string from
        /// the configuration stored here and binds data to the columns built here.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, clsApplicationObject appObject, System.Drawing.Icon icon)
        {
            this.Icon = icon;
            m_oDataAccess = dataAccess;
            m_oAppObject = appObject;
            m_oConfig = m_oDataAccess.SchedulerConfiguration;
            DataGridViewCellStyle style = new DataGridViewCellStyle();
            style.BackColor = m_oConfig.AlternateRowColor;
            dgvTemplates.AlternatingRowsDefaultCellStyle = style;
            // Columns are built once here; each later bind maps table fields to them through
            // DataPropertyName.
            SetupLandedCostDGVColumns();
        }

        /// <summary>
        /// Called only from Load, while the grid has no data source yet, so clearing its rows is
        /// allowed. If loading fails, the data source becomes null and m_oDataTable stays null.
        /// </summary>
        private void PopulateDGVTemplates()
        {
            dgvTemplates.Rows.Clear();
            m_oDataTable = GetLandedCostTemplates();
            dgvTemplates.DataSource = m_oDataTable;
            // Hidden rows and per-cell read-only states belong to grid rows, not to the table, so
            // they are set again after binding.
            RestoreRowStates();
        }

        /// <summary>
        /// Builds every grid column once. The three combo columns list the members of an enum, show
        /// each member's description as text, and store the member's int value as the key.
        /// </summary>
        private void SetupLandedCostDGVColumns()
        {
            // template number
            dgvTemplates.Columns.Add("TemplateNumber", "Template #");
            // Read-only because the ID is the identity value the database assigns on insert.
            dgvTemplates.Columns["TemplateNumber"].DataPropertyName = "LandedCostTemplateID";
            dgvTemplates.Columns["TemplateNumber"].Width = 75;
            dgvTemplates.Columns["TemplateNumber"].ReadOnly = true;

            // name
            dgvTemplates.Columns.Add("Name", "Name");
            dgvTemplates.Columns["Name"].DataPropertyName = "Name";
            dgvTemplates.Columns["Name"].Width = 100;

            // description
            dgvTemplates.Columns.Add("Description", "Description");
            dgvTemplates.Columns["Description"].DataPropertyName = "Description";
            dgvTemplates.Columns["Description"].Width = 150;

            // cost type
            Dictionary<int, string> typeblock = new Dictionary<int, string>();
            // If two enum members share a value, the indexer keeps the description of the later
            // one, so the combo shows one entry per value.
            foreach (LandedCostCostType type in Enum.GetValues(typeof(LandedCostCostType)))
            {
                typeblock[(int)type] = LandedCostLib.GetEnumDescription(type);
            }
            DataGridViewComboBoxColumn landedCostTypeCol = new DataGridViewComboBoxColumn();
            // A BindingSource over the dictionary exposes KeyValuePair items, hence Value for
            // display and Key for the stored value.
            landedCostTypeCol.DataSource = new BindingSource(typeblock, null);
            landedCostTypeCol.DisplayMember = "Value";
            landedCostTypeCol.ValueMember = "Key";
            landedCostTypeCol.Name = "CostType";
            landedCostTypeCol.HeaderText = "Cost Type";
            landedCostTypeCol.DataPropertyName = "CostType";
            dgvTemplates.Columns.Add(landedCostTypeCol);
            dgvTemplates.Columns["CostType"].Width = 100;

            // cost
            dgvTemplates.Columns.Add("Cost", "Cost");
            dgvTemplates.Columns["Cost"].DataPropertyName = "Cost";
            dgvTemplates.Columns["Cost"].ValueType = typeof(string);
            dgvTemplates.Columns["Cost"].Width = 64;
            dgvTemplates.Columns["Cost"].DefaultCellStyle.Format = "c4";

            // rate type
            Dictionary<int, string> rateblock = new Dictionary<int, string>();
            foreach (LandedCostRateType type in Enum.GetValues(typeof(LandedCostRateType)))
            {
                rateblock[(int)type] = LandedCostLib.GetEnumDescription(type);
            }
            DataGridViewComboBoxColumn landedCostRateCol = new DataGridViewComboBoxColumn();
            landedCostRateCol.DataSource = new BindingSource(rateblock, null);
            landedCostRateCol.DisplayMember = "Value";
            landedCostRateCol.ValueMember = "Key";
            landedCostRateCol.Name = "RateType";
            landedCostRateCol.HeaderText = "Rate Type";
            landedCostRateCol.DataPropertyName = "RateType";
            dgvTemplates.Columns.Add(landedCostRateCol);
            dgvTemplates.Columns["RateType"].Width = 100;
            // Locked for the whole column; EnableAppropriateCells opens single cells when their
            // cost type is Auto.
            dgvTemplates.Columns["RateType"].ReadOnly = true;

            //type instruction
            dgvTemplates.Columns.Add("PartInstructionForRateType", "Rate Type Instruction");
            dgvTemplates.Columns["PartInstructionForRateType"].DataPropertyName = "PartInstructionForRateType";
            dgvTemplates.Columns["PartInstructionForRateType"].ValueType = typeof(string);
            dgvTemplates.Columns["PartInstructionForRateType"].Width = 100;

            // distribution method
            Dictionary<int, string> methodblock = new Dictionary<int, string>();
            foreach (LandedCostDistributionMethod method in Enum.GetValues(typeof(LandedCostDistributionMethod)))
            {
                methodblock[(int)method] = LandedCostLib.GetEnumDescription(method);
            }
            DataGridViewComboBoxColumn landedCostMethodCol = new DataGridViewComboBoxColumn();
            landedCostMethodCol.DataSource = new BindingSource(methodblock, null);
            landedCostMethodCol.DisplayMember = "Value";
            landedCostMethodCol.ValueMember = "Key";
            landedCostMethodCol.Name = "DistributionMethod";
            landedCostMethodCol.HeaderText = "Distribution Method";
            landedCostMethodCol.DataPropertyName = "DistributionMethod";
            dgvTemplates.Columns.Add(landedCostMethodCol);
            dgvTemplates.Columns["DistributionMethod"].Width = 100;

            //distribution instruction
            dgvTemplates.Columns.Add("PartInstructionForDistMethod", "Distribution Method Instruction");
            // The column name differs from its field, PartInstructionForDistribution: grid code
            // uses the column name, while ValidRow uses the field name.
            dgvTemplates.Columns["PartInstructionForDistMethod"].DataPropertyName = "PartInstructionForDistribution";
            dgvTemplates.Columns["PartInstructionForDistMethod"].ValueType = typeof(string);
            dgvTemplates.Columns["PartInstructionForDistMethod"].Width = 115;

            // order
            dgvTemplates.Columns.Add("Order", "Order");
            dgvTemplates.Columns["Order"].DataPropertyName = "LandedCostOrder";
            dgvTemplates.Columns["Order"].ValueType = typeof(string);
            dgvTemplates.Columns["Order"].Width = 50;
            // Two sections: positive values show their digits and negative values show nothing, so
            // the -1 that Add and CellValidating store as no order displays blank. Zero also
            // formats blank under the ## pattern.
            dgvTemplates.Columns["Order"].DefaultCellStyle.Format = "##;''";

            // filters
            DataGridViewButtonColumn filterCol = new DataGridViewButtonColumn();
            filterCol.HeaderText = "Filters";
            filterCol.Name = "Filters";
            filterCol.Text = "Filters...";
            filterCol.UseColumnTextForButtonValue = true;
            dgvTemplates.Columns.Add(filterCol);
            dgvTemplates.Columns["Filters"].Width = 75;

            // effective date
            CalendarColumn startDateCol = new CalendarColumn();
            startDateCol.HeaderText = "Effective Date";
            startDateCol.Name = "EffectiveDate";
            startDateCol.DataPropertyName = "EffectiveDate";
            dgvTemplates.Columns.Add(startDateCol);
            ((CalendarColumn)dgvTemplates.Columns["EffectiveDate"]).ShowCheckbox = true;
            
            // expiration date
            CalendarColumn expirationDateColumn = new CalendarColumn();
            expirationDateColumn.HeaderText = "Expiration Date";
            expirationDateColumn.Name = "ExpirationDate";
            expirationDateColumn.DataPropertyName = "ExpirationDate";
            dgvTemplates.Columns.Add(expirationDateColumn);
            ((CalendarColumn)dgvTemplates.Columns["ExpirationDate"]).ShowCheckbox = true;
            
            // always applies
            DataGridViewCheckBoxColumn alwaysAppliesColumn = new DataGridViewCheckBoxColumn();
            alwaysAppliesColumn.Name = "AlwaysApply";
            alwaysAppliesColumn.HeaderText = "Always Apply";
            alwaysAppliesColumn.DataPropertyName = "AlwaysApply";
            dgvTemplates.Columns.Add(alwaysAppliesColumn);
            dgvTemplates.Columns["AlwaysApply"].Width = 50;
            
            // calculate across shipment
            DataGridViewCheckBoxColumn calculateAcrossShipmentCol = new DataGridViewCheckBoxColumn();
            calculateAcrossShipmentCol.Name = "CalculateAcrossShipment";
            calculateAcrossShipmentCol.HeaderText = "Calculate Across Shipment";
            calculateAcrossShipmentCol.DataPropertyName = "CalculateAcrossShipment";
            dgvTemplates.Columns.Add(calculateAcrossShipmentCol);
            dgvTemplates.Columns["CalculateAcrossShipment"].Width = 100;

            // status
            dgvTemplates.Columns.Add("Status", "Status");
            dgvTemplates.Columns["Status"].DataPropertyName = "Status";
            dgvTemplates.Columns["Status"].Visible = false;

            // verified
            dgvTemplates.Columns.Add("Verified", "Verified");
            dgvTemplates.Columns["Verified"].DataPropertyName = "Verified";
            dgvTemplates.Columns["Verified"].Visible = false;
        }

        /// <summary>
        /// Loads only rows whose Status is set, so templates that were deleted and accepted do not
        /// show again. The connection opened here stays open in m_oSqlConnection. SqlCommandBuilder
        /// derives the write commands from the SELECT *, which needs the table's key among the
        /// returned columns.
        /// </summary>
        private DataTable GetLandedCostTemplates()
        {
            SqlCommand cmd = null;
            DataSet objDataSet = null;
            DataTable returnTable = null;

            try
            {
                m_oSqlConnection = GetFENMEROConn();
                objDataSet = new DataSet();
                cmd = new SqlCommand("SELECT * FROM LandedCostTemplates WHERE (LandedCostTemplates.Status = CAST(1 AS BIT))", m_oSqlConnection);

                m_oDataAdapter = new SqlDataAdapter(cmd);
                m_oCommandBuilder = new SqlCommandBuilder(m_oDataAdapter);
                m_oDataAdapter.UpdateCommand = m_oCommandBuilder.GetUpdateCommand();
                m_oDataAdapter.InsertCommand = m_oCommandBuilder.GetInsertCommand();
                m_oDataAdapter.DeleteCommand = m_oCommandBuilder.GetDeleteCommand();
                m_oDataAdapter.Fill(objDataSet, "LandedCostTemplates");

                returnTable = objDataSet.Tables["LandedCostTemplates"];
            }
            catch (Exception ex)
            {
                // The error is shown here instead of thrown, so the caller gets null and the form
                // opens with an empty grid.
                ErrorHandler newForm = new ErrorHandler(ex);
                newForm.ShowDialog();
                newForm.Dispose();
            }
            finally
            {
                if (cmd != null)
                {
                    cmd.Dispose();
                    cmd = null;
                }
            }

            return returnTable;
        }

        /// <summary>
        /// Returns whether the row may be saved and, on false, leaves the reason in
        /// m_sErrorMessage. Checks run in order and the first failure wins. For example, a row with
        /// a name but no description fails on the description even if its cost type is also empty.
        /// </summary>
        private bool ValidRow(DataRow dr)
        {
            bool valid = true;
            // A row with Status false and an ID is one flagged by Delete; it passes unchecked,
            // since it is only written back as inactive.
            if (Convert.ToBoolean(dr["Status"]) == false && dr["LandedCostTemplateID"] != System.DBNull.Value && dr["LandedCostTemplateID"].ToString().Length > 0)
            {
                valid = true; // for rows that are being deleted
            }
            else if (dr["Name"].ToString().Length == 0)
            {
                valid = false;
                m_sErrorMessage = "Please enter a name for each template.";
            }
            else if (dr["Description"].ToString().Length == 0)
            {
                valid = false;
                m_sErrorMessage = "Please enter a description for each template.";
            }
            else if (dr["DistributionMethod"] == System.DBNull.Value || Convert.ToInt32(dr["DistributionMethod"]) < 0)
            {
                valid = false;
                m_sErrorMessage = "Please select a distibution method for each template.";
            }
            else if (dr["CostType"] == System.DBNull.Value || Convert.ToInt32(dr["CostType"]) < 0)
            {
                valid = false;
                m_sErrorMessage = "Please select a cost type for each template.";
            }
            else
            {
                // Cost may be empty or non-numeric only for Manual rows, and
                // EnableAppropriateCells clears Cost on those rows anyway.
                if (dr["Cost"].ToString().Length == 0 || !LandedCostLib.IsNumeric(dr["Cost"]))
                {
                    if ((LandedCostCostType)dr["CostType"] != LandedCostCostType.Manual)
                    {
                        valid = false;
                        m_sErrorMessage = "Please enter a valid numeric cost for each template.";
                        return valid;
                    }
                }
                // Rate type is required only for Auto; any other cost type passes with it empty.
                if (dr["RateType"] == System.DBNull.Value || Convert.ToInt32(dr["RateType"]) < 0)
                {
                    if ((LandedCostCostType)dr["CostType"] == LandedCostCostType.Auto)
                    {
                        valid = false;
                        m_sErrorMessage = "Please select a rate type for each template with a cost type of Auto.";
                        return valid;
                    }
                }
                // A part instruction is required only when the rate type is Part; both null and an
                // empty string count as missing.
                if (dr["RateType"] != System.DBNull.Value && Convert.ToInt32(dr["RateType"]) == (int)LandedCostRateType.Part)
                {
                    if (dr["PartInstructionForRateType"] == System.DBNull.Value || 
                        (dr["PartInstructionForRateType"] != System.DBNull.Value 
                        && dr["PartInstructionForRateType"].ToString() == string.Empty))
                    {
                        valid = false;
                        m_sErrorMessage = "Please enter a part instruction for each template with that rate type.";
                        return valid;
                    }
                }
                // The same rule for the distribution method is checked last, so it needs no early
                // return; valid is returned just below.
                if (dr["DistributionMethod"] != System.DBNull.Value && Convert.ToInt32(dr["DistributionMethod"]) == (int)LandedCostDistributionMethod.Part)
                {
                    if (dr["PartInstructionForDistribution"] == System.DBNull.Value ||
                        (dr["PartInstructionForDistribution"] != System.DBNull.Value
                        && dr["PartInstructionForDistribution"].ToString() == string.Empty))
                    {
                        valid = false;
                        m_sErrorMessage = "Please enter a part instruction for each template with that distribution method.";
                    }
                }
            }
            
            return valid;
        }

        /// <summary>
        /// Acts on the current row only. Auto opens the rate type cell; any other cost type, or
        /// none, clears that cell to null and locks it. Manual clears and greys out Cost, while any
        /// other cost type, or none, reopens it. Called after a cost type edit and on a click in
        /// the rate type column.
        /// </summary>
        private void EnableAppropriateCells()
        {
            if (dgvTemplates.CurrentRow == null)
            {
                return;
            }

            if (dgvTemplates.CurrentRow.Cells["CostType"].Value != null && 
                dgvTemplates.CurrentRow.Cells["CostType"].Value != System.DBNull.Value &&
                (LandedCostCostType)dgvTemplates.CurrentRow.Cells["CostType"].Value == LandedCostCostType.Auto)
            {
                dgvTemplates.CurrentRow.Cells["RateType"].ReadOnly = false;
                dgvTemplates.CurrentRow.Cells["RateType"].ToolTipText = "";
            }
            else
            {
                dgvTemplates.CurrentRow.Cells["RateType"].Value = DBNull.Value;
                dgvTemplates.CurrentRow.Cells["RateType"].ReadOnly = true;
                dgvTemplates.CurrentRow.Cells["RateType"].ToolTipText = "This field is disabled when the cost type is not Auto";
            }
            if (dgvTemplates.CurrentRow.Cells["CostType"].Value != null && dgvTemplates.CurrentRow.Cells["CostType"].Value != System.DBNull.Value && (LandedCostCostType)dgvTemplates.CurrentRow.Cells["CostType"].Value == LandedCostCostType.Manual)
            {
                dgvTemplates.CurrentRow.Cells["Cost"].Value = System.DBNull.Value;
                dgvTemplates.CurrentRow.Cells["Cost"].ReadOnly = true;
                dgvTemplates.CurrentRow.Cells["Cost"].Style.BackColor = System.Drawing.Color.LightGray;
                dgvTemplates.CurrentRow.Cells["Cost"].ToolTipText = "This field is disabled when the cost type is Manual";
            }
            else
            {
                dgvTemplates.CurrentRow.Cells["Cost"].ReadOnly = false;
                dgvTemplates.CurrentRow.Cells["Cost"].Style.BackColor = System.Drawing.SystemColors.Window;
                dgvTemplates.CurrentRow.Cells["Cost"].ToolTipText = "";
            }

            return;
        }

        /// <summary>
        /// Commits any pending cell edit before the filter changes. With Show Inactive checked,
        /// every loaded row is shown. Otherwise only rows show whose effective date is empty or not
        /// after today and whose expiration date is empty or not before today.
        /// </summary>
        private void ToggleInactive()
        {
            if (m_oDataTable == null)
            {
                return;
            }
            dgvTemplates.EndEdit();
            if (this.tsbShowInactive.Checked)
            {
                m_oDataTable.DefaultView.RowFilter = string.Empty;
            }
            else
            {
                // DataView expressions take date literals between # marks; invariant
                // month/day/year formatting keeps the literal the same whatever the user's
                // culture.
                m_oDataTable.DefaultView.RowFilter = "(EffectiveDate IS NULL OR EffectiveDate <= #" + DateTime.Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#) AND (ExpirationDate IS NULL OR ExpirationDate >= #" + DateTime.Today.ToString("MM/dd/yyyy", CultureInfo.InvariantCulture) + "#)";
            }
            dgvTemplates.DataSource = m_oDataTable;
            RestoreRowStates();
        }

        /// <summary>
        /// Runs on load and again whenever the view changes, as the grid then rebuilds its rows:
        /// rows flagged by Delete are hidden, rows whose cost type is not Auto get a locked rate
        /// type, and Manual rows also get a locked, cleared cost, matching EnableAppropriateCells.
        /// </summary>
        private void RestoreRowStates()
        {
            // Status is tested with is bool, so a row whose Status is empty counts as not deleted.
            foreach (DataGridViewRow dr in dgvTemplates.Rows)
            {
                if (dr.Cells["Status"].Value is bool && !(bool)dr.Cells["Status"].Value)
                {
                    // The current row cannot be made invisible, so the current cell is cleared
                    // first.
                    if (dr == dgvTemplates.CurrentRow)
                    {
                        dgvTemplates.CurrentCell = null;
                    }
                    dr.Visible = false;
                }
                else if (dr.Cells["CostType"].Value != null && dr.Cells["CostType"].Value != System.DBNull.Value && (LandedCostCostType)dr.Cells["CostType"].Value != LandedCostCostType.Auto)
                {
                    dr.Cells["RateType"].ReadOnly = true;
                    dr.Cells["RateType"].ToolTipText = "This field is disabled when the cost type is not Auto";
                    if ((LandedCostCostType)dr.Cells["CostType"].Value == LandedCostCostType.Manual)
                    {
                        dr.Cells["Cost"].Style.BackColor = System.Drawing.Color.LightGray;
                        dr.Cells["Cost"].ToolTipText = "This field is disabled when the cost type is Manual";
                        dr.Cells["Cost"].Value = System.DBNull.Value;
                        dr.Cells["Cost"].ReadOnly = true;
                    }
                }
            }
        }

        /// <summary>
        /// Returns a connection that is already open; the caller keeps it in m_oSqlConnection, and
        /// Accept or Cancel closes it.
        /// </summary>
        private SqlConnection GetFENMEROConn()
        {
            SqlConnection conn = new SqlConnection(); 
            conn.ConnectionString = m_oConfig.FENMEROConnectionString;
            conn.Open();
            return conn;
        }

        /// <summary>
        /// Each added template is written to the database at once, not at Accept. Status true lets
        /// the loading query find it again. Verified false marks it for removal by Cancel until
        /// Accept sets it, and LandedCostOrder -1 means no order and shows blank.
        /// </summary>
        private void tsbAdd_Click(object sender, EventArgs e)
        {
            if (m_oDataTable == null)
            {
                return;
            }
            m_HasUnverifiedRows = true;
            m_oDataTable.Rows.Add(m_oDataTable.NewRow());
            m_oDataTable.Rows[m_oDataTable.Rows.Count - 1]["Status"] = true;
            m_oDataTable.Rows[m_oDataTable.Rows.Count - 1]["Verified"] = false;
            m_oDataTable.Rows[m_oDataTable.Rows.Count - 1]["LandedCostOrder"] = -1;
            DataRow[] addedRows = { m_oDataTable.Rows[m_oDataTable.Rows.Count - 1] };
            // Update on this one row runs only the generated insert; other pending edits in the
            // table are not sent.
            m_oDataAdapter.Update(addedRows);
            // The local copy is removed from the table without being deleted in the database. Then
            // the stored row is read back by the ID the insert was given, to replace it with the
            // stored row and its ID. @@IDENTITY is the last ID assigned on this connection, so
            // the query's row order and other users' inserts do not matter.
            m_oDataTable.Rows.Remove(m_oDataTable.Rows[m_oDataTable.Rows.Count - 1]);
            // The refreshed row gives the grid a stored TemplateNumber, which CellClick reads as
            // an int before it opens the Filters dialog.
            new SqlDataAdapter(new SqlCommand("SELECT * FROM LandedCostTemplates WHERE LandedCostTemplateID = @@IDENTITY", m_oSqlConnection)).Fill(m_oDataTable);
        }

        /// <summary>
        /// Only flags the row: Accept sends Status false as an update, while Cancel never sends it.
        /// </summary>
        private void tsbDelete_Click(object sender, EventArgs e)
        {
            if (dgvTemplates.CurrentRow != null && dgvTemplates.CurrentRow.Index > -1)
            {
                // The index is read first because clearing the current cell leaves CurrentRow
                // null.
                int currentRow = dgvTemplates.CurrentRow.Index;
                dgvTemplates.CurrentRow.Cells["Status"].Value = false;
                dgvTemplates.CurrentRow.Selected = false;
                // The row being hidden must stop being current, or hiding it is refused.
                dgvTemplates.CurrentCell = null;
                dgvTemplates.Rows[currentRow].Visible = false;
            }
        }

        /// <summary>
        /// Validates rows in table order and stops at the first invalid one, so only one message is
        /// shown. On success, every row is marked verified, including rows flagged by Delete. The
        /// whole table is then written back, and the connection is closed before the dialog returns
        /// OK. On failure the form stays open with its edits.
        /// </summary>
        private void btnAccept_Click(object sender, EventArgs e)
        {
            if (m_oDataTable == null)
            {
                return;
            }
            bool allValid = true;
            m_sErrorMessage = "";
            this.Cursor = Cursors.WaitCursor;
            foreach (DataRow dr in m_oDataTable.Rows)
            {
                allValid = ValidRow(dr);
                if (!allValid)
                {
                    break;
                }
            }
            if (allValid)
            {
                foreach (DataRow dr in m_oDataTable.Rows)
                {
                    // Marking every row verified keeps rows added in this session from being
                    // deleted by Cancel in a later session of the form.
                    dr["Verified"] = true;
                    dr.EndEdit();
                }
                // Rows flagged by Delete go out as updates with Status false, so they stay in the
                // table, but the loading query's Status filter leaves them out.
                m_oDataAdapter.Update(m_oDataTable);
                m_oSqlConnection.Close();
                DialogResult = DialogResult.OK;
                Close();
            }
            this.Cursor = Cursors.Default;
            if (!allValid)
            {
                MessageBox.Show(m_sErrorMessage, "Landed Cost Templates", MessageBoxButtons.OK, MessageBoxIcon.Error);
            }
        }

        /// <summary>
        /// Without an Add in this session nothing is written: the connection is closed, and all
        /// edits and Delete flags are discarded.
        /// </summary>
        private void btnCancel_Click(object sender, EventArgs e)
        {
            if (m_HasUnverifiedRows)
            {
                // Local edits are dropped and the table is read again with the loading query, so
                // the delete pass below sees the stored rows.
                m_oDataTable.Rows.Clear();
                m_oDataAdapter.Fill(m_oDataTable);
                // The loop walks backwards because removing a row shifts the indices of the rows
                // after it. Each bound DataRow is deleted, and the Update below
                // sends those deletes. Templates inserted by Add and never accepted therefore
                // leave the database.
                for (int x = dgvTemplates.Rows.Count - 1; x >= 0; x--)
                {
                    // An empty or false Verified marks a row that Add inserted and Accept never
                    // confirmed.
                    if (dgvTemplates.Rows[x].Cells["Verified"].Value == System.DBNull.Value || !(bool)dgvTemplates.Rows[x].Cells["Verified"].Value)
                    {
                        ((DataRowView)dgvTemplates.Rows[x].DataBoundItem).Delete();
                    }
                }
                foreach (DataRow dr in m_oDataTable.Rows)
                {
                    dr.EndEdit();
                }
                m_oDataAdapter.Update(m_oDataTable);
            }
            // The check covers a failed load, where no connection was kept.
            if (m_oSqlConnection != null)
            {
                m_oSqlConnection.Close();
            }
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>
        /// Works from the current cell, not from the clicked cell in e; the null check covers the
        /// case with no current cell, as right after Delete.
        /// </summary>
        private void dgvTemplates_CellClick(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvTemplates.CurrentCell == null)
            {
                return;
            }
            if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["Filters"]))
            {
                int templateID = (int)dgvTemplates.CurrentRow.Cells["TemplateNumber"].Value;
                FormLandedCostTemplateFilters newForm = new FormLandedCostTemplateFilters();
                // The dialog is shown modally for this template's ID and disposed once it closes.
                newForm.Initialize(m_oDataAccess, m_oAppObject, Icon, templateID);
                newForm.ShowDialog();
                newForm.Dispose();
            }
            else if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["RateType"]))
            {
                EnableAppropriateCells();
            }
        }

        /// <summary>
        /// Once a cost type edit is committed, the row's rate type and cost cells are locked or
        /// reopened to match.
        /// </summary>
        private void dgvTemplates_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            if (dgvTemplates.CurrentCell.ColumnIndex == dgvTemplates.Columns.IndexOf(dgvTemplates.Columns["CostType"]))
            {
                EnableAppropriateCells();
            }
        }

        /// <summary>
        /// Show Inactive starts unchecked, so the first ToggleInactive applies the date filter.
        /// </summary>
        private void FormLandedCostTemplates_Load(object sender, EventArgs e)
        {
            PopulateDGVTemplates();
            ToggleInactive();
        }

        /// <summary>
        /// Setting Cancel keeps the user in the cell until the value is fixed. Cost is checked only
        /// while its cell is editable. A value may be empty, or numeric either as typed or after
        /// one leading $, so $12.5 is checked as 12.5.
        /// </summary>
        private void dgvTemplates_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            if (e.ColumnIndex == dgvTemplates.Columns["Cost"].Index && dgvTemplates[e.ColumnIndex, e.RowIndex].ReadOnly == false)
            {
                string newValue = e.FormattedValue.ToString();
                if (newValue.Length > 0 && ((newValue.StartsWith("$") && !LandedCostLib.IsNumeric(newValue.Substring(1))) || (!newValue.StartsWith("$") && !LandedCostLib.IsNumeric(newValue))))
                {
                    MessageBox.Show("Cost values must be numeric", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
            else if (e.ColumnIndex == dgvTemplates.Columns["Order"].Index)
            {
                // Order: an empty value is stored as -1, meaning no order; otherwise the text must
                // parse as an int of at least 1, so 0, -3 and 1.5 are all rejected.
                string newValue = e.FormattedValue.ToString();
                int newValueInt = 0;
                if (newValue == "")
                {
                    dgvTemplates[e.ColumnIndex, e.RowIndex].Value = -1;
                }
                else if (int.TryParse(newValue, out newValueInt) == false || newValueInt < 1)
                {
                    MessageBox.Show("Order values must be positive integers (leave blank for no order)", "Landed Cost Error", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// When the user enters an empty, editable cost type, rate type or distribution method
        /// cell, it is set to 0 so the row holds a key at once; a locked rate type cell is left
        /// empty.
        /// </summary>
        private void dgvTemplates_CellEnter(object sender, DataGridViewCellEventArgs e)
        {
            if (e.ColumnIndex == dgvTemplates.Columns["CostType"].Index ||
                e.ColumnIndex == dgvTemplates.Columns["RateType"].Index ||
                e.ColumnIndex == dgvTemplates.Columns["DistributionMethod"].Index)
            {
                if (dgvTemplates[e.ColumnIndex, e.RowIndex].ReadOnly == false &&
                    dgvTemplates[e.ColumnIndex, e.RowIndex].Value == System.DBNull.Value)
                {
                    dgvTemplates[e.ColumnIndex, e.RowIndex].Value = 0;
                }
            }
        }

        private void tsbShowInactive_Click(object sender, EventArgs e)
        {
            ToggleInactive();
        }

        /// <summary>
        /// Runs as each cell is drawn, so each of the two part instruction cells is locked and
        /// greyed while its rate type or distribution method is empty or not Part, and reopened
        /// when it is Part. Unlike CellLeave, it never clears the text.
        /// </summary>
        private void dgvTemplates_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
        {
            if (e.ColumnIndex == dgvTemplates.Columns["PartInstructionForRateType"].Index && dgvTemplates.Columns["PartInstructionForRateType"].Visible)
            {
                if (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value == System.DBNull.Value 
                    || (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != null 
                    && dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != System.DBNull.Value 
                    && (LandedCostRateType)dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != LandedCostRateType.Part))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = System.Drawing.Color.LightGray;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = System.Drawing.SystemColors.Window;
                }
            }

            if (e.ColumnIndex == dgvTemplates.Columns["PartInstructionForDistMethod"].Index && dgvTemplates.Columns["PartInstructionForDistMethod"].Visible)
            {
                if (dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value == System.DBNull.Value 
                    || (dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value != null 
                    && dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value != System.DBNull.Value 
                    && (LandedCostDistributionMethod)dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value != LandedCostDistributionMethod.Part))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = System.Drawing.Color.LightGray;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = System.Drawing.SystemColors.Window;
                }
            }
        }

        /// <summary>
        /// The value is committed with EndEdit before it is read, so the check sees the choice just
        /// made, not the old one. When the new rate type or distribution method is not Part, its
        /// part instruction cell is locked, greyed and emptied; when it is Part, the cell is
        /// opened.
        /// </summary>
        private void dgvTemplates_CellLeave(object sender, DataGridViewCellEventArgs e)
        {
            //Force the cell in row with index e.RowIndex and column with index e.ColumnIndex
            //to validate.  When validating method runs, check it's column's index and set the
            //other columns as read only.
            //http://msdn.microsoft.com/en-us/library/system.windows.forms.datagridview.endedit.aspx
            if (e.ColumnIndex == dgvTemplates.Columns["RateType"].Index)
            {
                dgvTemplates.EndEdit();

                if (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value == System.DBNull.Value 
                    || (dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != null 
                    && dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value != System.DBNull.Value 
                    && Convert.ToByte(dgvTemplates.Rows[e.RowIndex].Cells["RateType"].Value) != (byte)LandedCostRateType.Part))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = System.Drawing.Color.LightGray;
                    // Emptied so that an old instruction is not saved for a row whose rate type no
                    // longer needs one.
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Value = string.Empty;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForRateType"].Style.BackColor = System.Drawing.SystemColors.Window;
                }
            }

            if (e.ColumnIndex == dgvTemplates.Columns["DistributionMethod"].Index)
            {
                dgvTemplates.EndEdit();

                if (dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value == System.DBNull.Value
                    || (dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value != null 
                    && dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value != System.DBNull.Value 
                    && Convert.ToByte(dgvTemplates.Rows[e.RowIndex].Cells["DistributionMethod"].Value) != (byte)LandedCostDistributionMethod.Part))
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = true;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = System.Drawing.Color.LightGray;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Value = string.Empty;
                }
                else
                {
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].ReadOnly = false;
                    dgvTemplates.Rows[e.RowIndex].Cells["PartInstructionForDistMethod"].Style.BackColor = System.Drawing.SystemColors.Window;
                }
            }
        }
    }
}
