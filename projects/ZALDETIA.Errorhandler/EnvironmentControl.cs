/*
 * Fills a read-only view of an error's environment. Five text boxes receive the machine, user,
 * operating system and .NET version strings, and a two-column details list receives one row per
 * environment variable. Initialize must be called after construction.
 */
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.Errorhandler
{
	/// <summary>
	/// Shows the environment information and variables of an error.
	/// </summary>
	internal class EnvironmentControl : System.Windows.Forms.UserControl
	{
		#region Constructor
		public EnvironmentControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		#endregion

		#region Fields
		/// <summary>
		/// Reference to the error shown; only read inside Initialize.
		/// </summary>
		private ErrorInformation m_oErrorInformation;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label label7;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox groupBox1;
		private System.Windows.Forms.ListView listViewEnvVar;
		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.TextBox textDotNetVersion;
		private System.Windows.Forms.TextBox textOS;
		private System.Windows.Forms.TextBox textOSVersion;
		private System.Windows.Forms.TextBox textMachineName;
		private System.Windows.Forms.TextBox textUserName;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		#endregion

		#region Methods
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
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

		public void Initialize(ErrorInformation Error)
		{
			// Error.EnvironmentErrorInformation must be non-null, since every line below
			// dereferences it.
			m_oErrorInformation = Error;

			textDotNetVersion.Text = m_oErrorInformation.EnvironmentErrorInformation.DotNetVersion;
			textMachineName.Text = m_oErrorInformation.EnvironmentErrorInformation.MachineName;
			textOS.Text = m_oErrorInformation.EnvironmentErrorInformation.OperatingSystem;
			textOSVersion.Text = m_oErrorInformation.EnvironmentErrorInformation.OperatingSystemVersion;
			textUserName.Text = m_oErrorInformation.EnvironmentErrorInformation.UserName;

			// Suspends repainting so that adding many rows draws only once, at EndUpdate.
			listViewEnvVar.BeginUpdate();
			// Clearing first means a second Initialize call replaces the rows instead of appending
			// duplicates.
			listViewEnvVar.Items.Clear();
			// Add list items
			foreach(EnvironmentVar ev in m_oErrorInformation.EnvironmentErrorInformation.EnvironmentVarLists)
			{
				// One row per variable, in collection order; an empty collection leaves the list
				// empty.
				ListViewItem lvi = new ListViewItem();
				lvi.Text = ev.Name;
				// The value becomes the first subitem, which the details view shows in the second
				// column.
				lvi.SubItems.Add( ev.Value);
				listViewEnvVar.Items.Add(lvi);
			}
			listViewEnvVar.EndUpdate();
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EnvironmentControl));
            this.panel1 = new System.Windows.Forms.Panel();
            this.textDotNetVersion = new System.Windows.Forms.TextBox();
            this.textOS = new System.Windows.Forms.TextBox();
            this.textOSVersion = new System.Windows.Forms.TextBox();
            this.textMachineName = new System.Windows.Forms.TextBox();
            this.textUserName = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.listViewEnvVar = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.textDotNetVersion);
            this.panel1.Controls.Add(this.textOS);
            this.panel1.Controls.Add(this.textOSVersion);
            this.panel1.Controls.Add(this.textMachineName);
            this.panel1.Controls.Add(this.textUserName);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.label7);
            this.panel1.Controls.Add(this.label4);
            this.panel1.Controls.Add(this.label3);
            this.panel1.Controls.Add(this.label2);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // textDotNetVersion
            // 
            resources.ApplyResources(this.textDotNetVersion, "textDotNetVersion");
            this.textDotNetVersion.Name = "textDotNetVersion";
            this.textDotNetVersion.ReadOnly = true;
            // 
            // textOS
            // 
            resources.ApplyResources(this.textOS, "textOS");
            this.textOS.Name = "textOS";
            this.textOS.ReadOnly = true;
            // 
            // textOSVersion
            // 
            resources.ApplyResources(this.textOSVersion, "textOSVersion");
            this.textOSVersion.Name = "textOSVersion";
            this.textOSVersion.ReadOnly = true;
            // 
            // textMachineName
            // 
            resources.ApplyResources(this.textMachineName, "textMachineName");
            this.textMachineName.Name = "textMachineName";
            this.textMachineName.ReadOnly = true;
            // 
            // textUserName
            // 
            resources.ApplyResources(this.textUserName, "textUserName");
            this.textUserName.Name = "textUserName";
            this.textUserName.ReadOnly = true;
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.listViewEnvVar);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // listViewEnvVar
            // 
            this.listViewEnvVar.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2});
            resources.ApplyResources(this.listViewEnvVar, "listViewEnvVar");
            this.listViewEnvVar.FullRowSelect = true;
            this.listViewEnvVar.MultiSelect = false;
            this.listViewEnvVar.Name = "listViewEnvVar";
            this.listViewEnvVar.UseCompatibleStateImageBehavior = false;
            this.listViewEnvVar.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            resources.ApplyResources(this.columnHeader1, "columnHeader1");
            // 
            // columnHeader2
            // 
            resources.ApplyResources(this.columnHeader2, "columnHeader2");
            // 
            // EnvironmentControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "EnvironmentControl";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion
	}
}
