/*
 * Lets a user edit the units of measure of one item master record in a grid and saves them with a
 * list of change reasons. Initialize must run first: it keeps the data access object and flags,
 * loads the item's active units into a DataTable bound to the grid, copies that table, and records
 * the original stock, purchase, resell and cut length units. Deleting a unit only sets its Status
 * to false, so deleted rows stay in the table. On Accept, ValidateUoM checks the selections and
 * sets change flags, and SaveUnits reads the chosen units. The table, the change reasons and any
 * stock unit conversion then go to the data access object.
 */
namespace ZALDETIA.ItemMasterControl
{
	using System;
	using System.Collections.Generic;
	using System.ComponentModel;
	using System.Data;
	using System.Windows.Forms;
	using ZALDETIA.Errorhandler;
	using ZALDETIA.SchedulerNET;
	using System.Data.SqlClient;

	/// <summary>
	/// The caller reads the result through DialogResult and through the UnitOfStock,
	/// DefaultUnitOfPurchase, UnitOfResell and factor properties, which SaveUnits fills.
	/// </summary>
	public class FormUnitsOfMeasure : System.Windows.Forms.Form
	{
		private System.Windows.Forms.HelpProvider hpHelpProvider;

		/// <summary>
		/// Set by Initialize; supplies the scheduler configuration and does the save, the reason
		/// logging and the lot conversion in btnOK_Click.
		/// </summary>
		private ZALDETIA.SchedulerNET.BaseDataAccess m_oDataAccess;
		/// <summary>
		/// Must be set before any load, since GetFENMEROConn reads its connection string from it.
		/// </summary>
		private ZALDETIA.SchedulerNET.SchedulerConfiguration m_oSchedulerConfig;
		// Private variable to store the item master id.
		private int m_iItemMasterID;
		// Default is false.
		private bool m_bResell;

		/// <summary>
		/// Current names: SaveUnits sets stock and purchase, ValidateUoM and SaveUnits set resell,
		/// and only ValidateUoM sets cut length. PopulateUoMDGV sets the Original names, and
		/// btnOK_Click compares the two sets when it builds change reasons.
		/// </summary>
		private string m_sUnitOfStock = "";
		private string m_sDefaultPurchaseUnit = "";
		private string m_sUnitOfResell = "";
		private string m_sOriginalUnitOfStock = "";
		private string m_sOriginalDefaultPurchaseUnit = "";
		private string m_sOriginalUnitOfResell = "";
		private string m_sOriginalCutLengthUOM = "";
		private string m_sCutLengthUOM = "";

		/// <summary>
		/// Factors of the chosen purchase and resell units; they stay 1 until SaveUnits finds a row
		/// with that flag.
		/// </summary>
		private double m_fPUOMConversionFactor = 1d;
		private double m_fRUOMConversionFactor = 1d;

		/// <summary>
		/// UnitID of the stock unit as loaded; -1 means no loaded row was the stock unit.
		/// </summary>
		private int m_iOldUnitOfStockID = -1;

		/// <summary>
		/// Opened in GetUoMData and closed only after a completed Accept in btnOK_Click.
		/// </summary>
		private SqlConnection m_oSqlConnection;
		/// <summary>
		/// The bound table holds every loaded and added row, including rows marked deleted; the
		/// original table is a separate copy of the rows as loaded, used as the baseline for change
		/// reasons.
		/// </summary>
		private DataTable m_oDataTable;
		private DataTable m_oOriginalDataTable;
		/// <summary>
		/// The two change flags are set only by ValidateUoM and never cleared, so once true they
		/// stay true for later validations.
		/// </summary>
		private bool m_ChangeInStockUoM = false;
		private bool m_LengthSpecified;
		/// <summary>
		/// UnitID of the default purchase unit as loaded; null when no loaded row was one.
		/// </summary>
		private int? m_iOriginalDefaultPurchaseUoMID = null;
		private bool m_ChangeInDefaultPurchaseUoM = false;
		/// <summary>
		/// Set by DeleteUnits only for rows that already have a UnitID, so deleting a row added in
		/// this session shows no deletion notice.
		/// </summary>
		private bool m_UnitHasBeenDeleted = false;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = @"CalnoVio/TrackPoint_Module/Add_Edit_Units_of_Measure_Form.htm";
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.DataGridView dgvUoM;
		private System.Windows.Forms.Button btnSave;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.ToolStrip tsMain;
		private System.Windows.Forms.ToolStripButton tsbtnAddUnit;
		private System.Windows.Forms.ToolStripButton tsbtnDeleteUnit;
		private System.Windows.Forms.Panel pnlGrid;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel pnlMain;

		/// <summary>
		/// Help opens as a topic of the compiled help file; the title bar help button only appears
		/// because the designer turns off the minimize and maximize boxes.
		/// </summary>
		public FormUnitsOfMeasure()
		{
			InitializeComponent();
            
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);


		}

