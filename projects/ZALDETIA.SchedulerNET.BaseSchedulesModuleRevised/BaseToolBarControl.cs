/*
 * Shows a docked tool strip of scheduling actions and passes each button click on to the host
 * screen through public events. The host must call Initialize after construction. Initialize can
 * first remove the XML and paperwork buttons. It then enables the XML, paperwork and barcoding
 * buttons according to the user's security rights, read through the data-access layer. Most
 * buttons start hidden, and the host shows or enables them through the Set methods. The host can
 * also append its own items to the same strip.
 */
using System;
using System.Windows.Forms;

using DataAccess = ZALDETIA.SchedulerNET.BaseDataAccess;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
	/// <summary>
	/// Host screens subscribe to its events and call Initialize and the Set methods. The control
	/// itself holds no schedule data.
	/// </summary>
	public class BaseToolBarControl : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Supplies the current user for security lookups. It stays null until Initialize is
		/// called, and while it is null the security flags keep their existing values.
		/// </summary>
		private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
		/// <summary>
		/// These flags stay false until a security lookup succeeds, so the XML, paperwork and
		/// barcoding buttons start out disabled.
		/// </summary>
		private bool m_bButtonXml = false;
		private bool m_bButtonReports = false;
		private bool m_bButtonBarcoding = false;

        public BaseToolBarControl()
        {
            //This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary>
        /// Set to true only by the server-refresh button, just before it raises RefreshClick.
        /// Nothing in this class sets it back to false.
        /// </summary>
        public bool RefreshFromServer { get; set; }

        #region Events
        /// <summary>
        /// Raised with no arguments by the paperwork button. ReportXmlButtonClick is raised the
        /// same way by the XML button.
        /// </summary>
        public event DisplayReportsEventHandler ReportButtonClick;
        public event ExportReportXmlEventHandler ReportXmlButtonClick;
		public event ModelEventHandler ModelButtonClick;
        public event System.EventHandler RefreshClick;
        public event System.EventHandler BarcodingClick;
        public event System.EventHandler ReleaseClick;
        public event System.EventHandler CompleteClick;
        public event System.EventHandler MoveUpClick;
        public event System.EventHandler MoveDownClick;
        /// <summary>
        /// Raised by the Machines button, always with SchedulesEngine as the source.
        /// </summary>
        public event RunMachinesEventHandler RunMachinesEvent;
        #endregion

        #region Methods
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject)
		{
			m_clsAppObject = ClsAppObject;
			SetUserSecurity();
		}

        /// <summary>
        /// A null param, or one with both flags false, skips straight to the plain Initialize.
        /// </summary>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseToolBarControlInitializeParameters param)
        {
            //if the client has the paramater object passed in and it doesnt have any of the values set, no need to go any further, initialize the base toolbar
            if (param != null)
            {
                // Matching buttons are removed from the strip, not hidden. Later calls to
                // SetXmlVisibility or SetReportsVisibility therefore cannot bring them back.
                if (param.HideXMLButton || param.HideReportsButton)
                {
                    //looping backwards to allow deletion from collection => iterating collection
                    for (int i = ToolStrip1.Items.Count - 1; i >= 0; --i)
                    {
                        // Walking down from the last index means each removal only shifts items
                        // already visited. For example, with 11 items, removing index 7 leaves
                        // indices 0 to 6 in place for the remaining steps.
                        ToolStripItem item = ToolStrip1.Items[i];
                        // Buttons are matched by their designer Name strings. If a button is
                        // renamed in the designer, it is silently no longer matched.
                        if (item.Name == "ToolStripButtonXml" && param.HideXMLButton)
                        {
                            ToolStrip1.Items.Remove(item);
                        }
                        else if (item.Name == "ToolStripButtonReports" && param.HideReportsButton)
                        {
                            ToolStrip1.Items.Remove(item);
                        }
                    }
                }
            }

            // Security is applied after any removal. Removed buttons still get their Enabled value
            // set through their fields, which has no visible effect.
            Initialize(ClsAppObject);
        }

        private void SetUserSecurity()
        {
            // Pushes the current flags before the lookup. On first initialization these are all
            // false, so the three buttons are disabled until rights are known.
            SetSecurityToControl();

            if (m_clsAppObject != null)
            {
                // Each right is looked up by its own key for the current user. The result decides
                // whether the matching button is enabled.
                m_bButtonXml = DataAccess.GetUserSecurity(m_clsAppObject.User, "MPSchXML");
                m_bButtonReports = DataAccess.GetUserSecurity(m_clsAppObject.User, "MPSchPaperWork");
				m_bButtonBarcoding = DataAccess.GetUserSecurity(m_clsAppObject.User, "MPSchBarCode");
			}

            SetSecurityToControl();
        }

        private void SetSecurityToControl()
        {
            ToolStripButtonXml.Enabled = m_bButtonXml;
            ToolStripButtonReports.Enabled = m_bButtonReports;
			ToolStripButtonBarcoding.Enabled = m_bButtonBarcoding;
		}

        /// <summary>
        /// Visibility is independent of the Enabled state set by security, so a shown button can
        /// still be disabled.
        /// </summary>
        public void SetXmlVisibility(bool Visible)
        {
            ToolStripButtonXml.Visible = Visible;
        }

        public void SetReportsVisibility(bool Visible)
        {
            ToolStripButtonReports.Visible = Visible;
        }

        /// <summary>
        /// Release, Complete, Move Up, Move Down, Machines and Server Refresh all start hidden in
        /// the designer. They appear only when the host calls these methods.
        /// </summary>
        public void SetReleaseVisibility(bool Visible)
        {
            btnRelease.Visible = Visible;
        }

        public void SetReleaseEnabled(bool Enabled)
        {
            btnRelease.Enabled = Enabled;
        }

        public void SetCompleteVisibility(bool Visible)
        {
            btnComplete.Visible = Visible;
        }

        public void SetCompleteEnabled(bool Enabled)
        {
            btnComplete.Enabled = Enabled;
        }

        public void SetServerRefreshVisibility(bool Visible)
        {
            toolStripButtonServerRefresh.Visible = Visible;
        }

        public void SetMoveUpVisibility(bool Visible)
        {
            btnUp.Visible = Visible;
        }

        public void SetMoveDownVisibility(bool Visible)
        {
            btnDown.Visible = Visible;
        }

        public void SetMachinesVisibility(bool Visible)
        {
            tsbtnMachines.Visible = Visible;
        }
        #endregion

        #region Windows Form Designer generated code
        /// <summary>
        /// Disposes the designer component container only when called with disposing true, then
        /// defers to the base control.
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
		/// The order in which these buttons are passed to AddRange in InitializeComponent sets
		/// their left-to-right order on the strip.
		/// </summary>
		private System.Windows.Forms.ToolStrip ToolStrip1;
		private System.Windows.Forms.ToolStripButton ToolStripButtonXml;
		private System.Windows.Forms.ToolStripButton ToolStripButtonReports;
		private System.ComponentModel.IContainer components;

        private System.Windows.Forms.ToolStripButton ToolStripButtonModel;
		private System.Windows.Forms.ToolStripButton ToolStripButtonRefresh;
		private System.Windows.Forms.ToolStripButton ToolStripButtonBarcoding;
		private System.Windows.Forms.ToolStripButton btnRelease;
        private System.Windows.Forms.ToolStripButton btnComplete;
        private System.Windows.Forms.ToolStripButton btnUp;
        private System.Windows.Forms.ToolStripButton btnDown;
        private ToolStripButton tsbtnMachines;
        private ToolStripButton toolStripButtonServerRefresh;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.  
        //Do not modify it using the code editor.
        private void InitializeComponent()
		{
            this.ToolStrip1 = new System.Windows.Forms.ToolStrip();
            this.btnRelease = new System.Windows.Forms.ToolStripButton();
            this.btnComplete = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonRefresh = new System.Windows.Forms.ToolStripButton();
            this.btnUp = new System.Windows.Forms.ToolStripButton();
            this.btnDown = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonReports = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonXml = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonModel = new System.Windows.Forms.ToolStripButton();
            this.ToolStripButtonBarcoding = new System.Windows.Forms.ToolStripButton();
            this.tsbtnMachines = new System.Windows.Forms.ToolStripButton();
            this.toolStripButtonServerRefresh = new System.Windows.Forms.ToolStripButton();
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
            this.toolStripButtonServerRefresh,
            this.btnUp,
            this.btnDown,
            this.ToolStripButtonReports,
            this.ToolStripButtonXml,
            this.ToolStripButtonModel,
            this.ToolStripButtonBarcoding,
            this.tsbtnMachines});
            this.ToolStrip1.Location = new System.Drawing.Point(0, 0);
            this.ToolStrip1.Name = "ToolStrip1";
            this.ToolStrip1.Size = new System.Drawing.Size(548, 27);
            this.ToolStrip1.TabIndex = 16;
            // 
            // btnRelease
            // 
            this.btnRelease.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPMachines;
            this.btnRelease.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnRelease.Name = "btnRelease";
            this.btnRelease.Size = new System.Drawing.Size(66, 24);
            this.btnRelease.Text = "Release";
            this.btnRelease.Visible = false;
            this.btnRelease.Click += new System.EventHandler(this.btnRelease_Click);
            // 
            // btnComplete
            // 
            this.btnComplete.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPurchasing;
            this.btnComplete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnComplete.Name = "btnComplete";
            this.btnComplete.Size = new System.Drawing.Size(79, 24);
            this.btnComplete.Text = "Complete";
            this.btnComplete.Visible = false;
            this.btnComplete.Click += new System.EventHandler(this.btnComplete_Click);
            // 
            // ToolStripButtonRefresh
            // 
            this.ToolStripButtonRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            this.ToolStripButtonRefresh.Name = "ToolStripButtonRefresh";
            this.ToolStripButtonRefresh.Size = new System.Drawing.Size(66, 24);
            this.ToolStripButtonRefresh.Text = "Refresh";
            this.ToolStripButtonRefresh.ToolTipText = "Refresh Current View";
            this.ToolStripButtonRefresh.Click += new System.EventHandler(this.ToolStripButtonRefresh_Click);
            // 
            // btnUp
            // 
            this.btnUp.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPArrowUp;
            this.btnUp.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnUp.Name = "btnUp";
            this.btnUp.Size = new System.Drawing.Size(75, 24);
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
            this.btnDown.Size = new System.Drawing.Size(91, 24);
            this.btnDown.Text = "Move Down";
            this.btnDown.ToolTipText = "Move the selected row down one row";
            this.btnDown.Visible = false;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // ToolStripButtonReports
            // 
            this.ToolStripButtonReports.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPaperwork;
            this.ToolStripButtonReports.Name = "ToolStripButtonReports";
            this.ToolStripButtonReports.Size = new System.Drawing.Size(83, 20);
            this.ToolStripButtonReports.Text = "Paperwork";
            this.ToolStripButtonReports.ToolTipText = "Generate shop paperwork";
            this.ToolStripButtonReports.Click += new System.EventHandler(this.ToolStripButtonReports_Click);
            // 
            // ToolStripButtonXml
            // 
            this.ToolStripButtonXml.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPExportData;
            this.ToolStripButtonXml.Name = "ToolStripButtonXml";
            this.ToolStripButtonXml.Size = new System.Drawing.Size(63, 20);
            this.ToolStripButtonXml.Text = "  XML  ";
            this.ToolStripButtonXml.ToolTipText = "Generate XML data source";
            this.ToolStripButtonXml.Click += new System.EventHandler(this.ToolStripButtonXml_Click);
            // 
            // ToolStripButtonModel
            // 
            this.ToolStripButtonModel.Name = "ToolStripButtonModel";
            this.ToolStripButtonModel.Size = new System.Drawing.Size(45, 19);
            this.ToolStripButtonModel.Text = "Model";
            this.ToolStripButtonModel.Visible = false;
            this.ToolStripButtonModel.Click += new System.EventHandler(this.ToolStripButtonModel_Click);
            // 
            // ToolStripButtonBarcoding
            // 
            this.ToolStripButtonBarcoding.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPScanner;
            this.ToolStripButtonBarcoding.Name = "ToolStripButtonBarcoding";
            this.ToolStripButtonBarcoding.Size = new System.Drawing.Size(81, 20);
            this.ToolStripButtonBarcoding.Text = "Barcoding";
            this.ToolStripButtonBarcoding.Visible = false;
            this.ToolStripButtonBarcoding.Click += new System.EventHandler(this.ToolStripButtonBarcoding_Click);
            // 
            // tsbtnMachines
            // 
            this.tsbtnMachines.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPMachines;
            this.tsbtnMachines.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnMachines.Name = "tsbtnMachines";
            this.tsbtnMachines.Size = new System.Drawing.Size(78, 20);
            this.tsbtnMachines.Text = "Machines";
            this.tsbtnMachines.ToolTipText = "Run machine integrations";
            this.tsbtnMachines.Visible = false;
            this.tsbtnMachines.Click += new System.EventHandler(this.tsbtnMachines_Click);
            // 
            // toolStripButtonServerRefresh
            // 
            this.toolStripButtonServerRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            this.toolStripButtonServerRefresh.Name = "toolStripButtonServerRefresh";
            this.toolStripButtonServerRefresh.Size = new System.Drawing.Size(132, 24);
            this.toolStripButtonServerRefresh.Text = "Refresh From Server";
            this.toolStripButtonServerRefresh.ToolTipText = "Refresh Current View from the server";
            this.toolStripButtonServerRefresh.Visible = false;
            this.toolStripButtonServerRefresh.Click += new System.EventHandler(this.toolStripButtonServerRefresh_Click);
            // 
            // BaseToolBarControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.ToolStrip1);
            this.Name = "BaseToolBarControl";
            this.Size = new System.Drawing.Size(548, 27);
            this.ToolStrip1.ResumeLayout(false);
            this.ToolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}
		#endregion

		#region Event Handlers
		/// <summary>
		/// The XML and paperwork events use parameterless delegates, so their handlers receive no
		/// sender. Nothing is raised when there is no subscriber.
		/// </summary>
		private void ToolStripButtonXml_Click(object sender, System.EventArgs e)
		{
			if (ReportXmlButtonClick != null) ReportXmlButtonClick();
		}

		private void ToolStripButtonReports_Click(object sender, System.EventArgs e)
		{
			if (ReportButtonClick != null) ReportButtonClick();
		}

		private void ToolStripButtonModel_Click(object sender, System.EventArgs e)
		{
			ModelButtonClick();
		}

		private void ToolStripButtonRefresh_Click(object sender, System.EventArgs e)
		{
			if (RefreshClick != null) RefreshClick(sender, e);
		}

		/// <summary>
		/// Forwards the clicked button as sender, so subscribers see the tool strip button rather
		/// than this control.
		/// </summary>
		private void ToolStripButtonBarcoding_Click(object sender, System.EventArgs e)
		{
			BarcodingClick(sender, e);
        }

        private void btnComplete_Click(object sender, System.EventArgs e)
        {
            CompleteClick(sender, e);
        }

        private void btnRelease_Click(object sender, System.EventArgs e)
        {
            ReleaseClick(sender, e);
        }

        private void btnUp_Click(object sender, EventArgs e)
        {
            MoveUpClick(sender, e);
        }

        private void btnDown_Click(object sender, EventArgs e)
        {
            MoveDownClick(sender, e);
        }

        #endregion

        /// <summary>
        /// Items are appended after the designer buttons, so they appear at the right end of the
        /// strip.
        /// </summary>
        public void AddItem(ToolStripItem item)
        {
            ToolStrip1.Items.Add(item);
        }

        public void AddItems(ToolStripItem[] items)
        {
            ToolStrip1.Items.AddRange(items);
        }

        /// <summary>
        /// Does nothing when no subscriber is attached.
        /// </summary>
        private void tsbtnMachines_Click(object sender, EventArgs e)
        {
            if (RunMachinesEvent != null)
            {
                RunMachinesEvent(ScheduleControlSource.SchedulesEngine);
            }
        }

        private void toolStripButtonServerRefresh_Click(object sender, EventArgs e)
        {
            // Set before the event is raised so that RefreshClick subscribers read true during
            // this click.
            RefreshFromServer = true;
            RefreshClick(sender, e);
        }
    }//end of class

    /// <summary>
    /// Passed to the second Initialize overload. Both flags default to false, which removes
    /// nothing.
    /// </summary>
    public class BaseToolBarControlInitializeParameters
    {
        public bool HideReportsButton { get; set; }
        public bool HideXMLButton { get; set; }
    }
}//end of namespace
