/*
 * Edits the "Vendors" table of a shared DataSet in a grid, with per-cell validation, soft delete,
 * a filter for deleted rows, a restricted currency list while editing, and a running log of grid
 * data errors. Initialize must be called once after construction: it stores the DataSet and data
 * access, fills the lookup columns and binds the grid through a filtered BindingSource. Formatting
 * and validating events both route through CheckColumnValues to set cell and row error text, and
 * AllVendorsValid reapplies the same two rules to changed table rows before a save.
 * CommitCurrentChanges pushes pending edits unless the last cell validation was cancelled.
 */
using System;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Purchasing;

namespace TrackPointMaintenance
{
	public partial class VendorControl : UserControl
	{
		/// <summary>
		/// Shared DataSet; the tables "Vendors", "VendorTerms", "Currencies" and
		/// "IntegrationGroups" are looked up by name.
		/// </summary>
		private DataSet m_dsTrackPoint;
		private BindingSource m_bsVendors;
		/// <summary>
		/// This view and the filtered one below are only created when multiple currencies are
		/// enabled; otherwise both stay null and the currency column is hidden.
		/// </summary>
		private BindingSource m_bsCurrenciesUnfiltered;
		private BindingSource m_bsCurrenciesFiltered;
		private TrackPointMaintenanceDataAccess m_oDataAccess;
		private Icon m_oAppIcon;
		/// <summary>
		/// Filled by dgvVendor_DataError; the duplicate check passes Identifier and FieldName
		/// together, so a repeat error for the same vendor name and column adds nothing.
		/// </summary>
		private DataTable m_oVendorDataErrors;

		public VendorControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// SetupColumns reads m_dsTrackPoint and m_oDataAccess, so both are assigned before it
		/// runs.
		/// </summary>
		public void Initialize(DataSet dsTrackPoint, TrackPointMaintenanceDataAccess oDataAccess, Icon appIcon)
		{
			m_dsTrackPoint = dsTrackPoint;
			m_oDataAccess = oDataAccess;
			m_oAppIcon = appIcon;

			m_oVendorDataErrors = SharedFunctions.CreateErrorDataTable();

			// Only the designer columns appear, each bound through its DataPropertyName.
			dgvVendor.AutoGenerateColumns = false;

			SetupColumns();

			m_bsVendors = new BindingSource();
			m_bsVendors.DataSource = new DataView(m_dsTrackPoint.Tables["Vendors"]);
			// Hides the VendorID 0 row and soft-deleted vendors; this is the same expression the
			// Show Deleted button restores when unchecked.
			m_bsVendors.Filter = "VendorID <> 0 AND (IsDeleted IS NULL OR IsDeleted = 0)";

			dgvVendor.DataSource = m_bsVendors;
		}

		/// <summary>
		/// Validate raises CellValidating, which can set ValidationCancel; when it does, the
		/// current row edit is left open instead of being committed.
		/// </summary>
		public void CommitCurrentChanges()
		{
			this.Validate();
			dgvVendor.EndEdit();
			if (ValidationCancel == false)
			{
				if (dgvVendor != null && dgvVendor.BindingContext != null)
				{
					this.dgvVendor.BindingContext[dgvVendor.DataSource, dgvVendor.DataMember].EndCurrentEdit();
				}
			}
		}

