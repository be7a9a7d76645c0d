/*
 * Runs a dialog that gathers key presses into an input buffer and, on Enter, looks up a purchase
 * order by that text and reports the result. Keys reaching the form, the status control or the
 * details control all go to one handler, so they all land in the same buffer. A found order that
 * is not NotApproved is shown through UpdateDetails. When the configuration's AlwaysClosePOOnScan
 * is set, that order is also handed to the details control to be received. Initialize must follow
 * construction to supply data access and configuration and to empty the buffer before any key is
 * handled.
 */
using System;
using System.Runtime.InteropServices;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;
using TormeVex;
using ZALDETIA.SchedulerNET.Properties;


namespace ZALDETIA.SchedulerNET.BarCoding
{
	public  class FormReceiveParts : System.Windows.Forms.Form
	{
		#region private members
		/// <summary>
		/// Built in the constructor rather than by the designer; it points the form's help request
		/// at one topic of the compiled help file named by the two constants below.
		/// </summary>
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Barcoding_Module/Scan_Purchased_Part_Received.htm";
		/// <summary>
		/// Characters gathered since the last Enter. Initialize sets it to empty, backspace drops
		/// its last character, and each handled Enter empties it whatever the lookup result.
		/// </summary>
		private string m_sInput;
		/// <summary>
		/// Set true by the Closing handler and read only by the Deactivate handler.
		/// </summary>
		private bool m_bClosing;
		private BaseDataAccess m_oDA;
		private SchedulerConfiguration m_oConfig;

		#endregion

		#region Public API


		public FormReceiveParts()
		{
			//
			// Required for Windows Form Designer support
			//

			InitializeComponent();
			hpHelpProvider = new HelpProvider();
			// WinForms draws the caption help button only when both the maximize and minimize
			// boxes are off, which InitializeComponent arranges.
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
		}


		/// <summary>
		/// Must run before any key is handled, since it supplies the data access used by the Enter
		/// lookup and starts the buffer empty; each call also adds another GrabFocus subscription.
		/// </summary>
		public void Initialize(BaseDataAccess oDA, SchedulerConfiguration config)
		{
			this.m_oDA = oDA;
			this.m_oConfig = config;
			specialOrderPartDetails1.Initialize(m_oDA, m_oConfig);
			m_sInput = string.Empty;
			m_bClosing = false;
			InitializeCustomEvents();
		}

        [DllImport("kernel32.dll", CallingConvention = CallingConvention.StdCall)]
        static extern bool Beep(int freq, int dur);

        #endregion

        #region Private methods

		private void InitializeCustomEvents()
		{
			specialOrderPartDetails1.HideShowDetails(false);
			// When the details control raises GrabFocus, focus returns to the status control so
			// further keys keep reaching the shared key handler.
			specialOrderPartDetails1.GrabFocus += new OnGrabFocusHandler(GrabFocus);
		}

	
		/// <summary>
		/// Shows the order in the details control and colours the scan status: red with an optional
		/// warning sound for a missing or Cancelled order, white for any other status.
		/// </summary>
		private void UpdateDetails(PurchaseOrderInfo po)
		{
		
			specialOrderPartDetails1.SetDetails(po);

			scanStatusControl1.UpdateInputLabel(m_sInput);
		
			if (po == null)
			{
				
				scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " not found.");
				scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);

