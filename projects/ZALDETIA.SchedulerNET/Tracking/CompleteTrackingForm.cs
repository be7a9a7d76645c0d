/*
 * Hosts one tracking control docked to fill the window and passes search and selection calls
 * straight through to it. Initialize hands the form the data access, configuration, icon and
 * application object, and forwards three of them to the control. The form also wires context help
 * to a topic, runs a search when Enter is pressed, puts focus in the search box on each
 * activation, and tracks whether the window was last maximized.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.Tracking
{
	public class CompleteTrackingForm : System.Windows.Forms.Form
	{
		private System.Windows.Forms.HelpProvider hpHelpProvider;
		/// <summary>
		/// The help file and topic are used with HelpNavigator.Topic, so the help button opens this
		/// page directly.
		/// </summary>
		private const string HELP_FILE_NAME = "CalnoVio.chm";
		private const string HELP_FILE_TOPIC = "CalnoVio/Order_Tracking/Order_Tracking_Activity.htm";

		private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oSchedulerConfig;
		/// <summary>
		/// Changed only for Maximized or Normal states, so minimizing keeps the state from before
		/// the window was minimized.
		/// </summary>
		private bool m_wasMaximized = false;

		private BaseTrackingControl baseTrackingControl1;
        private System.ComponentModel.Container components = null;

		public CompleteTrackingForm()
		{
			InitializeComponent();

			// create the help provider and set the help file to be CalnoVio.chm
			this.hpHelpProvider = new System.Windows.Forms.HelpProvider();
			this.HelpButton = true;
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this, true);
		}

		public void SelectTrackingDisplay(int intSearchOptions, string sSearchString)
		{
			baseTrackingControl1.SelectTrackingDisplay(intSearchOptions, sSearchString);
		}

		/// <summary>
		/// The item can be found either by part code and sequence number, or by line item ID in the
		/// overload below.
		/// </summary>
		public void SelectHighlightedItemonListView(string sPartCode, int sPartSequenceNumber)
		{
			baseTrackingControl1.SelectHighlightedItemonListView(sPartCode, sPartSequenceNumber);
		}

		public void SelectHighlightedItemonListView(Guid LineItemID)
		{
			baseTrackingControl1.SelectHighlightedItemonListView(LineItemID);
		}

		protected override void Dispose(bool disposing)
		{
			if(disposing)
			{
				if (components != null) 
				{
					components.Dispose();
				}

			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.baseTrackingControl1 = new BaseTrackingControl();
			this.SuspendLayout();
			// 
			// baseTrackingControl1
			// 
			this.baseTrackingControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.baseTrackingControl1.Location = new System.Drawing.Point(0, 0);
			this.baseTrackingControl1.Name = "baseTrackingControl1";
			this.baseTrackingControl1.Size = new System.Drawing.Size(977, 641);
			this.baseTrackingControl1.TabIndex = 1;
			// 
			// CompleteTrackingForm
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(977, 641);
			this.Controls.Add(this.baseTrackingControl1);
			this.KeyPreview = true;
			this.MinimumSize = new System.Drawing.Size(985, 675);
			this.Name = "CompleteTrackingForm";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Tracking";
			this.Activated += new System.EventHandler(this.CompleteTrackingForm_Activated);
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.CompleteTrackingForm_KeyPress);
			this.Resize += new System.EventHandler(this.CompleteTrackingForm_Resize);
			this.ResumeLayout(false);

		}
		#endregion

		public void Initialize(BaseDataAccess da, SchedulerConfiguration config, Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = da;
			m_oSchedulerConfig = config;
			this.Icon = icon;

			// The control gets the same data access, configuration and application object
			// references the form stores.
			baseTrackingControl1.Initialize(m_oDataAccess, m_oSchedulerConfig, m_clsAppObject);
		}

		private void CompleteTrackingForm_Activated(object sender, System.EventArgs e)
		{
			// Activated fires every time the form regains focus, so focus returns to the search
			// box each time.
			baseTrackingControl1.trackingSearchControl1.SetInitialFocus();
		}

		private void CompleteTrackingForm_Resize(object sender, System.EventArgs e)
		{
			if (this.WindowState == FormWindowState.Maximized)
			{
				m_wasMaximized = true;
			}
			else if (this.WindowState == FormWindowState.Normal)
			{
				m_wasMaximized = false;
			}

		}

		public bool WasMaximized
		{
			get
			{
				return m_wasMaximized;
			}
		}

		private void CompleteTrackingForm_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// KeyPreview is set in InitializeComponent, so the form sees Enter before child
			// controls. Handled stops further processing of the key.
			if (e.KeyChar == '\r')
			{
				baseTrackingControl1.trackingSearchControl1.DoSearch();
				e.Handled = true;
			}
		}

	}
}