        #region Public Methods
        /// <summary>
        /// Must be called before the form is shown, because it supplies the data access object
        /// whose configuration gives the connection string, and it loads the grid at the end. A
        /// null icon keeps the form's own icon; without a configuration the alternating row color
        /// is left unchanged.
        /// </summary>
        public void Initialize(BaseDataAccess dataAccess, int itemMasterID, bool resell, bool LengthSpecified, System.Drawing.Icon icon)
		{
			if (icon != null)
				this.Icon = icon;

			m_oDataAccess = dataAccess;

			m_oSchedulerConfig = m_oDataAccess.SchedulerConfiguration;
			if (m_oSchedulerConfig != null)
			{
				dgvUoM.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
			}

			m_iItemMasterID = itemMasterID;
			m_bResell = resell;
			m_LengthSpecified = LengthSpecified;

			PopulateUoMDGV();


        }

        // returns all units of measure for the given item master id.
        public DataTable GetUoMData(int ItemMasterID)
		{
			SqlCommand oSqlCommand = null;
			DataSet oDataSetUoM = null;
            try
			{
				// Each call opens a new connection and keeps it in m_oSqlConnection. The query
				// already returns only rows with Status 1, and on any error the handler dialog is
				// shown and the previous m_oDataTable is returned, which is null on the first
				// load.
				m_oSqlConnection = this.GetFENMEROConn();
				oDataSetUoM = new DataSet();

				// query to get all of the units of measure for the item.
				string sSql = "SELECT UnitsOfMeasure.UnitID, UnitsOfMeasure.ItemMasterID, UnitsOfMeasure.UnitName, "
					+ "UnitsOfMeasure.ConversionFactor, UnitsOfMeasure.IsStockUoM, UnitsOfMeasure.DefaultPurchaseUoM, "
					+ "UnitsOfMeasure.IsResellUoM, UnitsOfMeasure.Status, UnitsOfMeasure.IsCutLengthUoM FROM UnitsOfMeasure WHERE ((UnitsOfMeasure.Status = CAST(1 AS BIT)) AND "
					+ "(ItemMasterID = @ItemMasterID))";

                oSqlCommand = new SqlCommand(sSql, m_oSqlConnection);
                oSqlCommand.Parameters.AddWithValue("@ItemMasterID", ItemMasterID);

				SqlDataAdapter oSqlDataAdapter = new SqlDataAdapter(oSqlCommand);
				oSqlDataAdapter.Fill(oDataSetUoM, "UnitsOfMeasure");
				m_oDataTable = oDataSetUoM.Tables["UnitsOfMeasure"];
				// A separate copy is needed because grid edits change m_oDataTable in place, and
				// btnOK_Click compares against this copy.
				m_oOriginalDataTable = m_oDataTable.Copy();
			}
			catch (Exception Ex)
			{
				ErrorHandler oErrorHandler = new ZALDETIA.Errorhandler.ErrorHandler(Ex);
				oErrorHandler.ShowDialog();
				oErrorHandler.Dispose();
				oErrorHandler = null;
			}
			finally
			{
				if (oSqlCommand != null)
				{
					oSqlCommand.Dispose();
					oSqlCommand = null;
				}
			}

			return m_oDataTable;
		}

