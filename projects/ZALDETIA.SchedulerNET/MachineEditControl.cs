/*
 * A WinForms user control for editing one Machine record through a BaseDataAccess object.
 * Initialize fills the group checklist and then either copies a stored machine into the boxes or
 * starts a blank Machine. ValidData checks the form and reports only the first problem it finds in
 * a message box. The machine getter then writes the trimmed box values, cleaned file names and
 * extensions, normalized folder paths and checked groups back into the held Machine. Initialize
 * must run before the getter, because the getter writes into m_oMachine, which stays null until
 * Initialize assigns it.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Manages the Machine object.
	/// </summary>
	public class MachineEditControl : System.Windows.Forms.UserControl
	{
		#region Members
        /// <summary>
        /// Set by Initialize. LoadGroups and LoadMachine both call it, so it must be assigned
        /// before either of them runs.
        /// </summary>
        private BaseDataAccess m_oDA;
		/// <summary>
		/// Zero marks a new machine. Any other value is the ID that LoadMachine fetches and that
		/// the getter copies back into MachineID.
		/// </summary>
		private int m_gMachineID;
		/// <summary>
		/// Holds the one Machine this control edits. It comes from GetMachine for an existing ID,
		/// or from new Machine() for ID 0. The getter overwrites its fields in place rather than
		/// building a new object.
		/// </summary>
		private Machine m_oMachine;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox textBoxClass;
        private System.Windows.Forms.TextBox textBoxAssembly;
        private System.Windows.Forms.TextBox textBoxName;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ListView listView1;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.Label lblFileName1;
        private System.Windows.Forms.Label lblClass;
        private System.Windows.Forms.Label lblAssembly;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.GroupBox grpFile1;
        private System.Windows.Forms.Label lblPathFile;
        private System.Windows.Forms.TextBox txtPathFile;
        private System.Windows.Forms.Button btnFindFolder;
        private System.Windows.Forms.TextBox txtFileName1;
        private System.Windows.Forms.Label lblFileExt1;
        private System.Windows.Forms.TextBox txtFileExt1;
        private System.Windows.Forms.GroupBox grpFile2;
        private System.Windows.Forms.Label lblFilePath2;
        private System.Windows.Forms.TextBox txtPathFile2;
        private System.Windows.Forms.Button buttonFindFolder2;
        private System.Windows.Forms.Label lblFileName2;
        private System.Windows.Forms.TextBox txtFileName2;
        private System.Windows.Forms.TextBox txtOverrideExt1;
        private System.Windows.Forms.Label lblNote;
        private System.Windows.Forms.TextBox txtFileExt2;
        private System.Windows.Forms.TextBox txtOverrideExt2;
        private System.Windows.Forms.Label lblFileExt2;
        private System.Windows.Forms.Label lblOverrideExt2;
        private System.Windows.Forms.Label lblOverrideExt1;
        /// <summary>
        /// Bound both ways to Machine.UseViewDataSourceOnly: LoadMachine sets it from the record,
        /// and the getter reads it back.
        /// </summary>
        private System.Windows.Forms.CheckBox chkUserViewSourceOnly;
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

		#endregion
		#region Constructors

		/// <summary>
		/// Only builds the child controls. No data is shown until Initialize is called with a data
		/// access object and an ID.
		/// </summary>
		public MachineEditControl()
		{
			InitializeComponent();
            

		}

        /// <summary>
        /// Accepts a data access object and integer MachineID.  If
        /// MachineID is zero, a new Machine object will be constructed.
        /// Otherwise, the member Machine object will be loaded for the
        /// specified MachineID.
        /// </summary>
        public void Initialize(BaseDataAccess oDA, int MachineID)
        {
            // LoadGroups must run before LoadMachine, because LoadMachine checks the machine's
            // groups by finding them among the list items. In the other order, no group box would
            // be checked.
            m_oDA = oDA;
            m_gMachineID = MachineID;
            LoadGroups();
            // Zero means a new machine. The fields stay blank and a fresh Machine is built.
            if (m_gMachineID != 0)
                LoadMachine();
            else
                m_oMachine = new Machine();
        }

        #endregion

        #region Methods


        /// <summary>
        /// Tests for complete fields and validates form.
        /// </summary>
        /// <returns>
        /// Returns true if entire form is valid.  Otherwise returns false.
        /// </returns>
        public bool ValidData()
        {
            // Starts true. Each failed check sets it to false after showing its message, and that
            // blocks every later check.
            bool ret = true;

            // The name is trimmed first, so a name made only of spaces counts as missing.
            if (textBoxName.Text.Trim().Length == 0)
            {
                ret = false;
                MessageBox.Show(this.ParentForm, "A name is required");
            }
            // Each check after the first runs only while ret is still true, so the user sees one
            // problem at a time in this order: name, groups, path 1, path 2.
            if (ret == true && listView1.CheckedItems.Count == 0)
            {
                ret = false;
                MessageBox.Show(this.ParentForm, "At least 1 machine group is required");
            }
            // An empty path is allowed and skips both checks. A path that is filled in must be
            // rooted and must exist on this workstation when the form is checked.
            if (ret == true && txtPathFile.Text.Trim().Length > 0)
            {
                // A relative entry such as "Jobs\Out" fails here, so Directory.Exists is only
                // asked about rooted paths.
                if (!System.IO.Path.IsPathRooted(txtPathFile.Text.Trim()))
                {
                    ret = false;
                    MessageBox.Show(this.ParentForm, "Path File is not valid");
                }
                else if (!System.IO.Directory.Exists(txtPathFile.Text.Trim()))
                {
                    ret = false;
                    MessageBox.Show(this.ParentForm, "Path File is not valid");
                }
            }

            // The secondary path follows the same rules as the primary one but has its own
            // message, so the user can tell which box is wrong.
            if (ret == true && txtPathFile2.Text.Trim().Length > 0)
            {
                if (!System.IO.Path.IsPathRooted(txtPathFile2.Text.Trim()))
                {
                    ret = false;
                    MessageBox.Show(this.ParentForm, "Path File 2 is not valid");
                }
                else if (!System.IO.Directory.Exists(txtPathFile2.Text.Trim()))
                {
                    ret = false;
                    MessageBox.Show(this.ParentForm, "Path File 2 is not valid");
                }
            }

            return (ret);
        }
        #endregion
        #region Properties
        /// <summary>
        /// Returns the fully loaded Machine object.  To get a partially loaded object,
        /// construct manually.
        /// </summary>
        public TormeVex.Scheduling.Machine machine
        {
            get
            {
                // This getter writes the current field values into the same m_oMachine instance on
                // every call and returns that instance, so callers share one object. Call
                // ValidData first, because the getter checks nothing itself.
                m_oMachine.MachineName = textBoxName.Text.Trim();
                // Assembly and Class are only trimmed. They are not cleaned with
                // MakeStatementSafeNoQuotes, and ValidData does not check them.
                m_oMachine.Assembly = textBoxAssembly.Text.Trim();
                m_oMachine.Class = textBoxClass.Text.Trim();
                // File names and extensions go through MakeStatementSafeNoQuotes, which strips the
                // separator characters. Folder paths do not, because they need "\" and ":".
                m_oMachine.FileName1 = MakeStatementSafeNoQuotes(txtFileName1.Text.Trim());
                m_oMachine.FileName2 = MakeStatementSafeNoQuotes(txtFileName2.Text.Trim());
                m_oMachine.FileExt1 = MakeStatementSafeNoQuotes(txtFileExt1.Text.Trim());
                m_oMachine.FileExt2 = MakeStatementSafeNoQuotes(txtFileExt2.Text.Trim());
                m_oMachine.OverrideExt1 = MakeStatementSafeNoQuotes(txtOverrideExt1.Text.Trim());
                m_oMachine.OverrideExt2 = MakeStatementSafeNoQuotes(txtOverrideExt2.Text.Trim());
                // The trimmed text is stored first. The next step replaces it only when a trailing
                // backslash has to be added.
                m_oMachine.FilePath = txtPathFile.Text.Trim();
                // A path that is not empty always ends up with a trailing backslash. For example,
                // "C:\Jobs" is stored as "C:\Jobs\", and "C:\Jobs\" is stored unchanged. An empty
                // path stays empty.
                if (txtPathFile.Text.Trim().Length > 0 && !txtPathFile.Text.Trim().EndsWith("\\"))
                    m_oMachine.FilePath = txtPathFile.Text.Trim() + "\\";
                // The secondary path is normalized the same way, for example "D:\Out" becomes
                // "D:\Out\".
                m_oMachine.FilePath2 = txtPathFile2.Text.Trim();
                if (txtPathFile2.Text.Trim().Length > 0 && !txtPathFile2.Text.Trim().EndsWith("\\"))
                    m_oMachine.FilePath2 = txtPathFile2.Text.Trim() + "\\";

                // The group list is rebuilt from the checked items on each read, so unchecking a
                // group removes it. Every item's Tag must be a MachineGroup, as set in LoadGroups.
                m_oMachine.GroupIDs.Clear();
                foreach (ListViewItem item in listView1.CheckedItems)
                    m_oMachine.GroupIDs.Add(((MachineGroup)item.Tag).GroupID);

                // A new machine keeps ID 0 here. Any other ID is the one passed to Initialize.
                if (m_gMachineID != 0)
                    m_oMachine.MachineID = m_gMachineID;
                else 
                    m_oMachine.MachineID = 0;

                // Copied on every read, like the text fields, so the returned object always
                // reflects the box as it is right now.
                m_oMachine.UseViewDataSourceOnly = chkUserViewSourceOnly.Checked;

                return (m_oMachine);
            }
        }
        #endregion

		// Dispose method of the base object
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Owned components are released only on an explicit Dispose (disposing is true).
			// base.Dispose runs in both cases and disposes the child controls.
			if( disposing )
			{
				// The null check lets Dispose run whether or not a component container was ever
				// created.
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
            this.panel1 = new System.Windows.Forms.Panel();
            this.chkUserViewSourceOnly = new System.Windows.Forms.CheckBox();
            this.lblNote = new System.Windows.Forms.Label();
            this.grpFile2 = new System.Windows.Forms.GroupBox();
            this.lblFileExt2 = new System.Windows.Forms.Label();
            this.txtFileExt2 = new System.Windows.Forms.TextBox();
            this.txtOverrideExt2 = new System.Windows.Forms.TextBox();
            this.lblOverrideExt2 = new System.Windows.Forms.Label();
            this.txtFileName2 = new System.Windows.Forms.TextBox();
            this.lblFileName2 = new System.Windows.Forms.Label();
            this.buttonFindFolder2 = new System.Windows.Forms.Button();
            this.txtPathFile2 = new System.Windows.Forms.TextBox();
            this.lblFilePath2 = new System.Windows.Forms.Label();
            this.textBoxClass = new System.Windows.Forms.TextBox();
            this.lblClass = new System.Windows.Forms.Label();
            this.textBoxAssembly = new System.Windows.Forms.TextBox();
            this.lblAssembly = new System.Windows.Forms.Label();
            this.textBoxName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.grpFile1 = new System.Windows.Forms.GroupBox();
            this.lblOverrideExt1 = new System.Windows.Forms.Label();
            this.txtOverrideExt1 = new System.Windows.Forms.TextBox();
            this.txtFileExt1 = new System.Windows.Forms.TextBox();
            this.lblFileExt1 = new System.Windows.Forms.Label();
            this.txtFileName1 = new System.Windows.Forms.TextBox();
            this.btnFindFolder = new System.Windows.Forms.Button();
            this.txtPathFile = new System.Windows.Forms.TextBox();
            this.lblPathFile = new System.Windows.Forms.Label();
            this.lblFileName1 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.listView1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.panel1.SuspendLayout();
            this.grpFile2.SuspendLayout();
            this.grpFile1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.chkUserViewSourceOnly);
            this.panel1.Controls.Add(this.lblNote);
            this.panel1.Controls.Add(this.grpFile2);
            this.panel1.Controls.Add(this.textBoxClass);
            this.panel1.Controls.Add(this.lblClass);
            this.panel1.Controls.Add(this.textBoxAssembly);
            this.panel1.Controls.Add(this.lblAssembly);
            this.panel1.Controls.Add(this.textBoxName);
            this.panel1.Controls.Add(this.lblName);
            this.panel1.Controls.Add(this.grpFile1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(432, 362);
            this.panel1.TabIndex = 0;
            // 
            // chkUserViewSourceOnly
            // 
            this.chkUserViewSourceOnly.AutoSize = true;
            this.chkUserViewSourceOnly.Location = new System.Drawing.Point(72, 82);
            this.chkUserViewSourceOnly.Name = "chkUserViewSourceOnly";
            this.chkUserViewSourceOnly.Size = new System.Drawing.Size(132, 17);
            this.chkUserViewSourceOnly.TabIndex = 27;
            this.chkUserViewSourceOnly.Text = "Use View Source Only";
            this.chkUserViewSourceOnly.UseVisualStyleBackColor = true;
            // 
            // lblNote
            // 
            this.lblNote.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblNote.Location = new System.Drawing.Point(8, 324);
            this.lblNote.Name = "lblNote";
            this.lblNote.Size = new System.Drawing.Size(416, 28);
            this.lblNote.TabIndex = 26;
            this.lblNote.Text = "*Note: The override extension will only override this machine\'s file extension fo" +
                "r this workstation.";
            // 
            // grpFile2
            // 
            this.grpFile2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpFile2.Controls.Add(this.lblFileExt2);
            this.grpFile2.Controls.Add(this.txtFileExt2);
            this.grpFile2.Controls.Add(this.txtOverrideExt2);
            this.grpFile2.Controls.Add(this.lblOverrideExt2);
            this.grpFile2.Controls.Add(this.txtFileName2);
            this.grpFile2.Controls.Add(this.lblFileName2);
            this.grpFile2.Controls.Add(this.buttonFindFolder2);
            this.grpFile2.Controls.Add(this.txtPathFile2);
            this.grpFile2.Controls.Add(this.lblFilePath2);
            this.grpFile2.Location = new System.Drawing.Point(4, 220);
            this.grpFile2.Name = "grpFile2";
            this.grpFile2.Size = new System.Drawing.Size(420, 96);
            this.grpFile2.TabIndex = 16;
            this.grpFile2.TabStop = false;
            this.grpFile2.Text = "Secondary File";
            // 
            // lblFileExt2
            // 
            this.lblFileExt2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFileExt2.Location = new System.Drawing.Point(304, 44);
            this.lblFileExt2.Name = "lblFileExt2";
            this.lblFileExt2.Size = new System.Drawing.Size(60, 20);
            this.lblFileExt2.TabIndex = 22;
            this.lblFileExt2.Text = "Extension:";
            // 
            // txtFileExt2
            // 
            this.txtFileExt2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileExt2.Location = new System.Drawing.Point(368, 44);
            this.txtFileExt2.MaxLength = 5;
            this.txtFileExt2.Name = "txtFileExt2";
            this.txtFileExt2.Size = new System.Drawing.Size(48, 20);
            this.txtFileExt2.TabIndex = 23;
            // 
            // txtOverrideExt2
            // 
            this.txtOverrideExt2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOverrideExt2.Location = new System.Drawing.Point(368, 68);
            this.txtOverrideExt2.MaxLength = 5;
            this.txtOverrideExt2.Name = "txtOverrideExt2";
            this.txtOverrideExt2.Size = new System.Drawing.Size(48, 20);
            this.txtOverrideExt2.TabIndex = 25;
            // 
            // lblOverrideExt2
            // 
            this.lblOverrideExt2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblOverrideExt2.Location = new System.Drawing.Point(256, 68);
            this.lblOverrideExt2.Name = "lblOverrideExt2";
            this.lblOverrideExt2.Size = new System.Drawing.Size(108, 20);
            this.lblOverrideExt2.TabIndex = 24;
            this.lblOverrideExt2.Text = "Override extension*:";
            // 
            // txtFileName2
            // 
            this.txtFileName2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileName2.Location = new System.Drawing.Point(72, 44);
            this.txtFileName2.MaxLength = 100;
            this.txtFileName2.Name = "txtFileName2";
            this.txtFileName2.Size = new System.Drawing.Size(228, 20);
            this.txtFileName2.TabIndex = 21;
            // 
            // lblFileName2
            // 
            this.lblFileName2.Location = new System.Drawing.Point(8, 44);
            this.lblFileName2.Name = "lblFileName2";
            this.lblFileName2.Size = new System.Drawing.Size(60, 20);
            this.lblFileName2.TabIndex = 20;
            this.lblFileName2.Text = "Name:";
            // 
            // buttonFindFolder2
            // 
            this.buttonFindFolder2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonFindFolder2.Location = new System.Drawing.Point(368, 20);
            this.buttonFindFolder2.Name = "buttonFindFolder2";
            this.buttonFindFolder2.Size = new System.Drawing.Size(48, 20);
            this.buttonFindFolder2.TabIndex = 19;
            this.buttonFindFolder2.Text = "Find...";
            this.buttonFindFolder2.Click += new System.EventHandler(this.btnFindFolder2_Click);
            // 
            // txtPathFile2
            // 
            this.txtPathFile2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPathFile2.Location = new System.Drawing.Point(72, 20);
            this.txtPathFile2.Name = "txtPathFile2";
            this.txtPathFile2.Size = new System.Drawing.Size(292, 20);
            this.txtPathFile2.TabIndex = 18;
            // 
            // lblFilePath2
            // 
            this.lblFilePath2.Location = new System.Drawing.Point(8, 20);
            this.lblFilePath2.Name = "lblFilePath2";
            this.lblFilePath2.Size = new System.Drawing.Size(60, 20);
            this.lblFilePath2.TabIndex = 17;
            this.lblFilePath2.Text = "Path:";
            // 
            // textBoxClass
            // 
            this.textBoxClass.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxClass.Location = new System.Drawing.Point(72, 56);
            this.textBoxClass.Name = "textBoxClass";
            this.textBoxClass.Size = new System.Drawing.Size(352, 20);
            this.textBoxClass.TabIndex = 5;
            // 
            // lblClass
            // 
            this.lblClass.Location = new System.Drawing.Point(12, 56);
            this.lblClass.Name = "lblClass";
            this.lblClass.Size = new System.Drawing.Size(56, 20);
            this.lblClass.TabIndex = 4;
            this.lblClass.Text = "Class:";
            // 
            // textBoxAssembly
            // 
            this.textBoxAssembly.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxAssembly.Location = new System.Drawing.Point(72, 32);
            this.textBoxAssembly.Name = "textBoxAssembly";
            this.textBoxAssembly.Size = new System.Drawing.Size(352, 20);
            this.textBoxAssembly.TabIndex = 3;
            // 
            // lblAssembly
            // 
            this.lblAssembly.Location = new System.Drawing.Point(12, 32);
            this.lblAssembly.Name = "lblAssembly";
            this.lblAssembly.Size = new System.Drawing.Size(56, 20);
            this.lblAssembly.TabIndex = 2;
            this.lblAssembly.Text = "Assembly:";
            // 
            // textBoxName
            // 
            this.textBoxName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.textBoxName.Location = new System.Drawing.Point(72, 8);
            this.textBoxName.Name = "textBoxName";
            this.textBoxName.Size = new System.Drawing.Size(352, 20);
            this.textBoxName.TabIndex = 1;
            // 
            // lblName
            // 
            this.lblName.Location = new System.Drawing.Point(12, 8);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(56, 20);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Name:";
            // 
            // grpFile1
            // 
            this.grpFile1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.grpFile1.Controls.Add(this.lblOverrideExt1);
            this.grpFile1.Controls.Add(this.txtOverrideExt1);
            this.grpFile1.Controls.Add(this.txtFileExt1);
            this.grpFile1.Controls.Add(this.lblFileExt1);
            this.grpFile1.Controls.Add(this.txtFileName1);
            this.grpFile1.Controls.Add(this.btnFindFolder);
            this.grpFile1.Controls.Add(this.txtPathFile);
            this.grpFile1.Controls.Add(this.lblPathFile);
            this.grpFile1.Controls.Add(this.lblFileName1);
            this.grpFile1.Location = new System.Drawing.Point(4, 116);
            this.grpFile1.Name = "grpFile1";
            this.grpFile1.Size = new System.Drawing.Size(420, 96);
            this.grpFile1.TabIndex = 6;
            this.grpFile1.TabStop = false;
            this.grpFile1.Text = "Primary File";
            // 
            // lblOverrideExt1
            // 
            this.lblOverrideExt1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblOverrideExt1.Location = new System.Drawing.Point(256, 68);
            this.lblOverrideExt1.Name = "lblOverrideExt1";
            this.lblOverrideExt1.Size = new System.Drawing.Size(108, 20);
            this.lblOverrideExt1.TabIndex = 14;
            this.lblOverrideExt1.Text = "Override extension*:";
            // 
            // txtOverrideExt1
            // 
            this.txtOverrideExt1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtOverrideExt1.Location = new System.Drawing.Point(368, 68);
            this.txtOverrideExt1.MaxLength = 5;
            this.txtOverrideExt1.Name = "txtOverrideExt1";
            this.txtOverrideExt1.ScrollBars = System.Windows.Forms.ScrollBars.Horizontal;
            this.txtOverrideExt1.Size = new System.Drawing.Size(48, 20);
            this.txtOverrideExt1.TabIndex = 15;
            // 
            // txtFileExt1
            // 
            this.txtFileExt1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileExt1.Location = new System.Drawing.Point(368, 44);
            this.txtFileExt1.MaxLength = 5;
            this.txtFileExt1.Name = "txtFileExt1";
            this.txtFileExt1.Size = new System.Drawing.Size(48, 20);
            this.txtFileExt1.TabIndex = 13;
            // 
            // lblFileExt1
            // 
            this.lblFileExt1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.lblFileExt1.Location = new System.Drawing.Point(304, 44);
            this.lblFileExt1.Name = "lblFileExt1";
            this.lblFileExt1.Size = new System.Drawing.Size(60, 20);
            this.lblFileExt1.TabIndex = 12;
            this.lblFileExt1.Text = "Extension:";
            // 
            // txtFileName1
            // 
            this.txtFileName1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtFileName1.Location = new System.Drawing.Point(72, 44);
            this.txtFileName1.MaxLength = 100;
            this.txtFileName1.Name = "txtFileName1";
            this.txtFileName1.Size = new System.Drawing.Size(228, 20);
            this.txtFileName1.TabIndex = 11;
            // 
            // btnFindFolder
            // 
            this.btnFindFolder.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnFindFolder.FlatStyle = System.Windows.Forms.FlatStyle.System;
            this.btnFindFolder.Location = new System.Drawing.Point(368, 20);
            this.btnFindFolder.Name = "btnFindFolder";
            this.btnFindFolder.Size = new System.Drawing.Size(48, 20);
            this.btnFindFolder.TabIndex = 9;
            this.btnFindFolder.Text = "Find...";
            this.btnFindFolder.Click += new System.EventHandler(this.btnFindFolder_Click);
            // 
            // txtPathFile
            // 
            this.txtPathFile.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtPathFile.Location = new System.Drawing.Point(72, 20);
            this.txtPathFile.Name = "txtPathFile";
            this.txtPathFile.Size = new System.Drawing.Size(292, 20);
            this.txtPathFile.TabIndex = 8;
            // 
            // lblPathFile
            // 
            this.lblPathFile.Location = new System.Drawing.Point(8, 20);
            this.lblPathFile.Name = "lblPathFile";
            this.lblPathFile.Size = new System.Drawing.Size(60, 20);
            this.lblPathFile.TabIndex = 7;
            this.lblPathFile.Text = "Path:";
            // 
            // lblFileName1
            // 
            this.lblFileName1.Location = new System.Drawing.Point(8, 44);
            this.lblFileName1.Name = "lblFileName1";
            this.lblFileName1.Size = new System.Drawing.Size(60, 20);
            this.lblFileName1.TabIndex = 10;
            this.lblFileName1.Text = "Name:";
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBox1.Controls.Add(this.listView1);
            this.groupBox1.Location = new System.Drawing.Point(4, 368);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(420, 96);
            this.groupBox1.TabIndex = 27;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Machine Groups";
            // 
            // listView1
            // 
            this.listView1.CheckBoxes = true;
            this.listView1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.listView1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.listView1.Location = new System.Drawing.Point(3, 16);
            this.listView1.MultiSelect = false;
            this.listView1.Name = "listView1";
            this.listView1.Size = new System.Drawing.Size(414, 77);
            this.listView1.TabIndex = 28;
            this.listView1.UseCompatibleStateImageBehavior = false;
            this.listView1.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Name";
            this.columnHeader1.Width = 400;
            // 
            // MachineEditControl
            // 
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.panel1);
            this.Name = "MachineEditControl";
            this.Size = new System.Drawing.Size(432, 482);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.grpFile2.ResumeLayout(false);
            this.grpFile2.PerformLayout();
            this.grpFile1.ResumeLayout(false);
            this.grpFile1.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

        private void LoadMachine()
        {
            // The rest of this method reads fields from the returned object, so GetMachine must
            // return a Machine for this ID.
            m_oMachine = m_oDA.GetMachine(m_gMachineID);

            // Stored values go into the boxes as they are. Trimming and character stripping happen
            // only on the way back out, in the getter.
            textBoxName.Text = m_oMachine.MachineName;
            textBoxClass.Text = m_oMachine.Class;
            textBoxAssembly.Text = m_oMachine.Assembly;
            // A path saved through the getter already ends in a backslash, and ValidData accepts
            // it in that form.
            txtPathFile.Text = m_oMachine.FilePath;
            txtPathFile2.Text = m_oMachine.FilePath2;
            txtFileName1.Text = m_oMachine.FileName1;
            txtFileName2.Text = m_oMachine.FileName2;
            txtFileExt1.Text = m_oMachine.FileExt1;
            txtFileExt2.Text = m_oMachine.FileExt2;
            // An override is copied into its box only when it is not an empty string. When it is
            // empty, the box keeps whatever text it already holds.
            if (m_oMachine.OverrideExt1 != String.Empty)
            {
                txtOverrideExt1.Text = m_oMachine.OverrideExt1;
            }
            if (m_oMachine.OverrideExt2 != String.Empty)
            {
                txtOverrideExt2.Text = m_oMachine.OverrideExt2;
            }
            // A group ID with no matching list item is ignored. The break stops at the first
            // matching item for each ID.
            foreach (int gGroupID in m_oMachine.GroupIDs)
            {
                // Each group ID scans the list from the top. With 3 IDs and 10 items, this makes
                // at most 30 comparisons.
                foreach (ListViewItem item in listView1.Items)
                {
                    if (((MachineGroup)item.Tag).GroupID == gGroupID)
                    {
                        item.Checked = true;
                        break;
                    }
                }
            }
            // Loaded last, after the groups, and it has no effect on the group items.
            chkUserViewSourceOnly.Checked = m_oMachine.UseViewDataSourceOnly;
        }

        /// <summary>
        /// Removes \ / : * ? " &lt; &gt; and |. For example, "job:01/a" becomes "job01a". If the
        /// input is made only of these characters, the result is an empty string.
        /// </summary>
        private static string MakeStatementSafeNoQuotes(string inputstring)
        {
            // Each Replace removes every copy of one character and adds nothing, so the order of
            // the nine calls does not change the result.
            return inputstring.Replace("\\", "").Replace("/", "").Replace(":", "").Replace("*", "").Replace("?", "").Replace("\"", "").Replace("<", "").Replace(">", "").Replace("|", "");
        }

        /// <summary>
        /// Items are appended without clearing the list first, so each call adds a full set of
        /// group items.
        /// </summary>
        private void LoadGroups()
        {
            ListViewItem item;

            // Each item's Tag holds its MachineGroup. LoadMachine and the machine getter both read
            // GroupID back from the Tag.
            foreach (MachineGroup aGroup in m_oDA.GetMachineGroups())
            {
                item = new ListViewItem();
                // The group name fills the single "Name" column. The ID is read only through the
                // Tag.
                item.Text = aGroup.GroupName;
                item.Tag = aGroup;
                listView1.Items.Add(item);
            }

        }

        private void buttonFindPrinter_Click(object sender, System.EventArgs e)
        {
            TormeVex.SelectDirectoryDialog selectPathDialog = new TormeVex.SelectDirectoryDialog();

            // If the dialog is cancelled, the path box is left unchanged.
            if (selectPathDialog.ShowDialogForEverything() == DialogResult.OK)
            {
                txtPathFile.Text = selectPathDialog.ReturnPath;
            }
        }

        /// <summary>
        /// Wired to buttonFindFolder2 in InitializeComponent. It fills the secondary path box, and
        /// ValidData checks the chosen folder only when the form is validated.
        /// </summary>
        private void btnFindFolder2_Click(object sender, System.EventArgs e)
        {
            // A new dialog is created on each click, so no earlier selection carries over between
            // clicks.
            TormeVex.SelectDirectoryDialog selectPathDialog = new TormeVex.SelectDirectoryDialog();

            if (selectPathDialog.ShowDialogForEverything() == DialogResult.OK)
            {
                txtPathFile2.Text = selectPathDialog.ReturnPath;
            }
        }

        /// <summary>
        /// Wired to btnFindFolder in InitializeComponent. It fills the primary path box the same
        /// way, and leaves the box unchanged unless the dialog returns OK.
        /// </summary>
        private void btnFindFolder_Click(object sender, System.EventArgs e)
        {
            TormeVex.SelectDirectoryDialog selectPathDialog = new TormeVex.SelectDirectoryDialog();

            if (selectPathDialog.ShowDialogForEverything() == DialogResult.OK)
            {
                // ReturnPath goes into the box as it is. The getter adds the trailing backslash
                // later if it is missing.
                txtPathFile.Text = selectPathDialog.ReturnPath;
            }
        }
    }
}
