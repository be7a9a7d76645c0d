/*
 * Shows a small fixed dialog for the library and, while it is being constructed, makes sure the
 * Library table holds at least one row, inserting one with a fixed moniker when the table is
 * empty. A dirty flag, set by MakeDirty, makes the close button ask whether to save before the
 * form closes with OK, and the script button only points the user to the File menu.
 */
using System;
using System.ComponentModel;
using System.Data; 
using System.Data.SqlClient;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using CommonUI;
using PKToolsDataAccess;
using TormeVex;

namespace WeltaRiaEditor
{
	public class frmLibrary : System.Windows.Forms.Form
	{
		#region declaration.

		private EditorAppObject m_AO = null;

		private bool bDirty;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.Button butScript;

        #endregion
        #region Components

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;
        #endregion 
        #region Constructor, Dispose, Initialize & InitializeComponent.

        private const string MONIKER_STRING = "com.asicode://paradigmplus//Library";
		/// <summary>
		/// AO must not be null, since its icon is read before it is stored; the database check in
		/// Initialize runs inside the constructor, so any exception from the connection or the SQL
		/// reaches whoever creates the form.
		/// </summary>
		public frmLibrary(EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			if (AO.AppIcon != null)
				this.Icon = AO.AppIcon;
			
			m_AO = AO;
			
			Initialize();

			bDirty = false;

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void Initialize() 
		{
			string sSQLString;
			SqlDataAdapter sqlAdapter;

			sSQLString = "select ID, Moniker from Library";

			// The connection and command are disposed when this block ends, after both the fill
			// and any insert have run.
			using (SqlConnection conn = this.m_AO.GetOpenBrandPPConnection())
            using (SqlCommand sqlCommand = new SqlCommand(sSQLString, conn))
            {
				sqlCommand.CommandType = CommandType.Text;
				sqlAdapter = new SqlDataAdapter(sqlCommand);
				// The builder attaches itself to the adapter and generates the INSERT command that
				// Update uses below, so it needs no variable of its own.
				new SqlCommandBuilder(sqlAdapter);
				DataSet oDataSet = new DataSet();
				// Fill the dataset.
				sqlAdapter.Fill(oDataSet, "Library");
				// Tables[0] is the Library table just filled; if it has any row nothing is
				// written, so the insert happens only while the table is empty.
				if (oDataSet.Tables[0].Rows.Count > 0) return;

				// Only Moniker is assigned; the ID column is not set in the new row.
				DataRow oDataRow = oDataSet.Tables[0].NewRow();
				oDataRow["Moniker"] = MONIKER_STRING;
				oDataSet.Tables[0].Rows.Add(oDataRow);
				// Update the DataSet to the database.
				sqlAdapter.Update(oDataSet, "Library"); 
			}


		}


		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmLibrary));
            this.butSave = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.butScript = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butScript
            // 
            resources.ApplyResources(this.butScript, "butScript");
            this.butScript.Name = "butScript";
            this.butScript.Click += new System.EventHandler(this.butScript_Click);
            // 
            // frmLibrary
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.butClose);
            this.Controls.Add(this.butScript);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmLibrary";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);

		}
		#endregion

		#endregion

		#region Event handlers.

		private void SaveLibrary()
		{
		}

		#endregion

		#region Event handlers.

		private void MakeDirty(object sender, System.EventArgs e)
		{
			bDirty = true;
		}
		
		/// <summary>
		/// Answering No clears the flag, so a later call does not ask again until MakeDirty sets
		/// it.
		/// </summary>
		private void CheckDirty()
		{
			// Check to see if the current record needs to be saved.
			if (bDirty)
			{
				if (MessageBox.Show("Save current record?","Save",MessageBoxButtons.YesNo) == DialogResult.Yes)
					SaveLibrary();
				else bDirty = false;
			}
		}

		public void Unlock()
		{
		}

		public bool Locked
		{
			get
			{
				return false;
			}
		}

		public Guid LockUser
		{
			get
			{
				return Guid.Empty;
			}
		}

		public string LockDate
		{
			get
			{
				return null;
			}
		}
		#endregion

		private void butClose_Click(object sender, System.EventArgs e)
		{
			CheckDirty();
			// CheckDirty runs first so the question comes before the form closes, and the result
			// is OK whether or not the user chose to save.
			this.DialogResult = DialogResult.OK;
		}

		private void butScript_Click(object sender, System.EventArgs e)
		{	
			System.Windows.Forms.MessageBox.Show(this,"You must use the source code management menu option on the File menu to edit this source code");
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			SaveLibrary();
		}
	}
}
