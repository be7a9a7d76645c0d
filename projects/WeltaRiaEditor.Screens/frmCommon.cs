/*
 * Shows and edits the lead-time value kept in the Common table. The constructor builds the
 * controls, then Initialize reads the first row's LeadTime into the text box. Any later edit
 * raises TextChanged, which marks the form dirty. Save writes the text back through a data adapter
 * and clears the flag, and Close first offers to save pending edits before it closes the dialog.
 */
using System;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using WeltaRiaEditor.BusinessObjects;
using WeltaRiaEditor.Interfaces;
using WeltaRiaEditor.Data;

namespace WeltaRiaEditor
{
	public class frmCommon : System.Windows.Forms.Form
	{
        EditorAppObject _appObject;
        /// <summary>
        /// Set by each TextChanged of txtLeadTime. Cleared after a successful save or when the user
        /// declines the save prompt.
        /// </summary>
        bool bDirty;
        Guid UserID;
        SourceCodeHelper m_oSourceCodeHelper;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button butScript;
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.TextBox txtLeadTime;
		private System.Windows.Forms.Button butSave;
		private System.ComponentModel.Container components = null;

		public frmCommon(EditorAppObject appObject, Guid userID, SourceCodeHelper SourceCodeHelper)
		{
			InitializeComponent();
			_appObject = appObject;

			// Must run after _appObject is assigned, because it opens its connection through that
			// object.
			Initialize();
            UserID = userID;
            m_oSourceCodeHelper = SourceCodeHelper;
			// Initialize may have filled the text box, which fires TextChanged and marks the form
			// dirty. Clearing the flag here means only edits made after loading lead to a save
			// prompt.
			bDirty = false;
		}

		#region Dispose Method

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);		
		}

		#endregion

        /// <summary>
        /// These members always report an unlocked state: Locked is false, LockUser is an empty
        /// Guid and LockDate is null. Unlock does nothing.
        /// </summary>
        public bool Locked { get { return false; } }
        public Guid LockUser { get { return new Guid(); } }
        public string LockDate { get { return null; } }

        #region Windows Form Designer Code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmCommon));
            this.txtLeadTime = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.butScript = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txtLeadTime
            // 
            resources.ApplyResources(this.txtLeadTime, "txtLeadTime");
            this.txtLeadTime.Name = "txtLeadTime";
            this.txtLeadTime.TextChanged += new System.EventHandler(this.MakeDirty);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // butScript
            // 
            resources.ApplyResources(this.butScript, "butScript");
            this.butScript.Name = "butScript";
            this.butScript.Click += new System.EventHandler(this.butScript_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // frmCommon
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butScript);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtLeadTime);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmCommon";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		private void Initialize()
		{
			string strSQL = "select LeadTime from Common";
            using (SqlConnection conn = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    DataSet ds = new DataSet();
                    da.Fill(ds, "Common");
                    // When Common has no rows the text box keeps its current text; otherwise only
                    // the first row's value is shown.
                    if (ds.Tables[0].Rows.Count > 0)
                    {
                        txtLeadTime.Text = Convert.ToString(ds.Tables[0].Rows[0]["Leadtime"]);
                    }
                }
            } 
		}

		public void Unlock()
		{
		}

		private void MakeDirty(object sender, System.EventArgs e)
		{
			bDirty = true;
		}

		private void CheckDirty()
		{
			// Nothing happens when no edit was made. Yes saves at once; No discards the edit by
			// clearing the flag, so a later check does not ask again.
			if(bDirty)
			{
				if(MessageBox.Show("Save current record?", "Save", MessageBoxButtons.YesNo)==DialogResult.Yes)
				{
					SaveCommon();
				}
				else
				{
					bDirty = false;
				}
			}
		}

		private void butScript_Click(object sender, System.EventArgs e)
		{
            MessageBox.Show(this, "You must use the source code management menu option on the File menu to edit this source code");				
		}

		private void butClose_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// Setting DialogResult closes the form when it is shown modally; the save prompt has
			// already been answered by this point.
			this.DialogResult = DialogResult.OK;
		}

		private void SaveCommon()
		{
			// ID is selected along with Leadtime so the command builder has a key column from
			// which to build its update command.
			string strSQL = "select ID, Leadtime from common";
            using (SqlConnection conn = _appObject.GetOpenBrandPPConnection())
            {
                using (SqlCommand cmd = new SqlCommand(strSQL, conn))
                {
                    cmd.CommandType = CommandType.Text;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    new SqlCommandBuilder(da); // required to get the auto-gened insert/update/delete commands from cmd
                    DataSet ds = new DataSet();
                    da.Fill(ds, "Common");
                    // Only the first row is written. An empty table throws here before Update
                    // runs, and bDirty stays set. Text that is not an integer is reported and
                    // nothing is written.
                    int leadTime;
                    if (!int.TryParse(txtLeadTime.Text, out leadTime))
                    {
                        MessageBox.Show("Lead time must be a whole number", "Save");
                        return;
                    }
                    ds.Tables[0].Rows[0]["LeadTime"] = leadTime;

                    // Sends the changed row back through the update command that the builder
                    // generated.
                    da.Update(ds, "Common");

                    bDirty = false;
                }
            } 
			MessageBox.Show("Lead time for Common saved", "Saved");
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveCommon();
		}

	}
}