		/// <summary>
		/// Checks only Added or Modified rows that are not soft-deleted and have a nonzero
		/// VendorID. Returns false if any row fails, with one error row per failure in
		/// vendorErrors.
		/// </summary>
		public bool AllVendorsValid(out DataTable vendorErrors)
		{
			bool bAllValid = true;
			vendorErrors = SharedFunctions.CreateErrorDataTable();

			foreach (DataRow dr in m_dsTrackPoint.Tables["Vendors"].Rows)
			{
				if (dr.RowState != DataRowState.Deleted &&
					dr.RowState != DataRowState.Detached &&
					dr.RowState != DataRowState.Unchanged)
				{
					if (dr["IsDeleted"] == DBNull.Value || Convert.ToBoolean(dr["IsDeleted"]) == false)
					{
						if (Convert.ToInt32(dr["VendorID"]) != 0)
						{
							// A name of "   " trims to length 0 and fails. All unnamed vendors
							// share the identifier "<Empty>", so they collapse into a single error
							// row.
							if ((dr["Name"] == DBNull.Value
								|| dr["Name"].ToString().Trim().Length == 0))
							{
								DataRow drError = vendorErrors.NewRow();
								drError["Identifier"] = "<Empty>";
								drError["FieldName"] = chName.HeaderText;
								drError["ErrorMessage"] = string.Format("The {0} is required", "name") + ".";
								if (vendorErrors.Rows.Contains(new object[] { drError["Identifier"], drError["FieldName"] }) == false)
								{
									vendorErrors.Rows.Add(drError);
								}

								bAllValid = false;
							}
							// A null or empty cost is accepted. Any other text fails when
							// SharedFunctions.IsDecimalGreaterThanOrEqualTo0 returns false.
							if (dr["MaxTotalPurchaseOrderCost"] != DBNull.Value
								&& dr["MaxTotalPurchaseOrderCost"].ToString().Length > 0
								&& !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(dr["MaxTotalPurchaseOrderCost"].ToString()))
							{
								DataRow drError = vendorErrors.NewRow();
								drError["Identifier"] = (dr["Name"] == DBNull.Value ? "<Empty>" : dr["Name"].ToString());
								drError["FieldName"] = chMaxTotalPurchaseOrderCost.HeaderText;
								drError["ErrorMessage"] = string.Format("The {0} must be a numeric value greater than or equal to zero", "max total purchase order cost") + ".";
								if (vendorErrors.Rows.Contains(new object[] { drError["Identifier"], drError["FieldName"] }) == false)
								{
									vendorErrors.Rows.Add(drError);
								}

								bAllValid = false;
							}
						}
					}
				}
			}

			return bAllValid;
		}
		/// <summary>
		/// Reset on each CellValidating for existing rows, and set to true only when the cost cell
		/// fails.
		/// </summary>
		public bool ValidationCancel { get; set; }

		private void SetupColumns()
		{
			chVendorTermsID.DataSource = m_dsTrackPoint.Tables["VendorTerms"];
			chVendorTermsID.DisplayMember = "VendorTermsCode";
			chVendorTermsID.ValueMember = "VendorTermsID";
			// A null NullValue makes DBNull cells show blank instead of the column's default text.
			chVendorTermsID.DefaultCellStyle.NullValue = null;

			DataTable dtPOFaxEmailMethods = SharedFunctions.ConvertEnumIntoDataTable(typeof(POFaxEmailMethods), "TypeName", "TypeValue", true);
			chPOFaxEmailMethod.DataSource = dtPOFaxEmailMethods;
			chPOFaxEmailMethod.DisplayMember = "TypeName";
			chPOFaxEmailMethod.ValueMember = "TypeValue";
			chPOFaxEmailMethod.DefaultCellStyle.NullValue = null;

			if (m_oDataAccess.SchedulerConfiguration.UseMultipleCurrencies == true)
			{
				m_bsCurrenciesUnfiltered = new BindingSource();
				m_bsCurrenciesFiltered = new BindingSource();

				m_bsCurrenciesUnfiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Currencies"]);
				m_bsCurrenciesFiltered.DataSource = new DataView(m_dsTrackPoint.Tables["Currencies"]);

				chCurrencyID.DataSource = m_bsCurrenciesUnfiltered;
				chCurrencyID.ValueMember = "CurrencyID";
				chCurrencyID.DisplayMember = "CurrencyName";
			}
			else
			{
				chCurrencyID.Visible = false;
			}

			// Same for the integration group dropdowns
			chIntegrationGroup.DataSource = m_dsTrackPoint.Tables["IntegrationGroups"];
			chIntegrationGroup.DisplayMember = "GroupName";
			// Display and value are both GroupName, so the vendor row stores the group's name
			// string.
			chIntegrationGroup.ValueMember = "GroupName";

		}

