/*
 * Shows the four contact values from an error's configuration and opens mail or a browser when a
 * link is clicked. Initialize must run after construction and before the links are used, because
 * the click handlers build their targets from the link texts it sets.
 */
#region Namespaces
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using System.Diagnostics;
#endregion

namespace ZALDETIA.Errorhandler
{
    internal class ContactControl : System.Windows.Forms.UserControl
    {
		#region Constructor
		public ContactControl()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}
		#endregion

		#region Fields
		/// <summary>
		/// Kept by Initialize but only read inside that call.
		/// </summary>
		private ErrorInformation m_oErrorInformation;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.LinkLabel linkLabelEmail;
        private System.Windows.Forms.LinkLabel linkLabelWeb;
		private System.Windows.Forms.Label lblPhone;
		private System.Windows.Forms.Label lblFax;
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

		/// <summary>
		/// Initialize this control.
		/// </summary>
		/// <param name="Error"></param>
		public void Initialize(ErrorInformation Error)
		{
			// Error and its ErrorConfigSettings must be non-null, and so must each contact string,
			// because Length is read on each of them; an empty value shows N/A instead.
			m_oErrorInformation = Error;
			if(m_oErrorInformation.ErrorConfigSettings.ContactEmail.Length > 0)
			{
				linkLabelEmail.Text = m_oErrorInformation.ErrorConfigSettings.ContactEmail;
			}
			else
			{
				linkLabelEmail.Text = "N/A";
			}
			
			if(m_oErrorInformation.ErrorConfigSettings.ContactWebPage.Length > 0)
			{
				linkLabelWeb.Text = m_oErrorInformation.ErrorConfigSettings.ContactWebPage;
			}
			else
			{
				linkLabelWeb.Text = "N/A";
			}

			if(m_oErrorInformation.ErrorConfigSettings.ContactFax.Length > 0)
			{
				lblFax.Text = m_oErrorInformation.ErrorConfigSettings.ContactFax;
			}
			else
			{
				lblFax.Text = "N/A";
			}

			if(m_oErrorInformation.ErrorConfigSettings.ContactPhone.Length > 0)
			{
				lblPhone.Text = m_oErrorInformation.ErrorConfigSettings.ContactPhone;
			}
			else
			{
				lblPhone.Text = "N/A";
			}
		}
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ContactControl));
            this.panel1 = new System.Windows.Forms.Panel();
            this.label5 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.lblFax = new System.Windows.Forms.Label();
            this.lblPhone = new System.Windows.Forms.Label();
            this.linkLabelWeb = new System.Windows.Forms.LinkLabel();
            this.linkLabelEmail = new System.Windows.Forms.LinkLabel();
            this.label1 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.label5);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.lblFax);
            this.panel2.Controls.Add(this.lblPhone);
            this.panel2.Controls.Add(this.linkLabelWeb);
            this.panel2.Controls.Add(this.linkLabelEmail);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Controls.Add(this.label4);
            this.panel2.Controls.Add(this.label3);
            this.panel2.Controls.Add(this.label2);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // lblFax
            // 
            resources.ApplyResources(this.lblFax, "lblFax");
            this.lblFax.Name = "lblFax";
            // 
            // lblPhone
            // 
            resources.ApplyResources(this.lblPhone, "lblPhone");
            this.lblPhone.Name = "lblPhone";
            // 
            // linkLabelWeb
            // 
            resources.ApplyResources(this.linkLabelWeb, "linkLabelWeb");
            this.linkLabelWeb.Name = "linkLabelWeb";
            this.linkLabelWeb.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabelWeb_LinkClicked);
            // 
            // linkLabelEmail
            // 
            resources.ApplyResources(this.linkLabelEmail, "linkLabelEmail");
            this.linkLabelEmail.Name = "linkLabelEmail";
            this.linkLabelEmail.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabelEmail_LinkClicked);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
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
            // ContactControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "ContactControl";
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

		#region Event handlers
		/// <summary>
		/// Wired to LinkClicked in InitializeComponent, as is the web handler below.
		/// </summary>
		private void linkLabelEmail_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			try
			{
				// Builds a mailto: target from the displayed text; any exception from
				// Process.Start is swallowed, so a failed launch never surfaces as an error.
				System.Diagnostics.Process.Start("mailto:" + linkLabelEmail.Text);
			}
			catch{}
		}

		private void linkLabelWeb_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			try
			{
				System.Diagnostics.Process.Start("http://" + linkLabelWeb.Text);
			}
			catch{}
		}
		#endregion
    }
}