		// Validates the units of measure.
        private bool ValidateUoM()
		{
			// Counts the flags on visible grid rows, checks factors and names, and records whether
			// the stock or default purchase unit differs from the loaded one. For example, two
			// rows ticked as stock give iStockCount 2 and the one-stock-unit message; all messages
			// are shown in one box and the method returns false.
			int iStockCount = 0;
			int iPurchaseCount = 0;
			int iResellCount = 0;
			int cutlengthCount = 0;

			bool bIsPurchaseUoM = false;
			bool bIsResellUoM = false;
			bool bIsCutLengthUoM = false;

			bool bInvalidConversionFactor = false;
			bool bInvalidUnitName = false;

			// Holds the factor of the last stock row seen; with no stock row it stays 0, so the
			// factor-of-1 message appears alongside the stock count message.
			double dConversionFactor = 0;
			int ActiveUnits = 0;
			String sErrorMessage = "";

			// Check to be sure there is one checked for stock unit of measure and purchases.
			for (int iCtr = 0; iCtr < this.dgvUoM.Rows.Count; iCtr++)
			{
				if (dgvUoM.Rows[iCtr].Visible)
				{
					DataGridViewRow oDataGridViewRow = dgvUoM.Rows[iCtr];
					bool bIsStockUoM = Convert.ToBoolean(oDataGridViewRow.Cells["IsStockUoM"].FormattedValue);
					bIsPurchaseUoM = Convert.ToBoolean(oDataGridViewRow.Cells["DefaultPurchaseUoM"].FormattedValue);
					bIsResellUoM = Convert.ToBoolean(oDataGridViewRow.Cells["IsResellUoM"].FormattedValue);
					bIsCutLengthUoM = Convert.ToBoolean(oDataGridViewRow.Cells["IsCutLengthUoM"].FormattedValue);
					// If this is the unit of stock, increment the stock count.
					if (bIsStockUoM)
					{
						iStockCount++;
						// A failed parse leaves 0 here, which then fails the factor-of-1 check.
						double.TryParse(oDataGridViewRow.Cells["ConversionFactor"].FormattedValue.ToString(), out dConversionFactor);


						// An existing row counts as a stock change when its UnitID differs from
						// the loaded stock unit; a new row with a DBNull UnitID counts only if a
						// stock unit was loaded.
						int id;
						if (oDataGridViewRow.Cells["UnitID"].Value != DBNull.Value)
						{
							id = Convert.ToInt32(oDataGridViewRow.Cells["UnitID"].FormattedValue);
							if (m_iOldUnitOfStockID != id)
							{
								m_ChangeInStockUoM = true;
							}
						}
						else
						{
							if (m_iOldUnitOfStockID > -1)
							{
								m_ChangeInStockUoM = true;
							}
						}
					}

					// If this is the unit of purchase, increment the purchase count.
					if (bIsPurchaseUoM)
					{
						if (oDataGridViewRow.Cells["UnitID"].Value != DBNull.Value)
						{
							// Lifted comparison: when no purchase unit was loaded, id is null and
							// id != value is true, so marking any existing row as the purchase
							// unit counts as a change.
							int? id = m_iOriginalDefaultPurchaseUoMID;
							int value = Convert.ToInt32(oDataGridViewRow.Cells["UnitID"].FormattedValue);
							if (id != value)
							{
								m_ChangeInDefaultPurchaseUoM = true;
							}
						}
						else
						{
							if (m_iOriginalDefaultPurchaseUoMID != null)
							{
								m_ChangeInDefaultPurchaseUoM = true;
							}
						}

						
						iPurchaseCount++;
					}

					// If this is the unit of resell, increment the resell count.
					if (bIsResellUoM)
					{
						iResellCount++;
						m_sUnitOfResell = oDataGridViewRow.Cells["UnitName"].Value.ToString();
					}

					if (bIsCutLengthUoM)
					{
						cutlengthCount++;
						m_sCutLengthUOM = oDataGridViewRow.Cells["UnitName"].Value.ToString();
					}

					try
					{
						if (Convert.ToDouble(oDataGridViewRow.Cells["ConversionFactor"].FormattedValue) < 0)
						{
							bInvalidConversionFactor = true;
						}

						// The trimmed name is written back to the row, so a name made only of
						// spaces becomes blank and fails the check below; the trimmed name is also
						// what gets saved.
						oDataGridViewRow.Cells["UnitName"].Value = oDataGridViewRow.Cells["UnitName"].Value.ToString().Trim();
						if ((string)oDataGridViewRow.Cells["UnitName"].FormattedValue == "" || oDataGridViewRow.Cells["UnitName"].FormattedValue.ToString().Length > 50)
						{
							bInvalidUnitName = true;
						}
					}
					catch
					{
						bInvalidConversionFactor = true;
					}
				}
				else
				{
					ActiveUnits++;
				}
			}

			// Display any validation errors.
			if (dgvUoM.Rows.Count > 0 && dgvUoM.Rows.Count != ActiveUnits)
			{
				if (iStockCount != 1)
				{
					sErrorMessage += "One unit must be selected as the unit of stock." + Environment.NewLine;
				}

				if (iPurchaseCount != 1)
				{
					sErrorMessage += "One unit must be selected as the default unit of purchase." + Environment.NewLine;
				}

				// A resell unit is required only when m_bResell was passed as true.
				if (iResellCount != 1 && m_bResell)
				{
					sErrorMessage += "One unit must be selected as the unit of resell." + Environment.NewLine;
				}

				if (bInvalidConversionFactor)
				{
					sErrorMessage += "An invalid or negative conversion factor was entered." + Environment.NewLine;
				}
				if (bInvalidUnitName)
				{
					sErrorMessage += "A unit name must not be blank or greater than 50 characters." + Environment.NewLine;
				}
				if (dConversionFactor != 1)
				{
					sErrorMessage += "The stock unit must have a conversion factor of 1." + Environment.NewLine;
				}
				if (cutlengthCount > 1)
				{
					sErrorMessage += "No more than one unit may be selected as the cut length unit." + Environment.NewLine;
				}

				// A cut length unit needs m_LengthSpecified from Initialize; having no cut length
				// unit is allowed.
				if (cutlengthCount == 1 && !m_LengthSpecified)
				{
					sErrorMessage += "A Length must be saved for the part in order for a cut length unit to be specified." + Environment.NewLine;
				}

				if (sErrorMessage != "")
				{
					MessageBox.Show("The following data is invalid: " + Environment.NewLine + Environment.NewLine + sErrorMessage, "Units of Measure", MessageBoxButtons.OK, MessageBoxIcon.Error);
					return false;
				}
			}
			return true;
		}