		/// <summary>
		/// Returns false and sets the row error when the name or cost cell fails. Other columns
		/// always pass.
		/// </summary>
		private bool CheckColumnValues(int iRowIndex, int iColumnIndex, object oValue)
		{
			bool isValid = true;
			string strToolTipText = "";
			if (iColumnIndex == chName.Index)
			{
				if (oValue == null || oValue == DBNull.Value || oValue.ToString().Trim().Length == 0)
				{
					strToolTipText = string.Format("The {0} is required", "name");
				}
			}
			else if (iColumnIndex == chMaxTotalPurchaseOrderCost.Index)
			{
				if (oValue != null
					&& oValue != DBNull.Value
					&& oValue.ToString() != ""
					&& !SharedFunctions.IsDecimalGreaterThanOrEqualTo0(oValue.ToString()))
				{
					strToolTipText = string.Format("The {0} must be a numeric value greater than or equal to zero", "max total purchase order cost");
				}
			}
			// Assigned every time, so an empty string clears an earlier error on this cell.
			dgvVendor.Rows[iRowIndex].Cells[iColumnIndex].ErrorText = strToolTipText;

			if (!String.IsNullOrEmpty(strToolTipText))
			{
				dgvVendor.Rows[iRowIndex].ErrorText = "This row is missing required data";
				isValid = false;
			}
			else
			{
				// When the cell passes, the row error text is left to
				// SharedFunctions.CheckRowErrorText.
				SharedFunctions.CheckRowErrorText(dgvVendor, iRowIndex);
			}
			return isValid;

		}

		/// <summary>
		/// Records each new grid data error keyed by the row's displayed name and the column
		/// header, then shows the error button with the running count.
		/// </summary>
		private void dgvVendor_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			if (e.Exception != null)
			{
				string strRow = "Unknown";
				string strName = "Unknown";
				string value = String.Empty;

				if (dgvVendor.Rows[e.RowIndex].Cells[chName.Index].FormattedValue != null)
				{
					strRow = dgvVendor.Rows[e.RowIndex].Cells[chName.Index].FormattedValue.ToString();
				}
				if (dgvVendor.Columns.Count >= e.ColumnIndex)
				{
					strName = dgvVendor.Columns[e.ColumnIndex].HeaderText;
				}
				if (dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null
					&& dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != DBNull.Value)
				{
					value = dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString();
				}

				DataRow drError = m_oVendorDataErrors.NewRow();
				drError["Identifier"] = strRow;
				drError["FieldName"] = strName;
				// A bad value "abc" gives "Invalid value: abc"; a null or DBNull value gives
				// "Invalid value.".
				drError["ErrorMessage"] = "Invalid value" + (value != string.Empty ? ": " + value : ".");
				if (m_oVendorDataErrors.Rows.Contains(new object[] { drError["Identifier"], drError["FieldName"] }) == false)
				{
					m_oVendorDataErrors.Rows.Add(drError);
					tsbtnViewDataErrors.Visible = true;
					tsbtnViewDataErrors.Text = "View Data Errors (" + m_oVendorDataErrors.Rows.Count.ToString() + ")";
				}
			}

		}

		private void dgvVendor_DefaultValuesNeeded(object sender, DataGridViewRowEventArgs e)
		{
			// New rows start with empty strings rather than DBNull in these two columns.
			e.Row.Cells[chName.Index].Value = "";
			e.Row.Cells[chContactName.Index].Value = "";
		}

		private void dgvVendor_CellFormatting(object sender, DataGridViewCellFormattingEventArgs e)
		{
			// Runs on every paint of a cell, so error icons refresh as rows are drawn; the new-row
			// placeholder is skipped.
			if (e.ColumnIndex >= 0 && e.RowIndex >= 0 && dgvVendor.Rows[e.RowIndex].IsNewRow == false)
			{
				CheckColumnValues(e.RowIndex, e.ColumnIndex, e.Value);
				SharedFunctions.FormatModifiedRows(dgvVendor, e.RowIndex);
			}
		}

