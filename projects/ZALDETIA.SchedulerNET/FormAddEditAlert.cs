/*
 * Windows Forms dialog that creates or edits one alert: its name, a stored procedure picked from a
 * list read from the database, a recurrence of Once, Daily or Weekly, a start date and time, an
 * active flag and a grid of recipients. The caller hands a configuration and an AlertType to
 * Initialize before showing the form. Initialize fills the procedure list and, for an existing
 * alert, copies its fields into the controls and appends its system and alert-specific users to
 * the alert's own lists before drawing the grid. Remove edits those lists directly. Accept
 * validates, then SaveAlertType writes the controls back into the same AlertType and sends
 * everything to one stored procedure. Database failures are shown in an error dialog instead of
 * being thrown.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for FormAddEditAlert.
	/// </summary>
	public class FormAddEditAlert : System.Windows.Forms.Form
	{
		// F1 Help path & topic file config
		private System.Windows.Forms.HelpProvider		hpHelpProvider;
		/// <summary>
		/// The constructor registers this compiled help file as the HelpNamespace.
		/// </summary>
		private const string HELP_FILE_NAME				= "CalnoVio.chm";
		/// <summary>
		/// The constructor passes this path with HelpNavigator.Topic, so F1 or the '?' button opens
		/// this page inside the help file above.
		/// </summary>
		private const string HELP_FILE_TOPIC			= "CalnoVio/Alerts/Add_Edit_Alert_Form.htm";

		/// <summary>
		/// Set once in Initialize and never replaced. The line-76 row colour and all four database
		/// methods read it.
		/// </summary>
		private SchedulerConfiguration m_oSchedConfig;
		/// <summary>
		/// The caller's object, not a copy made here. Loads append to its user lists, Remove
		/// deletes from them and SaveAlertType overwrites its fields and ID, so the caller sees
		/// these changes once the dialog closes.
		/// </summary>
		private AlertType m_oAlert;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		private System.Windows.Forms.RadioButton optWeekly;
		private System.Windows.Forms.Label lblDate;
		private System.Windows.Forms.CheckBox chkActive;
		private System.Windows.Forms.Label lblDailyTime;
		private System.Windows.Forms.DateTimePicker dtStartTime;
		private System.Windows.Forms.DateTimePicker dtStartDate;
		private System.Windows.Forms.GroupBox grpTime;
		/// <summary>
		/// Shown as "Once" and checked in the designer. It maps to AlertRecurrenceType.Date in both
		/// Initialize and SaveAlertType.
		/// </summary>
		private System.Windows.Forms.RadioButton optDate;
		private System.Windows.Forms.RadioButton optDaily;
		private System.Windows.Forms.TextBox txtName;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.ComboBox cboAlertStoredProc;
		private System.Windows.Forms.Label lblAlertStoredProc;
		/// <summary>
		/// Read-only and single-select, with no user add row. Rows come only from PopulateUsers and
		/// leave only through tsbtnRemove_Click.
		/// </summary>
		private System.Windows.Forms.DataGridView dgvUsers;
		private System.Windows.Forms.GroupBox grpUsers;
		private System.Windows.Forms.Button btnAccept;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.ToolStrip tsUsers;
		private System.Windows.Forms.ToolStripButton tsbtnAddUser;
		private System.Windows.Forms.ToolStripButton tsbtnRemove;
		private System.Windows.Forms.DataGridViewTextBoxColumn chLastName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chFirstName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chEmail;

		/// <summary>
		/// Builds the controls and wires F1 help. No data is loaded until Initialize runs.
		/// </summary>
		public FormAddEditAlert()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// Provide help for F1
			hpHelpProvider				= new System.Windows.Forms.HelpProvider();
			this.HelpButton				= true;//enable the '?' button at upper right of form
			hpHelpProvider.HelpNamespace= HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this,HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this,true);
		}

		/// <summary>
		/// Must be called before the form is shown, because every load and the save read the
		/// connection string and timeout from config. An AlertTypeID of 0 means a new alert: only
		/// the procedure list is loaded, and the designer defaults apply (Once, Active).
		/// </summary>
		public void Initialize(SchedulerConfiguration config, AlertType alert)
		{
			m_oSchedConfig = config;
			m_oAlert = alert;

			// Applied on every Initialize call, so a colour change in the configuration shows the
			// next time the form is set up.
			dgvUsers.AlternatingRowsDefaultCellStyle.BackColor = m_oSchedConfig.AlternateRowColor;

			// The combo must be filled before the matching loop below can select the saved
			// procedure.
			LoadAvailableStoredProcedures();

			// For a new alert (ID 0) nothing below runs, so no users are loaded and the grid stays
			// empty until Add is used.
			if (m_oAlert.AlertTypeID != 0)
			{
				txtName.Text = m_oAlert.AlertName;

				for (int i=0; i < cboAlertStoredProc.Items.Count; i++)
				{
					// The match is exact and case-sensitive. If no item matches, SelectedIndex
					// stays -1 and Accept refuses to save until a procedure is picked.
					if (cboAlertStoredProc.Items[i].ToString() == m_oAlert.StoredProcedure)
					{
						cboAlertStoredProc.SelectedIndex = i;
						break;
					}
				}

				// A RecurrenceType outside these three cases leaves the designer's checked optDate
				// in place, so saving unchanged would store Date.
				switch (m_oAlert.RecurrenceType)
				{
					case (AlertRecurrenceType.Daily):
						optDaily.Checked = true;
						break;
					case (AlertRecurrenceType.Date):
						optDate.Checked = true;
						break;
					case (AlertRecurrenceType.Weekly):
						optWeekly.Checked = true;
						break;
				}

				// DateTimePicker throws ArgumentOutOfRangeException for a value outside its
				// MinDate to MaxDate range, and nothing here catches it.
				dtStartDate.Value = m_oAlert.StartDate;
				dtStartTime.Value = m_oAlert.StartTime;
				chkActive.Checked = m_oAlert.IsActive;

				// Both loads append to the alert's lists without clearing them. PopulateUsers must
				// run after both, or the grid shows only part of the recipients.
				LoadSystemUsers();
				LoadAlertSpecificUsers();

				PopulateUsers();
			}
		}

		/// <summary>
		/// Alert-specific users are keyed by an int AlertSpecificUserID. System users are keyed by
		/// a Guid in UniqUserID. SaveAlertType sends each kind in its own list.
		/// </summary>
		private void LoadAlertSpecificUsers()
		{
			// Each row becomes a new AlertUser. A NULL column is skipped and leaves that property
			// at AlertUser's default, and SaveAlertType later sends that default for UserID.
			SqlConnection oCN = null;
			SqlDataReader oReader = null;

			try
			{
				oCN = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				oCN.Open();

				SqlCommand oCmd = new SqlCommand("LoadAlertSpecificUsersForAlertType", oCN);
				oCmd.CommandType = CommandType.StoredProcedure;
				oCmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				oCmd.Parameters.Add("@AlertTypeID", SqlDbType.Int);
				oCmd.Parameters["@AlertTypeID"].Value = m_oAlert.AlertTypeID;
				
				oReader = oCmd.ExecuteReader();

				while (oReader.Read())
				{
					AlertUser user = new AlertUser();

					if (oReader["AlertSpecificUserID"] != System.DBNull.Value)
					{
						user.UserID = Convert.ToInt32(oReader["AlertSpecificUserID"]);
					}
					if (oReader["FirstName"] != System.DBNull.Value)
					{
						user.FirstName = oReader["FirstName"].ToString();
					}
					if (oReader["LastName"] != System.DBNull.Value )
					{
						user.LastName = oReader["LastName"].ToString();
					}
					if (oReader["Email"] != System.DBNull.Value )
					{
						user.Email = oReader["Email"].ToString();
					}

					// Rows read before a failure stay in the list. The error is shown in a dialog
					// and not rethrown.
					m_oAlert.AlertSpecificUsers.Add(user);
				}
			}
			catch (Exception ex)
			{
				ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
				oErr.ShowDialog();
				oErr.Dispose();
			}
			finally
			{
				// The reader is closed before its connection.
				if (oReader != null)
				{
					oReader.Close();
				}
				if (oCN != null)
				{
					// A failed Open leaves the state Closed, so Close is reached only for a
					// connection that actually opened.
					if (oCN.State != ConnectionState.Closed)
					{
						oCN.Close();
						oCN = null;
					}
				}
			}
		}

		private void LoadSystemUsers()
		{
			SqlConnection oCN = null;
			SqlDataReader oReader = null;

			try
			{
				oCN = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				oCN.Open();

				// The inner join loads only links whose UserID exists in dbo.Users. A link to a
				// missing user is therefore not loaded, and its ID is absent from the list
				// SaveAlertType sends.
				SqlCommand oCmd = new SqlCommand("SELECT ATSU.UserID, Users.UserFirstName, Users.UserLastName, Users.Email " +
					"FROM dbo.AlertTypesToSystemUsers ATSU " +
					"INNER JOIN dbo.Users Users ON Users.UserID = ATSU.UserID " +
					"WHERE ATSU.AlertTypeID = @AlertTypeID", oCN);
				oCmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;
				oCmd.Parameters.Add("@AlertTypeID", SqlDbType.Int);
				oCmd.Parameters["@AlertTypeID"].Value = m_oAlert.AlertTypeID;
				oReader = oCmd.ExecuteReader();

				while (oReader.Read())
				{
					AlertUser user = new AlertUser();

					if (oReader["UserID"] != System.DBNull.Value)
					{
						// The cast needs UserID to be a uniqueidentifier column; any other type
						// throws and lands in the catch.
						user.UniqUserID = (Guid)oReader["UserID"];
					}
					if (oReader["UserFirstName"] != System.DBNull.Value)
					{
						user.FirstName = oReader["UserFirstName"].ToString();
					}
					if (oReader["UserLastName"] != System.DBNull.Value )
					{
						user.LastName = oReader["UserLastName"].ToString();
					}
					if (oReader["Email"] != System.DBNull.Value )
					{
						user.Email = oReader["Email"].ToString();
					}

					m_oAlert.SystemUsers.Add(user);
				}
			}
			catch (Exception ex)
			{
				ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
				oErr.ShowDialog();
				oErr.Dispose();
			}
			finally
			{
				if (oReader != null)
				{
					oReader.Close();
				}
				if (oCN != null)
				{
					if (oCN.State != ConnectionState.Closed)
					{
						oCN.Close();
						oCN = null;
					}
				}
			}
		}

		/// <summary>
		/// Clearing first lets this run again after an add without duplicating rows. System users
		/// are listed before alert-specific ones. Each row's Tag holds its AlertUser, so Remove can
		/// find it in either list.
		/// </summary>
		private void PopulateUsers()
		{
			dgvUsers.Rows.Clear();

			foreach (AlertUser user in m_oAlert.SystemUsers)
			{
				// Rows.Add() returns the new row's index. Cells are looked up by the designer's
				// column Name values, so renaming a column breaks these lookups.
				int iIndex = dgvUsers.Rows.Add();
				dgvUsers.Rows[iIndex].Cells["chFirstName"].Value = user.FirstName;
				dgvUsers.Rows[iIndex].Cells["chLastName"].Value = user.LastName;
				dgvUsers.Rows[iIndex].Cells["chEmail"].Value = user.Email;
				dgvUsers.Rows[iIndex].Tag = user;
			}
			foreach (AlertUser user in m_oAlert.AlertSpecificUsers)
			{
				int iIndex = dgvUsers.Rows.Add();
				dgvUsers.Rows[iIndex].Cells["chFirstName"].Value = user.FirstName;
				dgvUsers.Rows[iIndex].Cells["chLastName"].Value = user.LastName;
				dgvUsers.Rows[iIndex].Cells["chEmail"].Value = user.Email;
				dgvUsers.Rows[iIndex].Tag = user;
			}
		}

		/// <summary>
		/// Items are appended in the order the procedure returns them and the combo is not cleared
		/// first. Calling Initialize twice on one form would list every name twice.
		/// </summary>
		private void LoadAvailableStoredProcedures()
		{
			SqlConnection oCN = null;
			SqlDataReader oReader = null;

			try
			{
				oCN = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);
				oCN.Open();

				SqlCommand oCmd = new SqlCommand("LoadAvailableAlertStoredProcedures", oCN);
				oCmd.CommandType = CommandType.StoredProcedure;
				oCmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;

				oReader = oCmd.ExecuteReader();

				while (oReader.Read())
				{
					// Rows with a NULL name are skipped, so the combo can hold fewer items than
					// rows returned.
					if (oReader["name"] != System.DBNull.Value)
					{
						cboAlertStoredProc.Items.Add(oReader["name"].ToString());
					}
				}
			}
			catch (Exception ex)
			{
				ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
				oErr.ShowDialog();
				oErr.Dispose();
			}
			finally
			{
				if (oReader != null)
				{
					oReader.Close();
				}
				if (oCN != null)
				{
					if (oCN.State != ConnectionState.Closed)
					{
						oCN.Close();
						oCN = null;
					}
				}
			}
		}

		/// <summary>
		/// Writes the controls into m_oAlert before any database work, so the alert object holds
		/// the edited values even when the save then fails.
		/// </summary>
		private void SaveAlertType()
		{
			m_oAlert.AlertName = txtName.Text;
			// SelectedItem is non-null here only because btnAccept_Click checks SelectedIndex
			// before calling.
			m_oAlert.StoredProcedure = cboAlertStoredProc.SelectedItem.ToString();
			// The three buttons share grpTime, so checking one clears the others.
			if (optDate.Checked)
			{
				m_oAlert.RecurrenceType = AlertRecurrenceType.Date;
			}
			else if (optDaily.Checked)
			{
				m_oAlert.RecurrenceType = AlertRecurrenceType.Daily;
			}
			else if (optWeekly.Checked)
			{
				m_oAlert.RecurrenceType = AlertRecurrenceType.Weekly;
			}
			// Both pickers hold a full DateTime, so the date picker's time part and the time
			// picker's date part are saved too.
			m_oAlert.StartDate = dtStartDate.Value;
			m_oAlert.StartTime = dtStartTime.Value;
			m_oAlert.IsActive = chkActive.Checked;

			SqlConnection oCN = null;
			SqlCommand oCmd = null;

			string sUserIDs = "";
			string sUserIDs2 = "";

			try
			{
				// Built before the ID strings but opened only after they are joined, so the
				// connection is not held open during the loops.
				oCN = new SqlConnection(m_oSchedConfig.FENMEROConnectionString);

				// The IDs are joined with commas and no trailing separator. For example,
				// alert-specific users 3 and 7 give "3,7". An empty list sends an empty string.
				foreach (AlertUser user in m_oAlert.SystemUsers)
				{
					if (sUserIDs.Length > 0)
					{
						sUserIDs += ",";
					}

					// Guid.ToString uses the 36-character hyphenated form. Two system users
					// therefore give two such strings with one comma between them.
					sUserIDs += user.UniqUserID.ToString();
				}

				foreach (AlertUser user in m_oAlert.AlertSpecificUsers)
				{
					if (sUserIDs2.Length > 0)
					{
						sUserIDs2 += ",";
					}

					sUserIDs2 += user.UserID.ToString();
				}

				oCN.Open();

				oCmd = new SqlCommand("SaveAlertType", oCN);
				oCmd.CommandType = CommandType.StoredProcedure;
				oCmd.CommandTimeout = m_oSchedConfig.CommandTimeOut;

				oCmd.Parameters.Add("@AlertTypeID", System.Data.SqlDbType.Int);
				oCmd.Parameters["@AlertTypeID"].Value = m_oAlert.AlertTypeID;

				// No size is set on these VarChar parameters, so SqlClient takes the length from
				// each value and a long ID list is sent whole.
				oCmd.Parameters.Add("@AlertName", System.Data.SqlDbType.VarChar);
				oCmd.Parameters["@AlertName"].Value = m_oAlert.AlertName;

				oCmd.Parameters.Add("@StoredProcedure", System.Data.SqlDbType.VarChar);
				oCmd.Parameters["@StoredProcedure"].Value = m_oAlert.StoredProcedure;

				oCmd.Parameters.Add("@RecurrenceType", System.Data.SqlDbType.TinyInt);
				// The enum value is sent as a TinyInt, so every AlertRecurrenceType value must fit
				// in 0 to 255.
				oCmd.Parameters["@RecurrenceType"].Value = Convert.ToByte(m_oAlert.RecurrenceType);

				oCmd.Parameters.Add("@StartDate", System.Data.SqlDbType.DateTime);
				oCmd.Parameters["@StartDate"].Value = m_oAlert.StartDate;

				oCmd.Parameters.Add("@StartTime", System.Data.SqlDbType.DateTime);
				oCmd.Parameters["@StartTime"].Value = m_oAlert.StartTime;

				oCmd.Parameters.Add("@Active", System.Data.SqlDbType.Bit);
				oCmd.Parameters["@Active"].Value = m_oAlert.IsActive;

				oCmd.Parameters.Add("@SystemUserIDs", System.Data.SqlDbType.VarChar);
				oCmd.Parameters["@SystemUserIDs"].Value = sUserIDs;

				oCmd.Parameters.Add("@AlertSpecificUserIDs", System.Data.SqlDbType.VarChar);
				oCmd.Parameters["@AlertSpecificUserIDs"].Value = sUserIDs2;

				// The procedure's scalar replaces AlertTypeID, so a new alert (ID 0) takes the ID
				// the procedure returns.
				m_oAlert.AlertTypeID = Convert.ToInt32(oCmd.ExecuteScalar());
			}
			catch (Exception ex)
			{
				ZALDETIA.Errorhandler.ErrorHandler oErr = new ZALDETIA.Errorhandler.ErrorHandler(ex);
				oErr.ShowDialog();
				oErr.Dispose();
				DialogResult = DialogResult.None;
			}
			finally
			{
				if (oCN != null)
				{
					if (oCN.State != ConnectionState.Closed)
					{
						oCN.Close();
						oCN = null;
					}
				}
			}
		}

		/// <summary>
		/// ShowDialog blocks until the add form closes. The add form is closed and disposed whether
		/// or not OK was chosen.
		/// </summary>
		private void tsbtnAddUser_Click(object sender, EventArgs e)
		{
			FormAddAlertUser oForm = new FormAddAlertUser();
			oForm.Initialize(m_oSchedConfig, m_oAlert);
			// The add form edits the same alert's user lists directly. The grid is rebuilt only on
			// OK.
			if (oForm.ShowDialog() == DialogResult.OK)
			{
				PopulateUsers();
			}
			oForm.Close();
			oForm.Dispose();
		}

		private void tsbtnRemove_Click(object sender, EventArgs e)
		{
			// MultiSelect is off, so at most one row is selected.
			if (dgvUsers.SelectedRows != null && dgvUsers.SelectedRows.Count > 0)
			{
				AlertUser user = (AlertUser)dgvUsers.SelectedRows[0].Tag;

				// A user sits in only one of the two lists. Removing it from the other list has no
				// effect.
				m_oAlert.SystemUsers.Remove(user);
				m_oAlert.AlertSpecificUsers.Remove(user);

				// The model lists are updated before the row is removed, while SelectedRows[0]
				// still refers to this user.
				dgvUsers.Rows.RemoveAt(dgvUsers.SelectedRows[0].Index);
			}
		}

		/// <summary>
		/// The name is tested after trimming, so a name of only spaces is rejected. SaveAlertType
		/// still stores the untrimmed text.
		/// </summary>
		private void btnAccept_Click(object sender, EventArgs e)
		{
			if (txtName.Text.Trim().Length == 0)
			{
				MessageBox.Show("A name is required.", "Add/Edit Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			if (cboAlertStoredProc.SelectedIndex < 0)
			{
				MessageBox.Show("A stored procedure is required.", "Add/Edit Alert", MessageBoxButtons.OK, MessageBoxIcon.Warning);
				return;
			}

			// SaveAlertType shows its own error dialog and does not rethrow; on failure it resets
			// DialogResult so the form stays open.
			DialogResult = DialogResult.OK;

			SaveAlertType();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// InitializeComponent never assigns components, so it stays null here. The child
			// controls are released by base.Dispose.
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
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAddEditAlert));
			this.optWeekly = new System.Windows.Forms.RadioButton();
			this.lblDate = new System.Windows.Forms.Label();
			this.chkActive = new System.Windows.Forms.CheckBox();
			this.lblDailyTime = new System.Windows.Forms.Label();
			this.dtStartTime = new System.Windows.Forms.DateTimePicker();
			this.dtStartDate = new System.Windows.Forms.DateTimePicker();
			this.grpTime = new System.Windows.Forms.GroupBox();
			this.optDate = new System.Windows.Forms.RadioButton();
			this.optDaily = new System.Windows.Forms.RadioButton();
			this.txtName = new System.Windows.Forms.TextBox();
			this.lblName = new System.Windows.Forms.Label();
			this.cboAlertStoredProc = new System.Windows.Forms.ComboBox();
			this.lblAlertStoredProc = new System.Windows.Forms.Label();
			this.dgvUsers = new System.Windows.Forms.DataGridView();
			this.chLastName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chFirstName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chEmail = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.grpUsers = new System.Windows.Forms.GroupBox();
			this.tsUsers = new System.Windows.Forms.ToolStrip();
			this.tsbtnAddUser = new System.Windows.Forms.ToolStripButton();
			this.tsbtnRemove = new System.Windows.Forms.ToolStripButton();
			this.btnAccept = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.grpTime.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvUsers)).BeginInit();
			this.grpUsers.SuspendLayout();
			this.tsUsers.SuspendLayout();
			this.SuspendLayout();
			// 
			// optWeekly
			// 
			this.optWeekly.AutoSize = true;
			this.optWeekly.Location = new System.Drawing.Point(8, 68);
			this.optWeekly.Name = "optWeekly";
			this.optWeekly.Size = new System.Drawing.Size(61, 17);
			this.optWeekly.TabIndex = 2;
			this.optWeekly.Text = "Weekly";
			this.optWeekly.UseVisualStyleBackColor = true;
			// 
			// lblDate
			// 
			this.lblDate.AutoSize = true;
			this.lblDate.Location = new System.Drawing.Point(112, 24);
			this.lblDate.Name = "lblDate";
			this.lblDate.Size = new System.Drawing.Size(56, 13);
			this.lblDate.TabIndex = 3;
			this.lblDate.Text = "Start date:";
			// 
			// chkActive
			// 
			this.chkActive.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.chkActive.AutoSize = true;
			this.chkActive.Checked = true;
			this.chkActive.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkActive.Location = new System.Drawing.Point(310, 332);
			this.chkActive.Name = "chkActive";
			this.chkActive.Size = new System.Drawing.Size(62, 17);
			this.chkActive.TabIndex = 6;
			this.chkActive.Text = "Active?";
			this.chkActive.UseVisualStyleBackColor = true;
			// 
			// lblDailyTime
			// 
			this.lblDailyTime.AutoSize = true;
			this.lblDailyTime.Location = new System.Drawing.Point(112, 48);
			this.lblDailyTime.Name = "lblDailyTime";
			this.lblDailyTime.Size = new System.Drawing.Size(54, 13);
			this.lblDailyTime.TabIndex = 5;
			this.lblDailyTime.Text = "Start time:";
			// 
			// dtStartTime
			// 
			this.dtStartTime.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.dtStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
			this.dtStartTime.Location = new System.Drawing.Point(172, 44);
			this.dtStartTime.Name = "dtStartTime";
			this.dtStartTime.ShowUpDown = true;
			this.dtStartTime.Size = new System.Drawing.Size(190, 20);
			this.dtStartTime.TabIndex = 6;
			// 
			// dtStartDate
			// 
			this.dtStartDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.dtStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtStartDate.Location = new System.Drawing.Point(172, 20);
			this.dtStartDate.Name = "dtStartDate";
			this.dtStartDate.Size = new System.Drawing.Size(190, 20);
			this.dtStartDate.TabIndex = 4;
			// 
			// grpTime
			// 
			this.grpTime.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
            this.grpTime.Controls.Add(this.optWeekly);
			this.grpTime.Controls.Add(this.lblDailyTime);
			this.grpTime.Controls.Add(this.lblDate);
			this.grpTime.Controls.Add(this.dtStartTime);
			this.grpTime.Controls.Add(this.dtStartDate);
			this.grpTime.Controls.Add(this.optDate);
			this.grpTime.Controls.Add(this.optDaily);
			this.grpTime.Location = new System.Drawing.Point(4, 233);
			this.grpTime.Name = "grpTime";
			this.grpTime.Size = new System.Drawing.Size(370, 92);
			this.grpTime.TabIndex = 5;
			this.grpTime.TabStop = false;
			this.grpTime.Text = "Recurrence";
			// 
			// optDate
			// 
			this.optDate.AutoSize = true;
			this.optDate.Checked = true;
			this.optDate.Location = new System.Drawing.Point(8, 20);
			this.optDate.Name = "optDate";
			this.optDate.Size = new System.Drawing.Size(51, 17);
			this.optDate.TabIndex = 0;
			this.optDate.TabStop = true;
			this.optDate.Text = "Once";
			this.optDate.UseVisualStyleBackColor = true;
			// 
			// optDaily
			// 
			this.optDaily.AutoSize = true;
			this.optDaily.Location = new System.Drawing.Point(8, 44);
			this.optDaily.Name = "optDaily";
			this.optDaily.Size = new System.Drawing.Size(48, 17);
			this.optDaily.TabIndex = 1;
			this.optDaily.Text = "Daily";
			this.optDaily.UseVisualStyleBackColor = true;
			// 
			// txtName
			// 
			this.txtName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.txtName.Location = new System.Drawing.Point(116, 8);
			this.txtName.Name = "txtName";
			this.txtName.Size = new System.Drawing.Size(258, 20);
			this.txtName.TabIndex = 1;
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(8, 8);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(104, 20);
			this.lblName.TabIndex = 0;
			this.lblName.Text = "Name:";
			// 
			// cboAlertStoredProc
			// 
			this.cboAlertStoredProc.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.cboAlertStoredProc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboAlertStoredProc.FormattingEnabled = true;
			this.cboAlertStoredProc.Location = new System.Drawing.Point(116, 32);
			this.cboAlertStoredProc.Name = "cboAlertStoredProc";
			this.cboAlertStoredProc.Size = new System.Drawing.Size(259, 21);
			this.cboAlertStoredProc.TabIndex = 3;
			// 
			// lblAlertStoredProc
			// 
			this.lblAlertStoredProc.Location = new System.Drawing.Point(8, 32);
			this.lblAlertStoredProc.Name = "lblAlertStoredProc";
			this.lblAlertStoredProc.Size = new System.Drawing.Size(104, 16);
			this.lblAlertStoredProc.TabIndex = 2;
			this.lblAlertStoredProc.Text = "Stored procedure:";
			// 
			// dgvUsers
			// 
			this.dgvUsers.AllowUserToAddRows = false;
			this.dgvUsers.AllowUserToDeleteRows = false;
			this.dgvUsers.AllowUserToResizeRows = false;
			this.dgvUsers.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
			this.dgvUsers.BackgroundColor = System.Drawing.SystemColors.Window;
			this.dgvUsers.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.dgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dgvUsers.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chLastName,
            this.chFirstName,
            this.chEmail});
			this.dgvUsers.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvUsers.Location = new System.Drawing.Point(3, 41);
			this.dgvUsers.MultiSelect = false;
			this.dgvUsers.Name = "dgvUsers";
			this.dgvUsers.ReadOnly = true;
			this.dgvUsers.RowHeadersVisible = false;
			this.dgvUsers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvUsers.Size = new System.Drawing.Size(364, 125);
			this.dgvUsers.TabIndex = 1;
			// 
			// chLastName
			// 
			this.chLastName.HeaderText = "Last Name";
			this.chLastName.Name = "chLastName";
			this.chLastName.ReadOnly = true;
			// 
			// chFirstName
			// 
			this.chFirstName.HeaderText = "First Name";
			this.chFirstName.Name = "chFirstName";
			this.chFirstName.ReadOnly = true;
			// 
			// chEmail
			// 
			this.chEmail.HeaderText = "Email";
			this.chEmail.Name = "chEmail";
			this.chEmail.ReadOnly = true;
			// 
			// grpUsers
			// 
			this.grpUsers.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
						| System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.grpUsers.Controls.Add(this.dgvUsers);
			this.grpUsers.Controls.Add(this.tsUsers);
			this.grpUsers.Location = new System.Drawing.Point(4, 60);
			this.grpUsers.Name = "grpUsers";
			this.grpUsers.Size = new System.Drawing.Size(370, 169);
			this.grpUsers.TabIndex = 4;
			this.grpUsers.TabStop = false;
			this.grpUsers.Text = "Users";
			// 
			// tsUsers
			// 
			this.tsUsers.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.tsUsers.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddUser,
            this.tsbtnRemove});
			this.tsUsers.Location = new System.Drawing.Point(3, 16);
			this.tsUsers.Name = "tsUsers";
			this.tsUsers.Size = new System.Drawing.Size(364, 25);
			this.tsUsers.TabIndex = 0;
			this.tsUsers.Text = "tsUsers";
			// 
			// tsbtnAddUser
			// 
			this.tsbtnAddUser.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
			this.tsbtnAddUser.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnAddUser.Name = "tsbtnAddUser";
			this.tsbtnAddUser.Size = new System.Drawing.Size(49, 22);
			this.tsbtnAddUser.Text = "Add";
			this.tsbtnAddUser.Click += new System.EventHandler(this.tsbtnAddUser_Click);
			// 
			// tsbtnRemove
			// 
			this.tsbtnRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.tsbtnRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnRemove.Name = "tsbtnRemove";
			this.tsbtnRemove.Size = new System.Drawing.Size(70, 22);
			this.tsbtnRemove.Text = "Remove";
			this.tsbtnRemove.Click += new System.EventHandler(this.tsbtnRemove_Click);
			// 
			// btnAccept
			// 
			this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnAccept.Location = new System.Drawing.Point(222, 353);
			this.btnAccept.Name = "btnAccept";
			this.btnAccept.Size = new System.Drawing.Size(75, 23);
			this.btnAccept.TabIndex = 7;
			this.btnAccept.Text = "&Accept";
			this.btnAccept.UseVisualStyleBackColor = true;
			this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(302, 353);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.TabIndex = 8;
			this.btnCancel.Text = "&Cancel";
			this.btnCancel.UseVisualStyleBackColor = true;
			// 
			// FormAddEditAlert
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(382, 384);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnAccept);
			this.Controls.Add(this.grpUsers);
			this.Controls.Add(this.cboAlertStoredProc);
			this.Controls.Add(this.lblAlertStoredProc);
			this.Controls.Add(this.txtName);
			this.Controls.Add(this.lblName);
			this.Controls.Add(this.chkActive);
			this.Controls.Add(this.grpTime);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MinimumSize = new System.Drawing.Size(375, 418);
			this.Name = "FormAddEditAlert";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Add/Edit Alert";
			this.grpTime.ResumeLayout(false);
			this.grpTime.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvUsers)).EndInit();
			this.grpUsers.ResumeLayout(false);
			this.grpUsers.PerformLayout();
			this.tsUsers.ResumeLayout(false);
			this.tsUsers.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion
	}
}
