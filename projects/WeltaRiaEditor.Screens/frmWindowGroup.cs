/*
 * Small modal form with a close button and a button that opens the window-group dimension dialog,
 * but only after a layout-window lock has been obtained for the current user. The lock is released
 * when that dialog closes.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Windows.Forms;
using ProductGroups;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmWindowGroup.
	/// </summary>
	public class frmWindowGroup : System.Windows.Forms.Form
	{
		private EditorAppObject m_AO;

		#region UI controls
		private System.Windows.Forms.Button butClose;
		private System.Windows.Forms.Button butDimensions;
		#endregion

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmWindowGroup(EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			m_AO = AO;
			if( m_AO != null && m_AO.AppIcon != null ) this.Icon = m_AO.AppIcon;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmWindowGroup));
            this.butClose = new System.Windows.Forms.Button();
            this.butDimensions = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // butDimensions
            // 
            resources.ApplyResources(this.butDimensions, "butDimensions");
            this.butDimensions.Name = "butDimensions";
            this.butDimensions.Click += new System.EventHandler(this.butDimensions_Click);
            // 
            // frmWindowGroup
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.butDimensions);
            this.Controls.Add(this.butClose);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmWindowGroup";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// GUI Event Handler
		/// </summary>
		private void butClose_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult closes the form when it is shown modally.
			this.DialogResult = DialogResult.OK;
		}

		private void butDimensions_Click(object sender, System.EventArgs e)
		{
			// The dialog opens only if ProcessLock reports success; the finally block releases the
			// lock even if the dialog throws.
			Lock oLock = LockHelper.CreateLock(LockTypes.Layout_Window, m_AO.UserID, m_AO.UserName);
			if (LockUIExtensions.ProcessLock(oLock, m_AO.DataAccess, false))
			{
				try
				{
					using (frmWindowGroupDimension dlg = new frmWindowGroupDimension(1, this.m_AO))
					{
						dlg.ShowDialog(this);
					}
				}
				finally
				{
					LockUIExtensions.ProcessUnLock(oLock, m_AO.DataAccess);
				}
			}
		}

	}
}