		// SqlConnection used to get the units of measure from the database.
		private SqlConnection GetFENMEROConn()
		{
			// The connection is returned already open. It throws if Initialize has not set
			// m_oSchedulerConfig.
			SqlConnection oFENMEROConn = new SqlConnection();
			oFENMEROConn.ConnectionString = m_oSchedulerConfig.FENMEROConnectionString;
			oFENMEROConn.Open();
			return oFENMEROConn;
		}

		// Puts the Units of Measure information from the database and puts it into the datagridview.
		private void PopulateUoMDGV()
		{
			dgvUoM.Rows.Clear();
			// The grid's columns come from the bound table, so the column names used below must
			// match the query's column list. Because the query returns only active rows, the
			// Status = 1 view filter matters only for rows that DeleteUnits later marks false.
			this.dgvUoM.DataSource = this.GetUoMData(m_iItemMasterID);
			((DataTable)this.dgvUoM.DataSource).DefaultView.RowFilter = "Status = 1";
			((DataGridViewTextBoxColumn)this.dgvUoM.Columns["UnitName"]).MaxInputLength = 50;
			this.dgvUoM.Columns["UnitID"].Visible = false;
			this.dgvUoM.Columns["ItemMasterID"].Visible = false;
			if (!m_bResell)
			{
				this.dgvUoM.Columns["IsResellUoM"].Visible = false;
			}
			this.dgvUoM.Columns["UnitName"].HeaderText = "Unit Name";
			this.dgvUoM.Columns["ConversionFactor"].HeaderText = "Conversion Factor";
			this.dgvUoM.Columns["IsStockUoM"].HeaderText = "Stock Unit";
			this.dgvUoM.Columns["DefaultPurchaseUoM"].HeaderText = "Default Purchase Unit";
			this.dgvUoM.Columns["IsResellUoM"].HeaderText = "Resell Unit";
			this.dgvUoM.Columns["ConversionFactor"].Width = 120;
			this.dgvUoM.Columns["DefaultPurchaseUoM"].Width = 120;
			this.dgvUoM.Columns["Status"].Visible = false;
			this.dgvUoM.Columns["IsCutLengthUoM"].HeaderText = "Cut Length Unit";
			this.dgvUoM.Columns["IsCutLengthUoM"].Width = 120;
			// The cut length column is shown only for resold items, like the resell column above.
			this.dgvUoM.Columns["IsCutLengthUoM"].Visible = m_bResell;

			// Records the loaded stock and purchase units and the loaded resell and cut length
			// names. The loop stops once both a stock and a purchase unit are found, so a resell
			// or cut length row after that point leaves its original name blank. For example, with
			// rows [stock and purchase, resell], the loop ends on the first row.
			foreach (DataRow oDataRow in m_oDataTable.Rows)
			{
				if (Convert.ToBoolean(oDataRow["IsStockUoM"]))
				{
					m_iOldUnitOfStockID = Convert.ToInt32(oDataRow["UnitID"]);
					m_sOriginalUnitOfStock = oDataRow["UnitName"].ToString();
				}

				if (Convert.ToBoolean(oDataRow["DefaultPurchaseUoM"]))
				{
					m_iOriginalDefaultPurchaseUoMID = Convert.ToInt32(oDataRow["UnitID"]);
					m_sOriginalDefaultPurchaseUnit = oDataRow["UnitName"].ToString();
				}

				if (Convert.ToBoolean(oDataRow["IsResellUoM"]))
				{
					m_sOriginalUnitOfResell = oDataRow["UnitName"].ToString();
				}
				if (Convert.ToBoolean(oDataRow["IsCutLengthUoM"]))
				{
					m_sOriginalCutLengthUOM = oDataRow["UnitName"].ToString();
				}
				if (m_iOldUnitOfStockID != -1 && m_iOriginalDefaultPurchaseUoMID != null)
				{
					break;
				}
			}
		}

		/// <summary>
		/// Read by the caller after Accept; it holds the empty string until SaveUnits runs.
		/// </summary>
		public string UnitOfStock
		{
			get { return m_sUnitOfStock; }
		}

		public string DefaultUnitOfPurchase
		{
			get { return m_sDefaultPurchaseUnit; }
		}

		public string UnitOfResell
		{
			get { return m_sUnitOfResell; }
		}

		public double UnitOfPurchaseConversionFactor
		{
			get { return m_fPUOMConversionFactor; }
		}

		public double UnitOfResellConversionFactor
		{
			get { return m_fRUOMConversionFactor; }
		}