				// The sound follows the ErrorBeep flag of the data access object's configuration,
				// not m_oConfig.
				if (m_oDA.SchedulerConfiguration.ErrorBeep == true)
				{
					Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
				}
			}
			else if (po.Status == PurchasedPartStatusEnum.Cancelled)
			{
				scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " was cancelled.");
				scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
				if (m_oDA.SchedulerConfiguration.ErrorBeep == true)
				{
					Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
				}
			}
			else
			{
				scanStatusControl1.UpdateScanStatusLabel("PO #" + m_sInput + " found.");
				scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
			}
		}

		#endregion

		#region Events
		private void GrabFocus()
		{
			scanStatusControl1.Focus();
		}

		/// <summary>
		/// Enter performs the lookup; any other key edits the buffer and only updates the status
		/// text.
		/// </summary>
		private void FormReceiveParts_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')
			{
                this.Cursor = Cursors.WaitCursor;

				// Cleared first so a NotApproved or missing order leaves no earlier order on
				// screen.
				specialOrderPartDetails1.SetDetails(null);

				PurchaseOrderInfo po = m_oDA.GetPurchaseOrder(SQLHelper.MakeSQLStatementSafeNoQuotes(m_sInput), true);

				if (po != null)
				{
					// A NotApproved order is reported on the form status line, not the scan status
					// line, and is neither shown nor received.
					if (po.Status == PurchasedPartStatusEnum.NotApproved)
					{
						scanStatusControl1.UpdateFormStatusLabel("PO is not approved and can not be received");
						scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
						if(m_oDA.SchedulerConfiguration.ErrorBeep == true)
						{
							Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
						}
						m_sInput = string.Empty;
					}
					else
					{
						UpdateDetails(po);
						// With AlwaysClosePOOnScan set, the details control's
						// ScanPurchaseOrderAsReceived runs in the same Enter press that found the
						// order.
						if (m_oDA.SchedulerConfiguration.AlwaysClosePOOnScan == true)
						{
							specialOrderPartDetails1.ScanPurchaseOrderAsReceived();
						}
					    m_sInput = string.Empty;
					}
					
				}
				else
				{	m_sInput = string.Empty;
					// Missing order: the scan status is blanked, the input label reset, and focus
					// returned to the status control for the next scan.
					scanStatusControl1.UpdateScanStatusLabel("");
					scanStatusControl1.UpdateInputLabel("Ready to entry");
					scanStatusControl1.Focus();
					if (m_oDA.SchedulerConfiguration.ErrorBeep == true)
					{
						Scanning.MessageBeep(ZALDETIA.SchedulerNET.Properties.Resources.Warning);
					}
				}
				this.Cursor = Cursors.Default;
			}
			else
			{
				// Control keys other than backspace are dropped. Example: keys 1, 2, 3, backspace,
				// 4 leave the buffer as 124; backspace on an empty buffer does nothing.
				if (char.IsControl(e.KeyChar))
				{
					if (e.KeyChar == '\b')
					{
						if (m_sInput.Length > 0)
						{
							m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
						}
					}
				}
				else
				{
					m_sInput = m_sInput + e.KeyChar;
				}
				scanStatusControl1.UpdateScanStatusLabel("Reading input...");
			}
		}

		/// <summary>
		/// Turns the form status red while the form is inactive; Activated sets it back to green.
		/// </summary>
		private void FormReceiveParts_Deactivate(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to enable");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.Red);
			if (m_bClosing)
			{
				return;
			}
		}

		private void FormReceiveParts_Activated(object sender, System.EventArgs e)
		{
			scanStatusControl1.UpdateFormStatusLabel("Ready to scan");
			scanStatusControl1.UpdateInputLabel("Ready to entry");
			scanStatusControl1.UpdateFormStatusPanelColor(Color.Green);
		}


		private void FormReceiveParts_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			m_bClosing = true;
		}


		#endregion

		#region Windows Form Designer generated code

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel2;
        private SpecialOrderPartDetails specialOrderPartDetails1;
        private ScanStatusControl scanStatusControl1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            if (disposing)
            { 
                if (components != null) 
                {
                    components.Dispose();
                }
            }
			base.Dispose (disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormReceiveParts));
			this.panel1 = new System.Windows.Forms.Panel();
            this.scanStatusControl1 = new ScanStatusControl();
			this.panel2 = new System.Windows.Forms.Panel();
			this.specialOrderPartDetails1 = new SpecialOrderPartDetails();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.scanStatusControl1);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel1.Location = new System.Drawing.Point(0, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(700, 84);
			this.panel1.TabIndex = 0;
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.Dock = DockStyle.Fill;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(700, 84);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 0;
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
			// 
			// panel2
			// 
			this.panel2.Controls.Add(this.specialOrderPartDetails1);
			this.panel2.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel2.Location = new System.Drawing.Point(0, 84);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(700, 418);
			this.panel2.TabIndex = 1;
			// 
			// specialOrderPartDetails1
			// 
			this.specialOrderPartDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.specialOrderPartDetails1.Location = new System.Drawing.Point(0, 0);
			this.specialOrderPartDetails1.Name = "specialOrderPartDetails1";
			this.specialOrderPartDetails1.Size = new System.Drawing.Size(700, 418);
			this.specialOrderPartDetails1.TabIndex = 0;
			this.specialOrderPartDetails1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
			// 
			// FormReceiveParts
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(700, 502);
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.panel1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormReceiveParts";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Scan Purchased Part Received";
			this.Activated += new System.EventHandler(this.FormReceiveParts_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormReceiveParts_Closing);
			this.Deactivate += new System.EventHandler(this.FormReceiveParts_Deactivate);
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormReceiveParts_KeyPress);
			this.panel1.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
