/*
 * Shows the rows of the LeadTimeCodes table in a read-only grid and lets the user add, edit or
 * delete them. Add and edit go through the AddLeadTimeCode dialog and an adapter; delete runs a
 * direct SQL delete. Each operation opens its own connection from _appObject.GetOpenCPConnection,
 * disposes it at the end, and after a change calls LoadCodes so the grid shows the database again.
 * The grid's designer columns bind by DataPropertyName to the column names of LoadCodes' query,
 * and the selected row's Guid ID is read back from the bound DataRowView.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
	public partial class LeadTimeCodes : System.Windows.Forms.Form
	{
		private EditorAppObject _appObject;

        public LeadTimeCodes(EditorAppObject appObject)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

            this._appObject = appObject;

            // Only the designer's columns are shown, each bound through its DataPropertyName.
            leadTimeCodesGrid.AutoGenerateColumns = false;

            // Scale up the column header to accomodate high-resolution displays that are properly set to 120 or
            // 150 dpi.
            using (var g = this.CreateGraphics())
            {
                // Scales the 23-pixel header height from 96 dpi; at 120 dpi, 23 * 120 / 96 =
                // 28.75, which Convert.ToInt32 rounds to 29.
                leadTimeCodesGrid.ColumnHeadersHeight = Convert.ToInt32(23f * g.DpiY / 96);
            }

            using (var braberenConnection = _appObject.GetOpenCPConnection())
            {
                LoadCodes(braberenConnection);
            }
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			AddCode();
		}

		private void butEdit_Click(object sender, System.EventArgs e)
		{
            // Does nothing without a selection; MultiSelect is off, so at most one row is
            // selected.
            if (leadTimeCodesGrid.SelectedRows != null && leadTimeCodesGrid.SelectedRows.Count > 0)
            {
                EditCode(GetSelectedRowID());
            }
		}

		private void butDelete_Click(object sender, System.EventArgs e)
		{
            if (leadTimeCodesGrid.SelectedRows != null && leadTimeCodesGrid.SelectedRows.Count > 0)
            {
                using (var braberenConnection = _appObject.GetOpenCPConnection())
                {
                    // Deletes and then reloads on the same open connection, so the grid drops the
                    // deleted row at once.
                    DeleteCode(GetSelectedRowID(), braberenConnection);
                    LoadCodes(braberenConnection);
                }
            }
		}

        private Guid GetSelectedRowID()
        {
            // Works only while DataSource is the DataTable set by LoadCodes, so that each
            // DataBoundItem is a DataRowView whose ID column holds a Guid.
            return (Guid)((DataRowView)leadTimeCodesGrid.SelectedRows[0].DataBoundItem).Row["ID"];
        }

        private void DeleteCode(Guid ID, SqlConnection braberenConnection)
        {
            using (var command = new SqlCommand("delete from LeadTimeCodes where ID = @ID", braberenConnection))
            {
                command.Parameters.AddWithValue("@ID", ID);
                command.ExecuteNonQuery();
            }
        }

        private void LoadCodes(SqlConnection braberenConnection)
        {
            // The [Lead Time] alias matches colLeadTime's DataPropertyName; without it that column
            // would stay empty.
            using (SqlCommand command = new SqlCommand("select ID,Code,Description,LeadTime as [Lead Time],Type  from LeadTimeCodes  order by code", braberenConnection))
            {
                command.CommandType = CommandType.Text;
                SqlDataAdapter adapter = new SqlDataAdapter(command);
                DataSet dataSet = new DataSet();

                adapter.Fill(dataSet, "Items");

                // Each load builds a new DataSet and replaces the grid's data source.
                leadTimeCodesGrid.DataSource = dataSet.Tables[0];
            }
        }

        private void EditCode(Guid ID)
		{
            string commandText = "Select * from LeadTimeCodes where ID = @ID";

            using (var braberenConnection = _appObject.GetOpenCPConnection())
                using (var selectCommand = new SqlCommand(commandText, braberenConnection))
                {
                    selectCommand.CommandType = CommandType.Text;
                    selectCommand.Parameters.AddWithValue("@ID", ID);

                    SqlDataAdapter adapter = new SqlDataAdapter(selectCommand);
                    DataSet dataSet = new DataSet();

                    // The builder attaches to the adapter and supplies the UPDATE command that
                    // adapter.Update uses below.
                    SqlCommandBuilder commandBuilder = new SqlCommandBuilder(adapter);
                    // AddWithKey loads the primary key, which the builder needs to generate UPDATE
                    // and INSERT commands.
                    adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                    adapter.Fill(dataSet, "LeadTimeCodes");

                    // Assumes the row still exists; an empty result throws here.
                    DataRow row = dataSet.Tables[0].Rows[0];

                    AddLeadTimeCode LookupValue = new AddLeadTimeCode();

                    // Direct casts need non-null values; a DBNull in any of these columns throws
                    // InvalidCastException.
                    LookupValue.Code = (string)row["Code"];
                    LookupValue.Description = (string)row["Description"];
                    LookupValue.LeadTime = (int)row["LeadTime"];
                    LookupValue.Type = (int)row["Type"];

                    // On cancel nothing is written and the grid is not reloaded.
                    if (LookupValue.ShowDialog(this) == DialogResult.OK)
                    {
                        row["Code"] = LookupValue.Code;
                        row["Description"] = LookupValue.Description;
                        row["LeadTime"] = LookupValue.LeadTime;
                        row["Type"] = LookupValue.Type;

                        // Sends only the changed row back through the generated UPDATE.
                        adapter.Update(dataSet, "LeadTimeCodes");
                        LoadCodes(braberenConnection);
                    }
                }
		}

        private void AddCode()
        {
            AddLeadTimeCode LookupValue = new AddLeadTimeCode();
            // The dialog runs before any connection is opened, so a cancel never touches the
            // database.
            if (LookupValue.ShowDialog(this) == DialogResult.OK)
            {
                // The 1=0 filter returns no rows but the full schema, giving NewRow the table's
                // columns and letting the builder generate an INSERT.
                string commandText = "Select * from LeadTimeCodes where 1=0";

                using (var braberenConnection = _appObject.GetOpenCPConnection())
                    using (var selectCommand = new SqlCommand(commandText, braberenConnection))
                    {
                        selectCommand.CommandType = CommandType.Text;

                        SqlDataAdapter adapter = new SqlDataAdapter(selectCommand);
                        DataSet dataSet = new DataSet();

                        SqlCommandBuilder commandBuilder = new SqlCommandBuilder(adapter);
                        adapter.MissingSchemaAction = MissingSchemaAction.AddWithKey;
                        adapter.Fill(dataSet, "LeadTimeCodes");

                        DataRow row = dataSet.Tables[0].NewRow();

                        row["Code"] = LookupValue.Code;
                        row["Description"] = LookupValue.Description;
                        row["LeadTime"] = LookupValue.LeadTime;
                        row["Type"] = LookupValue.Type;
                        // The Guid key is created here rather than left to the database.
                        row["ID"] = Guid.NewGuid();

                        dataSet.Tables[0].Rows.Add(row);

                        adapter.Update(dataSet, "LeadTimeCodes");
                        LoadCodes(braberenConnection);
                    }
                }
        }
	}
}