		/// <summary>
		/// Reads the stock, purchase and resell units and their factors from every grid row, with
		/// the last flagged row winning, and forces the stock row's factor to 1. btnOK_Click passes
		/// false because it has already validated; passing true returns false without reading
		/// anything when validation fails.
		/// </summary>
		public bool SaveUnits(bool Validate)
		{

            if (Validate)
            {
                if (!this.ValidateUoM())
                {
                    return false;
                }
            }

            foreach (DataGridViewRow Row in dgvUoM.Rows)
            {
                if (Convert.ToBoolean(Row.Cells["IsStockUoM"].FormattedValue))
                {
                    m_sUnitOfStock = Row.Cells["UnitName"].FormattedValue.ToString();
                    Row.Cells["ConversionFactor"].Value = "1";
                }
                if (Convert.ToBoolean(Row.Cells["DefaultPurchaseUoM"].FormattedValue))
                {
                    m_sDefaultPurchaseUnit = Row.Cells["UnitName"].FormattedValue.ToString();
                    m_fPUOMConversionFactor = Convert.ToDouble(Row.Cells["ConversionFactor"].FormattedValue.ToString());
                }
                if (Convert.ToBoolean(Row.Cells["IsResellUoM"].FormattedValue))
                {
                    m_sUnitOfResell = Row.Cells["UnitName"].FormattedValue.ToString();
                    m_fRUOMConversionFactor = Convert.ToDouble(Row.Cells["ConversionFactor"].FormattedValue.ToString());
                }
            }

			
			return true;
		}
        #endregion

