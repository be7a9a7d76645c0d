/*
 * Provides a dialog for editing the landed-cost filter rows of one template. Initialize stores the
 * data access object, its configuration and the template ID, builds the grid columns and calls
 * PopulateDGV, which loads every filter row of the template into one DataTable and binds it
 * through a BindingSource. The two tabs switch the BindingSource filter and the visible columns
 * between item filters and price range filters, and new rows are stamped with the active
 * FilterType. ValidTable checks all rows before a tab switch and before Accept. Accept pushes the
 * changes through the SqlDataAdapter kept from loading and closes the connection opened then.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using ZALDETIA.Errorhandler;
using TormeVex.Purchasing;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for FormLandedCostTemplateFilters.
	/// </summary>
	public class FormLandedCostTemplateFilters : System.Windows.Forms.Form
	{
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tpItemFilters;
		private System.Windows.Forms.TabPage tpRangeFilters;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.DataGridView dgvFilters;
		private System.Windows.Forms.ToolStripContainer toolStripContainer1;
		private System.Windows.Forms.ToolStrip toolStrip2;
		private System.Windows.Forms.ToolStripButton tsbAddFilter;
		private System.Windows.Forms.ToolStripButton tsbDeleteFilter;

		#region Private Data Members

		/// <summary>
		/// Help file and topic passed to the HelpProvider in the constructor, so the form's help
		/// button opens this page.
		/// </summary>
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Purchasing_Module/Add_Edit_Filters_Form.htm";
		/// <summary>
		/// Sits between m_oDataTable and the grid; the table holds rows of every FilterType for the
		/// template, and this source's Filter shows only the active tab's type.
		/// </summary>
		private BindingSource m_bsFilters = new BindingSource();
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oConfig;
		/// <summary>
		/// Kept from loading so Accept can call Update with the commands generated for the same
		/// SELECT.
		/// </summary>
		private SqlDataAdapter m_oDataAdapter;
		/// <summary>
		/// Opened while loading and left open until Accept or Cancel closes it.
		/// </summary>
		private SqlConnection m_oSqlConnection;
		private DataTable m_oDataTable;
		private SqlCommandBuilder m_oCommandBuilder;
		private int m_iTemplateID;
		/// <summary>
		/// FilterType of the active tab; it drives the binding filter and the value given to added
		/// rows. Until the first tab change it holds the enum's default value.
		/// </summary>
		private LandedCostFilterType m_enuFilterType;
		/// <summary>
		/// Written by ValidRow and shown by ValidTable, which clears it at the start of each pass.
		/// </summary>
		private string m_sErrorMessage = "";

		#endregion

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Data loading is left to Initialize; the constructor only builds the controls and wires
		/// help.
		/// </summary>
		public FormLandedCostTemplateFilters()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			//help link
			hpHelpProvider = new System.Windows.Forms.HelpProvider();
			// Turns on the title-bar help button and points it at HELP_FILE_TOPIC inside
			// HELP_FILE_NAME.
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, System.Windows.Forms.HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
		}

		#region Public Functions

		/// <summary>
		/// Must be called before the form is shown. It sets m_oConfig, which GetFENMEROConn and the row
		/// colour need.
		/// </summary>
		public void Initialize(BaseDataAccess dataAccess, ZALDETIA.ApplicationObject.clsApplicationObject appObject, System.Drawing.Icon icon, int iTemplateID)
		{
			this.Icon = icon;

			m_oDataAccess = dataAccess;
			m_oConfig = m_oDataAccess.SchedulerConfiguration;
			m_iTemplateID = iTemplateID;

			//set the datagrid alternate row color
			DataGridViewCellStyle alternatingStyle = new DataGridViewCellStyle();
			alternatingStyle.BackColor = m_oConfig.AlternateRowColor;
			dgvFilters.AlternatingRowsDefaultCellStyle = alternatingStyle;

			// Columns are created before PopulateDGV binds the data, so each one maps to its table
			// field through DataPropertyName.
			SetupFilterDGVColumns();
			PopulateDGV();
		}

		/// <summary>
		/// Binds to the data view
		/// </summary>
		private void PopulateDGV()
		{

			m_oDataTable = GetLandedCostTemplateFilters();

			//Clear the grid before filling it up
			this.dgvFilters.Rows.Clear();

			m_bsFilters.DataSource = m_oDataTable;
			// With an enum value whose integer is 1, the expression is "FilterType = 1", and only
			// those rows show in the grid.
			m_bsFilters.Filter = "FilterType = " + ((int)m_enuFilterType).ToString();
			dgvFilters.DataSource = m_bsFilters;
		}

		/// <summary>
		/// Returns the filters for the current template
		/// </summary>
		private DataTable GetLandedCostTemplateFilters()
		{
			// declare the sql command
			SqlCommand sqlComm = null;
			DataSet dsFilters = null;
			DataTable dtFilters = null;

			// On any exception the error dialog is shown and null is returned instead of a table.
			try
			{
				// allocate memory for the connection
				m_oSqlConnection = GetFENMEROConn();

				dsFilters = new DataSet();
				// allocate memory for sql command
				sqlComm = new SqlCommand("SELECT * FROM LandedCostTemplateFilters WHERE LandedCostTemplateFilters.LandedCostTemplateID = @TemplateID", m_oSqlConnection);
				// The template ID goes in as a parameter, so only that template's rows are
				// selected.
				sqlComm.Parameters.AddWithValue("@TemplateID", m_iTemplateID);

				// allocate memory for data adapter
				m_oDataAdapter = new SqlDataAdapter(sqlComm);
				// The builder derives write commands from the SELECT; generating them needs key
				// information in the selected table.
				m_oCommandBuilder = new SqlCommandBuilder(m_oDataAdapter);

				// Only the update and insert commands are fetched here; the builder stays attached
				// to the adapter and supplies the delete command when Update meets deleted rows.
				m_oDataAdapter.UpdateCommand = m_oCommandBuilder.GetUpdateCommand();
				m_oDataAdapter.InsertCommand = m_oCommandBuilder.GetInsertCommand();

				// Because the connection is already open, Fill leaves it open after reading.
				m_oDataAdapter.Fill(dsFilters, "LandedCostTemplateFilters");
				dtFilters = dsFilters.Tables["LandedCostTemplateFilters"];
			}
			catch (Exception oException)
			{
				ErrorHandler oError = new ErrorHandler(oException);
				oError.ShowDialog();
				oError.Dispose();
			}
			finally
			{
				// clean up
				if (sqlComm != null)
				{
					// Only the command is disposed here; the adapter, builder and connection stay
					// in fields for Accept and Cancel.
					sqlComm.Dispose();
					sqlComm = null;
				}
			}
			return dtFilters;
		}

		/// <summary>
		/// Builds the columns for both tabs at once; the range columns start hidden, and the ID,
		/// template and type columns stay hidden, carrying their table fields.
		/// </summary>
		private void SetupFilterDGVColumns()
		{

			//Name
			dgvFilters.Columns.Add("Name", "Name");
			dgvFilters.Columns["Name"].DataPropertyName = "Name";
			dgvFilters.Columns["Name"].Width = 100;
			dgvFilters.Columns["Name"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

			//fill dictionary with enum values for combos
			Dictionary<int, string> dicItemfilterTypes = new Dictionary<int, string>();

			// Maps each enum's integer to its description, so the combo shows text but writes the
			// integer into the row.
			foreach (LandedCostItemFilterType value in Enum.GetValues(typeof(LandedCostItemFilterType)))
			{
				dicItemfilterTypes[(int)value] = LandedCostLib.GetEnumDescription(value);
			}

            //Filter type combo
            DataGridViewComboBoxColumn cboFilterTypes = new DataGridViewComboBoxColumn();
            // A BindingSource over a dictionary exposes KeyValuePair items, which is why
            // DisplayMember is "Value" and ValueMember is "Key".
            cboFilterTypes.DataSource = new BindingSource(dicItemfilterTypes, null);
			cboFilterTypes.DisplayMember = "Value";
			cboFilterTypes.ValueMember = "Key";
			cboFilterTypes.Name = "ItemFilterType";
			cboFilterTypes.HeaderText = "Type";
			cboFilterTypes.DataPropertyName = "ItemFilterType";
			dgvFilters.Columns.Add(cboFilterTypes);
			dgvFilters.Columns["ItemFilterType"].Width = 100;

			//Filter Value
			dgvFilters.Columns.Add("ItemFilterValue", "Value");
			dgvFilters.Columns["ItemFilterValue"].DataPropertyName = "ItemFilterValue";
			dgvFilters.Columns["ItemFilterValue"].Width = 125;
			dgvFilters.Columns["ItemFilterValue"].AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;

			#region Range Method

			Dictionary<int, string> dicRangeMethods = new Dictionary<int,string>();

			foreach (LandedCostRangeFilterMethod value in Enum.GetValues(typeof(LandedCostRangeFilterMethod)))
			{
				dicRangeMethods[(int)value] = LandedCostLib.GetEnumDescription(value);
			}

			//Filter type combo
			DataGridViewComboBoxColumn cboMethodType = new DataGridViewComboBoxColumn();
			cboMethodType.DataSource = new BindingSource(dicRangeMethods, null);
			cboMethodType.DisplayMember = "Value";
			cboMethodType.ValueMember = "Key";
			cboMethodType.Name = "RangeFilterMethod";
			cboMethodType.HeaderText = "Method";
			cboMethodType.DataPropertyName = "RangeFilterMethod";
			dgvFilters.Columns.Add(cboMethodType);
			dgvFilters.Columns["RangeFilterMethod"].Width = 125;
			// Range columns stay hidden until the range tab is selected.
			dgvFilters.Columns["RangeFilterMethod"].Visible = false;

			#endregion

			//Min
			dgvFilters.Columns.Add("RangeMin", "Min");
			dgvFilters.Columns["RangeMin"].DataPropertyName = "RangeMin";
			dgvFilters.Columns["RangeMin"].Width = 50;
			dgvFilters.Columns["RangeMin"].Visible = false;
			// Entries are held as text in the grid; dgvFilters_CellValidating checks that they are
			// numeric.
			dgvFilters.Columns["RangeMin"].ValueType = typeof(string);

			//Max
			dgvFilters.Columns.Add("RangeMax", "Max");
			dgvFilters.Columns["RangeMax"].DataPropertyName = "RangeMax";
			dgvFilters.Columns["RangeMax"].Width = 50;
			dgvFilters.Columns["RangeMax"].Visible = false;
			dgvFilters.Columns["RangeMax"].ValueType = typeof(string);

			//ID
			dgvFilters.Columns.Add("FilterID", "FilterID");
			dgvFilters.Columns["FilterID"].DataPropertyName = "LandedCostTemplateFilterID";
			dgvFilters.Columns["FilterID"].Visible = false;

			//TmplID
			dgvFilters.Columns.Add("TemplateID", "TemplateID");
			dgvFilters.Columns["TemplateID"].DataPropertyName = "LandedCostTemplateID";
			dgvFilters.Columns["TemplateID"].Visible = false;

			//FilterType
			dgvFilters.Columns.Add("FilterType", "FilterType");
			dgvFilters.Columns["FilterType"].DataPropertyName = "FilterType";
			dgvFilters.Columns["FilterType"].Visible = false;

		}

		/// <summary>
		/// Returns sql connection
		/// </summary>
		private SqlConnection GetFENMEROConn()
		{
			SqlConnection oConn = new SqlConnection();
			// The connection is returned already open, so callers must close it.
			oConn.ConnectionString = m_oConfig.FENMEROConnectionString;
			oConn.Open();
			return oConn;
		}

		/// <summary>
		/// Ensures the table does not contain any invalid values
		/// Returns true if valid, false otherwise
		/// </summary>
		private bool ValidTable()
		{
			bool bValid = true;
			m_sErrorMessage = "";

			if (m_oDataTable.Rows != null)
			{
				this.Cursor = Cursors.WaitCursor;
				// The loop stops at the first invalid row, so the message describes only that row.
				foreach (DataRow oRow in m_oDataTable.Rows)
				{
					bValid = ValidRow(oRow);
					if (!bValid) { break; }
				}
				this.Cursor = Cursors.Default;

				if (!bValid)
				{
					MessageBox.Show(m_sErrorMessage, "Landed Cost Template Filters", MessageBoxButtons.OK, MessageBoxIcon.Stop);
				}
			}

			return bValid;
		}

		/// <summary>
		/// Ensures that a datarow has valid data
		/// Returns true if valid, false otherwise
		/// </summary>
		private bool ValidRow(DataRow dr)
		{
			bool bValid = true;

			// Fields of a deleted row can't be read through the default version, so deleted rows
			// are skipped.
			if (dr.RowState != DataRowState.Deleted)
			{
				//must have a name
				if ((LandedCostFilterType)dr["FilterType"] != LandedCostFilterType.AllItemsTrue && dr["Name"].ToString().Length == 0)
				{
					bValid = false;
					m_sErrorMessage = "Please enter a name for each filter.";
				}

				//item filter
				if (bValid && (LandedCostFilterType)dr["FilterType"] == LandedCostFilterType.ItemFilter)
				{
					//must have a filter field
					if (dr["ItemFilterType"] == DBNull.Value || Convert.ToInt32(dr["ItemFilterType"]) < 0)
					{
						bValid = false;
						m_sErrorMessage = "Select a filter type for each Item Filter.";
					}
					//must have a value
					else if (dr["ItemFilterValue"].ToString().Length == 0)
					{
						bValid = false;
						m_sErrorMessage = "Please enter a value for each Item Filter.";
					}
				}

				//range filter
				else if (bValid && (LandedCostFilterType)dr["FilterType"] == LandedCostFilterType.ItemPriceRangeFilter)
				{
					//must have a filter method
					if (dr["RangeFilterMethod"] == DBNull.Value || Convert.ToInt32(dr["RangeFilterMethod"]) < 0)
					{
						bValid = false;
						m_sErrorMessage = "Please select a filter method for each Range Filter.";
					}

					//range max must be greater than range min
					if (dr["RangeMax"] != DBNull.Value && dr["RangeMin"] != DBNull.Value)
					{
						if (Convert.ToDecimal(dr["RangeMax"]) < Convert.ToDecimal(dr["RangeMin"]))
						{
							bValid = false;
							m_sErrorMessage = "Range Max cannot be less than range Min.";
						}
					}
				}
			}

			return bValid;
		}
		#endregion

		#region Datagrid Events

		/// <summary>
		/// With EditMode EditOnEnter, a combo cell opens for editing as soon as it is entered, so a
		/// null value is set to 0 first.
		/// </summary>
		private void dgvFilters_CellEnter(object sender, DataGridViewCellEventArgs e)
		{
			//if combo type column
			if (e.ColumnIndex == dgvFilters.Columns["ItemFilterType"].Index || e.ColumnIndex == dgvFilters.Columns["RangeFilterMethod"].Index)
			{
				//if filtertype is null, set to 0 (combo doesn't like it when it is null)
				if (dgvFilters[e.ColumnIndex, e.RowIndex].Value == DBNull.Value)
				{
					dgvFilters[e.ColumnIndex, e.RowIndex].Value = 0;
				}
			}
		}



		#endregion

		#region Control Events

		private void tsbDeleteFilter_Click(object sender, EventArgs e)
		{
			if (dgvFilters.CurrentRow != null)
			{
				// Deleting the bound DataRow: a saved row becomes
				// Deleted, which Update turns into a delete and ValidRow skips. A row added in
				// this session is dropped outright.
				((DataRowView)dgvFilters.CurrentRow.DataBoundItem).Delete();
			}
		}

		private void tsbAddFilter_Click(object sender, EventArgs e)
		{
			// The row is added to the table rather than to the grid; the FilterType stamp lets it
			// pass the binding filter and appear on the current tab, and the template ID ties it
			// to this template on insert.
			m_oDataTable.Rows.Add(m_oDataTable.NewRow());
			int iLastRow = m_oDataTable.Rows.Count - 1;
			m_oDataTable.Rows[iLastRow]["FilterType"] = (int)m_enuFilterType;
			m_oDataTable.Rows[iLastRow]["LandedCostTemplateID"] = m_iTemplateID;
			dgvFilters.Focus();
			// Focus moves to the Name cell of the last grid row, so typing can start at once.
			dgvFilters.CurrentCell = dgvFilters.Rows[dgvFilters.Rows.Count - 1].Cells["Name"];
		}

		private void btnAccept_Click(object sender, EventArgs e)
		{
			if (ValidTable())
			{
				this.Cursor = Cursors.WaitCursor;
				// EndEdit commits any pending edit on each row before Update reads the row states.
				foreach (DataRow dr in m_oDataTable.Rows)
				{
					dr.EndEdit();
				}

				// Update sends an insert, update or delete for each added, modified or deleted
				// row.
				m_oDataAdapter.Update(m_oDataTable);
				m_oSqlConnection.Close();
				this.DialogResult = DialogResult.OK;
				this.Close();

				this.Cursor = Cursors.Default;
			}
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			// No Update is called, so edits in the table are not written.
			m_oSqlConnection.Close();
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}


		private void tabControl1_SelectedIndexChanged(object sender, EventArgs e)
		{
			//range tab
			if (tabControl1.TabPages[tabControl1.SelectedIndex].Name == "tpRangeFilters")
			{
				m_enuFilterType = LandedCostFilterType.ItemPriceRangeFilter;
				dgvFilters.Columns["ItemFilterType"].Visible = false;
				dgvFilters.Columns["ItemFilterValue"].Visible = false;
				dgvFilters.Columns["RangeFilterMethod"].Visible = true;
				dgvFilters.Columns["RangeMin"].Visible = true;
				dgvFilters.Columns["RangeMax"].Visible = true;
			}
			//item filters tab
			else
			{
				m_enuFilterType = LandedCostFilterType.ItemFilter;
				dgvFilters.Columns["ItemFilterType"].Visible = true;
				dgvFilters.Columns["ItemFilterValue"].Visible = true;
				dgvFilters.Columns["RangeFilterMethod"].Visible = false;
				dgvFilters.Columns["RangeMin"].Visible = false;
				dgvFilters.Columns["RangeMax"].Visible = false;

			}

			// Reapplying the filter swaps the visible rows to the newly selected type.
			m_bsFilters.Filter = "FilterType = " + ((int)m_enuFilterType).ToString();

		}

		private void dgvFilters_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
		{
			//if edited range min/max, ensure numeric value
			if (dgvFilters.Columns[e.ColumnIndex].Name == "RangeMin" || dgvFilters.Columns[e.ColumnIndex].Name == "RangeMax")
			{
				// An empty entry is allowed; only non-empty text must be numeric.
				if (e.FormattedValue.ToString().Length > 0)
				{
					if (!LandedCostLib.IsNumeric(e.FormattedValue))
					{
						MessageBox.Show("Range values must be numeric", "Landed Cost Filter Setup", MessageBoxButtons.OK, MessageBoxIcon.Stop);
						// Cancelling keeps the focus in the cell until the value is fixed or
						// cleared.
						e.Cancel = true;
					}
				}
			}

		}

		private void tabControl1_Selecting(object sender, TabControlCancelEventArgs e)
		{
			//if switching tabs, ensure table is valid
			if (!ValidTable())
			{
				e.Cancel = true;
			}
		}
		#endregion
		#region Component Designer generated code

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Managed components are disposed only on an explicit Dispose, not during
			// finalization.
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
			this.dgvFilters = new System.Windows.Forms.DataGridView();
			this.toolStrip2 = new System.Windows.Forms.ToolStrip();
			this.tsbAddFilter = new System.Windows.Forms.ToolStripButton();
			this.tsbDeleteFilter = new System.Windows.Forms.ToolStripButton();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tpItemFilters = new System.Windows.Forms.TabPage();
			this.tpRangeFilters = new System.Windows.Forms.TabPage();
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.toolStripContainer1.ContentPanel.SuspendLayout();
			this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
			this.toolStripContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvFilters)).BeginInit();
			this.toolStrip2.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.SuspendLayout();
			// 
			// splitContainer1
			// 
			this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
			this.splitContainer1.Location = new System.Drawing.Point(0, 0);
			this.splitContainer1.Name = "splitContainer1";
			this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.toolStripContainer1);
			this.splitContainer1.Panel1.Controls.Add(this.tabControl1);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.btnAccept);
			this.splitContainer1.Panel2.Controls.Add(this.btnCancel);
			this.splitContainer1.Size = new System.Drawing.Size(328, 270);
			this.splitContainer1.SplitterDistance = 236;
			this.splitContainer1.SplitterWidth = 1;
			this.splitContainer1.TabIndex = 0;
			// 
			// toolStripContainer1
			// 
			// 
			// toolStripContainer1.ContentPanel
			// 
			this.toolStripContainer1.ContentPanel.Controls.Add(this.dgvFilters);
			this.toolStripContainer1.ContentPanel.Size = new System.Drawing.Size(328, 189);
			this.toolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.toolStripContainer1.Location = new System.Drawing.Point(0, 22);
			this.toolStripContainer1.Name = "toolStripContainer1";
			this.toolStripContainer1.Size = new System.Drawing.Size(328, 214);
			this.toolStripContainer1.TabIndex = 1;
			this.toolStripContainer1.Text = "toolStripContainer1";
			// 
			// toolStripContainer1.TopToolStripPanel
			// 
			this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip2);
			// 
			// dgvFilters
			// 
			this.dgvFilters.AllowUserToAddRows = false;
			this.dgvFilters.AllowUserToDeleteRows = false;
			this.dgvFilters.AllowUserToResizeRows = false;
			this.dgvFilters.BackgroundColor = System.Drawing.SystemColors.Window;
			this.dgvFilters.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvFilters.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvFilters.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
			this.dgvFilters.Location = new System.Drawing.Point(0, 0);
			this.dgvFilters.Name = "dgvFilters";
			this.dgvFilters.RowHeadersVisible = false;
			this.dgvFilters.Size = new System.Drawing.Size(328, 189);
			this.dgvFilters.TabIndex = 0;
			this.dgvFilters.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvFilters_CellValidating);
			this.dgvFilters.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvFilters_CellEnter);
			// 
			// toolStrip2
			// 
			this.toolStrip2.Dock = System.Windows.Forms.DockStyle.None;
			this.toolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbAddFilter,
            this.tsbDeleteFilter});
			this.toolStrip2.Location = new System.Drawing.Point(0, 0);
			this.toolStrip2.Name = "toolStrip2";
			this.toolStrip2.Size = new System.Drawing.Size(328, 25);
			this.toolStrip2.Stretch = true;
			this.toolStrip2.TabIndex = 0;
			// 
			// tsbAddFilter
			// 
			this.tsbAddFilter.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
			this.tsbAddFilter.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbAddFilter.Name = "tsbAddFilter";
			this.tsbAddFilter.Size = new System.Drawing.Size(49, 22);
			this.tsbAddFilter.Text = "Add";
			this.tsbAddFilter.Click += new System.EventHandler(this.tsbAddFilter_Click);
			// 
			// tsbDeleteFilter
			// 
			this.tsbDeleteFilter.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.tsbDeleteFilter.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbDeleteFilter.Name = "tsbDeleteFilter";
			this.tsbDeleteFilter.Size = new System.Drawing.Size(60, 22);
			this.tsbDeleteFilter.Text = "Delete";
			this.tsbDeleteFilter.Click += new System.EventHandler(this.tsbDeleteFilter_Click);
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tpItemFilters);
			this.tabControl1.Controls.Add(this.tpRangeFilters);
			this.tabControl1.Dock = System.Windows.Forms.DockStyle.Top;
			this.tabControl1.Location = new System.Drawing.Point(0, 0);
			this.tabControl1.Name = "tabControl1";
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(328, 22);
			this.tabControl1.TabIndex = 0;
			this.tabControl1.Selecting += new System.Windows.Forms.TabControlCancelEventHandler(this.tabControl1_Selecting);
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tpItemFilters
			// 
			this.tpItemFilters.Location = new System.Drawing.Point(4, 22);
			this.tpItemFilters.Name = "tpItemFilters";
			this.tpItemFilters.Padding = new System.Windows.Forms.Padding(3);
			this.tpItemFilters.Size = new System.Drawing.Size(320, 0);
			this.tpItemFilters.TabIndex = 0;
			this.tpItemFilters.Text = "Item Filters";
			this.tpItemFilters.UseVisualStyleBackColor = true;
			// 
			// tpRangeFilters
			// 
			this.tpRangeFilters.Location = new System.Drawing.Point(4, 22);
			this.tpRangeFilters.Name = "tpRangeFilters";
			this.tpRangeFilters.Padding = new System.Windows.Forms.Padding(3);
			this.tpRangeFilters.Size = new System.Drawing.Size(320, 0);
			this.tpRangeFilters.TabIndex = 1;
			this.tpRangeFilters.Text = "Range Filters";
			this.tpRangeFilters.UseVisualStyleBackColor = true;
			// 
			// btnAccept
			// 
			this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAccept.Location = new System.Drawing.Point(168, 2);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 1;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.UseVisualStyleBackColor = true;
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(249, 2);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 0;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// FormLandedCostTemplateFilters
			// 
			this.AcceptButton = this.btnAccept;
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(328, 270);
			this.Controls.Add(this.splitContainer1);
			this.MinimumSize = new System.Drawing.Size(344, 306);
			this.Name = "FormLandedCostTemplateFilters";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Add/Edit Filters";
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.toolStripContainer1.ContentPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.PerformLayout();
			this.toolStripContainer1.ResumeLayout(false);
			this.toolStripContainer1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvFilters)).EndInit();
			this.toolStrip2.ResumeLayout(false);
			this.toolStrip2.PerformLayout();
			this.tabControl1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion

	}
}