		private void dgvVendor_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
		{
			if (dgvVendor.Rows[e.RowIndex].IsNewRow == false)
			{
				ValidationCancel = false;
				if (CheckColumnValues(e.RowIndex, e.ColumnIndex, e.FormattedValue) == false)
				{
					// A bad cost shows a message and cancels, which keeps focus in the cell until
					// it is fixed.
					if (e.ColumnIndex == chMaxTotalPurchaseOrderCost.Index)
					{
						MessageBox.Show("Please enter a properly formatted numeric value", "Maintenance", MessageBoxButtons.OK);
						e.Cancel = true;
						ValidationCancel = true;
					}
					else if (e.ColumnIndex == chName.Index)
					{
						// A blank name is stored as "" and focus may leave; the row keeps its
						// error text.
						dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value = "";
					}
				}
			}
		}

		/// <summary>
		/// Soft delete: a stored row gets IsDeleted = true and the grid removal is cancelled, so
		/// the row stays in the table and drops out through the filter. Added or detached rows are
		/// removed normally.
		/// </summary>
		private void dgvVendor_UserDeletingRow(object sender, DataGridViewRowCancelEventArgs e)
		{
			DataRowView drv = (DataRowView)e.Row.DataBoundItem;
			// Only set the IsDeleted flag if the row is not a new row (Added or Detached)
			if (drv.Row.RowState != DataRowState.Added
					&& drv.Row.RowState != DataRowState.Detached)
			{
				e.Row.Cells[chIsDeleted.Index].Value = true;
				e.Cancel = true;
			}
		}

		private void dgvVendor_CellBeginEdit(object sender, DataGridViewCellCancelEventArgs e)
		{
			// During an edit the cell lists only active currencies, null IDs and its current
			// value, so an inactive currency already assigned still displays. A value of 7 gives
			// "Status = 1 OR CurrencyID IS NULL OR CurrencyID = 7"; a null or non-numeric value
			// leaves iCurrency at 0.
			if (e.RowIndex >= 0 && e.ColumnIndex == chCurrencyID.Index)
			{
				((DataGridViewComboBoxCell)dgvVendor[e.ColumnIndex, e.RowIndex]).DataSource = m_bsCurrenciesFiltered;
				int iCurrency = 0;
				if (dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value != null)
					int.TryParse(dgvVendor.Rows[e.RowIndex].Cells[e.ColumnIndex].Value.ToString(), out iCurrency);
				m_bsCurrenciesFiltered.Filter = "Status = 1 OR CurrencyID IS NULL OR CurrencyID = " + iCurrency.ToString();
			}
		}

		private void dgvVendor_CellEndEdit(object sender, DataGridViewCellEventArgs e)
		{
			// Restoring the unfiltered list lets cells outside editing display any currency,
			// inactive ones included.
			if (e.RowIndex >= 0 && e.ColumnIndex == chCurrencyID.Index)
			{
				((DataGridViewComboBoxCell)dgvVendor[e.ColumnIndex, e.RowIndex]).DataSource = m_bsCurrenciesUnfiltered;
				m_bsCurrenciesFiltered.RemoveFilter();
			}
		}

		private void tsbtnCopy_Click(object sender, EventArgs e)
		{
			SharedFunctions.CopyFromDataGrid(dgvVendor);
		}

		private void tsbtnPaste_Click(object sender, EventArgs e)
		{
			SharedFunctions.PasteToDataGrid(dgvVendor, m_dsTrackPoint.Tables["Vendors"]);
		}

		private void tsbtnSelectAll_Click(object sender, EventArgs e)
		{
			dgvVendor.SelectAll();
		}

		private void tsbtnShowDeleted_Click(object sender, EventArgs e)
		{
			// Checked shows soft-deleted vendors too; the VendorID 0 row stays hidden either way.
			if (tsbtnShowDeleted.Checked)
				m_bsVendors.Filter = "VendorID <> 0";
			else
				m_bsVendors.Filter = "VendorID <> 0 AND (IsDeleted IS NULL OR IsDeleted = 0)";
		}

		private void tsbtnViewDataErrors_Click(object sender, EventArgs e)
		{
			using (FormViewErrors frmViewErrors = new FormViewErrors(false))
			{
				frmViewErrors.Initialize(m_oAppIcon, "Data Errors", null, null, null, m_oVendorDataErrors, null, null, null, null, null, null);
				// The dialog opens only when the form reports HasData.
				if (frmViewErrors.HasData)
				{
					frmViewErrors.ShowDialog();
				}
			}
		}
	}
}
