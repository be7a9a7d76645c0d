/*
 * Edits one row of the windows table (window ID, name and wrap ID) and opens modal dialogs for the
 * window's related settings. The constructor fills the wrap list and loads the row through
 * Initialize and LoadWindow. It then takes a field lock, and that result together with the object
 * type decides whether the fields and Save can be edited. Edits to the three fields set bDirty
 * through MakeDirty, and CheckDirty turns that flag into a prompt that calls SaveWindow; it runs
 * on Save, Cancel, form closing and before most sub-dialogs. Each sub-dialog button takes its own
 * lock, shows its dialog modally, disposes it and releases the lock.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Summary description for frmWindow.
    /// </summary>
    public class frmWindow : System.Windows.Forms.Form
    {
        #region VariableDeclarations

        /// <summary>
        /// Supplies connections, user identity, configuration, the icon and data access. Initialize
        /// and the lock setup in the constructor dereference it without a null check.
        /// </summary>
        EditorAppObject m_AO;
        /// <summary>
        /// Zero means a record not yet inserted. The value comes from the passed window, from
        /// SaveWindow after the first insert, or from the typed text in butQuestions_Click.
        /// </summary>
        private int iWindowID = 0;
        /// <summary>
        /// Filled by LoadWindow only when the Script column is not NULL; sOldScript holds a copy
        /// taken at the same moment.
        /// </summary>
        private string sScript = "";
        private string sOldScript = "";
        /// <summary>
        /// True until the record is inserted. It chooses between INSERT and UPDATE in SaveWindow
        /// and between the two prompts in CheckDirty.
        /// </summary>
        private bool bAddNew = false;
        /// <summary>
        /// Set by MakeDirty on any field change, including programmatic ones. It is cleared by a
        /// successful SaveWindow, by answering No, and once after loading in the constructor.
        /// </summary>
        private bool bDirty = false;
        /// <summary>
        /// Combo index of the wrap ID as last loaded or saved, compared with the current index to
        /// detect a wrap change.
        /// </summary>
        private int iOldWrapIndex = 0;

        /// <summary>
        /// Field lock taken in the constructor and released in frmWindow_FormClosing.
        /// </summary>
        private Lock m_oLock;
        private List<Control> m_lLockControls;
        /// <summary>
        /// Filled only when LockWindow finds another user's LockID on the row; exposed through
        /// LockUser and LockDate.
        /// </summary>
        private Guid sLockUserID;
        private string sLockDate;
        /// <summary>
        /// Result of ProcessLock on the field lock, exposed through Locked.
        /// </summary>
        private bool bLocked;

        private System.Windows.Forms.ErrorProvider errorProvider;
        private System.Windows.Forms.TextBox txtWID;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Button butQuestions;
        private System.Windows.Forms.Button butWindowSS;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ComboBox drpWrapping;
        private System.Windows.Forms.Button butDimensions;
        private System.Windows.Forms.Button butStandards;
        private System.Windows.Forms.Button butGrilleApp;
        private System.Windows.Forms.Button butGrillePatterns;
        private System.Windows.Forms.Button butWindowInclusions;
        private System.ComponentModel.IContainer components;

        #endregion VariableDeclarations

        #region Windows Generated Code

        #region constructors

        /// <summary>
        /// w may be null for a new window; the ID is then 0 and the object is treated as a normal
        /// window. The order matters: InitializeComponent must create the controls before
        /// Initialize fills them and before the lock list refers to them.
        /// </summary>
        public frmWindow(Window w, EditorAppObject AO)
                {
                        InitializeComponent();
                        m_AO = AO;

            if ( m_AO != null  && m_AO.AppIcon != null )
                this.Icon = m_AO.AppIcon;

            // The object type is kept only for the enable and disable decisions at the end of the
            // constructor.
            WindowObjectTypes woType;
            if (w==null)
            {
                iWindowID = 0;
                woType = WindowObjectTypes.NormalWindow;
            }
            else
            {
                iWindowID = w.WindowID;
                woType = w.ObjectType;
            }

            // Loading fills the text boxes and selects a wrap ID, which fires MakeDirty; bDirty is
            // reset afterwards so opening the form never triggers a save prompt.
            this.Initialize();
            bDirty = false;

            // For a new record iWindowID is still 0 here, so the lock is keyed on 0 rather than on
            // the ID typed later.
            m_oLock = LockHelper.CreateWindowFieldsLock(iWindowID, m_AO.UserID, m_AO.UserName);  
            // These are the controls handed to ProcessLock together with the data access object,
            // that is, the ones tied to the field lock.
            m_lLockControls = new List<Control>();
            m_lLockControls.Add(butSave);
            m_lLockControls.Add(txtName);
            m_lLockControls.Add(txtWID);
            m_lLockControls.Add(drpWrapping);
            bLocked = m_oLock.ProcessLock(m_AO.DataAccess, m_lLockControls);
            // The fields are editable only when this user holds the lock and the object is a
            // normal window.
            if (!bLocked || (woType != WindowObjectTypes.NormalWindow))
            {
                txtName.ReadOnly = true;
                txtWID.ReadOnly = true;
                drpWrapping.Enabled = false;
                butSave.Enabled = false;
            }
            // Standards and inclusions depend on the object type alone, whatever the lock state.
            if (woType != WindowObjectTypes.NormalWindow)
            {
                butStandards.Enabled = false;
                butWindowInclusions.Enabled = false;
            }
        }

        #endregion constructors

        protected override void Dispose( bool disposing )
        {
            if( disposing )
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region InitializeComponent

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindow));
            this.errorProvider = new System.Windows.Forms.ErrorProvider(this.components);
            this.txtName = new System.Windows.Forms.TextBox();
            this.txtWID = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.butQuestions = new System.Windows.Forms.Button();
            this.butWindowSS = new System.Windows.Forms.Button();
            this.label3 = new System.Windows.Forms.Label();
            this.drpWrapping = new System.Windows.Forms.ComboBox();
            this.butDimensions = new System.Windows.Forms.Button();
            this.butStandards = new System.Windows.Forms.Button();
            this.butGrilleApp = new System.Windows.Forms.Button();
            this.butGrillePatterns = new System.Windows.Forms.Button();
            this.butWindowInclusions = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).BeginInit();
            this.SuspendLayout();
            // 
            // errorProvider
            // 
            this.errorProvider.ContainerControl = this;
            this.errorProvider.DataMember = "";
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            this.txtName.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtName.Validating += new System.ComponentModel.CancelEventHandler(this.txtName_Validating);
            this.txtName.Validated += new System.EventHandler(this.txtName_Validated);
            // 
            // txtWID
            // 
            resources.ApplyResources(this.txtWID, "txtWID");
            this.txtWID.Name = "txtWID";
            this.txtWID.TextChanged += new System.EventHandler(this.MakeDirty);
            this.txtWID.Validating += new System.ComponentModel.CancelEventHandler(this.txtWID_Validating);
            this.txtWID.Validated += new System.EventHandler(this.txtWID_Validated);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butQuestions
            // 
            resources.ApplyResources(this.butQuestions, "butQuestions");
            this.butQuestions.Name = "butQuestions";
            this.butQuestions.Click += new System.EventHandler(this.butQuestions_Click);
            // 
            // butWindowSS
            // 
            resources.ApplyResources(this.butWindowSS, "butWindowSS");
            this.butWindowSS.Name = "butWindowSS";
            this.butWindowSS.Click += new System.EventHandler(this.butWindowSS_Click);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // drpWrapping
            // 
            resources.ApplyResources(this.drpWrapping, "drpWrapping");
            this.drpWrapping.Name = "drpWrapping";
            this.drpWrapping.SelectedIndexChanged += new System.EventHandler(this.MakeDirty);
            this.drpWrapping.Validating += new System.ComponentModel.CancelEventHandler(this.drpWrapping_Validating);
            this.drpWrapping.Validated += new System.EventHandler(this.drpWrapping_Validated);
            // 
            // butDimensions
            // 
            resources.ApplyResources(this.butDimensions, "butDimensions");
            this.butDimensions.Name = "butDimensions";
            this.butDimensions.Click += new System.EventHandler(this.butDimensions_Click);
            // 
            // butStandards
            // 
            resources.ApplyResources(this.butStandards, "butStandards");
            this.butStandards.Name = "butStandards";
            this.butStandards.Click += new System.EventHandler(this.butStandards_Click);
            // 
            // butGrilleApp
            // 
            resources.ApplyResources(this.butGrilleApp, "butGrilleApp");
            this.butGrilleApp.Name = "butGrilleApp";
            this.butGrilleApp.Click += new System.EventHandler(this.butGrilleApp_Click);
            // 
            // butGrillePatterns
            // 
            resources.ApplyResources(this.butGrillePatterns, "butGrillePatterns");
            this.butGrillePatterns.Name = "butGrillePatterns";
            this.butGrillePatterns.Click += new System.EventHandler(this.butGrillePatterns_Click);
            // 
            // butWindowInclusions
            // 
            resources.ApplyResources(this.butWindowInclusions, "butWindowInclusions");
            this.butWindowInclusions.Name = "butWindowInclusions";
            this.butWindowInclusions.Click += new System.EventHandler(this.butWindowInclusions_Click);
            // 
            // frmWindow
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butWindowInclusions);
            this.Controls.Add(this.butGrillePatterns);
            this.Controls.Add(this.butGrilleApp);
            this.Controls.Add(this.butStandards);
            this.Controls.Add(this.butDimensions);
            this.Controls.Add(this.drpWrapping);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.butWindowSS);
            this.Controls.Add(this.butQuestions);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.txtName);
            this.Controls.Add(this.txtWID);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindow";
            this.ShowInTaskbar = false;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.frmWindow_FormClosing);
            this.Load += new System.EventHandler(this.frmWindow_Load);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion InitializeComponent

        #endregion Windows Generated Code

        #region Initialization

        /// <summary>
        /// The combo receives every wrap ID in ascending order, so index 0 is the lowest ID. The ID
        /// then decides between preparing a new record and loading an existing one.
        /// </summary>
        private void Initialize()
        {
            string sql = "select WrapID from Wrapping order by WrapID";

            // The connection and reader are closed by the using blocks before any selection is
            // made, so the handlers that fire run with no open connection.
            using(SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using(SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.CommandType = CommandType.Text;

                using(SqlDataReader rd = cmd.ExecuteReader())
                {
                    while (rd.Read())
                    {
                        // Wrap IDs are stored as strings. LoadWindow selects by Convert.ToString
                        // and SaveWindow and butStandards_Click convert back with Convert.ToInt32,
                        // so all three must agree on the format.
                        this.drpWrapping.Items.Add(rd.GetInt32(0).ToString());
                    }

                    rd.Close();
                }
            }

            // An ID of 0 means a new record, and the first wrap ID (the lowest) is preselected.
            if (this.iWindowID == 0)
            {
                this.bAddNew = true;

                if (this.drpWrapping.Items.Count>0)
                {
                    this.drpWrapping.SelectedIndex = 0;
                    // iOldWrapIndex is the baseline CheckDirty compares against to detect a wrap
                    // change.
                    this.iOldWrapIndex = 0;
                }
            }
            else
            {
                this.bAddNew = false;
                this.LoadWindow();
            }
        }

        #endregion Initialization

        #region Public Members

        /// <summary>
        /// True when the constructor obtained the field lock for this user.
        /// </summary>
        public bool Locked
        {
            get {return this.bLocked;}
        }

        /// <summary>
        /// Stays Guid.Empty unless LockWindow recorded another holder.
        /// </summary>
        public Guid LockUser
        {
            get { return this.sLockUserID; }
        }

        public string LockDate
        {
            get { return this.sLockDate; }
        }

        #endregion Public Members

        #region Events

        private void frmWindow_Load(object sender, System.EventArgs e)
        {

        }

		#region Loading/Saving/Lock

		/// <summary>
		/// Reads the row for iWindowID into a DataSet and copies it into the controls. If several
		/// rows share the ID, the loop leaves the values of the last one.
		/// </summary>
		private void LoadWindow()
		{
			string sql = "select * from windows where windowid = @WindowID";

            DataSet ds;
            using(SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using(SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                ds = new DataSet();
                da.Fill(ds, "Window");
            }
			// When no row matches, the first wrap ID is selected as for a new record, but bAddNew
			// stays false, so a later save takes the UPDATE path.
			if (ds.Tables[0].Rows.Count>0)
			{
				foreach (DataRow row in ds.Tables[0].Rows)
				{
					this.txtWID.Text = Convert.ToString(row["WindowID"]);
					// A direct cast, so the Name column must not be NULL.
					this.txtName.Text =(string) row["Name"];
					if (!row.IsNull("Script"))
					{
						this.sScript = (string)row["Script"];
						this.sOldScript = this.sScript.ToString();
					}

                    if (!row.IsNull("WrapID"))
                    {
                        this.drpWrapping.SelectedItem = Convert.ToString(row["WrapID"]);
                        // The baseline is taken after selecting, so it matches the stored wrap ID.
                        this.iOldWrapIndex = this.drpWrapping.SelectedIndex;
                    }
				}
			}
            else
            {
                this.drpWrapping.SelectedIndex = 0;
                this.iOldWrapIndex = 0;
            }
		}

		/// <summary>
		/// Save does not write directly. It runs the same prompt as every other path, and when no
		/// field has changed it does nothing.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
		}

		/// <summary>
		/// Both paths close with DialogResult.OK, so only the save prompt decides whether anything
		/// is written. Closing runs FormClosing, which calls CheckDirty again; it prompts a second
		/// time only when bDirty is still set, for example after the wrap-change prompt was
		/// cancelled.
		/// </summary>
		private void butCancel_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			this.DialogResult =  DialogResult.OK;
		}
        /// <summary>
        /// Clears LockID on this window's row by calling LockWindow(false). frmWindow_FormClosing
        /// uses it as a fallback.
        /// </summary>
        public void UnlockWindow()
				{
            this.LockWindow(false);
		}

        /// <summary>
        /// Locks the current window.
        /// </summary>
        /// <param name="Lock">Lock = true, Unlock=false</param>
        private bool LockWindow(bool Lock)
		{
			string sql;
			DataSet ds;
            DataRow row;
            bool bResult = false;

            sql = "select WindowID, LockID, LockDate from Windows where WindowID = @WindowID";

            using (SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using (SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.CommandType = CommandType.Text;
                cmd.Parameters.AddWithValue("@WindowID", iWindowID);
                SqlDataAdapter da = new SqlDataAdapter(cmd);
                // SqlCommandBuilder derives the UPDATE from this SELECT, so it must stay a
                // single-table query that includes the key column.
                SqlCommandBuilder cb = new SqlCommandBuilder(da);
                ds = new DataSet();
                da.Fill(ds, "Windows");

                if (ds.Tables[0].Rows.Count > 0)
                {
                    row = ds.Tables[0].Rows[0];

                    if (Lock)
                    {
                        if (row.IsNull("LockID") || row["LockID"].Equals(this.m_AO.UserID))
                        {
                            row["LockID"] = this.m_AO.UserID;
                            row["LockDate"] = DateTime.Now;
                            bResult = true;
                        }
                        else
                        {
                            // The row is not modified in this branch, so the Update below writes
                            // nothing and the holder's lock stays in place.
                            sLockUserID = (Guid)row["LockID"];
                            sLockDate = row["LockDate"].ToString();
                            bResult = false;
                        }
                    }
                    else
                    {
                        row["LockID"] = DBNull.Value;
                        bResult = true;
                    }
                }
                else
                {
                    // A missing row, such as an unsaved window with ID 0, counts as success.
                    bResult = true;
                }

                // Update sends nothing when the row was not modified.
                da.Update(ds, "Windows");
            }

            return bResult;
		}

        #endregion Loading/Saving/Lock

        /// <summary>
        /// Reads the row schema, either empty for a new record or the existing row, then copies the
        /// controls into it and writes it back through a command builder.
        /// </summary>
        private void SaveWindow()
        {
            // SaveWindow returns without saving and leaves bDirty set when no wrap ID is chosen.
            if (this.drpWrapping.SelectedItem == null)
            {
                MessageBox.Show("Please choose a valid Wrap ID from the drop down list.", this.Text);
                return;
            }

            string sql;
            
            if (this.bAddNew)
            {
                // For a new record this query supplies the table schema for NewRow and the command
                // builder; any rows it returns are left untouched.
                sql = "select * from windows where windowid = 0";
            }
            else
            {
                sql = "select * from windows where windowid = @WindowID";
            }

            DataSet ds;
            DataRow row;
            using(SqlConnection conn = m_AO.GetOpenBrandPPConnection())
            using(SqlCommand cmd = new SqlCommand(sql, conn))
            {
                cmd.CommandType = CommandType.Text;
                if (!this.bAddNew)
                {
                    cmd.Parameters.AddWithValue("@WindowID", this.iWindowID);
                }

                SqlDataAdapter da = new SqlDataAdapter(cmd);
                SqlCommandBuilder cb = new SqlCommandBuilder(da);
                ds = new DataSet();
                da.Fill(ds, "Window");
                
                if(this.bAddNew)
                {
                    // NewRow only builds a detached row with the table's columns; it joins the
                    // table below.
                    row = ds.Tables[0].NewRow();
                }
                else
                { 
                    // The existing-record path assumes the row is still present.
                    row =  ds.Tables[0].Rows[0];
                }

                // Convert.ToInt32 throws on non-numeric text; txtWID_Validating checks the box
                // only when it loses focus. DLLName and Moniker are derived from the same text: ID
                // "42" gives DLLName "WID42" and a Moniker ending in "42".
                row["WindowID"] = Convert.ToInt32(this.txtWID.Text);          
                row["Name"] = this.txtName.Text;      
                row["DLLName"] = "WID" + this.txtWID.Text;
                row["Moniker"] = "com.asicode://paradigmplus//Window//" + this.txtWID.Text;
                if (this.drpWrapping.SelectedIndex != -1)
                {
                    row["WrapID"] = Convert.ToInt32(this.drpWrapping.SelectedItem);
                    // The baseline moves to the saved index, so the next CheckDirty does not
                    // report the same wrap change again.
                    this.iOldWrapIndex = this.drpWrapping.SelectedIndex;
                }
                if(this.bAddNew)
                {
                    // The row is added only after it is filled, so Update issues an INSERT with
                    // every column set.
                    ds.Tables[0].Rows.Add(row);
                }

                // An exception here leaves bDirty set, because the reset at the end of the method
                // is not reached.
                da.Update(ds, "Window");
            }

            if (this.bAddNew)
            {
                // From now on the record counts as existing and is keyed by the typed ID, so later
                // saves issue UPDATEs and the dialogs receive this ID.
                this.iWindowID = Convert.ToInt32(row["WindowID"]);
                this.bAddNew = false;
            }

            this.bDirty = false;
        }

        private void butQuestions_Click(object sender, System.EventArgs e)
        {
            if (this.iWindowID == 0)
            {
                // A new record's ID comes from the typed text before CheckDirty runs, so the child
                // dialog gets an ID. int.Parse throws when the box does not hold a whole number.
                this.iWindowID = int.Parse(this.txtWID.Text);
            }

            // Pending edits are offered for saving before the dialog opens, so the dialog works on
            // the stored row.
            this.CheckDirty();

            Lock oLock = LockHelper.CreateWindowQuestionAssignmentLock(m_AO.UserID, m_AO.UserName);
            // The sub-lock is released only after the modal dialog closes. When the lock is
            // refused, nothing opens.
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            frmWindowQuestions frm = new frmWindowQuestions(
                        iWindowID,
                        m_AO);

            // A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            // before the lock is released.
            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        /// <summary>
        /// If the save prompt is declined on a new record, iWindowID is still 0, and 0 is what the
        /// lock and the dialog receive.
        /// </summary>
        private void butWindowSS_Click(object sender, System.EventArgs e)
        {
            this.CheckDirty();

            Lock oLock = LockHelper.CreateWindowSystemSettingsLock(this.iWindowID, m_AO.UserID, m_AO.UserName);
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            frmWindowSystemSettings frm = new frmWindowSystemSettings(
                        iWindowID,
                        m_AO);

            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        #region validations

        /// <summary>
        /// Validation.ValidateTxtID reports a problem by throwing, and its message becomes the
        /// error provider text. Validated clears that text once focus leaves with valid input.
        /// </summary>
        private void txtWID_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtID(this.txtWID.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                // The text is selected so the user can retype it, and e.Cancel keeps focus in the
                // box.
                this.txtWID.Select(0, this.txtWID.Text.Length);
                errorProvider.SetError(this.txtWID, ex.Message);
            }
        }

        private void txtWID_Validated(object sender, System.EventArgs e)
        {
            // Setting an empty string removes the error icon from the control.
            errorProvider.SetError(this.txtWID, "");
        }

        /// <summary>
        /// Works like txtWID_Validating, with the name rules in Validation.ValidateTxtName.
        /// </summary>
        private void txtName_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Validation.ValidateTxtName(this.txtName.Text);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                this.txtName.Select(0, this.txtName.Text.Length);
                errorProvider.SetError(this.txtName, ex.Message);
            }
        }

        private void txtName_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.txtName, "");
        }

        /// <summary>
        /// An empty selection is passed through as null for Validation.ValidateDropDown to judge.
        /// On failure the selected text is highlighted and focus stays in the combo.
        /// </summary>
        private void drpWrapping_Validating(object sender, System.ComponentModel.CancelEventArgs e)
        {
            try
            {
                Validation.ValidateDropDown(this.drpWrapping.SelectedItem);
            }
            catch (Exception ex)
            {
                e.Cancel = true;
                this.drpWrapping.Select(0, this.drpWrapping.SelectedText.Length);
                errorProvider.SetError(this.drpWrapping, ex.Message);
            }
        }

        private void drpWrapping_Validated(object sender, System.EventArgs e)
        {
            errorProvider.SetError(this.drpWrapping, "");
        }

        #endregion validations

        /// <summary>
        /// Like the questions dialog, the dimension lock gets only the user's data, while the
        /// dialog gets the window ID.
        /// </summary>
        private void butDimensions_Click(object sender, System.EventArgs e)
        {
            CheckDirty();

            Lock oLock = LockHelper.CreateWindowDimensionAssignmentLock(m_AO.UserID, m_AO.UserName);
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            WindowToDimensions frm = new WindowToDimensions(iWindowID, this.m_AO);
            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        /// <summary>
        /// Convert.ToInt32 turns a null selection into 0, so with no wrap selected the standards
        /// dialog receives wrap ID 0.
        /// </summary>
        private void butStandards_Click(object sender, System.EventArgs e)
        {
            // The connection string is checked before CheckDirty, so no save prompt appears when
            // the dialog will not open.
            if (m_AO.Config.BraberenConnectionString == null || m_AO.Config.BraberenConnectionString.Length <= 0)
            {
                MessageBox.Show("Can't find Braberen database.", this.Text);
                return;
            }

            CheckDirty();

            Lock oLock = LockHelper.CreateWindowStandardsLock(iWindowID, m_AO.UserID, m_AO.UserName);
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            FormWindowStandardGroups frm =
                new FormWindowStandardGroups(
                                this.iWindowID,
                                Convert.ToInt32(drpWrapping.SelectedItem),
                                m_AO,
								this.Icon);
                                        
                frm.ShowDialog(this);
                frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        /// <summary>
        /// Shared by the text changes of both boxes and the wrap selection change, so programmatic
        /// updates mark the form dirty as well.
        /// </summary>
        private void MakeDirty(object sender, System.EventArgs e)
        {
            this.bDirty = true;
        }

        /// <summary>
        /// On an existing record, a changed wrap ID deletes the window standards before saving. If
        /// that prompt is cancelled, nothing is saved and bDirty stays set. New records skip the
        /// warning and get a plain Yes/No prompt; No discards the dirty flag.
        /// </summary>
        private void CheckDirty()
        {
            if (this.bDirty)
            {
                // Example: loaded at index 2, the user picks index 4, so 4 != 2 and the delete
                // warning appears. If the user picks index 2 again, only the Yes/No prompt
                // appears, even if the name changed.
                if ((!this.bAddNew) && this.iOldWrapIndex != this.drpWrapping.SelectedIndex)
                {
                    if (MessageBox.Show(this, "Changing the wrap id will delete all existing window standards, and windowset standards that use these window standards.", this.Text, MessageBoxButtons.OKCancel) == DialogResult.OK)
                    {
                        // Standards are deleted before the row is written, and they are deleted
                        // only after the user confirms with OK.
                        m_AO.DataAccess.DeleteWindowStandards(iWindowID);
                        SaveWindow();
                    }
                }
                else
                {
                    if (MessageBox.Show("Save current record?", this.Text, MessageBoxButtons.YesNo) == DialogResult.Yes)
                    {
                        SaveWindow();
                    }
                    else
                    {
                        // The edits stay in the controls but are not saved, and later CheckDirty
                        // calls, including the one on closing, do not ask again.
                        this.bDirty = false;
                    }
                }
            }
        }

        /// <summary>
        /// Unlike the other sub-dialog buttons, both grille buttons open without calling
        /// CheckDirty, so unsaved edits are neither prompted for nor saved first.
        /// </summary>
        private void butGrilleApp_Click(object sender, System.EventArgs e)
        {

            // The grille application lock is keyed by window ID, and the dialog opens only if the
            // lock is granted.
            Lock oLock = LockHelper.CreateWindowGrilleAppAssigmentLock( iWindowID, this.m_AO.UserID, this.m_AO.UserName );
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            WindowToGrilleApp frm = new WindowToGrilleApp(iWindowID, m_AO);
            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        private void butGrillePatterns_Click(object sender, System.EventArgs e)
        {
            // Same lock, show and release pattern as the grille application button, using the
            // grille pattern lock.
            Lock oLock = LockHelper.CreateWindowGrillePatternAssignmentLock(iWindowID, this.m_AO.UserID, this.m_AO.UserName );
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            WindowToGrillePattern frm = new WindowToGrillePattern(iWindowID, m_AO);
            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        /// <summary>
        /// Runs CheckDirty first, as most other sub-dialog buttons do, before taking the stacking
        /// inclusions lock.
        /// </summary>
        private void butWindowInclusions_Click(object sender, System.EventArgs e)
        {
            this.CheckDirty();

            Lock oLock = LockHelper.CreateWindowStackingInclusionsLock(iWindowID, m_AO.UserID, m_AO.UserName);
            if (!oLock.ProcessLock(m_AO.DataAccess, false))
                return;

            FormWindowInclusions frm = new FormWindowInclusions(iWindowID, m_AO);
            frm.ShowDialog(this);
            frm.Dispose();

            oLock.ProcessUnLock(m_AO.DataAccess);
        }

        /// <summary>
        /// The user may save before the field lock is released. UnlockWindow clears LockID directly
        /// when ProcessUnLock returns false or no lock object exists.
        /// </summary>
        private void frmWindow_FormClosing(object sender, FormClosingEventArgs e)
        {
            this.CheckDirty();

            if (m_oLock != null)
            {
                // A false result from ProcessUnLock falls back to clearing the row's LockID
                // directly.
                if (!m_oLock.ProcessUnLock(m_AO.DataAccess))
                    this.UnlockWindow();
            }
            else
            {
                this.UnlockWindow();
            }
        }

        #endregion Events

    }
}
