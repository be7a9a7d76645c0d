/*
 * Provides a docked tool strip for schedule screens that raises its button clicks as events for
 * the hosting screen and enables three of the buttons from user security. The host calls
 * Initialize with an application object. SetUserSecurity then looks up three security keys for
 * that object's User through BaseDataAccess and stores each answer in a boolean field.
 * SetSecurityToControl copies those fields onto the Enabled state of the XML, Paperwork and
 * Barcoding buttons. Public setters and the AddItem wrappers let the host show, hide, enable or
 * extend the strip, and each private Click handler raises the matching event.
 */
using ZALDETIA.ApplicationObject;

using System;
using System.Drawing;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	public class BaseToolBarControl : System.Windows.Forms.UserControl
	{

		#region Constructors

		public BaseToolBarControl() : base()
		{

			//This call is required by the Windows.Forms Form Designer.
			InitializeComponent();
			
		}
        #endregion
        #region Support Routines

        /// <summary>
        /// Until this runs, the XML, Paperwork and Barcoding buttons keep the designer default of
        /// enabled; afterwards their state follows the security lookups.
        /// </summary>
        public void Initialize(clsApplicationObject ClsAppObject)
        {
            m_clsAppObject = ClsAppObject;
            SetUserSecurity();
        }

        private void SetUserSecurity()
        {
            // Applies the flags as they stand before any lookup, so on a first call all three
            // buttons are disabled because the fields start false.
            this.SetSecurityToControl();

            // With a null application object no lookup is made and the buttons stay as the first
            // call left them.
            if (m_clsAppObject != null)
            {
                m_bButtonXml = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                        "MPSchXML");

                m_bButtonReports = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                        "MPSchPaperWork");

                m_bButtonBarcoding = BaseDataAccess.GetUserSecurity(m_clsAppObject.User,
                        "MPSchBarCode");
            }
            // Applies the looked-up results, enabling only the buttons whose key returned true.
            this.SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            ToolStripButtonXml.Enabled = m_bButtonXml;
            ToolStripButtonReports.Enabled = m_bButtonReports;
            ToolStripButtonBarcoding.Enabled = m_bButtonBarcoding;
        }
        #endregion

        #region Events
        #region Delegate Handlers

        /// <summary>
        /// Each event is raised from its button's Click handler; the first three use their own
        /// delegate types and are raised with no arguments, while the others pass on the button's
        /// sender and EventArgs.
        /// </summary>
        public event DisplayReportsEventHandler ReportButtonClick;
        public event ExportReportXmlEventHandler ReportXmlButtonClick;
        public event ModelEventHandler ModelButtonClick;
        public event EventHandler RefreshClick;
        public event EventHandler BarcodingClick;
        public event EventHandler ReleaseClick;
        public event EventHandler CompleteClick;
        public event EventHandler MoveUpClick;
        public event EventHandler MoveDownClick;

        #endregion
        #region Overridable Events

        public void SetXmlVisibility(bool Visible)
        {
            ToolStripButtonXml.Visible = Visible;
        }
        public void SetReportsVisibility(bool Visible)
        {
            ToolStripButtonReports.Visible = Visible;
        }

        /// <summary>
        /// Release, Complete, Move Up and Move Down start hidden in InitializeComponent, so a host
        /// that wants them must call these setters.
        /// </summary>
        public void SetReleaseVisibility(bool Visible)
        {
            this.btnRelease.Visible = Visible;
        }

        public void SetReleaseEnabled(bool Enabled)
        {
            this.btnRelease.Enabled = Enabled;
        }

        public void SetCompleteVisibility(bool Visible)
        {
            this.btnComplete.Visible = Visible;
        }

        public void SetCompleteEnabled(bool Enabled)
        {
            this.btnComplete.Enabled = Enabled;
        }

        public void SetMoveUpVisibility(bool Visible)
        {
            this.btnUp.Visible = Visible;
        }
        public void SetMoveDownVisibility(bool Visible)
        {
            this.btnDown.Visible = Visible;
        }
        #endregion

        #endregion

        #region Windows Form Designer generated code

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
		{
			// Only the designer's component container is disposed here; the tool strip goes away
			// with the control's Controls collection in base.Dispose.
			if( disposing )
				if (components != null)
					components.Dispose();
			base.Dispose( disposing );
		}

		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
        {
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.ToolStripButtonXml = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonReports = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonModel = new System.Windows.Forms.ToolStripButton();
            this.btnRelease = new System.Windows.Forms.ToolStripButton();
            this.btnComplete = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonRefresh = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonBarcoding = new System.Windows.Forms.ToolStripButton();
            this.btnUp = new System.Windows.Forms.ToolStripButton();
            this.btnDown = new System.Windows.Forms.ToolStripButton();
            this.ToolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // ToolStrip1
            // 
            this.ToolStrip1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.ToolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.ToolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnRelease,
            this.btnComplete,
            this.ToolStripButtonRefresh,
            this.btnUp,
            this.btnDown,
            this.ToolStripButtonReports,
            this.ToolStripButtonXml,
            this.ToolStripButtonModel,
            this.ToolStripButtonBarcoding});
            this.ToolStrip1.Location = new System.Drawing.Point(0, 0);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(548, 27);
            this.ToolStrip1.TabIndex = 16;
            // 
            // ToolStripButtonXml
            // 
            this.ToolStripButtonXml.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPExportData;
            this.ToolStripButtonXml.Name = "ToolStripButtonXml";
            this.ToolStripButtonXml.Size = new System.Drawing.Size(58, 24);
            this.ToolStripButtonXml.Text = "  XML  ";
            this.ToolStripButtonXml.ToolTipText = "Generate XML data source";
            this.ToolStripButtonXml.Click += new System.EventHandler(this.ToolStripButtonXml_Click);
            // 
            // ToolStripButtonReports
            // 
            this.ToolStripButtonReports.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPaperwork;
            this.ToolStripButtonReports.Name = "ToolStripButtonReports";
            this.ToolStripButtonReports.Size = new System.Drawing.Size(78, 24);
            this.ToolStripButtonReports.Text = "Paperwork";
            this.ToolStripButtonReports.ToolTipText = "Generate shop paperwork";
            this.ToolStripButtonReports.Click += new System.EventHandler(this.ToolStripButtonReports_Click);
            // 
            // ToolStripButtonModel
            // 
            this.ToolStripButtonModel.Name = "ToolStripButtonModel";
            this.ToolStripButtonModel.Size = new System.Drawing.Size(39, 24);
            this.ToolStripButtonModel.Text = "Model";
            this.ToolStripButtonModel.Visible = false;
            this.ToolStripButtonModel.Click += new System.EventHandler(this.ToolStripButtonModel_Click);
            // 
            // btnRelease
            // 
            this.btnRelease.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPMachines;
            this.btnRelease.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRelease.Name = "btnRelease";
            this.btnRelease.Size = new System.Drawing.Size(65, 24);
            this.btnRelease.Text = "Release";
            this.btnRelease.Visible = false;
            this.btnRelease.Click += new System.EventHandler(this.btnRelease_Click);
            // 
            // btnComplete
            // 
            this.btnComplete.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPurchasing;
            this.btnComplete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnComplete.Name = "btnComplete";
            this.btnComplete.Size = new System.Drawing.Size(72, 24);
            this.btnComplete.Text = "Complete";
            this.btnComplete.Visible = false;
            this.btnComplete.Click += new System.EventHandler(this.btnComplete_Click);
            // 
            // ToolStripButtonRefresh
            // 
            this.ToolStripButtonRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            this.ToolStripButtonRefresh.Name = "ToolStripButtonRefresh";
            this.ToolStripButtonRefresh.Size = new System.Drawing.Size(65, 24);
            this.ToolStripButtonRefresh.Text = "Refresh";
            this.ToolStripButtonRefresh.ToolTipText = "Refresh Current View";
            this.ToolStripButtonRefresh.Click += new System.EventHandler(this.ToolStripButtonRefresh_Click);
            // 
            // ToolStripButtonBarcoding
            // 
            this.ToolStripButtonBarcoding.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPScanner;
            this.ToolStripButtonBarcoding.Name = "ToolStripButtonBarcoding";
            this.ToolStripButtonBarcoding.Size = new System.Drawing.Size(74, 20);
            this.ToolStripButtonBarcoding.Text = "Barcoding";
            this.ToolStripButtonBarcoding.Visible = false;
            this.ToolStripButtonBarcoding.Click += new System.EventHandler(this.ToolStripButtonBarcoding_Click);
            // 
            // btnUp
            // 
            this.btnUp.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPArrowUp;
            this.btnUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(69, 24);
            this.btnUp.Text = "Move Up";
            this.btnUp.ToolTipText = "Move the selected row up one row";
            this.btnUp.Visible = false;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnDown
            // 
            this.btnDown.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPArrowDown;
            this.btnDown.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnDown.Name = "btnDown";
            this.btnDown.Size = new System.Drawing.Size(83, 24);
            this.btnDown.Text = "Move Down";
            this.btnDown.ToolTipText = "Move the selected row down one row";
            this.btnDown.Visible = false;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // BaseToolBarControl
            // 
            this.Controls.Add(this.ToolStrip1);
            this.Name = "BaseToolBarControl";
            this.Size = new System.Drawing.Size(548, 27);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion Windows Form Designer generated code

        /// <summary>
        /// Raised with no arguments, as its delegate type is called here.
        /// </summary>
        private void ToolStripButtonXml_Click(object sender, EventArgs e)
		{
			ReportXmlButtonClick();
		}

		private void ToolStripButtonReports_Click(object sender, EventArgs e)
		{
			ReportButtonClick();
		}

		private void ToolStripButtonModel_Click(object sender, EventArgs e)
		{
			ModelButtonClick();
		}
		/// <summary>
		/// Forwards the Refresh button itself as sender, so the host sees the ToolStripButton
		/// rather than this control.
		/// </summary>
		private void ToolStripButtonRefresh_Click(object sender, EventArgs e)
		{
			RefreshClick(sender, e);
		}

		private void ToolStripButtonBarcoding_Click(object sender, EventArgs e)
		{
			this.BarcodingClick(sender, e);
		}

		private void btnComplete_Click(object sender, EventArgs e)
		{
			this.CompleteClick(sender, e);
		}

		private void btnRelease_Click(object sender, EventArgs e)
		{
			this.ReleaseClick(sender, e);
		}

		private void btnUp_Click(object sender, EventArgs e)
		{
			this.MoveUpClick(sender, e);
		}

		private void btnDown_Click(object sender, EventArgs e)
		{
			this.MoveDownClick(sender, e);
		}

		#region Wrappers

		/// <summary>
		/// Added items go after the nine built-in buttons, so they appear at the end of the strip.
		/// </summary>
		public void AddItem(System.Windows.Forms.ToolStripItem item)
		{
			this.ToolStrip1.Items.Add(item);
		}
		public void AddItems(System.Windows.Forms.ToolStripItem[] items)
		{
			this.ToolStrip1.Items.AddRange(items);
		}
		#endregion
		#region Object Variables

		/// <summary>
		/// Set only by SetUserSecurity; each stays false unless its security lookup returns true.
		/// </summary>
		private bool m_bButtonXml;
		private bool m_bButtonReports;
		private bool m_bButtonBarcoding;
		/// <summary>
		/// Kept so SetUserSecurity can pass its User to each security lookup.
		/// </summary>
		private clsApplicationObject m_clsAppObject;

		#endregion
		private System.Windows.Forms.ToolStrip ToolStrip1;
		private System.Windows.Forms.ToolStripButton ToolStripButtonXml;
		private System.Windows.Forms.ToolStripButton ToolStripButtonReports;
		private System.Windows.Forms.ToolStripButton ToolStripButtonModel;
		private System.Windows.Forms.ToolStripButton ToolStripButtonRefresh;
		private System.Windows.Forms.ToolStripButton ToolStripButtonBarcoding;
		private System.Windows.Forms.ToolStripButton btnRelease;
		private System.Windows.Forms.ToolStripButton btnComplete;
		private System.Windows.Forms.ToolStripButton btnUp;
		private System.Windows.Forms.ToolStripButton btnDown;
		private System.ComponentModel.IContainer components;
	}
}
