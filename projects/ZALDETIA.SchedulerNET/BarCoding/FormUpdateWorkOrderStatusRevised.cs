/*
 * Runs a barcode scanning window that collects keystrokes into a buffer until Enter, splits the
 * buffer into tokens on the configured delimiter, and acts on the first token. A prefixed token
 * can first pick a sub-location. The code is then completed as a work order, sales order or
 * assembly sequence, or only has its location changed. In label mode, PrintReport then loads a
 * report view for the code and prints it. FormFromStatus must be set and Initialize called before
 * any scan. The key handler, the option handlers and PrintReport share the input buffer, the scan
 * session ID, the two report caches and the filtered report binding source, and closing the window
 * releases the session.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Data;
using System.Text;
using System.IO;

using ZALDETIA.ApplicationObject;
using TormeVex.Scheduling;
using ZALDETIA.View;
using ZALDETIA.SchedulerNET.Properties;


namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// Scanning window that runs in one of two modes chosen by FormFromStatus: completing work
    /// orders, or scanning to print labels. FormFromStatus must be set before Initialize, which
    /// reads it to lay out the controls.
    /// </summary>
    public class FormUpdateWorkOrderStatusRevised : Form
	{
		/// <summary>
		/// Created in the constructor rather than by the designer. It ties the caption help button
		/// and F1 to one topic in the compiled help file.
		/// </summary>
		private HelpProvider hpHelpProvider;
        const string HELP_FILE_NAME = "CalnoVio.chm";
        const string HELP_FILE_TOPIC = @"CalnoVio/Barcoding_Module/Scan_Print_Label_Form.htm";
		/// <summary>
		/// Zero means no assembly scan session is open. The first assembly completion scan takes a
		/// real ID, and the Closing handler releases it.
		/// </summary>
		private int m_iLockId;
        /// <summary>
        /// Holds the view that PrintReport loads for the current report. It is replaced on every
        /// print.
        /// </summary>
        private IView m_oIView;
		private FormFrom	m_FormFromStatus;
		/// <summary>
		/// Keystroke buffer for the scan in progress. Printable characters are appended and
		/// backspace trims one. Every Enter empties it, whatever the scan's outcome.
		/// </summary>
		private string		m_sInput;
        private clsApplicationObject m_oClsApplicationObject;
        /// <summary>
        /// True only while LoadPreferences writes the saved location text.
        /// cboLocation_SelectedIndexChanged checks it so the sub-location list is not rebuilt at
        /// that point.
        /// </summary>
        private bool m_SystemSettingUI = false;
        
		private BaseDataAccess m_oDA;
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// The target status passed to Initialize. It appears in the title and in the "updated to"
        /// success messages.
        /// </summary>
        private ScheduledStatus m_oStatus;
        /// <summary>
        /// The work order last loaded for a partial completion. It is refreshed on every such scan.
        /// </summary>
        private WorkOrder m_oWorkOrder;
        private WorkOrderManager m_oWOManager;
        /// <summary>
        /// Set by SetSecurityToControl and read by LoadPreferences. It must be assigned before the
        /// saved scan option is restored.
        /// </summary>
        private bool m_bHideScanLabelReportWorkOrderOption;
        /// <summary>
        /// Maps a schedule ID to the reports routed to that schedule. FilterReportsBySchedule fills
        /// it, and PrintReport only reads from it.
        /// </summary>
        private Dictionary<int, ArrayList> m_dcScheduleIDsToScheduleReports = new Dictionary<int, ArrayList>();
        /// <summary>
        /// Maps a report ID to a loaded report object. PrintReport fills it, and printer settings
        /// chosen in the settings dialog stay on the cached object for the life of the window.
        /// </summary>
        private Dictionary<int, SchedulerActiveReport> m_dcReportIDsToReports = new Dictionary<int, SchedulerActiveReport>();
        /// <summary>
        /// Sits between the reports DataTable and cbxReport. Its Filter string limits the reports
        /// by type in work-order mode and by schedule in assembly mode.
        /// </summary>
        private BindingSource m_oReportsDataSource = new BindingSource();

		public FormUpdateWorkOrderStatusRevised()
		{
			InitializeComponent();
            // WinForms shows the caption help button only when both MaximizeBox and MinimizeBox
            // are false, which InitializeComponent sets.
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            // HelpNavigator.Topic makes the keyword act as a page path inside the help file rather
            // than as an index entry.
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
		}

		/// <summary>
		/// Chooses between completion mode and label mode. Initialize, SavePreferences,
		/// LoadPreferences and several handlers branch on it, so it has to be set before
		/// Initialize.
		/// </summary>
		public FormFrom FormFromStatus
		{
			set
			{
				m_FormFromStatus = value;
			}
			get
			{
				return m_FormFromStatus;
			}
		}

		#region Windows Form Designer generated code
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Panel panelScanStatus;
        /// <summary>
        /// Receives the scanner keystrokes and raises the key events that drive
        /// FormUpdateStatusRevised_KeyPress. Focus is kept on it after every option change.
        /// </summary>
        private ScanStatusControl scanStatusControl1;
        private System.Windows.Forms.Panel panel_workorderdetail;
        /// <summary>
        /// One of three detail controls docked to fill the same panel. The scan handler and
        /// PrintReport make one of them visible at a time, according to the scan option.
        /// </summary>
        private WorkOrderDetails workOrderDetails1;
        private System.Windows.Forms.Panel panel_input;
        /// <summary>
        /// Checked means completing an item also completes its child assemblies. For assembly scans
        /// it picks the bottom-up recursion mode.
        /// </summary>
        public System.Windows.Forms.CheckBox chkUpdateAssSeq2Complete;
        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.ComboBox cbxReport;
        private System.Windows.Forms.Label lblOptionTitle;
        /// <summary>
        /// This shares its position with chkPartiallyComplete. Initialize shows at most one of the
        /// two in each mode.
        /// </summary>
        private System.Windows.Forms.CheckBox cbxWorkOrderComplete;
        private System.Windows.Forms.CheckBox chkPartiallyComplete;
        private System.Windows.Forms.CheckBox chkGroupByWindow;
        private System.Windows.Forms.GroupBox grpOptions;
        private System.Windows.Forms.RadioButton optAssembly;
        private System.Windows.Forms.RadioButton optWorkOrder;
        private System.Windows.Forms.ComboBox cboLocation;
        private System.Windows.Forms.CheckBox chkAssmbliesCompleteWorkorder;
        private System.Windows.Forms.RadioButton optSalesOrder;
        private AssemblyDetails ctlAssemblyDetails;
        private SalesOrderDetails ctrlSalesOrderDetails;
        private System.Windows.Forms.CheckBox chkPartialLineItemQuantity;
        /// <summary>
        /// Enabled only when its checkbox is enabled and checked. Whenever it is disabled, its text
        /// is cleared.
        /// </summary>
        private System.Windows.Forms.TextBox txtPartialLineItemQuantity;
        /// <summary>
        /// Lists the master schedules, with a blank entry at index 0. It is visible only for
        /// assembly scans in label mode.
        /// </summary>
        private System.Windows.Forms.ComboBox cboSchedules;
        private System.Windows.Forms.Label lblSchedule;
        private System.Windows.Forms.ComboBox cboSubLocation;
        private System.Windows.Forms.Label lblSubLocation;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        private System.ComponentModel.IContainer components;

		#endregion

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Only disposes the designer container. Controls added to the form are disposed by
			// base.Dispose.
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
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormUpdateWorkOrderStatusRevised));
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.panelScanStatus = new System.Windows.Forms.Panel();
			this.panel_workorderdetail = new System.Windows.Forms.Panel();
			this.panel_input = new System.Windows.Forms.Panel();
			this.cboSubLocation = new System.Windows.Forms.ComboBox();
			this.lblSubLocation = new System.Windows.Forms.Label();
			this.cboSchedules = new System.Windows.Forms.ComboBox();
			this.lblSchedule = new System.Windows.Forms.Label();
			this.txtPartialLineItemQuantity = new System.Windows.Forms.TextBox();
			this.chkPartialLineItemQuantity = new System.Windows.Forms.CheckBox();
			this.chkAssmbliesCompleteWorkorder = new System.Windows.Forms.CheckBox();
			this.cboLocation = new System.Windows.Forms.ComboBox();
			this.chkPartiallyComplete = new System.Windows.Forms.CheckBox();
			this.cbxWorkOrderComplete = new System.Windows.Forms.CheckBox();
			this.cbxReport = new System.Windows.Forms.ComboBox();
			this.lblOptionTitle = new System.Windows.Forms.Label();
			this.lblLocation = new System.Windows.Forms.Label();
			this.chkUpdateAssSeq2Complete = new System.Windows.Forms.CheckBox();
			this.grpOptions = new System.Windows.Forms.GroupBox();
			this.optSalesOrder = new System.Windows.Forms.RadioButton();
			this.optAssembly = new System.Windows.Forms.RadioButton();
			this.optWorkOrder = new System.Windows.Forms.RadioButton();
			this.chkGroupByWindow = new System.Windows.Forms.CheckBox();
			this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
			this.ctrlSalesOrderDetails = new ZALDETIA.SchedulerNET.BarCoding.SalesOrderDetails();
			this.ctlAssemblyDetails = new ZALDETIA.SchedulerNET.BarCoding.AssemblyDetails();
			this.workOrderDetails1 = new ZALDETIA.SchedulerNET.BarCoding.WorkOrderDetails();
			this.scanStatusControl1 = new ZALDETIA.SchedulerNET.BarCoding.ScanStatusControl();
			this.panelScanStatus.SuspendLayout();
			this.panel_workorderdetail.SuspendLayout();
			this.panel_input.SuspendLayout();
			this.grpOptions.SuspendLayout();
			this.flowLayoutPanel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// imageList1
			// 
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			this.imageList1.Images.SetKeyName(0, "");
            // 
            // panelScanStatus
            // 
            this.panelScanStatus.Controls.Add(this.scanStatusControl1);
            this.panelScanStatus.Dock = System.Windows.Forms.DockStyle.Top;
            this.panelScanStatus.Location = new System.Drawing.Point(0, 0);
            this.panelScanStatus.Name = "panelScanStatus";
            this.panelScanStatus.Size = new System.Drawing.Size(782, 80);
            this.panelScanStatus.TabIndex = 0;
			// 
			// panel_workorderdetail
			// 
			this.panel_workorderdetail.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.panel_workorderdetail.Controls.Add(this.ctrlSalesOrderDetails);
            this.panel_workorderdetail.Controls.Add(this.ctlAssemblyDetails);
            this.panel_workorderdetail.Controls.Add(this.workOrderDetails1);
            this.panel_workorderdetail.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_workorderdetail.Location = new System.Drawing.Point(0, 192);
            this.panel_workorderdetail.Name = "panel_workorderdetail";
            this.panel_workorderdetail.Size = new System.Drawing.Size(782, 385);
            this.panel_workorderdetail.TabIndex = 3;
			// 
			// panel_input
			// 
			this.panel_input.BackColor = System.Drawing.Color.White;
            this.panel_input.Controls.Add(this.flowLayoutPanel1);
            this.panel_input.Controls.Add(this.cboSubLocation);
            this.panel_input.Controls.Add(this.lblSubLocation);
            this.panel_input.Controls.Add(this.cboSchedules);
            this.panel_input.Controls.Add(this.lblSchedule);
            this.panel_input.Controls.Add(this.txtPartialLineItemQuantity);
            this.panel_input.Controls.Add(this.chkPartialLineItemQuantity);
            this.panel_input.Controls.Add(this.cboLocation);
            this.panel_input.Controls.Add(this.chkPartiallyComplete);
            this.panel_input.Controls.Add(this.cbxWorkOrderComplete);
            this.panel_input.Controls.Add(this.cbxReport);
            this.panel_input.Controls.Add(this.lblOptionTitle);
            this.panel_input.Controls.Add(this.lblLocation);
            this.panel_input.Controls.Add(this.grpOptions);
            this.panel_input.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel_input.Location = new System.Drawing.Point(0, 80);
            this.panel_input.Name = "panel_input";
            this.panel_input.Size = new System.Drawing.Size(782, 112);
            this.panel_input.TabIndex = 0;
			// 
			// cboSubLocation
			// 
			this.cboSubLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSubLocation.FormattingEnabled = true;
			this.cboSubLocation.Location = new System.Drawing.Point(398, 44);
			this.cboSubLocation.Name = "cboSubLocation";
			this.cboSubLocation.Size = new System.Drawing.Size(142, 21);
			this.cboSubLocation.TabIndex = 4;
			// 
			// lblSubLocation
			// 
			this.lblSubLocation.AutoSize = true;
			this.lblSubLocation.Location = new System.Drawing.Point(323, 47);
			this.lblSubLocation.Name = "lblSubLocation";
			this.lblSubLocation.Size = new System.Drawing.Size(69, 13);
			this.lblSubLocation.TabIndex = 3;
			this.lblSubLocation.Text = "Sub location:";
			// 
			// cboSchedules
			// 
			this.cboSchedules.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboSchedules.FormattingEnabled = true;
			this.cboSchedules.Location = new System.Drawing.Point(610, 46);
			this.cboSchedules.Name = "cboSchedules";
			this.cboSchedules.Size = new System.Drawing.Size(160, 21);
			this.cboSchedules.TabIndex = 8;
			this.cboSchedules.Visible = false;
			this.cboSchedules.SelectedIndexChanged += new System.EventHandler(this.cboSchedules_SelectedIndexChanged);
			// 
			// lblSchedule
			// 
			this.lblSchedule.AutoSize = true;
			this.lblSchedule.Location = new System.Drawing.Point(549, 49);
			this.lblSchedule.Name = "lblSchedule";
			this.lblSchedule.Size = new System.Drawing.Size(55, 13);
			this.lblSchedule.TabIndex = 7;
			this.lblSchedule.Text = "Schedule:";
			this.lblSchedule.Visible = false;
			// 
			// txtPartialLineItemQuantity
			// 
			this.txtPartialLineItemQuantity.Location = new System.Drawing.Point(154, 68);
			this.txtPartialLineItemQuantity.Name = "txtPartialLineItemQuantity";
			this.txtPartialLineItemQuantity.Size = new System.Drawing.Size(94, 20);
			this.txtPartialLineItemQuantity.TabIndex = 12;
			// 
			// chkPartialLineItemQuantity
			// 
			this.chkPartialLineItemQuantity.AutoSize = true;
			this.chkPartialLineItemQuantity.Location = new System.Drawing.Point(12, 70);
			this.chkPartialLineItemQuantity.Name = "chkPartialLineItemQuantity";
			this.chkPartialLineItemQuantity.Size = new System.Drawing.Size(136, 17);
			this.chkPartialLineItemQuantity.TabIndex = 11;
			this.chkPartialLineItemQuantity.Text = "Partial line item quantity";
			this.chkPartialLineItemQuantity.CheckStateChanged += new System.EventHandler(this.chkPartialLineItem_CheckStateChanged);
			// 
			// chkAssmbliesCompleteWorkorder
			// 
			this.chkAssmbliesCompleteWorkorder.AutoSize = true;
			this.chkAssmbliesCompleteWorkorder.Location = new System.Drawing.Point(117, 3);
			this.chkAssmbliesCompleteWorkorder.Name = "chkAssmbliesCompleteWorkorder";
			this.chkAssmbliesCompleteWorkorder.Size = new System.Drawing.Size(203, 17);
			this.chkAssmbliesCompleteWorkorder.TabIndex = 1;
			this.chkAssmbliesCompleteWorkorder.Text = "Complete work order on last assembly";
			this.chkAssmbliesCompleteWorkorder.UseVisualStyleBackColor = true;
			// 
			// cboLocation
			// 
			this.cboLocation.FormattingEnabled = true;
			this.cboLocation.Location = new System.Drawing.Point(398, 16);
			this.cboLocation.Name = "cboLocation";
			this.cboLocation.Size = new System.Drawing.Size(142, 21);
			this.cboLocation.TabIndex = 2;
			this.cboLocation.SelectedIndexChanged += new System.EventHandler(this.cboLocation_SelectedIndexChanged);
			this.cboLocation.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.cboLocation_KeyPress);
			// 
			// chkPartiallyComplete
			// 
			this.chkPartiallyComplete.AutoSize = true;
			this.chkPartiallyComplete.Location = new System.Drawing.Point(12, 48);
			this.chkPartiallyComplete.Name = "chkPartiallyComplete";
			this.chkPartiallyComplete.Size = new System.Drawing.Size(176, 17);
			this.chkPartiallyComplete.TabIndex = 9;
			this.chkPartiallyComplete.Text = "Partially complete (MTS or PTS)";
			this.chkPartiallyComplete.CheckStateChanged += new System.EventHandler(this.chkPartial_CheckStateChanged);
			// 
			// cbxWorkOrderComplete
			// 
			this.cbxWorkOrderComplete.Location = new System.Drawing.Point(12, 48);
			this.cbxWorkOrderComplete.Name = "cbxWorkOrderComplete";
			this.cbxWorkOrderComplete.Size = new System.Drawing.Size(112, 16);
			this.cbxWorkOrderComplete.TabIndex = 10;
			this.cbxWorkOrderComplete.Text = "Complete";
			this.cbxWorkOrderComplete.CheckStateChanged += new System.EventHandler(this.cbxWorkOrderComplete_CheckStateChanged);
			// 
			// cbxReport
			// 
			this.cbxReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxReport.Location = new System.Drawing.Point(610, 16);
			this.cbxReport.Name = "cbxReport";
			this.cbxReport.Size = new System.Drawing.Size(160, 21);
			this.cbxReport.TabIndex = 6;
			this.cbxReport.SelectedIndexChanged += new System.EventHandler(this.cbxReport_SelectedIndexChanged);
			// 
			// lblOptionTitle
			// 
			this.lblOptionTitle.AutoSize = true;
			this.lblOptionTitle.Location = new System.Drawing.Point(553, 19);
			this.lblOptionTitle.Name = "lblOptionTitle";
			this.lblOptionTitle.Size = new System.Drawing.Size(42, 13);
			this.lblOptionTitle.TabIndex = 5;
			this.lblOptionTitle.Text = "Report:";
			// 
			// lblLocation
			// 
			this.lblLocation.AutoSize = true;
			this.lblLocation.Location = new System.Drawing.Point(323, 19);
			this.lblLocation.Name = "lblLocation";
			this.lblLocation.Size = new System.Drawing.Size(51, 13);
			this.lblLocation.TabIndex = 1;
			this.lblLocation.Text = "Location:";
			// 
			// chkUpdateAssSeq2Complete
			// 
			this.chkUpdateAssSeq2Complete.AutoSize = true;
			this.chkUpdateAssSeq2Complete.Checked = true;
			this.chkUpdateAssSeq2Complete.CheckState = System.Windows.Forms.CheckState.Checked;
			this.chkUpdateAssSeq2Complete.Location = new System.Drawing.Point(326, 3);
			this.chkUpdateAssSeq2Complete.Name = "chkUpdateAssSeq2Complete";
			this.chkUpdateAssSeq2Complete.Size = new System.Drawing.Size(146, 17);
			this.chkUpdateAssSeq2Complete.TabIndex = 2;
			this.chkUpdateAssSeq2Complete.Text = "Update child assemblie(s)";
			this.chkUpdateAssSeq2Complete.CheckedChanged += new System.EventHandler(this.chkUpdateAssSeq2Complete_CheckedChanged);
			// 
			// grpOptions
			// 
			this.grpOptions.Controls.Add(this.optSalesOrder);
			this.grpOptions.Controls.Add(this.optAssembly);
			this.grpOptions.Controls.Add(this.optWorkOrder);
			this.grpOptions.Location = new System.Drawing.Point(12, 4);
			this.grpOptions.Name = "grpOptions";
			this.grpOptions.Size = new System.Drawing.Size(305, 38);
			this.grpOptions.TabIndex = 0;
			this.grpOptions.TabStop = false;
			this.grpOptions.Text = "Scan Option";
			// 
			// optSalesOrder
			// 
			this.optSalesOrder.AutoSize = true;
			this.optSalesOrder.Location = new System.Drawing.Point(221, 16);
			this.optSalesOrder.Name = "optSalesOrder";
			this.optSalesOrder.Size = new System.Drawing.Size(78, 17);
			this.optSalesOrder.TabIndex = 2;
			this.optSalesOrder.Text = "Sales order";
			this.optSalesOrder.UseVisualStyleBackColor = true;
			this.optSalesOrder.CheckedChanged += new System.EventHandler(this.ScanOption_CheckChanged);
			// 
			// optAssembly
			// 
			this.optAssembly.AutoSize = true;
			this.optAssembly.Location = new System.Drawing.Point(96, 16);
			this.optAssembly.Name = "optAssembly";
			this.optAssembly.Size = new System.Drawing.Size(119, 17);
			this.optAssembly.TabIndex = 1;
			this.optAssembly.Text = "Assembly sequence";
			this.optAssembly.UseVisualStyleBackColor = true;
			this.optAssembly.CheckedChanged += new System.EventHandler(this.ScanOption_CheckChanged);
			// 
			// optWorkOrder
			// 
			this.optWorkOrder.AutoSize = true;
			this.optWorkOrder.Checked = true;
			this.optWorkOrder.Location = new System.Drawing.Point(8, 16);
			this.optWorkOrder.Name = "optWorkOrder";
			this.optWorkOrder.Size = new System.Drawing.Size(78, 17);
			this.optWorkOrder.TabIndex = 0;
			this.optWorkOrder.TabStop = true;
			this.optWorkOrder.Text = "Work order";
			this.optWorkOrder.UseVisualStyleBackColor = true;
			this.optWorkOrder.CheckedChanged += new System.EventHandler(this.ScanOption_CheckChanged);
			// 
			// chkGroupByWindow
			// 
			this.chkGroupByWindow.AutoSize = true;
			this.chkGroupByWindow.Location = new System.Drawing.Point(3, 3);
			this.chkGroupByWindow.Name = "chkGroupByWindow";
			this.chkGroupByWindow.Size = new System.Drawing.Size(108, 17);
			this.chkGroupByWindow.TabIndex = 0;
			this.chkGroupByWindow.Text = "Group by window";
			this.chkGroupByWindow.Visible = false;
			this.chkGroupByWindow.CheckStateChanged += new System.EventHandler(this.chkGroupByWindow_CheckStateChanged);
			// 
			// flowLayoutPanel1
			// 
			this.flowLayoutPanel1.Controls.Add(this.chkGroupByWindow);
			this.flowLayoutPanel1.Controls.Add(this.chkAssmbliesCompleteWorkorder);
			this.flowLayoutPanel1.Controls.Add(this.chkUpdateAssSeq2Complete);
			this.flowLayoutPanel1.Location = new System.Drawing.Point(9, 89);
			this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
			this.flowLayoutPanel1.Name = "flowLayoutPanel1";
			this.flowLayoutPanel1.Size = new System.Drawing.Size(741, 19);
			this.flowLayoutPanel1.TabIndex = 13;
			// 
			// ctrlSalesOrderDetails
			// 
			this.ctrlSalesOrderDetails.BackColor = System.Drawing.SystemColors.Window;
			this.ctrlSalesOrderDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctrlSalesOrderDetails.Location = new System.Drawing.Point(0, 0);
			this.ctrlSalesOrderDetails.Name = "ctrlSalesOrderDetails";
			this.ctrlSalesOrderDetails.Size = new System.Drawing.Size(782, 385);
			this.ctrlSalesOrderDetails.TabIndex = 0;
			this.ctrlSalesOrderDetails.Visible = false;
			// 
			// ctlAssemblyDetails
			// 
			this.ctlAssemblyDetails.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.ctlAssemblyDetails.Dock = System.Windows.Forms.DockStyle.Fill;
			this.ctlAssemblyDetails.Location = new System.Drawing.Point(0, 0);
			this.ctlAssemblyDetails.Name = "ctlAssemblyDetails";
			this.ctlAssemblyDetails.Size = new System.Drawing.Size(782, 385);
			this.ctlAssemblyDetails.TabIndex = 1;
			this.ctlAssemblyDetails.Visible = false;
			// 
			// workOrderDetails1
			// 
			this.workOrderDetails1.BackColor = System.Drawing.Color.White;
			this.workOrderDetails1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.workOrderDetails1.Location = new System.Drawing.Point(0, 0);
			this.workOrderDetails1.Name = "workOrderDetails1";
			this.workOrderDetails1.Size = new System.Drawing.Size(782, 385);
			this.workOrderDetails1.TabIndex = 0;
			// 
			// scanStatusControl1
			// 
			this.scanStatusControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.scanStatusControl1.InputBoxLeft = 53;
			this.scanStatusControl1.Location = new System.Drawing.Point(0, 0);
			this.scanStatusControl1.Name = "scanStatusControl1";
			this.scanStatusControl1.Size = new System.Drawing.Size(782, 80);
			this.scanStatusControl1.StatusInputLabelLeft = 8;
			this.scanStatusControl1.TabIndex = 0;
			this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormUpdateStatusRevised_KeyPress);
			this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormUpdateStatusRevised_KeyPress);
			// 
			// FormUpdateWorkOrderStatusRevised
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(782, 577);
            this.Controls.Add(this.panel_workorderdetail);
            this.Controls.Add(this.panel_input);
            this.Controls.Add(this.panelScanStatus);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormUpdateWorkOrderStatusRevised";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Scan Work Order as Complete";
			this.Activated += new System.EventHandler(this.FormUpdateStatusRevised_Activated);
			this.Closing += new System.ComponentModel.CancelEventHandler(this.FormUpdateWorkOrderStatusRevised_Closing);
			this.Deactivate += new System.EventHandler(this.FormUpdateStatusRevised_Deactivate);
			this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormUpdateStatusRevised_KeyPress);
			this.panelScanStatus.ResumeLayout(false);
			this.panel_workorderdetail.ResumeLayout(false);
			this.panel_input.ResumeLayout(false);
			this.panel_input.PerformLayout();
			this.grpOptions.ResumeLayout(false);
			this.grpOptions.PerformLayout();
			this.flowLayoutPanel1.ResumeLayout(false);
			this.flowLayoutPanel1.PerformLayout();
			this.ResumeLayout(false);

		}

        #endregion

        #region public functions
        /// <summary>
        /// The order of the steps matters here. SetSecurityToControl must set
        /// m_bHideScanLabelReportWorkOrderOption before LoadPreferences reads it. Locations,
        /// schedules and reports must be bound before LoadPreferences, so that saved text can match
        /// existing items.
        /// </summary>
        public void Initialize(BaseDataAccess oDA, SchedulerConfiguration oConfig, ScheduledStatus oStatus, clsApplicationObject oClsApplicationObject)
        {
            // These references are kept for every later handler, so no scan or option change may
            // happen before Initialize.
            m_oDA = oDA;
            m_oConfig = oConfig;
            m_oStatus = oStatus;
            m_oClsApplicationObject = oClsApplicationObject;
            // Starts with no assembly scan session open. The scan handler opens one lazily.
            m_iLockId = 0;

            // The complete-work-order mode always allows completion. The label mode needs the
            // MPBarCodeScanPrintLabelWOCompleted permission.
            bool bCanCompletedWorkOrder = (m_FormFromStatus == FormFrom.adFormCompleteWorkOrder ? true : BaseDataAccess.GetUserSecurity(m_oClsApplicationObject.User, "MPBarCodeScanPrintLabelWOCompleted"));
            // This stays hidden until ScanOption_CheckChanged shows it for assembly scans.
            this.chkAssmbliesCompleteWorkorder.Visible = false;
            // Sets the default for "complete work order on last assembly" from the configuration.
            // The box only shows once assembly scanning is selected.
            if (m_oConfig.ScanWorkorderCompleteByAssemblies)
            {
                this.chkAssmbliesCompleteWorkorder.Checked = true;
            }
            else
            {
                this.chkAssmbliesCompleteWorkorder.Checked = false;
            }
            // In completion mode this is always checked but hidden, so every scan takes the
            // completion path. Changing it raises cbxWorkOrderComplete_CheckStateChanged, which
            // copies the value to the child-assembly box and enables or disables the partial line
            // item controls.
            cbxWorkOrderComplete.Checked = bCanCompletedWorkOrder;
            // Users can only see and change the complete option in label mode, and only when they
            // hold the permission.
            cbxWorkOrderComplete.Visible = m_FormFromStatus == FormFrom.adFormScanLabelReport && bCanCompletedWorkOrder;

            if (m_FormFromStatus == FormFrom.adFormCompleteWorkOrder)
            {
                lblOptionTitle.Visible = false;
                cbxReport.Visible = false;
                // Appends the target status to the title. For example, with a status of Complete
                // the title reads "Scan Work Order as Complete - Complete".
                this.Text += " - " + oStatus.ToString();
                chkPartiallyComplete.Visible = true;
                chkGroupByWindow.Visible = false;

                // Schedules only filter reports, and this mode has no report list, so the schedule
                // controls stay hidden.
                lblSchedule.Visible = cboSchedules.Visible = false;

                // The designer checks optWorkOrder by default, so on entry this branch hides the
                // child-assembly box and leaves it checked.
                if (oConfig.MarkAllWOAsComplete || this.optWorkOrder.Checked)
                {
                    chkUpdateAssSeq2Complete.Visible = false;
                    chkUpdateAssSeq2Complete.Checked = true;
                }
                else
                {
                    chkUpdateAssSeq2Complete.Visible = true;
                }
            }
            else if (m_FormFromStatus == FormFrom.adFormScanLabelReport)
            {
                // Same rule as in completion mode. Child assemblies are always updated for
                // work-order scans or when the configuration marks all as complete.
                if (oConfig.MarkAllWOAsComplete || this.optWorkOrder.Checked)
                {
                    chkUpdateAssSeq2Complete.Visible = false;
                    chkUpdateAssSeq2Complete.Checked = true;
                }
                else
                {
                    chkUpdateAssSeq2Complete.Visible = true;
                }
                cbxReport.Visible = true;
                lblOptionTitle.Visible = true;
                // This forces the child-assembly box checked in label mode whichever branch ran
                // above. LoadPreferences and the complete checkbox can still change it later.
                chkUpdateAssSeq2Complete.Checked = true;
                this.Text = "Scan Print Label";
                // Binds schedules and reports here, ahead of SetSecurityToControl and
                // LoadPreferences, because both can raise option and selection events that filter
                // the report list.
                InitializeForScanPrintLabel();
                chkPartiallyComplete.Visible = false;
                chkGroupByWindow.Visible = m_oConfig.AllowGroupByWindowForScanLabel;
            }

            //Populate location dropdown list
            foreach (NameInt er in m_oDA.GetAllBranchesForLocationType(LocationType.Location))
            {
                // Each item is a NameInt. PopulateSubLocationDropdown casts the selected item back
                // to NameInt to read the branch ID.
                cboLocation.Items.Add(er);
            }

            // Must come before LoadPreferences, which reads the flag that decides whether the
            // work-order option is hidden.
            SetSecurityToControl();

            m_sInput = string.Empty;
            // Edit controls stay hidden until a scan finds a work order. UpdateDetails then shows
            // them.
            workOrderDetails1.HideShowDetails(false);//hide edit controls for normal users

            ctrlSalesOrderDetails.Initialize(m_oDA);

            // Subscribes to GrabFocus, so the scan control can pull focus back to itself.
            InitializeCustomEvents();
            // Gets the completion permission so that a saved "Complete" value is only restored for
            // users who may complete work orders.
            LoadPreferences(bCanCompletedWorkOrder);

            // Gives the form focus so the first scan is captured without a click.
            this.Focus();
        }

        #endregion

        #region private functions

        private void InitializeCustomEvents()
        {
            // The scan control raises GrabFocus, and the handler focuses it again so keystrokes
            // keep reaching the scan handler.
            scanStatusControl1.GrabFocus += new OnGrabFocusHandler(OnGrabFocus);
        }

        /// <summary>
        /// An empty string is treated like null and shows a 1x1 blank bitmap. Any other value must
        /// be Base64 image data.
        /// </summary>
        private void UpdateImage(string sImage)
        {
            if (sImage == string.Empty)
            {
                sImage = null;
            }

            // The 1x1 bitmap clears the picture when there is no image. Giving the detail controls
            // null is avoided.
            Bitmap oBitmap = new Bitmap(1, 1);
            if (sImage != null)
            {
                // Decodes the Base64 text to bytes and builds the bitmap from a stream over them.
                // Text that is not valid Base64 makes Convert.FromBase64String throw a
                // FormatException.
                oBitmap = new Bitmap(new MemoryStream(Convert.FromBase64String(sImage)));
            }

            // Only the work order and assembly controls get the picture. The sales order control
            // keeps whatever it last showed.
            workOrderDetails1.SetImage(oBitmap);
            ctlAssemblyDetails.SetImage(oBitmap);
        }

        /// <summary>
        /// Image 0 of imageList1 is the image shown for every failed scan.
        /// </summary>
        private void SetErrorImage()
        {
            // Puts the same error picture on all three detail controls, so whichever one is
            // visible shows the failure.
            workOrderDetails1.SetImage(this.imageList1.Images[0]);
            ctlAssemblyDetails.SetImage(this.imageList1.Images[0]);
            ctrlSalesOrderDetails.SetImage(this.imageList1.Images[0]); 
        }

        private void SetSecurityToControl()
        {
            // Hiding the sales-order option closes the gap by moving the controls to its right 85
            // pixels left.
            if (BaseDataAccess.GetUserSecurity(m_oClsApplicationObject.User, "MPCannotBarCodeScanSalesOrder") || m_FormFromStatus == FormFrom.adFormScanLabelReport)
            {
                // Applies when the user lacks sales-order scanning or the window is in label mode.
                // Label mode never offers sales orders.
                optSalesOrder.Visible = false;
                const int iMARGIN = 85;
                grpOptions.Width -= iMARGIN;
                cboLocation.Left -= iMARGIN;
                lblLocation.Left -= iMARGIN;
                cboSubLocation.Left -= iMARGIN;
                lblSubLocation.Left -= iMARGIN;
                lblOptionTitle.Left -= iMARGIN;
                cbxReport.Left -= iMARGIN;
                lblSchedule.Left -= iMARGIN;
                cboSchedules.Left -= iMARGIN;
                // The form is narrowed by the same amount, so no empty band is left on the right.
                this.Width -= iMARGIN;
            }

            // A user with MPScanDisableLocation cannot change the location. The saved location is
            // still restored into the box.
            this.cboLocation.Enabled = !(BaseDataAccess.GetUserSecurity(m_oClsApplicationObject.User, "MPScanDisableLocation"));

            // The work-order option is hidden only in label mode for users without that
            // permission, and assembly scanning is forced on. If both cases apply, the two shifts
            // add up.
            m_bHideScanLabelReportWorkOrderOption = (BaseDataAccess.GetUserSecurity(m_oClsApplicationObject.User, "MPCannotBarCodeScanPrintLabelByWorkOrder") && m_FormFromStatus == FormFrom.adFormScanLabelReport);
            if (m_bHideScanLabelReportWorkOrderOption)
            {
                optWorkOrder.Visible = false;
                // Checking the assembly option raises ScanOption_CheckChanged, which filters the
                // reports. In label mode the reports are already bound, because
                // InitializeForScanPrintLabel runs earlier in Initialize.
                optAssembly.Checked = true;
                // The assembly option moves into the slot the hidden work-order option used, so
                // the group box can shrink from the right.
                this.optAssembly.Left = this.optWorkOrder.Left;
                // For example, the designer width of 78 plus the default 3-pixel margins on each
                // side gives a shift of 84.
                int iMARGIN = this.optWorkOrder.Width + this.optWorkOrder.Margin.Horizontal;
                grpOptions.Width -= iMARGIN;
                cboLocation.Left -= iMARGIN;
                lblLocation.Left -= iMARGIN;
                cboSubLocation.Left -= iMARGIN;
                lblSubLocation.Left -= iMARGIN;
                lblOptionTitle.Left -= iMARGIN;
                cbxReport.Left -= iMARGIN;
                lblSchedule.Left -= iMARGIN;
                cboSchedules.Left -= iMARGIN;
                this.Width -= iMARGIN;
            }
        }

        private void UpdateSalesOrderDetails(DataSet QuoteInfo, string SalesOrderNumber)
        {
            // A sales order counts as found only when the DataSet has a "Quote" table with at
            // least one row.
            if (QuoteInfo.Tables.Contains("Quote") && QuoteInfo.Tables["Quote"].Rows.Count > 0)
            {
                ctrlSalesOrderDetails.Visible = true;
                ctrlSalesOrderDetails.SalesOrderData = QuoteInfo;
                // This success message names the sales order and the target status. It is shown
                // before the completion call runs in the key handler.
                scanStatusControl1.UpdateScanStatusLabel("Non-manufactured work orders for sales order # " + SalesOrderNumber + " have been updated to " + m_oStatus.ToString());
                scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.LightGreen);

                if (m_oConfig.ErrorBeep)
                {
                    // The ErrorBeep setting also controls the success sound, not only the warning.
                    Scanning.MessageBeep(Resources.Ok);
                }
            }
            else
            {
                // The sales order panel is shown even when the order is not found, with the error
                // picture over it.
                ctrlSalesOrderDetails.Visible = true;
                scanStatusControl1.UpdateScanStatusLabel("Sales order # " + SalesOrderNumber + " was not found");
                scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                SetErrorImage();

                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
        }

        /// <summary>
        /// The status checks run in order on the first entry only: not found, canceled, shipped,
        /// invoiced. Preferences are saved only when the scan succeeds.
        /// </summary>
        private void UpdateDetails(WorkOrderInfoList oWorkOrderInfoList, string WorkOrderNumber)
        {
            // Removes the " %of%" suffix the key handler may have added. For example, "1234 %of%"
            // is shown as "1234".
            WorkOrderNumber = WorkOrderNumber.Replace(" %of%", "");
            // An empty result covers both a number that does not exist and one that is already
            // complete. The data layer returns nothing in either case.
            if (oWorkOrderInfoList == null || oWorkOrderInfoList.Count == 0)
            {
                scanStatusControl1.UpdateScanStatusLabel("Work Order #" + WorkOrderNumber + " is not found or is already completed");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                SetErrorImage();

                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
            else if (((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus == ScheduledStatus.Canceled)
            {
                scanStatusControl1.UpdateScanStatusLabel("Work Order #" + WorkOrderNumber + " has been canceled, please see the Scheduling Department");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                SetErrorImage();

                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
            else if (((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus == ScheduledStatus.Shipped)
            {
                scanStatusControl1.UpdateScanStatusLabel("Work Order #" + WorkOrderNumber + " is already shipped. Completion from scan not allowed.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                SetErrorImage();

                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
            else if (((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus == ScheduledStatus.Invoiced)
            {
                scanStatusControl1.UpdateScanStatusLabel("Work Order #" + WorkOrderNumber + " is already invoiced. Completion from scan not allowed.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                SetErrorImage();

                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
            }
            else
            {
                // Only the first entry's image is shown. SetDetails still receives the full list.
                WorkOrderInfo oWorkOrder = (WorkOrderInfo)oWorkOrderInfoList[0];

                scanStatusControl1.UpdateScanStatusLabel("Work Order #" + WorkOrderNumber + " found.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
                // Edit controls become visible only after a successful lookup.
                workOrderDetails1.HideShowDetails(true);//show edit controls for admin
                workOrderDetails1.SetDetails(oWorkOrderInfoList);
                UpdateImage(oWorkOrder.LineItemImage);

                // Successful lookups persist the current options, so the next window starts with
                // the same location and checkbox states.
                SavePreferences();
            }
        }

        /// <summary>
        /// Canceled, shipped or invoiced work orders get no success message here, because
        /// UpdateDetails has already reported them. For several work orders, the message gives the
        /// first and last numbers, for example "Work Order #1001 - 1004 updated to Complete".
        /// </summary>
        private void UpdateStatus(WorkOrderInfoList oWorkOrderInfoList)
        {
            // A null or empty list leaves the label as UpdateDetails set it, with its error
            // message.
            if (oWorkOrderInfoList != null && oWorkOrderInfoList.Count > 0)
            {
                string sMessage = string.Empty;

                if (((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus != ScheduledStatus.Canceled
                    && ((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus != ScheduledStatus.Shipped
                    && ((WorkOrder)oWorkOrderInfoList[0]).CurrentScheduledStatus != ScheduledStatus.Invoiced)
                {
                    // A single work order gets its own number in the message. Several get a range
                    // from the first to the last entry.
                    if (oWorkOrderInfoList.Count == 1)
                    {
                        sMessage = "Work Order #" + ((WorkOrder)oWorkOrderInfoList[0]).WorkOrderNumber +
                            " updated to " + m_oStatus.ToString();
                    }
                    else
                    {
                        sMessage = "Work Order #" + ((WorkOrder)oWorkOrderInfoList[0]).WorkOrderNumber.ToString() + " - " +
                            ((WorkOrder)oWorkOrderInfoList[oWorkOrderInfoList.Count - 1]).WorkOrderNumber.ToString() +
                            " updated to " + m_oStatus.ToString();
                    }
                    scanStatusControl1.UpdateScanStatusLabel(sMessage);
                    scanStatusControl1.UpdateScanStatusPanelColor(Color.LightGreen);

                    // The OK sound plays only when the scan really updated something.
                    if (m_oConfig.ErrorBeep)
                    {
                        Scanning.MessageBeep(Resources.Ok);
                    }
                }
            }
        }

        private void OnGrabFocus()
        {
            // Keeps keyboard focus on the scan control, so the next scanned characters reach the
            // key handler. Most option handlers call this after their changes.
            scanStatusControl1.Focus(); 
        }

        /// <summary>
        /// The preference keys are control captions or names, and "Work order checked" must match
        /// LoadPreferences. Renaming a caption orphans the values saved under the old key.
        /// </summary>
        protected void SavePreferences()
        {
            if (m_FormFromStatus == FormFrom.adFormCompleteWorkOrder)
            {

                ScanPreferencesList oList = new ScanPreferencesList();
                // The enum picks which preference set is written. Completion mode and label mode
                // keep separate saved values.
                oList.ScanPreferencesEnum = ScanPreferencesEnum.adSPEUpdateStatus;

                ScanPreferences oPref = new ScanPreferences();
                // The key is the label caption "Location:". The value is the combo text as shown,
                // which may be typed text that matches no branch.
                oPref.Name = this.lblLocation.Text;
                oPref.Value = this.cboLocation.Text;
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.chkUpdateAssSeq2Complete.Text;
                // Booleans are stored as "True" or "False". LoadPreferences reads them back with
                // Convert.ToBoolean or bool.TryParse.
                oPref.Value = this.chkUpdateAssSeq2Complete.Checked.ToString();
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.chkPartialLineItemQuantity.Name;
                // A disabled option is saved as False or empty, so a stale quantity is not
                // restored later.
                oPref.Value = (this.chkPartialLineItemQuantity.Enabled && this.chkPartialLineItemQuantity.Checked).ToString();
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.txtPartialLineItemQuantity.Name;
                oPref.Value = this.txtPartialLineItemQuantity.Enabled ? this.txtPartialLineItemQuantity.Text : string.Empty;
                oList.Add(oPref);

                // Only the four entries built above are written for completion mode.
                m_oDA.SavePreferencesScanning(oList);
            }
            else if (m_FormFromStatus == FormFrom.adFormScanLabelReport)
            {
                ScanPreferencesList oList = new ScanPreferencesList();
                // Label mode writes its own set of location, report, complete, group-by-window,
                // scan option and schedule.
                oList.ScanPreferencesEnum = ScanPreferencesEnum.adSPEPrintForm;

                ScanPreferences oPref = new ScanPreferences();
                oPref.Name = this.lblLocation.Text;
                oPref.Value = this.cboLocation.Text;
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.lblOptionTitle.Text;
                // Stores the report's display text. LoadPreferences restores it by matching that
                // text, not the report ID.
                oPref.Value = this.cbxReport.Text;
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.cbxWorkOrderComplete.Text;
                oPref.Value = this.cbxWorkOrderComplete.Checked.ToString();
                oList.Add(oPref);

                // The group-by-window value is only saved when the configuration offers the
                // option, matching the same check in LoadPreferences.
                if (m_oConfig.AllowGroupByWindowForScanLabel)
                {
                    oPref = new ScanPreferences();
                    oPref.Name = this.chkGroupByWindow.Text;
                    oPref.Value = this.chkGroupByWindow.Checked.ToString();
                    oList.Add(oPref);
                }

                oPref = new ScanPreferences();
                oPref.Name = "Work order checked";
                // Only the work-order flag is saved. On load the assembly option is set to its
                // opposite.
                oPref.Value = this.optWorkOrder.Checked.ToString();
                oList.Add(oPref);

                oPref = new ScanPreferences();
                oPref.Name = this.lblSchedule.Text;
                // Stores the schedule name. The blank entry saves an empty value.
                oPref.Value = this.cboSchedules.Text;
                oList.Add(oPref);

                m_oDA.SavePreferencesScanning(oList);
            }

        }

        /// <summary>
        /// All reads sit in one try block, so a value that fails to convert ends the loading of
        /// every preference after it. The sub-location list is rebuilt once at the end, whichever
        /// mode runs.
        /// </summary>
        protected void LoadPreferences(bool CanCompleteWorkOrders)
        {
            if (m_FormFromStatus == FormFrom.adFormCompleteWorkOrder)
            {
                // Reads the completion-mode set. An empty or null list skips the restore, and
                // controls keep the values Initialize gave them.
                ScanPreferencesList oList = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.adSPEUpdateStatus);

                try
                {
                    if (oList != null && oList.Count > 0)
                    {
                        ScanPreferences oPref = null;

                        // Entries are looked up by the same caption or name that SavePreferences
                        // used. A missing key is handled here as null.
                        oPref = oList[this.lblLocation.Text];
                        if (oPref != null)
                        {
                            // m_SystemSettingUI keeps cboLocation_SelectedIndexChanged from
                            // rebuilding the sub-locations in the middle of loading.
                            m_SystemSettingUI = true;
                            // Setting the text selects a branch when it matches one bound in
                            // Initialize. The sub-location list is rebuilt once, at the end of
                            // this method.
                            this.cboLocation.Text = oPref.Value;
                            m_SystemSettingUI = false;
                        }

                        oPref = oList[this.chkUpdateAssSeq2Complete.Text];
                        // MarkAllWOAsComplete overrides the saved choice.
                        if (this.m_oConfig.MarkAllWOAsComplete)
                        {
                            this.chkUpdateAssSeq2Complete.Checked = true;
                        }
                        else if (oPref != null)
                        {
                            // Convert.ToBoolean throws on text other than "True" or "False". The
                            // empty catch then ends the restore, leaving the remaining entries
                            // unread.
                            this.chkUpdateAssSeq2Complete.Checked = Convert.ToBoolean(oPref.Value);
                        }

                        bool bValue = false;
                        int iValue = 0;

                        oPref = oList[this.chkPartialLineItemQuantity.Name];
                        if (oPref != null)
                        {
                            // A value that does not parse leaves bValue false, so the box ends up
                            // unchecked.
                            bool.TryParse(oPref.Value, out bValue);
                            // Setting Checked runs chkPartialLineItem_CheckStateChanged, which
                            // enables the text box that the next check requires.
                            this.chkPartialLineItemQuantity.Checked = bValue;
                        }

                        oPref = oList[this.txtPartialLineItemQuantity.Name];
                        if (oPref != null && this.chkPartialLineItemQuantity.Enabled && this.chkPartialLineItemQuantity.Checked && this.txtPartialLineItemQuantity.Enabled)
                        {
                            // A saved value that does not parse is restored as "0".
                            int.TryParse(oPref.Value, out iValue);
                            // For example, a saved "12" is restored as "12", and "abc" becomes
                            // "0".
                            this.txtPartialLineItemQuantity.Text = iValue.ToString();
                        }

                    }
                }
                catch { }

                oList = null;
            }
            else if (m_FormFromStatus == FormFrom.adFormScanLabelReport)
            {
                // Reads the label-mode set, saved under a separate enum value.
                ScanPreferencesList oList = m_oDA.LoadPreferencesScanning(ScanPreferencesEnum.adSPEPrintForm);

                try
                {
                    if (oList != null && oList.Count > 0)
                    {
                        ScanPreferences oPref = null;

                        oPref = oList[this.lblLocation.Text];
                        if (oPref != null)
                        {
                            this.m_SystemSettingUI = true;
                            this.cboLocation.Text = oPref.Value;
                            this.m_SystemSettingUI = false;
                        }

                        oPref = oList[this.lblOptionTitle.Text];
                        if (oPref != null)
                        {
                            // cbxReport is a drop-down list, so the saved name only selects a
                            // report that is still in the filtered list.
                            this.cbxReport.Text = oPref.Value;
                        }

                        oPref = null;
                        // Without the permission the saved value is skipped, and the box keeps the
                        // unchecked state Initialize gave it.
                        if (CanCompleteWorkOrders)
                        {
                            oPref = oList[this.cbxWorkOrderComplete.Text];
                            if (oPref != null)
                            {
                                this.cbxWorkOrderComplete.Checked = Convert.ToBoolean(oPref.Value);
                            }
                        }

                        oPref = null;
                        // The group-by-window value is read only when the configuration allows the
                        // option, as in SavePreferences.
                        if (m_oConfig.AllowGroupByWindowForScanLabel)
                        {
                            oPref = oList[chkGroupByWindow.Text];
                            if (oPref != null)
                            {
                                chkGroupByWindow.Checked = Convert.ToBoolean(oPref.Value);
                            }
                        }

                        oPref = null;
                        oPref = oList["Work order checked"];
                        // A saved work-order choice is ignored when the user may only scan by
                        // assembly.
                        if (oPref != null && !m_bHideScanLabelReportWorkOrderOption)
                        {
                            // Changing these radios raises ScanOption_CheckChanged, which
                            // refilters the reports and puts back the report restored above when
                            // it is still listed.
                            this.optWorkOrder.Checked = Convert.ToBoolean(oPref.Value);
                            this.optAssembly.Checked = !Convert.ToBoolean(oPref.Value);
                        }

                        oPref = null;
                        oPref = oList[lblSchedule.Text];
                        if (oPref != null)
                        {
                            // If this changes the selected schedule,
                            // cboSchedules_SelectedIndexChanged refilters the reports for it. A
                            // report not routed to that schedule is then replaced by the first one
                            // left.
                            cboSchedules.Text = oPref.Value;
                        }
                    }
                }
                catch { }

                oList = null;

            }
            // Rebuilds the sub-location list for the location that is now selected. It was held
            // back while the saved location text was set.
            PopulateSubLocationDropdown();
        }

        /// <summary>
        /// Prints preview report based on scan session
        /// </summary>
        private bool PrintReport(WorkOrderInfoList workOrderList, bool print, AssemblySequenceList oAssmList, string ScanValue)
        {
            // Stays true unless one of the failure branches below reports an error. Skipped prints
            // also return true.
            bool bPrinted = true;
            // The system default printer is read once per call. It is used if the user picks the
            // default-printer option in the settings dialog.
            string sDefaultPrinter = MyUtilities.GetDefaultPrinter();

            // SelectedValue is null when the report list is unbound, filtered to nothing, or has
            // no selection.
            if (this.cbxReport.SelectedValue != null)
            {
                // Printing goes ahead when forced by the caller, or when the scan returned at
                // least one work order whose first entry is not canceled. If neither holds, the
                // method returns true without showing any message.
                if (print || (workOrderList != null && workOrderList.Count > 0 && ((WorkOrder)workOrderList[0]).CurrentScheduledStatus != ScheduledStatus.Canceled))
                {
                    SchedulerActiveReport oSchedulerActiveReport = null;
                    // Read once, so the report lookup, the data queries and the error message all
                    // use the same schedule for this print.
                    int? selectedScheduleID = SelectedScheduleID;
                    // When assemblies are being completed and the scan returned no sequences,
                    // nothing is printed and bPrinted stays true. The key handler has already
                    // reported the missing sequence in that case.
                    if (this.optWorkOrder.Checked || (this.optAssembly.Checked && !(this.cbxWorkOrderComplete.Checked) ||
                        (this.optAssembly.Checked && this.cbxWorkOrderComplete.Checked && oAssmList != null && oAssmList.Count > 0)))
                    {
                        // SelectedValue is the ReportID column of the bound table. The string form
                        // below is matched against the report objects' string IDs.
                        int iReportID = Convert.ToInt32(this.cbxReport.SelectedValue);
                      
                        string sReportID = iReportID.ToString();
                        if (this.optAssembly.Checked)
                        {
                            ArrayList arrSchedulerActiveReport = new ArrayList();
                            // With a schedule selected, the report must be one routed to that
                            // schedule and is matched by ID only. If it is not routed there,
                            // oSchedulerActiveReport stays null and the "No report was selected"
                            // branch runs. This lookup reads the schedule cache but never adds to
                            // it; FilterReportsBySchedule fills it.
                            if (selectedScheduleID.HasValue)
                            {
                                if (m_dcScheduleIDsToScheduleReports.ContainsKey(selectedScheduleID.Value))
                                {
                                    arrSchedulerActiveReport = m_dcScheduleIDsToScheduleReports[selectedScheduleID.Value];
                                }
                                else
                                {
                                    List<SchedulerActiveReportTypes> reportTypes = new List<SchedulerActiveReportTypes>();
                                    reportTypes.Add(SchedulerActiveReportTypes.WorkorderManagementPrintLabel);
                                    reportTypes.Add(SchedulerActiveReportTypes.WorkOrderManagementCutListReport);
                                    // Asks for the same two report types that
                                    // FilterReportsBySchedule uses, so a fetch here and a cached
                                    // list hold the same kinds of report.
                                    arrSchedulerActiveReport = m_oDA.GetScheduleReportsForMasterSchedule(selectedScheduleID.Value, reportTypes);
                                }

                                foreach (Object oReport in arrSchedulerActiveReport)
                                {
                                    SchedulerActiveReport oReport2 = oReport as SchedulerActiveReport;
                                    if (oReport2 != null && oReport2.ID == sReportID)
                                    {
                                        oSchedulerActiveReport = oReport2;
                                        break;
                                    }
                                }

                            }
                        }
                        // Work-order mode, or assembly mode with no schedule, uses the per-report
                        // cache. A report is fetched from the data layer once per window.
                        if (this.optWorkOrder.Checked || !selectedScheduleID.HasValue)
                        {
                            if (m_dcReportIDsToReports.ContainsKey(iReportID))
                            {
                                oSchedulerActiveReport = m_dcReportIDsToReports[iReportID];
                            }
                            else
                            {
                                // On the first print of a report ID, the report is loaded and
                                // cached under that ID.
                                oSchedulerActiveReport = m_oDA.GetSchedulerActiveReport(sReportID, false);
                                m_dcReportIDsToReports.Add(iReportID, oSchedulerActiveReport);
                            }
                        }
                        //if not specify a default printer, open FormReportSettings to specify printer
                        if (oSchedulerActiveReport != null)
                        {
                            // The printer prompt is skipped for reports that only generate a data
                            // source when a data-source path is configured. Otherwise an empty
                            // printer name opens the settings dialog.
                            if (!(oSchedulerActiveReport.GenerateDataSourceOnly && !string.IsNullOrEmpty(m_oConfig.ReportDataSourcePath)) &&
                                oSchedulerActiveReport.PrinterName.Trim().Length == 0)
                            {
                                // Lets the user pick a printer, a default-printer flag and a
                                // quantity for this report before printing.
                                FormReportSettingsNotView frm = new FormReportSettingsNotView(m_oConfig, oSchedulerActiveReport);
                                if (frm.ShowDialog(this) == DialogResult.OK)
                                {
                                    // For reports taken from m_dcReportIDsToReports this changes
                                    // the cached instance, so later scans in this window reuse the
                                    // chosen printer without prompting.
                                    oSchedulerActiveReport.PrinterName = frm.IActiveReport.PrinterName;
                                    oSchedulerActiveReport.DefaultPrinter = frm.IActiveReport.DefaultPrinter;
                                    oSchedulerActiveReport.QuantityToPrint = frm.IActiveReport.QuantityToPrint;
                                    // DefaultPrinter replaces the chosen name with the system
                                    // default printer read at the start of this method.
                                    if (oSchedulerActiveReport.DefaultPrinter)
                                    {
                                        oSchedulerActiveReport.PrinterName = sDefaultPrinter;
                                    }
                                    else
                                    {
                                        oSchedulerActiveReport.PrinterName = frm.PrinterName;
                                    }
                                }
                                // The dialog is closed and disposed whether or not the user
                                // confirmed it. The report then prints with whatever settings it
                                // holds.
                                frm.Close();
                                frm.Dispose();
                                frm = null;
                            }


                            // A ViewID of 0 means the report has no stored view, so the generated
                            // work order view is used.
                            if (oSchedulerActiveReport.ViewID != 0)
                            {
                                // Loads the view stored for the report. A null result leads to the
                                // "view for the report was not found" error below.
                                m_oIView = m_oDA.GetViewByID(oSchedulerActiveReport.ViewID);
                            }
                            else
                            {
                                // The generated default view is used when the report has no stored
                                // view.
                                m_oIView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                            }

                            if (m_oIView != null)
                            {
                                // resetting the filter column, otherwise data tht is set in UI will corrupt
                                // populating view with data that was previously selected from the form
                                // corrupting the result here.
                                m_oIView.ClearFilterColumns();

                                // Group by window only applies in work-order mode and only when
                                // the configuration allows it.
                                if (m_oConfig.AllowGroupByWindowForScanLabel && this.chkGroupByWindow.Checked && optWorkOrder.Checked) //if using group by window, don't mix the results with other scanning results
                                {
                                    // Fills the view with the items of the window whose ID is the
                                    // scanned text, instead of the work order list.
                                    m_oDA.GetWOViewItemsByWindowID(m_oIView, ScanValue);
                                }
                                else if (optAssembly.Checked)
                                {
                                    // Cut list reports are filled through the sequence ID and
                                    // schedule filter. Other assembly reports use the label query
                                    // with the scanned text.
                                    if (oSchedulerActiveReport.ReportType == SchedulerActiveReportTypes.WorkOrderManagementCutListReport)
                                    {
                                        int iAssemblySequenceNumber = 0;
                                        if (oAssmList != null && oAssmList.Count > 0)
                                        {
                                            // The first returned sequence decides the sequence
                                            // number, so the cut list covers one sequence per
                                            // scan.
                                            iAssemblySequenceNumber = oAssmList[0].SequenceNumber;
                                        }
                                        else                                            
                                        {
                                            // Without a scan result the sequence number comes from
                                            // the scanned text. In assembly mode the key handler
                                            // has already checked that this text is an integer.
                                            iAssemblySequenceNumber = Convert.ToInt32(ScanValue);
                                        }
                                        // A completion scan that found sequences reuses its
                                        // result. A label-only scan looks the sequence up from the
                                        // scanned number.
                                        AssemblySequence assemblySeq = m_oDA.GetAssemblySequenceBySequenceNumber(iAssemblySequenceNumber);
                                        // An ID of 0 means no sequence was found. The view then
                                        // stays empty and the "No assembly sequences were found"
                                        // message follows.
                                        if (assemblySeq.AssemblySequenceID != 0)
                                        {
                                            // Create the two necessary required arguments to filter this.
                                            List<int> assemblySeqIDs = new List<int>(new int[] { assemblySeq.AssemblySequenceID });
                                            List<int> schedIDs = new List<int>();
                                            if (selectedScheduleID.HasValue)
                                            {
                                                schedIDs.Add(selectedScheduleID.Value);
                                            }
                                            // PopulateViewFilterIDs and PurgeViewFilterIDs bracket
                                            // the cut-list query, tied together by the returned
                                            // ID, so they need to stay paired around it.
                                            int oViewFilterReportID = m_oDA.PopulateViewFilterIDs(assemblySeqIDs);
                                            // The paging query is given an empty search text and
                                            // the ID of the filter rows populated just before.
                                            m_oDA.GetAssemblySequenceCutListViewItemsWithPaging(m_oIView, schedIDs, assemblySeqIDs, string.Empty, oViewFilterReportID);
                                            m_oDA.PurgeViewFilterIDs(oViewFilterReportID);
                                        }                                        
                                    }
                                    else
                                    {
                                        // The selected schedule is passed as is, including null
                                        // when none is selected.
                                        m_oDA.GetAssemblyViewItemsForPrintLabel(m_oIView, ScanValue, false, selectedScheduleID);
                                    }
                                }
                                else if (workOrderList != null)
                                {
                                    if (workOrderList.Count > 0)
                                    {
                                        // An empty list from a completion scan loads no items, so
                                        // the "No work orders were found" message follows.
                                        m_oDA.GetWOViewItems(m_oIView, workOrderList);
                                    }
                                }
                                else
                                {
                                    // Label-only work-order scans pass no list, so the view is
                                    // filled from the scanned code, including any " %of%" suffix.
                                    m_oDA.GetWOViewItems(m_oIView, ScanValue);
                                }

                                    // An empty view is handled as "nothing found". The report is
                                    // not printed and the method returns false.
                                    if (m_oIView.ViewItems.Count > 0)
                                    {
                                        ArrayList al = new ArrayList();
                                        // The reporting calls take a list, so the single chosen
                                        // report is wrapped in one.
                                        al.Add(oSchedulerActiveReport);
                                        // Sorts the items before reporting, so the printed order
                                        // follows the view's sort settings.
                                        m_oIView.SortMe();
                                        // Built per print from the loaded view, the configuration
                                        // and the current user.
                                        ViewReporting viewReporting = new ViewReporting(m_oDA, m_oIView, m_oConfig.ViewTagUseColumnName, m_oConfig, m_oClsApplicationObject.User);
                                        // When ShowChooseReportOnScanLabel is on, a chooser dialog
                                        // lets the user print or view. Otherwise the report goes
                                        // straight to print.
                                        if (!m_oConfig.ShowChooseReportOnScanLabel)
                                        {
                                            viewReporting.AdvancedPrintReportsWithSchedulerActiveReport(al);
                                        }
                                        else
                                        {
                                            // The chooser is given the report list and raises
                                            // print or view events, each handled by the reporting
                                            // object built above.
                                            ReportChooser chooser = new ReportChooser(al);                                            
                                            chooser.PrintReports += new ReportChooser.OnPrintReportsHandler(viewReporting.AdvancedPrintReportsWithSchedulerActiveReport);
                                            chooser.ViewReport += new ReportChooser.OnViewReportHandler(viewReporting.AdvancedViewReportWithSchedulerActiveReport);
                                            chooser.ShowDialog(this);
                                            // After the modal dialog returns, the chooser is
                                            // closed and disposed. Nothing it returns is read
                                            // here.
                                            chooser.Close();
                                            chooser.Dispose();
                                        }

                                        viewReporting = null;
                                        // Collects the numbers of the printed items. Only the
                                        // work-order branch below reads it, for the details
                                        // lookup.
                                        string sWONumbers = string.Empty;
                                        // This builds a comma-separated list of numbers from the
                                        // view tags, for example "1001, 1002". The tag type
                                        // follows the scan mode, so work-order mode expects
                                        // WorkOrderViewTag items.
                                        for (int iCount = 0; iCount < m_oIView.ViewItems.Count; iCount++)
                                        {
                                            IViewItem oViewItem = m_oIView.ViewItems[iCount];
                                            if (optWorkOrder.Checked)
                                            {
                                                WorkOrderViewTag oWorkOrderViewTag = (WorkOrderViewTag)oViewItem.Tag;
                                                sWONumbers += oWorkOrderViewTag.WorkOrderNumber;
                                            }
                                            else
                                            {
                                                // Outside work-order mode each tag is read as an
                                                // assembly tag and contributes its Number.
                                                AssemblyToScheduleViewTag oAssemblyToScheduleViewTag = (AssemblyToScheduleViewTag)oViewItem.Tag;
                                                sWONumbers += oAssemblyToScheduleViewTag.Number;
                                            }
                                            if (iCount < m_oIView.ViewItems.Count - 1)
                                            {
                                                sWONumbers += ", ";
                                            }
                                        }

                                        // In label-only scans the key handler did not refresh the
                                        // details panel, so it is refreshed here.
                                        if (!this.cbxWorkOrderComplete.Checked)
                                        {
                                            if (optAssembly.Checked)
                                            {
                                                // The details show the sequence named by the scanned
                                                // text, which the key handler has already checked to
                                                // be an integer.
                                                AssemblySequence oAS = m_oDA.GetAssemblySequenceBySequenceNumber(Convert.ToInt32(ScanValue));
                                                // The image is requested at 150x150, the same size
                                                // the key handler sets on the data layer.
                                                UpdateImage(m_oDA.GetImageForWorkOrder(oAS.LineItemID, 150, 150));
                                                this.ctlAssemblyDetails.SetDetails(oAS);
                                                this.workOrderDetails1.Visible = false;
                                                this.ctlAssemblyDetails.Visible = true;
                                            }

                                            if (optWorkOrder.Checked)
                                            {
                                                // Only the first number in the list is shown. For
                                                // example, "1001, 1002" gives "1001".
                                                Guid oLineItemID = m_oDA.GetLineItemIDByWorkOrderNumber(sWONumbers.Split(',')[0]);
                                                // Guid.Empty means no line item was found for that
                                                // number, and the details panel is left as it was.
                                                if (oLineItemID != Guid.Empty)
                                                {
                                                    // Only the first work order returned for the line
                                                    // item is shown.
                                                    WorkOrder oWorkOrder = m_oDA.GetWorkOrder(oLineItemID, false, false)[0];

                                                    workOrderDetails1.HideShowDetails(true);//show edit controls for admin
                                                    workOrderDetails1.SetDetails(oWorkOrder);
                                                    workOrderDetails1.Visible = true;
                                                    this.ctlAssemblyDetails.Visible = false;

                                                    UpdateImage(oWorkOrder.LineItemImage);
                                                }
                                            }
                                        }
                                        // A successful print saves the current options, so the
                                        // report and scan choices carry over to the next window.
                                        this.SavePreferences();
                                        // The panel turns white but the label text is left as the
                                        // scan step set it.
                                        scanStatusControl1.UpdateScanStatusPanelColor(Color.White);
                                    }
                                    else
                                    {
                                        string sAnalyzedWork = "";
                                        if (optWorkOrder.Checked)
                                        {
                                            sAnalyzedWork = "work orders";
                                        }
                                        else
                                        {
                                            sAnalyzedWork = "assembly sequences";
                                        }
                                        // For example, an assembly scan of "57" with a schedule
                                        // selected reads "No assembly sequences were found for
                                        // input '57', or the sequences were not routed to the
                                        // selected schedule."
                                        string sMessage = "No " + sAnalyzedWork + " were found for input '" + ScanValue + "'";
                                        if (optAssembly.Checked && selectedScheduleID.HasValue)
                                        {
                                            sMessage += ", or the sequences were not routed to the selected schedule";
                                        }
                                        sMessage += ".";
                                        scanStatusControl1.UpdateScanStatusLabel(sMessage);
                                        scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);

                                        if (m_oConfig.ErrorBeep)
                                        {
                                            Scanning.MessageBeep(Resources.Warning);
                                        }

                                        // A failed print returns false. The key handler folds this
                                        // into its printable flag.
                                        bPrinted = false;
                                        SetErrorImage();
                                    }
                            }
                            else
                            {
                                // Reached when GetViewByID finds no view for the report's ViewID.
                                scanStatusControl1.UpdateScanStatusLabel("The view for the report was not found.");
                                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                                if (m_oConfig.ErrorBeep)
                                {
                                    Scanning.MessageBeep(Resources.Warning);
                                }
                                bPrinted = false;
                                SetErrorImage();
                            }
                        }
                        else
                        {
                            // Reached when the report lookup above returned null, or when the
                            // report is not routed to the selected schedule.
                            scanStatusControl1.UpdateScanStatusLabel("No report was selected, or there was an issue loading the report.");
                            scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                            if (m_oConfig.ErrorBeep)
                            {
                                Scanning.MessageBeep(Resources.Warning);
                            }
                            bPrinted = false;
                            SetErrorImage();
                        }
                    }
                }
            }
            else
            {
                // No report is selected, so nothing is printed and the error is shown even when
                // the print flag was set.
                scanStatusControl1.UpdateScanStatusLabel("No report was selected.");
                scanStatusControl1.UpdateScanStatusPanelColor(Color.Red);
                if (m_oConfig.ErrorBeep)
                {
                    Scanning.MessageBeep(Resources.Warning);
                }
                bPrinted = false;
                SetErrorImage();
            }
            // Returns false only for the reported errors. A print skipped because the scan
            // produced nothing printable returns true.
            return bPrinted;
        }

        #endregion

        #region Events
        /// <summary>
        /// Wired to the scan control's KeyPressEvent and KeyPress events and to the form's
        /// KeyPress. Each character builds the buffer, and Enter runs the whole scan.
        /// </summary>
        private void FormUpdateStatusRevised_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            // Resets the cursor on every key, so a wait cursor left by an earlier early return
            // does not stay.
            this.Cursor = Cursors.Default;

            WorkOrderInfoList oWorkOrderInfoList = null;
            AssemblySequenceList oAssmList = null;

            // Characters collect in m_sInput until Enter (13) ends the scan.
            if (e.KeyChar == (char)13)
            {
                // The wait cursor stays on while the data layer and printing run. Each exit path
                // sets it back to the default.
                this.Cursor = Cursors.WaitCursor;

                // Clears the old work order details, so a failed scan never shows the previous
                // result.
                workOrderDetails1.ClearDetails();
                bool bLocationRecognized = false;

                // Trimming drops spaces around the whole scan, but not spaces inside a token.
                m_sInput = m_sInput.Trim();
                // Empty entries are dropped. For example, with "|" as the delimiter, "1234||"
                // yields the single token "1234".
                List<string> oInputs = new List<string>(m_sInput.Split(new string[] { m_oConfig.ScanFormDelimiter }, StringSplitOptions.RemoveEmptyEntries));
                // The buffer is emptied as soon as it is split, so every early return below leaves
                // it empty for the next scan.
                m_sInput = string.Empty;
                int iParseTest = -1;

                // For example, a scan made only of delimiters leaves no tokens, and the window
                // just returns to ready.
                if (oInputs.Count == 0)
                {
                    scanStatusControl1.UpdateInputLabel("Ready for entry");
                    scanStatusControl1.Focus();
                    this.Cursor = Cursors.Default;
                    m_sInput = string.Empty;
                    return;
                }
                else if (oInputs[0].Length > 0 && oInputs[0].IndexOf("%") != -1 
                    || (optAssembly.Checked && !int.TryParse(oInputs[0], out iParseTest)
                    || (optWorkOrder.Checked && !int.TryParse(oInputs[0], out iParseTest) && oInputs[0].IndexOf("of") == -1)))
                {
                    // Only the first token is checked. It fails if it holds "%", if it is not an
                    // integer in assembly mode, or if in work-order mode it is neither an integer
                    // nor contains "of". For example, "12AB" fails and "12 of 3" passes.
                    // Sales-order mode only rejects "%". A sub-location token in first place is
                    // therefore refused in the work-order and assembly modes.
                    scanStatusControl1.UpdateScanStatusLabel("Invalid input: " + oInputs[0]);
                    scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                    scanStatusControl1.Focus();
                    SetErrorImage();

                    if (m_oConfig.ErrorBeep)
                    {
                        Scanning.MessageBeep(Resources.Warning);
                    }
                    this.Cursor = Cursors.Default;
                    m_sInput = string.Empty;
                    return;
                }

                // The prefix marks a token as a sub-location code instead of an item code.
                string subLocationPrefix = m_oConfig.SubLocationScanningPrefix;
                int subLocPrefixLength = subLocationPrefix.Length;
                for (int i = 0; i < oInputs.Count; ++i)
                {
                    string input = oInputs[i];
                    // Only a token strictly longer than the prefix counts, and the prefix compare
                    // ignores case. For example, with a prefix of "SL", the token "sl07" yields
                    // the code "07", while "SL" alone is treated as an ordinary token.
                    if (input.Length > subLocPrefixLength && string.Compare(input.Substring(0, subLocPrefixLength), subLocationPrefix, true) == 0)
                    {
                        // The code is the rest of the token after the prefix. It is matched
                        // against the codes of the current location's sub-locations.
                        string code = input.Substring(subLocPrefixLength, input.Length - subLocPrefixLength);
                        // Sub-locations belong to a location, so without a selected branch the
                        // code cannot be resolved and the scan stops.
                        if (cboLocation.SelectedItem == null)
                        {
                            this.Cursor = Cursors.Default;
                            scanStatusControl1.UpdateScanStatusLabel("Specifying a sub location requires a location to be selected.");
                            scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                            SetErrorImage();

                            if (m_oConfig.ErrorBeep)
                            {
                                Scanning.MessageBeep(Resources.Warning);
                            }
                            return;
                        }

                        // The loop starts at 1 to skip the blank entry that
                        // PopulateSubLocationDropdown always puts at index 0.
                        for (int subLocIndex = 1; subLocIndex < cboSubLocation.Items.Count; ++subLocIndex)
                        {
                            // Entries after index 0 are SubLocation objects added by
                            // PopulateSubLocationDropdown. The code match ignores case.
                            SubLocation subLoc = (SubLocation)cboSubLocation.Items[subLocIndex];
                            if (string.Equals(subLoc.Code, code, StringComparison.OrdinalIgnoreCase))
                            {
                                cboSubLocation.SelectedItem = subLoc;
                                bLocationRecognized = true;
                                break;
                            }
                        }
                        // An unknown code stops the scan before any update. The selected
                        // sub-location is left unchanged.
                        if (!bLocationRecognized)
                        {
                            this.Cursor = Cursors.Default;
                            scanStatusControl1.UpdateScanStatusLabel("Invalid sub location specified for the current location.");
                            scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                            SetErrorImage();

                            if (m_oConfig.ErrorBeep)
                            {
                                Scanning.MessageBeep(Resources.Warning);
                            }
                            return;
                        }

                        // Only the first sub-location token is consumed. If the scan held nothing
                        // else, oInputs is now empty, and the scan just selects the sub-location
                        // without updating or printing.
                        oInputs.RemoveAt(i);
                        break;
                    }
                }

                // Only the first remaining token is used as the item code. Any further tokens are
                // ignored.
                if (oInputs.Count > 0)
                {
                    string sCode = oInputs[0];
                    // With the restriction off, a bare work-order number gets " %of%" appended
                    // before it goes to the data layer. For example, "1234" becomes "1234 %of%". A
                    // code that already contains a space is left as scanned. UpdateDetails strips
                    // the suffix again for display.
                    if (!m_oConfig.RestrictIncompleteWOinScanning && sCode.Length > 0 && optWorkOrder.Checked && sCode.IndexOf(" ") < 0)
                    {
                        sCode += " %of%";
                    }

                    int iParseTestTemp;
                    // This repeats the integer check from 1282 because removing a sub-location
                    // token can shift a different token into index 0.
                    if (optAssembly.Checked && !int.TryParse(sCode, out iParseTestTemp))
                    {
                        // Stops before any data call, so an invalid assembly number never opens a
                        // scan session.
                        this.Cursor = Cursors.Default;
                        scanStatusControl1.UpdateScanStatusLabel("The assembly sequence must be a valid, non-decimal number.");
                        scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                        SetErrorImage();

                        if (m_oConfig.ErrorBeep)
                        {
                            Scanning.MessageBeep(Resources.Warning);
                        }
                        return;
                    }

                    // 150x150 matches the image size requested from GetImageForWorkOrder.
                    m_oDA.ResolutionWidth = 150;
                    m_oDA.ResolutionHeight = 150;

                    bool bIsPrintable = true;
                    // Stays true unless a partial-completion split returns no work orders. It also
                    // serves as the print flag for label mode.
                    bool bUpdated = true;
                    // The location combo accepts typed text, so this is the text shown, not
                    // necessarily a bound branch.
                    string sLocation = cboLocation.Text;
                    // Index 0 is the blank entry, so it maps to an empty sub-location name.
                    string subLocation = (cboSubLocation.SelectedIndex > 0 ? ((SubLocation)cboSubLocation.SelectedItem).Name : string.Empty);
                    // The completion path runs when completion is on. Otherwise only the location
                    // is moved, and only if a location is given.
                    if (this.cbxWorkOrderComplete.Checked)
                    {
                        // Normally the scanned code. A partial completion replaces it with the
                        // number of the new work order from the split.
                        string sNewWONumber = sCode;
                        // Null means no partial line item quantity, so the data layer completes
                        // the full quantity.
                        int? oUpdateQuantity = null;

                        // Partial completion only applies to MTS or PTS work orders. IsMTSorPTS
                        // returns the work order ID through `ref`.
                        if (chkPartiallyComplete.Checked)
                        {
                            int iWorkOrderID = 0;
                            // The scanned code may still carry the " %of%" suffix when it is
                            // passed here.
                            if (m_oDA.IsMTSorPTS(sCode, ref iWorkOrderID))
                            {
                                // The full work order is loaded so its quantity can decide whether
                                // to split.
                                m_oWorkOrder = m_oDA.GetWorkOrderByWorkOrderID(iWorkOrderID);

                                // A work order with a quantity above 1 is split, and the first new
                                // work order is the one completed. A quantity of 1 or less
                                // completes the scanned number as is.
                                if (m_oWorkOrder.Quantity > 1)
                                {
                                    // The manager is created on first use and reused for the life
                                    // of the window.
                                    if (m_oWOManager == null)
                                    {
                                        m_oWOManager = new WorkOrderManager(m_oDA, m_oConfig);
                                    }

                                    WorkOrderList newWorkOrderList;
                                    WorkOrderList oWorkOrderList = new WorkOrderList();
                                    oWorkOrderList.Add(m_oWorkOrder);
                                    // The split takes a one-item list and returns the new work
                                    // orders. Only the first of them is completed.
                                    newWorkOrderList = m_oWOManager.SplitWorkOrders(oWorkOrderList);
                                    if (newWorkOrderList != null && newWorkOrderList.Count > 0)
                                    {
                                        // The scanned number is still used later for the details
                                        // lookup and the input label. Only the completion call
                                        // gets the new number.
                                        sNewWONumber = newWorkOrderList[0].WorkOrderNumber;
                                    }
                                    else
                                    {
                                        // A split that returns nothing skips the status update
                                        // below and prints with `print` set to false.
                                        bUpdated = false;
                                    }
                                }
                            }
                            else
                            {
                                // After this warning the scan continues with sNewWONumber still
                                // equal to the scanned code.
                                System.Windows.Forms.MessageBox.Show("Only MTS or PTS work orders can be partially completed.", "Scan Complete", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
                            }
                        }

                        // The partial line item quantity only applies in work-order mode. Its
                        // checkbox is disabled whenever partial completion is checked, so the two
                        // options never combine.
                        if (optWorkOrder.Checked && chkPartialLineItemQuantity.Enabled && chkPartialLineItemQuantity.Checked && txtPartialLineItemQuantity.Enabled)
                        {
                            // For example, "5" completes a quantity of 5, while "5.5" or an empty
                            // box stops the scan with an error.
                            int quantity = 0;
                            if (!int.TryParse(txtPartialLineItemQuantity.Text, out quantity))
                            {
                                this.Cursor = Cursors.Default;
                                scanStatusControl1.UpdateScanStatusLabel("The partial line item quantity must be a valid, non-decimal number.");
                                scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                                SetErrorImage();

                                if (m_oConfig.ErrorBeep)
                                {
                                    Scanning.MessageBeep(Resources.Warning);
                                }
                                return;
                            }
                            // The "%of%" suffix is only present when it was appended at 1356. A
                            // partial line item quantity is therefore refused when
                            // RestrictIncompleteWOinScanning is on, or when the scanned code
                            // contains a space.
                            if (!sCode.Contains("%of%"))
                            {
                                this.Cursor = Cursors.Default;
                                scanStatusControl1.UpdateScanStatusLabel("A base work order number must be specified when a partial line item quantity is entered.");
                                scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                                SetErrorImage();

                                if (m_oConfig.ErrorBeep)
                                {
                                    Scanning.MessageBeep(Resources.Warning);
                                }
                                return;
                            }
                            // The parsed quantity goes into the work-order completion call below.
                            oUpdateQuantity = quantity;
                        }

                        if (bUpdated)
                        {
                            if (optWorkOrder.Checked)
                            {
                                // Completes the resolved number at the chosen location and
                                // sub-location. The checkbox passes whether child assemblies are
                                // completed too.
                                oWorkOrderInfoList = m_oDA.ScanWorkOrderAsComplete(m_oClsApplicationObject.User.UserID, m_oClsApplicationObject.User.MachineID, sNewWONumber,
                                    sLocation, subLocation, chkUpdateAssSeq2Complete.Checked, 2, 0, null, oUpdateQuantity, true, false, false, null, null, null, false);
                                // Only the work order panel stays visible for work-order scans.
                                this.workOrderDetails1.Visible = true;
                                this.ctlAssemblyDetails.Visible = false;
                                this.ctrlSalesOrderDetails.Visible = false;

                                // UpdateDetails runs first and sets "found." UpdateStatus then
                                // replaces it with the "updated to" message when the work order
                                // was not canceled, shipped or invoiced.
                                UpdateDetails(oWorkOrderInfoList, sCode);
                                UpdateStatus(oWorkOrderInfoList);
                                // Shows the scanned code, not the number of a work order created
                                // by a split.
                                scanStatusControl1.UpdateInputLabel(sCode);
                            }
                            else if (optSalesOrder.Checked)
                            {
                                this.workOrderDetails1.Visible = false;
                                ctlAssemblyDetails.Visible = false;

                                // The quote lookup drives both the panel and the QuoteID that the
                                // completion call below needs.
                                DataSet QuoteInfo = m_oDA.GetQuoteInfoByQuoteNumber(sCode, true);
                                // Reports success or failure from the lookup alone, before the
                                // completion call runs.
                                UpdateSalesOrderDetails(QuoteInfo, sCode);
                                scanStatusControl1.UpdateInputLabel(sCode);                                

                                // Completion by sales order only runs when the quote lookup
                                // produced a QuoteID. It passes a null work order number and the
                                // quote ID instead.
                                if (ctrlSalesOrderDetails.QuoteID.HasValue)
                                {
                                    m_oDA.ScanWorkOrderAsComplete(m_oClsApplicationObject.User.UserID, m_oClsApplicationObject.User.MachineID, null, sLocation, subLocation, chkUpdateAssSeq2Complete.Checked, 2, 0, ctrlSalesOrderDetails.QuoteID.Value, null, true, false, false, null, null, null, false);                                    
                                }
                            }
                            else
                            {
                                // The scan session ID is taken once from the "ScanSessions"
                                // sequence and shared by every assembly scanned in this window.
                                // FormUpdateWorkOrderStatusRevised_Closing releases it.
                                if (m_iLockId == 0)
                                {
                                    // Taken only on the first assembly completion scan, so later
                                    // scans in the same window reuse the session.
                                    m_iLockId = m_oDA.GetNextSequenceNumber("ScanSessions");
                                }
                                int? oSchedId = SelectedScheduleID;
                                // A schedule ID of 0 stands for no selected schedule. Checking
                                // "update child assemblies" switches on the bottom-up recursion
                                // mode.
                                oAssmList = m_oDA.ScanAssemblyInSchedule(m_iLockId, m_oClsApplicationObject.User.UserID, m_oClsApplicationObject.User.MachineID,
                                    oSchedId == null ? 0 : oSchedId.Value, 1, sCode, sLocation, subLocation,
                                    AssemblyStatus.Complete,
                                    chkUpdateAssSeq2Complete.Checked ? ScanAssemblyInScheduleRecursionMode.BottomUpWithSchedulerCheck : ScanAssemblyInScheduleRecursionMode.None,
                                    true, false, false,
                                    chkAssmbliesCompleteWorkorder.Checked, null, false);

                                // An empty result stops before the details update. In label mode
                                // the print still runs and reports that nothing was found.
                                if (oAssmList == null || oAssmList.Count == 0)
                                {
                                    scanStatusControl1.UpdateScanStatusLabel("Assembly Sequence #" + sCode + " is not found or is already completed");
                                    scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                                    SetErrorImage();

                                    if (m_oConfig.ErrorBeep)
                                    {
                                        Scanning.MessageBeep(Resources.Warning);
                                    }
                                }
                                else
                                {
                                    // The first returned sequence is shown, even when the
                                    // recursion completed others too.
                                    AssemblySequence oAssmSeq = oAssmList[0];

                                    scanStatusControl1.UpdateScanStatusLabel("Assm Seq #" + sCode + " found.");
                                    scanStatusControl1.UpdateScanStatusPanelColor(Color.White);

                                    this.workOrderDetails1.Visible = false;
                                    this.ctlAssemblyDetails.Visible = true;
                                    this.ctrlSalesOrderDetails.Visible = false;

                                    this.ctlAssemblyDetails.SetDetails(oAssmSeq);
                                    // The image is requested for the sequence's line item at
                                    // 150x150.
                                    string Image = m_oDA.GetImageForWorkOrder(oAssmSeq.LineItemID, 150, 150);

                                    // A null or empty image string leaves a 1x1 placeholder
                                    // bitmap.
                                    Bitmap oBitmap = new Bitmap(1, 1);
                                    if (!string.IsNullOrEmpty(Image))
                                    {
                                        oBitmap = new Bitmap(new MemoryStream(Convert.FromBase64String(Image)));
                                    }
                                    
                                    this.ctlAssemblyDetails.SetImage(oBitmap);
                                    // Preferences are saved only when a sequence is found, as for
                                    // work-order scans in UpdateDetails.
                                    this.SavePreferences();
                                }
                            }
                        }
                    }
                    else if (!string.IsNullOrEmpty(sLocation))
                    {
                        // With completion off, the item's location is moved instead. The line item
                        // type follows the scan option, so any mode other than work order is sent
                        // as an assembly sequence.
                        bool bLocationChangeDone = m_oDA.UpdateAllLocation(sCode,
                            optWorkOrder.Checked ? (byte)LineItemType.WorkOrder : (byte)LineItemType.AssemblySequence,
                            sLocation, subLocation);
                        if (!bLocationChangeDone)
                        {
                            this.Cursor = Cursors.Default;
                            scanStatusControl1.UpdateScanStatusLabel("Failed to change the location for " + sCode);
                            scanStatusControl1.UpdateScanStatusPanelColor(System.Drawing.Color.Red);
                            SetErrorImage();

                            if (m_oConfig.ErrorBeep)
                            {
                                Scanning.MessageBeep(Resources.Warning);
                            }
                            return;
                        }
                    }

                    // Printing happens only in label mode. It follows every path that reaches
                    // here, including label-only scans with no location.
                    if (m_FormFromStatus == FormFrom.adFormScanLabelReport)
                    {
                        // `bUpdated` is passed as PrintReport's `print` flag. In label-only scans
                        // no work order list is produced, so printing depends on this flag rather
                        // than on the list.
                        bIsPrintable &= PrintReport(oWorkOrderInfoList, bUpdated, oAssmList, sCode);
                    }
                }
                // Puts the window back to ready after a completed scan. Early returns skip this
                // and leave their error shown.
                m_sInput = string.Empty;
                scanStatusControl1.UpdateInputLabel("Ready to entry");
                scanStatusControl1.Focus();
                this.Cursor = Cursors.Default;
            }
            else
            {
                // Control characters other than Enter never enter the buffer.
                if (Char.IsControl(e.KeyChar))
                {
                    // Backspace (8) removes the last buffered character. All other control
                    // characters are ignored.
                    if (e.KeyChar == (char)8)           // backspace
                    {
                        if (m_sInput.Length > 0)
                        {
                            m_sInput = m_sInput.Remove(m_sInput.Length - 1, 1);
                        }
                    }
                }
                else
                {
                    // Each printable character is appended as typed. For example, scanning "1234"
                    // then Enter buffers "1234".
                    m_sInput += e.KeyChar.ToString();
                }
                // The status shows that a scan is being read until Enter ends it.
                scanStatusControl1.UpdateScanStatusLabel("Reading input...");
            }
        }

        /// <summary>
        /// The blank schedule inserted at index 0 has ID 0 and maps to null.
        /// </summary>
        private int? SelectedScheduleID
        {
            get
            {
                int? schedID = null;
                if (cboSchedules.SelectedItem != null)
                {
                    // The as cast gives null for an item that is not a MasterSchedule, which is
                    // treated like no selection.
                    MasterSchedule selectedSchedule = cboSchedules.SelectedItem as MasterSchedule;
                    if (selectedSchedule != null && selectedSchedule.ScheduleID > 0)
                    {
                        schedID = selectedSchedule.ScheduleID;
                    }
                }
                return schedID;
            }
        }
        /// <summary>
        /// Limits cbxReport to the reports routed to the selected schedule, and caches each
        /// schedule's list once per window.
        /// </summary>
        private void FilterReportsBySchedule()
        {
            // Minus one means no report was selected before filtering, so no selection is put back
            // afterwards.
            int iSelectedReportID = -1;
            if (this.cbxReport.SelectedValue != null)
            {
                iSelectedReportID = Convert.ToInt32(this.cbxReport.SelectedValue);
            }

            int? selectedScheduleID = SelectedScheduleID;
            if (selectedScheduleID.HasValue)
            {
                ArrayList arrSchedulerActiveReport = new ArrayList();
                if (m_dcScheduleIDsToScheduleReports.ContainsKey(selectedScheduleID.Value))
                {
                    arrSchedulerActiveReport = m_dcScheduleIDsToScheduleReports[selectedScheduleID.Value];
                }
                else
                {
                    List<SchedulerActiveReportTypes> reportTypes = new List<SchedulerActiveReportTypes>();
                    reportTypes.Add(SchedulerActiveReportTypes.WorkorderManagementPrintLabel);
                    reportTypes.Add(SchedulerActiveReportTypes.WorkOrderManagementCutListReport);
                    arrSchedulerActiveReport = m_oDA.GetScheduleReportsForMasterSchedule(selectedScheduleID.Value, reportTypes);
                    // Fetches the schedule's print-label and cut-list reports. A null result is
                    // not cached, so the next call asks again.
                    if (arrSchedulerActiveReport != null)
                    {
                        m_dcScheduleIDsToScheduleReports.Add(selectedScheduleID.Value, arrSchedulerActiveReport);
                    }
                }

                StringBuilder sb = new StringBuilder();
                string filterStr = string.Empty;
                // Builds a list of IDs from the report objects. Items that are not
                // SchedulerActiveReport are skipped.
                if (arrSchedulerActiveReport != null && arrSchedulerActiveReport.Count > 0)
                {
                    foreach (Object oReport in arrSchedulerActiveReport)
                    {
                        SchedulerActiveReport oReport2 = oReport as SchedulerActiveReport;
                        if (oReport2 != null)
                        {
                            if (sb.Length > 0)
                            {
                                sb.Append(",");
                            }
                            sb.Append(oReport2.ID);
                        }
                    }
                    if (sb.Length > 0)
                    {
                        // For example, reports 4 and 9 give "ReportID IN (4,9)".
                        filterStr = "ReportID IN (" + sb.ToString() + ")";
                    }
                }
                else
                {
                    // "1 = 0" empties the list when the schedule has no reports. If the list holds
                    // no SchedulerActiveReport items, filterStr stays empty and the filter is
                    // lifted.
                    filterStr = "1 = 0";
                }

                // The filter goes on the binding source, so cbxReport shows only the matching rows
                // of the bound table.
                m_oReportsDataSource.Filter = filterStr; 
            }
            else
            {
                // With no schedule the filter is cleared, so assembly mode then lists every bound
                // report, whatever its type.
                m_oReportsDataSource.Filter = string.Empty;
            }
            // This restores the previous report when it survived the filter, and otherwise falls
            // back to the first report left.
            if (iSelectedReportID > -1)
            {
                // Puts back the previous report by ID. If it was filtered out, SelectedValue reads
                // back null.
                this.cbxReport.SelectedValue = iSelectedReportID;
                // Falls back to the first remaining report. When the list is empty, nothing is
                // selected.
                if (this.cbxReport.SelectedValue == null && this.cbxReport.Items.Count > 0)
                {
                    this.cbxReport.SelectedIndex = 0;
                }
            }
        }

        /// <summary>
        /// Schedules are bound before reports. The blank schedule at index 0 lets no schedule be
        /// selected.
        /// </summary>
        private void InitializeForScanPrintLabel()
        {
            // Loads the schedules visible to the current user.
            MasterScheduleList msList = m_oDA.GetAllMasterSchedules(m_oClsApplicationObject.User); 
            MasterSchedule ms = new MasterSchedule();
            ms.Name = string.Empty;
            ms.ScheduleID = 0;
            // The blank schedule with ID 0 goes first, so index 0 means no schedule.
            // SelectedScheduleID maps it to null.
            msList.Insert(0, ms);
            // Binding may select the blank entry and raise cboSchedules_SelectedIndexChanged.
            // Because the blank entry has no ID, that call only clears the report filter.
            cboSchedules.DataSource = msList;
            cboSchedules.DisplayMember = "Name";
            cboSchedules.ValueMember = "ScheduleID";

            // Loads the reports offered for scan print labels into a DataTable with Name and
            // ReportID columns.
            System.Data.DataTable dtReports = m_oDA.GetSchedulerActiveReportsForScanPrintLabel();
            if (dtReports != null)
            {
                // The table goes into the binding source, so later filters act on it without
                // reloading.
                m_oReportsDataSource.DataSource = dtReports;

                cbxReport.DisplayMember = "Name";
                cbxReport.ValueMember = "ReportID";
                // The display and value members are set before binding, so the combo uses them
                // from the first item.
                cbxReport.DataSource = m_oReportsDataSource;
            }

        }

        #endregion

        #region Form events

        private void FormUpdateStatusRevised_Deactivate(object sender, System.EventArgs e)
        {
            // Keystrokes only reach the scan handler while the window is active, so the status
            // warns that scans are lost.
            scanStatusControl1.UpdateFormStatusLabel("Unable to scan, click on form to activate");
            scanStatusControl1.UpdateFormStatusPanelColor(System.Drawing.Color.Red);
        }

        private void FormUpdateStatusRevised_Activated(object sender, System.EventArgs e)
        {
            // Reactivating the window shows it is ready, with a green panel, after any Deactivate
            // warning.
            scanStatusControl1.UpdateFormStatusLabel("Ready to scan");
            scanStatusControl1.UpdateInputLabel("Ready to entry");
            scanStatusControl1.UpdateFormStatusPanelColor(System.Drawing.Color.LightGreen);
        }

        /// <summary>
        /// Wired to all three scan options, this runs both for the option being cleared and for the
        /// one being set. It reads only the current state, so the second run decides the result.
        /// </summary>
        private void ScanOption_CheckChanged(object sender, System.EventArgs e)
        {
            // Focus goes back to the scan control first, so the next scan works after a radio
            // click.
            OnGrabFocus();
            // Partial completion only applies to work orders, so other options turn it off as well
            // as disabling it.
            chkPartiallyComplete.Enabled = optWorkOrder.Checked;
            if (!chkPartiallyComplete.Enabled)
            {
                chkPartiallyComplete.Checked = false;
            }
            // When the configuration marks all as complete, the child-assembly box keeps the
            // visibility Initialize gave it.
            if (!m_oConfig.MarkAllWOAsComplete)
            {
                chkUpdateAssSeq2Complete.Visible = optAssembly.Checked;
            }

            if (m_oConfig.AllowGroupByWindowForScanLabel && m_FormFromStatus == FormFrom.adFormScanLabelReport)
            {
                // Grouping by window only applies to work-order scans in label mode.
                chkGroupByWindow.Visible = this.optWorkOrder.Checked;
            }

            // The last-assembly completion option only shows for assembly scans when the
            // configuration enables it.
            chkAssmbliesCompleteWorkorder.Visible = optAssembly.Checked && m_oConfig.ScanWorkorderCompleteByAssemblies;

            // The partial line item quantity is only for work orders, and never together with
            // partial completion.
            chkPartialLineItemQuantity.Enabled = optWorkOrder.Checked && !chkPartiallyComplete.Checked;
            if (!chkPartialLineItemQuantity.Enabled)
            {
                chkPartialLineItemQuantity.Checked = false;
            }
            txtPartialLineItemQuantity.Enabled = chkPartialLineItemQuantity.Enabled && chkPartialLineItemQuantity.Checked;
            if (!txtPartialLineItemQuantity.Enabled)
            {
                txtPartialLineItemQuantity.Text = string.Empty;
            }

            // Schedules only filter reports for assembly scans, so they show only in label mode
            // with the assembly option.
            lblSchedule.Visible = cboSchedules.Visible = optAssembly.Checked && m_FormFromStatus == FormFrom.adFormScanLabelReport;

            // Records the current report before refiltering, so a report still allowed after the
            // change stays selected.
            int? selectedReportID = null;
            if (optWorkOrder.Checked)
            {
                if (cbxReport.SelectedValue != null)
                {
                    selectedReportID = Convert.ToInt32(cbxReport.SelectedValue);
                }
                else
                {
                    selectedReportID = null;
                }

                // Work-order mode lists only print-label reports. The previous selection is put
                // back when it is still in the list.
                m_oReportsDataSource.Filter = "ReportType = " + System.Convert.ToInt32(SchedulerActiveReportTypes.WorkorderManagementPrintLabel).ToString();

                // If the report is no longer listed, this selection does not apply and the combo
                // may keep whatever the filter left.
                if (selectedReportID.HasValue)
                {
                    cbxReport.SelectedValue = selectedReportID;
                }
            }
            else if (optAssembly.Checked)
            {
                if (cbxReport.SelectedValue != null)
                {
                    selectedReportID = Convert.ToInt32(cbxReport.SelectedValue);
                }
                else
                {
                    selectedReportID = null;
                }

                // Assembly mode filters by the selected schedule instead of by report type. With
                // no schedule, every report is listed.
                FilterReportsBySchedule();

                if (selectedReportID.HasValue)
                {
                    cbxReport.SelectedValue = selectedReportID;
                }
            }
        }

        private void chkUpdateAssSeq2Complete_CheckedChanged(object sender, System.EventArgs e)
        {
            // The only effect is returning focus to the scan control, so the next scan is
            // captured.
            OnGrabFocus();
        }

        private void txtLocation_KeyPress(object sender, System.Windows.Forms.KeyPressEventArgs e)
        {
            if (e.KeyChar == (char)13)
            {
                OnGrabFocus();
            }
        }

        /// <summary>
        /// Selecting a report only returns focus to the scan control. The report is read when
        /// PrintReport runs.
        /// </summary>
        private void cbxReport_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            OnGrabFocus();
        }

        /// <summary>
        /// Updating child assemblies and entering a partial line item quantity both depend on
        /// completion being on.
        /// </summary>
        private void cbxWorkOrderComplete_CheckStateChanged(object sender, System.EventArgs e)
        {
            OnGrabFocus();
            // Turning completion off also unchecks child-assembly updates and locks them. Turning
            // it on checks and enables them again.
            this.chkUpdateAssSeq2Complete.Checked = this.cbxWorkOrderComplete.Checked;
            this.chkUpdateAssSeq2Complete.Enabled = this.cbxWorkOrderComplete.Checked;

            // Partial line item quantities need completion on and partial completion off.
            chkPartialLineItemQuantity.Enabled = cbxWorkOrderComplete.Checked && !chkPartiallyComplete.Checked;
            if (!chkPartialLineItemQuantity.Enabled)
            {
                chkPartialLineItemQuantity.Checked = false;
            }
            txtPartialLineItemQuantity.Enabled = chkPartialLineItemQuantity.Enabled && chkPartialLineItemQuantity.Checked;
            if (!txtPartialLineItemQuantity.Enabled)
            {
                txtPartialLineItemQuantity.Text = string.Empty;
            }
        }

        /// <summary>
        /// This releases the assembly scan session, if one was opened.
        /// </summary>
        private void FormUpdateWorkOrderStatusRevised_Closing(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // Closes the assembly scan session under the same user and machine that opened it,
            // only if one was opened.
            if (m_iLockId != 0)
            {
                m_oDA.ClearScanSessionForAssemblyInSchedule(m_iLockId, m_oClsApplicationObject.User.UserID, m_oClsApplicationObject.User.MachineID);
            }
        }

        private void chkPartial_CheckStateChanged(object sender, EventArgs e)
        {
            OnGrabFocus();

            // Partial completion and the partial line item quantity exclude each other.
            chkPartialLineItemQuantity.Enabled = !chkPartiallyComplete.Checked;
            // An unchecked quantity box also clears and disables its text box below.
            if (!chkPartialLineItemQuantity.Enabled)
            {
                chkPartialLineItemQuantity.Checked = false;
            }
            txtPartialLineItemQuantity.Enabled = chkPartialLineItemQuantity.Enabled && chkPartialLineItemQuantity.Checked;
            if (!txtPartialLineItemQuantity.Enabled)
            {
                txtPartialLineItemQuantity.Text = string.Empty;
            }
        }

        private void chkGroupByWindow_CheckStateChanged(object sender, EventArgs e)
        {
           // Changes to the group-by-window option only restore focus. PrintReport reads the box
           // when it prints.
           OnGrabFocus();
           
        }

        private void cboLocation_KeyPress(object sender, KeyPressEventArgs e)
        {
            // Enter in the location box returns focus to the scan control. Typed location text is
            // kept as the location for the next scan.
            if (e.KeyChar == (char)13)
            {
                OnGrabFocus();
            }
        }

        private void chkPartialLineItem_CheckStateChanged(object sender, EventArgs e)
        {
            OnGrabFocus();

            // The text box follows its checkbox, and it is cleared whenever it is disabled.
            txtPartialLineItemQuantity.Enabled = chkPartialLineItemQuantity.Enabled && chkPartialLineItemQuantity.Checked;
            if (!txtPartialLineItemQuantity.Enabled)
            {
                txtPartialLineItemQuantity.Text = string.Empty;
            }
            // Focus moves to the quantity box after OnGrabFocus, so the box keeps it.
            if (chkPartialLineItemQuantity.Checked)
            {
                txtPartialLineItemQuantity.Focus();                
            }
        }

        private void cboSchedules_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Changing the schedule refilters the reports and tries to keep the current report.
            this.FilterReportsBySchedule();
        }

        private void cboLocation_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Normal selection changes rebuild the sub-location list. Preference loading skips
            // this, and LoadPreferences rebuilds the list once afterwards.
            if (m_SystemSettingUI == false)
            {
                PopulateSubLocationDropdown();
            }
        }

        /// <summary>
        /// The blank entry always sits at index 0. The scan handler and the sub-location name
        /// lookup rely on that.
        /// </summary>
        private void PopulateSubLocationDropdown()
        {
            // Clearing drops any selected sub-location, so a new location never keeps one from the
            // old location.
            cboSubLocation.Items.Clear();
            cboSubLocation.Items.Add(SubLocation.GetBlankEntry());
            // With no bound branch selected, for example after typing a name that matches none,
            // only the blank entry is listed.
            if (cboLocation.SelectedItem != null)
            {
                NameInt oLocation = (NameInt)cboLocation.SelectedItem;
                // Adds the branch's sub-locations in the order GetSubLocationsSorted returns them,
                // after the blank entry.
                foreach (SubLocation subLoc in m_oDA.GetSubLocationsSorted(oLocation.ID))
                {
                    cboSubLocation.Items.Add(subLoc);
                }
            }
        }

      #endregion

    }
}