		/// <summary>
		/// Column indexes follow the query's column order: 2 is UnitName and 3 is ConversionFactor.
		/// Errors in other columns show no message here.
		/// </summary>
		private void dgvUoM_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			if (e.ColumnIndex == 3)
			{
				MessageBox.Show("You must enter a valid conversion factor.", "Invalid Conversion Factor", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
			if (e.ColumnIndex == 2)
			{
				MessageBox.Show("Your unit name must be less than 50 characters.", "Invalid Unit Name", MessageBoxButtons.OK, MessageBoxIcon.Error);
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// Order matters here. EndEdit commits the cell being edited so validation sees it.
			// Validation sets the change flags that decide the prompts and reasons. SaveUnits
			// fills the current unit names before the reasons use them.
			this.dgvUoM.EndEdit();
            if (this.ValidateUoM())
            {
                List<string> changeReasons = new List<string>();
                bool cont = true;
               
                // Declining this prompt skips the save and every step after it.
                if (m_ChangeInStockUoM)
                {
                    if (MessageBox.Show("The stock unit is being changed. This will update quantity and cost fields for this item based on the conversion factors " +
                        "you have entered. Please be sure that all conversion factors are accurate before continuing. " +
                        "Are you sure you want to continue?", "Change Stock Unit", MessageBoxButtons.YesNo, MessageBoxIcon.Question) != DialogResult.Yes)
                    {
                        cont = false;
                    }
                }

                // The deletion and purchase unit notices are information only and never stop the
                // save.
                if (m_UnitHasBeenDeleted)
                    MessageBox.Show("At least one unit is being deleted. If any restricting purchasing quantities or costs were set in this unit (for example, the Base Cost of a vendor part), the field will be converted to the default purchase unit.", "Unit Deleted", MessageBoxButtons.OK, MessageBoxIcon.Information);

                if (m_ChangeInDefaultPurchaseUoM)
                    MessageBox.Show("The default purchase unit is being changed. Any restricting purchasing quantities or costs that were set in the previous default " +
                        "purchase unit (for example, the Max Order Quantity of a vendor part) should be changed if necessary.", "Change Default Purchase Unit", MessageBoxButtons.OK, MessageBoxIcon.Information);

                if (cont)
                {
                    this.Cursor = Cursors.WaitCursor;
                    // when the user clicks accept
                    this.SaveUnits(false);

                    // Ends pending edits on each DataRow so the save sees the committed values.
                    foreach (DataRow dr in m_oDataTable.Rows)
                    {
                        dr.EndEdit();
                    }

                    // The whole table goes to the save, including rows marked deleted with Status
                    // false.
                    m_oDataAccess.SaveUnitsOfMeasure(m_oDataTable);

                    // Each current row is matched to its loaded copy by UnitID text. The stock,
                    // purchase, resell and cut length reasons do not depend on the row, so the
                    // Contains checks keep each reason once instead of once per matched row. For
                    // example, with three matched rows and a changed stock unit, the stock reason
                    // is added once.
                    foreach (DataRow dr in m_oDataTable.Rows)
                    {
                        foreach (DataRow origdr in m_oOriginalDataTable.Rows)
                        {
                            if (dr["UnitID"].ToString() == origdr["UnitID"].ToString())
                            {
                                if (dr["UnitName"].ToString() != origdr["UnitName"].ToString() &&
                                    !changeReasons.Contains("The unit name changed from " + origdr["UnitName"].ToString() + " to " + dr["unitName"].ToString()))
                                    changeReasons.Add("The unit name changed from " + origdr["UnitName"].ToString() + " to " + dr["unitName"].ToString());
                                if (dr["ConversionFactor"].ToString() != origdr["ConversionFactor"].ToString() &&
                                    !changeReasons.Contains("The Conversion factor changed from " + origdr["ConversionFactor"].ToString() + " to " + dr["ConversionFactor"].ToString()))
                                    changeReasons.Add("The Conversion factor changed from " + origdr["ConversionFactor"].ToString() + " to " + dr["ConversionFactor"].ToString());
                                if (m_ChangeInStockUoM && !changeReasons.Contains("Default unit of stock was changed from " + m_sOriginalUnitOfStock + " to " + m_sUnitOfStock))
                                    changeReasons.Add("Default unit of stock was changed from " + m_sOriginalUnitOfStock + " to " + m_sUnitOfStock);
                                if (m_ChangeInDefaultPurchaseUoM && !changeReasons.Contains("Default unit of purchase was changed from " + m_sOriginalDefaultPurchaseUnit + " to " + m_sDefaultPurchaseUnit))
                                    changeReasons.Add("Default unit of purchase was changed from " + m_sOriginalDefaultPurchaseUnit + " to " + m_sDefaultPurchaseUnit);
                                if (m_bResell && m_sOriginalUnitOfResell != m_sUnitOfResell && !changeReasons.Contains("Unit of resell was changed from " + m_sOriginalUnitOfResell + " to " + m_sUnitOfResell))
                                    changeReasons.Add("Unit of resell was changed from " + m_sOriginalUnitOfResell + " to " + m_sUnitOfResell);
                                if (m_bResell && m_sOriginalCutLengthUOM != m_sCutLengthUOM && !changeReasons.Contains("Cut length changed from " + m_sOriginalCutLengthUOM + " to " + m_sCutLengthUOM))
                                    changeReasons.Add("Cut length changed from " + m_sOriginalCutLengthUOM + " to " + m_sCutLengthUOM);
                                // Every loaded row had Status 1 and only DeleteUnits changes it,
                                // so a different Status is reported as a deletion.
                                if (dr["Status"].ToString() != origdr["Status"].ToString() && !changeReasons.Contains("UOM " + dr["UnitName"].ToString() + " was deleted"))
                                    changeReasons.Add("UOM " + dr["UnitName"].ToString() + " was deleted");
                            }
                        }
                        // Rows with no UnitID have no loaded copy and are reported as added; a new
                        // row that was then deleted is reported the same way.
                        if (dr["UnitID"] == null || dr["UnitID"] == DBNull.Value)
                        {
                            if (!changeReasons.Contains("UOM " + dr["UnitName"].ToString() + " was added"))
                                changeReasons.Add("UOM " + dr["UnitName"].ToString() + " was added");
                        }
                    }

                    // The reasons are saved with the item id even when the list is empty.
                    m_oDataAccess.SaveInventoryTransactionReason(m_iItemMasterID, changeReasons);
                    // Closes the connection opened by GetUoMData.
                    m_oSqlConnection.Close();
                    if (m_ChangeInStockUoM)
                    {
                        // The old stock row is still in the table even if it was deleted, because
                        // deletion only sets Status. Its edited factor is passed on: if EA was the
                        // stock unit and BOX becomes the stock unit with EA at 0.1, then 0.1 is
                        // passed.
                        DataRow[] rows = m_oDataTable.Select("UnitID = '" + m_iOldUnitOfStockID.ToString() + "'");
                        double factor = Convert.ToDouble(rows[0]["ConversionFactor"]);

                        m_oDataAccess.ConvertPurchaseLotQuantities(factor, m_iItemMasterID);
                    }

                    this.DialogResult = DialogResult.OK;
                    this.Close();
                    this.Cursor = Cursors.Default;
                }
            }
            else
            {
                // The Accept button carries DialogResult OK, which would close the form; None
                // keeps it open so the user can correct the entries.
                this.DialogResult = DialogResult.None;
            }
		}

		/// <summary>
		/// Marks the selected rows as deleted by setting Status to false and committing each row,
		/// so the Status = 1 filter drops them from the grid while they stay in m_oDataTable for
		/// the save. With the default selection mode, SelectedRows only holds rows selected through
		/// their header, and MultiSelect is off, so at most one row is affected.
		/// </summary>
		private void DeleteUnits()
		{
			if (this.dgvUoM.SelectedRows != null)
			{
				foreach (DataGridViewRow dgvUoMRow in this.dgvUoM.SelectedRows)
				{
					dgvUoMRow.Cells["Status"].Value = false;
                    if (dgvUoMRow.Cells["UnitID"].Value != null && dgvUoMRow.Cells["UnitID"].Value != DBNull.Value)
                    {
                        m_UnitHasBeenDeleted = true;
                    }
					DataRowView dr = dgvUoMRow.DataBoundItem as DataRowView;
					if (dr != null)
					{
						dr.EndEdit();
					}
				}
			}
		}

		/// <summary>
		/// Closes the dialog without calling the data access object, so no edits reach the
		/// database.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Commits the edit and warns about a bad name or factor in the cell being left. The last
		/// grid row is not checked here, and the warning does not keep focus in the cell, so
		/// ValidateUoM on Accept remains the deciding check.
		/// </summary>
		private void dgvUoM_CellLeave(object sender, DataGridViewCellEventArgs e)
		{
			this.dgvUoM.EndEdit();

			if ((e.RowIndex != dgvUoM.Rows.Count - 1))
			{
				if (e.ColumnIndex == 2)
				{
					if (dgvUoM.Rows[e.RowIndex].Cells["UnitName"].Value != null)
					{
						if (dgvUoM.Rows[e.RowIndex].Cells["UnitName"].Value.ToString() == "" || dgvUoM.Rows[e.RowIndex].Cells["UnitName"].Value.ToString().Length > 50)
						{
							MessageBox.Show("A unit name must not be blank or greater than 50 characters.", "Invalid Unit",
								MessageBoxButtons.OK, MessageBoxIcon.Error);
							return;
						}
					}
				}
				if (e.ColumnIndex == 3)
				{
					bool invalid = false;
					try
					{
						if (dgvUoM.Rows[e.RowIndex].Cells["ConversionFactor"].Value != null && Convert.ToDouble(dgvUoM.Rows[e.RowIndex].Cells["ConversionFactor"].Value) < 0)
						{
							invalid = true;
						}
					}
					catch
					{
						invalid = true;
					}

					if (invalid)
					{
						MessageBox.Show("You must enter a valid conversion factor.", "Invalid Conversion Factor",
							MessageBoxButtons.OK, MessageBoxIcon.Error);
						return;
					}
				}
			}
		}

		/// <summary>
		/// Sets every flag to false and Status to true so the row passes the Status = 1 filter and
		/// its check boxes are not DBNull. UnitID stays DBNull, which marks the row as new for
		/// validation, deletion and change reasons. The focus step relies on the new row being the
		/// last grid row.
		/// </summary>
		private void tsbtnAddUnit_Click(object sender, System.EventArgs e)
		{
			DataRow oRow = m_oDataTable.NewRow();
			oRow["ItemMasterID"] = m_iItemMasterID;
			oRow["IsStockUoM"] = false;
			oRow["DefaultPurchaseUoM"] = false;
			oRow["IsResellUoM"] = false;
			oRow["IsCutLengthUoM"] = false;
            oRow["Status"] = true;
			m_oDataTable.Rows.Add(oRow);
			dgvUoM.Focus();
			dgvUoM.CurrentCell = dgvUoM.Rows[dgvUoM.Rows.Count - 1].Cells["UnitName"];
		}

		private void tsbtnDeleteUnit_Click(object sender, System.EventArgs e)
		{
			this.DeleteUnits();
		}

		/// <summary>
		/// A single left click on a row header (column -1) selects the row for deletion, so editing
		/// switches to keystroke or F2 to keep the click from opening a cell editor. Any other
		/// click goes back to editing on enter.
		/// </summary>
		private void dgvUoM_CellMouseClick(object sender, DataGridViewCellMouseEventArgs e)
		{
			if ((e.Button == MouseButtons.Left) && (e.Clicks == 1) && e.RowIndex >= 0 && e.ColumnIndex == -1)
			{
				dgvUoM.EditMode = DataGridViewEditMode.EditOnKeystrokeOrF2;
				dgvUoM.EndEdit();
			}
			else
			{
				dgvUoM.EditMode = DataGridViewEditMode.EditOnEnter;
			}
		}

		/// <summary>
		/// Cancels the grid's own removal and marks the row through DeleteUnits instead, so a
		/// deleted unit stays in the table and is saved with Status false.
		/// </summary>
		private void dgvUoM_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
		{
			DeleteUnits();
			e.Cancel = true;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

        #region Windows Form Designer generated code
        /// <summary>
        /// This function contains the inatialization part of the control
        /// </summary>
        private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
			this.dgvUoM = new System.Windows.Forms.DataGridView();
			this.btnSave = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.tsMain = new System.Windows.Forms.ToolStrip();
			this.tsbtnAddUnit = new System.Windows.Forms.ToolStripButton();
			this.tsbtnDeleteUnit = new System.Windows.Forms.ToolStripButton();
			this.pnlGrid = new System.Windows.Forms.Panel();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.panel1 = new System.Windows.Forms.Panel();
			this.pnlMain = new System.Windows.Forms.Panel();
			((System.ComponentModel.ISupportInitialize)(this.dgvUoM)).BeginInit();
			this.tsMain.SuspendLayout();
			this.pnlGrid.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.panel1.SuspendLayout();
			this.pnlMain.SuspendLayout();
			this.SuspendLayout();
			// 
			// dgvUoM
			// 
			this.dgvUoM.AllowUserToAddRows = false;
			this.dgvUoM.AllowUserToResizeRows = false;
			this.dgvUoM.BackgroundColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dgvUoM.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.dgvUoM.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
			dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
			this.dgvUoM.DefaultCellStyle = dataGridViewCellStyle2;
			this.dgvUoM.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvUoM.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnKeystroke;
			this.dgvUoM.Location = new System.Drawing.Point(0, 0);
			this.dgvUoM.MultiSelect = false;
			this.dgvUoM.Name = "dgvUoM";
			dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
			dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
			dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
			dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
			dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
			this.dgvUoM.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
			this.dgvUoM.Size = new System.Drawing.Size(723, 209);
			this.dgvUoM.TabIndex = 17;
			this.dgvUoM.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.dgvUoM_UserDeletingRow);
			this.dgvUoM.CellMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvUoM_CellMouseClick);
			this.dgvUoM.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvUoM_CellLeave);
			this.dgvUoM.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvUoM_DataError);
			// 
			// btnSave
			// 
			this.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnSave.Location = new System.Drawing.Point(564, 3);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(75, 23);
			this.btnSave.TabIndex = 18;
			this.btnSave.Text = "&Accept";
			this.btnSave.UseVisualStyleBackColor = true;
			this.btnSave.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(645, 3);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 19;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// tsMain
			// 
			this.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.tsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddUnit,
            this.tsbtnDeleteUnit});
			this.tsMain.Location = new System.Drawing.Point(0, 0);
			this.tsMain.Name = "tsMain";
			this.tsMain.Size = new System.Drawing.Size(723, 25);
			this.tsMain.TabIndex = 21;
			this.tsMain.Text = "toolStrip1";
			// 
			// tsbtnAddUnit
			// 
			this.tsbtnAddUnit.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPNew;
			this.tsbtnAddUnit.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnAddUnit.Name = "tsbtnAddUnit";
			this.tsbtnAddUnit.Size = new System.Drawing.Size(49, 22);
			this.tsbtnAddUnit.Text = "Add";
			this.tsbtnAddUnit.Click += new System.EventHandler(this.tsbtnAddUnit_Click);
			// 
			// tsbtnDeleteUnit
			// 
			this.tsbtnDeleteUnit.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
			this.tsbtnDeleteUnit.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnDeleteUnit.Name = "tsbtnDeleteUnit";
			this.tsbtnDeleteUnit.Size = new System.Drawing.Size(60, 22);
			this.tsbtnDeleteUnit.Text = "Delete";
			this.tsbtnDeleteUnit.Click += new System.EventHandler(this.tsbtnDeleteUnit_Click);
			// 
			// pnlGrid
			// 
			this.pnlGrid.Controls.Add(this.dgvUoM);
			this.pnlGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlGrid.Location = new System.Drawing.Point(0, 0);
			this.pnlGrid.Name = "pnlGrid";
			this.pnlGrid.Size = new System.Drawing.Size(723, 209);
			this.pnlGrid.TabIndex = 22;
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnSave);
			this.pnlBottom.Controls.Add(this.btnCancel);
			this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.pnlBottom.Location = new System.Drawing.Point(0, 234);
			this.pnlBottom.Name = "pnlBottom";
			this.pnlBottom.Size = new System.Drawing.Size(723, 32);
			this.pnlBottom.TabIndex = 23;
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.tsMain);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(723, 25);
			this.panel1.TabIndex = 24;
			// 
			// pnlMain
			// 
			this.pnlMain.Controls.Add(this.pnlGrid);
			this.pnlMain.Dock = System.Windows.Forms.DockStyle.Fill;
			this.pnlMain.Location = new System.Drawing.Point(0, 25);
			this.pnlMain.Name = "pnlMain";
			this.pnlMain.Size = new System.Drawing.Size(723, 209);
			this.pnlMain.TabIndex = 25;
			// 
			// FormUnitsOfMeasure
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(723, 266);
			this.Controls.Add(this.pnlMain);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.pnlBottom);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.MinimumSize = new System.Drawing.Size(629, 292);
			this.Name = "FormUnitsOfMeasure";
			this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Add/Edit Units of Measure";
			((System.ComponentModel.ISupportInitialize)(this.dgvUoM)).EndInit();
			this.tsMain.ResumeLayout(false);
			this.tsMain.PerformLayout();
			this.pnlGrid.ResumeLayout(false);
			this.pnlBottom.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.pnlMain.ResumeLayout(false);
			this.ResumeLayout(false);

		}
        #endregion
    }
}
