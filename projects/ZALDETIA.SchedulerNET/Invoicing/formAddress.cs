/*
 * Shows one address read-only in a fixed-size dialog: the caption, a group title, a name, four
 * address lines, phone and fax, each in its own label inside one group box. The designer code lays
 * out the labels with placeholder texts, the constructor attaches context help, and Initialize
 * then replaces every placeholder text.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.Invoicing
{
	/// <summary>
	/// Summary description for formAddress.
	/// </summary>
	public class formAddress : System.Windows.Forms.Form
	{
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm"; 
		private const string HELP_FILE_TOPIC = "CalnoVio/Intro_to_CalnoVio/Introduction_to_CalnoVio.htm"; 
		private System.Windows.Forms.Label lblAddress4;
		private System.Windows.Forms.Label lblFax;
		private System.Windows.Forms.Label lblPhone;
		private System.Windows.Forms.Label lblAddress3;
		private System.Windows.Forms.GroupBox gbAddress;
		private System.Windows.Forms.Label lblAddress2;
		private System.Windows.Forms.Label lblAddress1;
		private System.Windows.Forms.Label lblName;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public formAddress()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			hpHelpProvider = new HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			// With HelpNavigator.Topic the keyword is taken as a page path inside the help file,
			// so F1 or the title-bar help button opens that page.
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);

		}
		public void Initialize(string FormName, string GroupName,string AddressName,string Address1,string Address2,string Address3,string Address4,string Phone,string Fax)
		{
			// Only an exactly empty string falls back to the default caption; null is not equal to
			// "" and is passed through as the text.
			if(FormName == "")
			{
				this.Text = "Address";
			}
			else
			{
				this.Text = FormName;
			}
			if(GroupName == "")
			{
				gbAddress.Text = "Address:";
			}
			else
			{
				gbAddress.Text = GroupName;
			}
			// These values are set without checks; an empty value blanks its label but keeps its
			// fixed slot, so the other lines do not move.
			lblName.Text = AddressName;
			lblAddress1.Text = Address1;
			lblAddress2.Text = Address2;
			lblAddress3.Text = Address3;
			lblAddress4.Text = Address4;
			lblPhone.Text = Phone;
			lblFax.Text = Fax;
		}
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(formAddress));
			this.lblAddress4 = new System.Windows.Forms.Label();
			this.lblFax = new System.Windows.Forms.Label();
			this.lblPhone = new System.Windows.Forms.Label();
			this.lblAddress3 = new System.Windows.Forms.Label();
			this.gbAddress = new System.Windows.Forms.GroupBox();
			this.lblAddress2 = new System.Windows.Forms.Label();
			this.lblAddress1 = new System.Windows.Forms.Label();
			this.lblName = new System.Windows.Forms.Label();
			this.gbAddress.SuspendLayout();
			this.SuspendLayout();
			// 
			// lblAddress4
			// 
			this.lblAddress4.Location = new System.Drawing.Point(16, 120);
			this.lblAddress4.Name = "lblAddress4";
			this.lblAddress4.Size = new System.Drawing.Size(248, 23);
			this.lblAddress4.TabIndex = 4;
			this.lblAddress4.Text = "Address4";
			// 
			// lblFax
			// 
			this.lblFax.Location = new System.Drawing.Point(16, 168);
			this.lblFax.Name = "lblFax";
			this.lblFax.Size = new System.Drawing.Size(248, 23);
			this.lblFax.TabIndex = 6;
			this.lblFax.Text = "Fax";
			// 
			// lblPhone
			// 
			this.lblPhone.Location = new System.Drawing.Point(16, 144);
			this.lblPhone.Name = "lblPhone";
			this.lblPhone.Size = new System.Drawing.Size(248, 23);
			this.lblPhone.TabIndex = 5;
			this.lblPhone.Text = "Phone";
			// 
			// lblAddress3
			// 
			this.lblAddress3.Location = new System.Drawing.Point(16, 96);
			this.lblAddress3.Name = "lblAddress3";
			this.lblAddress3.Size = new System.Drawing.Size(248, 23);
			this.lblAddress3.TabIndex = 3;
			this.lblAddress3.Text = "Address3";
			// 
			// gbAddress
			// 
			this.gbAddress.Controls.Add(this.lblAddress4);
			this.gbAddress.Controls.Add(this.lblFax);
			this.gbAddress.Controls.Add(this.lblPhone);
			this.gbAddress.Controls.Add(this.lblAddress3);
			this.gbAddress.Controls.Add(this.lblAddress2);
			this.gbAddress.Controls.Add(this.lblAddress1);
			this.gbAddress.Controls.Add(this.lblName);
			this.gbAddress.Location = new System.Drawing.Point(10, 15);
			this.gbAddress.Name = "gbAddress";
			this.gbAddress.Size = new System.Drawing.Size(272, 200);
			this.gbAddress.TabIndex = 0;
			this.gbAddress.TabStop = false;
			this.gbAddress.Text = "Address";
			// 
			// lblAddress2
			// 
			this.lblAddress2.Location = new System.Drawing.Point(16, 72);
			this.lblAddress2.Name = "lblAddress2";
			this.lblAddress2.Size = new System.Drawing.Size(248, 23);
			this.lblAddress2.TabIndex = 2;
			this.lblAddress2.Text = "Address2";
			// 
			// lblAddress1
			// 
			this.lblAddress1.Location = new System.Drawing.Point(16, 48);
			this.lblAddress1.Name = "lblAddress1";
			this.lblAddress1.Size = new System.Drawing.Size(248, 23);
			this.lblAddress1.TabIndex = 1;
			this.lblAddress1.Text = "Address1";
			// 
			// lblName
			// 
			this.lblName.Location = new System.Drawing.Point(16, 24);
			this.lblName.Name = "lblName";
			this.lblName.Size = new System.Drawing.Size(248, 23);
			this.lblName.TabIndex = 0;
			this.lblName.Text = "Name";
			// 
			// formAddress
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(292, 221);
			this.Controls.Add(this.gbAddress);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "formAddress";
			this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
			this.Text = "Address";
			this.gbAddress.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
	}
}
