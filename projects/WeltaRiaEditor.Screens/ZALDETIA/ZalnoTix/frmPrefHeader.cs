/*
 * Shows a dialog that edits a header's name. The constructor sets the title suffix and copies the
 * header's Name into the text box. OK and Cancel only set DialogResult. The header object is never
 * written to, so the caller must read TxtName after OK.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;

namespace ZALDETIA.ZalnoTix
{
	/// <summary>
	/// Summary description for frmPrefHeader.
	/// </summary>
	public class frmPrefHeader : System.Windows.Forms.Form
    {
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button butOK;
        private System.Windows.Forms.Button butCancel;
		private bool bPreferences;
		/// <summary>
		/// Read once, in Initialize, to seed the text box.
		/// </summary>
		private clsPrefHeader prefHeader;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public frmPrefHeader(clsPrefHeader header, bool prefs) 
        {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

			prefHeader = header;
			bPreferences = prefs;

			if(bPreferences)
			{
				this.Text = this.Text + "Preferences | Header";
			}
			else
			{
				this.Text = this.Text + "Global Changes | Header";
			}

			Initialize();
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPrefHeader));
            this.txtName = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.butOK = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // butOK
            // 
            resources.ApplyResources(this.butOK, "butOK");
            this.butOK.Name = "butOK";
            this.butOK.Click += new System.EventHandler(this.butOK_Click);
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // frmPrefHeader
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butOK);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.txtName);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPrefHeader";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();

        }
		#endregion

		/// <summary>
		/// Reads the text box live each time. Assigning to it does nothing.
		/// </summary>
		public string TxtName
		{
			set{}
			get{return txtName.Text;}
		}

		private void Initialize()
		{
			// Runs after InitializeComponent, because txtName must exist before it can be filled.
			txtName.Text = prefHeader.Name;
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			DialogResult = DialogResult.Cancel;
		}

		private void butOK_Click(object sender, System.EventArgs e)
		{
			// Closes the dialog without copying txtName back into prefHeader.
			DialogResult = DialogResult.OK;
		}
	}
}
