/*
 * A modal Windows Forms dialog that lists the rows of the ParadigmEDI table in a read-only grid
 * and lets the user add, edit or delete them. Load, each delete, each edit and each successful add
 * call LoadList, which refills the grid from a fresh query ordered by CustomerItemNum. Add and
 * Edit collect values through an AddEDIStandard dialog and pass them to CallParadigm. Each
 * database helper opens its own connection from the config's IntegrationConnectionString.
 */
namespace WeltaRiaEditor
{
	using System;
	using System.Drawing;
	using System.ComponentModel;
	using System.Windows.Forms;
	using System.Data.SqlClient;
	using System.Data;

	public class EDIIntegration : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAdd;
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.DataGridView ediGrid;
		private System.Windows.Forms.DataGridViewTextBoxColumn colItemNum;
		private System.Windows.Forms.DataGridViewTextBoxColumn colEDICode;
		private System.Windows.Forms.DataGridViewTextBoxColumn colDescription;
		private System.Windows.Forms.DataGridViewTextBoxColumn colWSID;
		/// <summary>
		/// Supplies the integration connection string and is passed to every CallParadigm instance.
		/// </summary>
		private EditorAppObject m_oAppObject;

		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
				components.Dispose();
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EDIIntegration));
			this.butDelete = new System.Windows.Forms.Button();
			this.butEdit = new System.Windows.Forms.Button();
			this.butAdd = new System.Windows.Forms.Button();
			this.ediGrid = new System.Windows.Forms.DataGridView();
			this.colItemNum = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colEDICode = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.colWSID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			((System.ComponentModel.ISupportInitialize)(this.ediGrid)).BeginInit();
			this.SuspendLayout();
			// 
			// butDelete
			// 
			resources.ApplyResources(this.butDelete, "butDelete");
			this.butDelete.Name = "butDelete";
			this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
			// 
			// butEdit
			// 
			resources.ApplyResources(this.butEdit, "butEdit");
			this.butEdit.Name = "butEdit";
			this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
			// 
			// butAdd
			// 
			resources.ApplyResources(this.butAdd, "butAdd");
			this.butAdd.Name = "butAdd";
			this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
			// 
			// ediGrid
			// 
			this.ediGrid.AllowUserToAddRows = false;
			this.ediGrid.AllowUserToDeleteRows = false;
			this.ediGrid.AllowUserToResizeRows = false;
			resources.ApplyResources(this.ediGrid, "ediGrid");
			this.ediGrid.BackgroundColor = System.Drawing.SystemColors.Window;
			this.ediGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.ediGrid.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colItemNum,
            this.colEDICode,
            this.colDescription,
            this.colWSID});
			this.ediGrid.MultiSelect = false;
			this.ediGrid.Name = "ediGrid";
			this.ediGrid.ReadOnly = true;
			this.ediGrid.RowHeadersVisible = false;
			this.ediGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			// 
			// colItemNum
			// 
			this.colItemNum.DataPropertyName = "CustomerItemNum";
			resources.ApplyResources(this.colItemNum, "colItemNum");
			this.colItemNum.Name = "colItemNum";
			this.colItemNum.ReadOnly = true;
			// 
			// colEDICode
			// 
			this.colEDICode.DataPropertyName = "EDICode";
			resources.ApplyResources(this.colEDICode, "colEDICode");
			this.colEDICode.Name = "colEDICode";
			this.colEDICode.ReadOnly = true;
			// 
			// colDescription
			// 
			this.colDescription.DataPropertyName = "Description";
			resources.ApplyResources(this.colDescription, "colDescription");
			this.colDescription.Name = "colDescription";
			this.colDescription.ReadOnly = true;
			// 
			// colWSID
			// 
			this.colWSID.DataPropertyName = "WSID";
			resources.ApplyResources(this.colWSID, "colWSID");
			this.colWSID.Name = "colWSID";
			this.colWSID.ReadOnly = true;
			// 
			// EDIIntegration
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ediGrid);
			this.Controls.Add(this.butDelete);
			this.Controls.Add(this.butEdit);
			this.Controls.Add(this.butAdd);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "EDIIntegration";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.EDIIntegration_Load);
			((System.ComponentModel.ISupportInitialize)(this.ediGrid)).EndInit();
			this.ResumeLayout(false);

		}

		public EDIIntegration(EditorAppObject appObject, System.Drawing.Icon FormIcon)
		{
			InitializeComponent();
			this.Icon = FormIcon;
			m_oAppObject = appObject;
			// With auto-generation off, only the four designer columns appear, bound by
			// DataPropertyName; ID and XML stay in the bound DataTable but are not shown.
			ediGrid.AutoGenerateColumns = false;
		}

		private void AddStandard()
		{
			string sEDICode;
			string sDesc;
			string sCustomerItemNumber;
			// Starts as Guid.Empty and is passed by ref, so NewEDIStandard can change it.
			Guid ID = new Guid();
			CallParadigm call = new CallParadigm(m_oAppObject, Icon);
			AddEDIStandard dlg = new AddEDIStandard("", "", "");
			if (dlg.ShowDialog(this) == DialogResult.OK)
			{
				sEDICode = dlg.EDICode;
				sDesc = dlg.Description;
				sCustomerItemNumber = dlg.CustomerItemNumber;

				if (call.NewEDIStandard(ref ID, sEDICode, sDesc, m_oAppObject.Config.IntegrationConnectionString,
					sCustomerItemNumber))
				{
					LoadList();
				}
				else
				{
					// On failure the row under ID is deleted, so whatever value NewEDIStandard
					// leaves in ID decides what is removed.
					DeleteEDIStandard(ID);
				}
			}
		}

		private void EditStandard(Guid ID, string sEDICode, string sDesc, int WSID, string Serialization,
			string sCustomerItemNumber)
		{
			string sEDICodeNew = sEDICode;
			string sDescNew = sDesc;
			string sCustomerItemNumberNew = sCustomerItemNumber;
			CallParadigm call = new CallParadigm(m_oAppObject, Icon);
			AddEDIStandard dlg = new AddEDIStandard(sEDICodeNew, sDescNew, sCustomerItemNumberNew);
			if (dlg.ShowDialog(this) == DialogResult.OK)
			{
				sEDICodeNew = dlg.EDICode;
				sDescNew = dlg.Description;
				sCustomerItemNumberNew = dlg.CustomerItemNumber;
				// A row with no XML is recreated through NewEDIStandard with its existing ID
				// rather than edited. Neither call's result is checked, and the list reloads
				// either way.
				if (HasXML(ID))
				{
					call.EditEDIStandard(ID, sEDICodeNew, sDescNew, m_oAppObject.Config.IntegrationConnectionString, 
						WSID, Serialization, sCustomerItemNumberNew);
				}
				else
				{
					call.NewEDIStandard(ref ID, sEDICodeNew, sDescNew, m_oAppObject.Config.IntegrationConnectionString,
						sCustomerItemNumberNew);
				}

				LoadList();
			}
		}

		private bool HasXML(Guid ID)
		{
			string SQL;
			DataSet ds;
			bool bReturn = false;
			
			SQL = "select ID, XML from ParadigmEDI where id = @ID";
			using (SqlConnection cn = new SqlConnection(m_oAppObject.Config.IntegrationConnectionString))
			{
				cn.Open();
				using (SqlCommand cmd = new SqlCommand(SQL, cn))
				{
					cmd.CommandType = CommandType.Text;
					cmd.Parameters.AddWithValue("@ID", ID);
					SqlDataAdapter da = new SqlDataAdapter(cmd);
					ds = new DataSet();
					da.Fill(ds, "ParadigmEDI");

					// Tables[0] is the table just filled. The result is false when no row matches
					// the ID or when its XML column is NULL.
					if (ds.Tables[0].Rows.Count > 0 && !ds.Tables[0].Rows[0].IsNull("XML"))
					{
						bReturn = true;
					}
				}
			}
			return bReturn;
		}

		private void LoadList()
		{
            string SQL;
			DataSet ds;

			SQL = "select ID, CustomerItemNum, EDICode, Description, WSID, XML from ParadigmEDI " +
				"order by CustomerItemNum";

			using (SqlConnection cn = new SqlConnection(m_oAppObject.Config.IntegrationConnectionString))
			{
				cn.Open();
				using (SqlCommand cmd = new SqlCommand(SQL, cn))
				{
					cmd.CommandType = CommandType.Text;
					SqlDataAdapter da = new SqlDataAdapter(cmd);
					ds = new DataSet();
					da.Fill(ds, "ParadigmEDI");

					// Each load binds a new table, so the current selection is not kept across
					// reloads.
					ediGrid.DataSource = ds.Tables[0];
				}
			}
		}

		private void DeleteEDIStandard(Guid ID)
		{
			string SQL = "delete from ParadigmEDI where ID = @ID";
			using (SqlConnection cn = new SqlConnection(m_oAppObject.Config.IntegrationConnectionString))
			{
				cn.Open();
				using (SqlCommand cmd = new SqlCommand(SQL, cn))
				{
					cmd.Parameters.AddWithValue("@ID", ID);
					cmd.ExecuteNonQuery();
				}
			}
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			AddStandard();
		}

		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if (ediGrid.SelectedRows != null && ediGrid.SelectedRows.Count > 0)
			{
				// The cast works only while the grid is bound to a DataTable, which makes
				// DataBoundItem a DataRowView. The row is deleted without any confirmation prompt.
				Guid ID = (Guid)((DataRowView)ediGrid.SelectedRows[0].DataBoundItem).Row["ID"];
				DeleteEDIStandard(ID);
				LoadList();
			}
		}

		private void butEdit_Click(object sender, System.EventArgs e)
		{
			if (ediGrid.SelectedRows != null && ediGrid.SelectedRows.Count > 0)
			{
				DataRow row = ((DataRowView)ediGrid.SelectedRows[0].DataBoundItem).Row;
				Guid ID = (Guid)row["ID"];
				string sEDICode = "";
				string sDesc = "";
				string sCustomerItemNumber = "";
				string sXML = "";
				int nWSID = 0;
				// NULL columns fall back to empty strings, and WSID falls back to 0. For example,
				// a row with a NULL Description opens the dialog with an empty description.
				if (row["EDICode"] != System.DBNull.Value)
				{
					sEDICode = row["EDICode"].ToString();
				}
				if (row["Description"] != System.DBNull.Value)
				{
					sDesc = row["Description"].ToString();
				}
				if (row["CustomerItemNum"] != System.DBNull.Value)
				{
					sCustomerItemNumber = row["CustomerItemNum"].ToString();
				}
				if (row["XML"] != System.DBNull.Value)
				{
					sXML = row["XML"].ToString();
				}
				if (row["WSID"] != System.DBNull.Value)
				{
					// This direct unboxing cast requires the WSID column to come back as a 32-bit
					// integer.
					nWSID = (int)row["WSID"];
				}
				EditStandard(ID, sEDICode, sDesc, nWSID, sXML, sCustomerItemNumber);
			}
		}

		private void EDIIntegration_Load(object sender, System.EventArgs e)
		{
			LoadList();
		}
	}
}
