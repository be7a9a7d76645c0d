/*
 * A Windows Forms user control that shows one assembly of a work order and lets the user navigate
 * up or down the tracking hierarchy. Initialize stores the data access object and the
 * configuration. DisplayAssembly stores the assembly and its work order, fills the header fields,
 * and loads the assembly's sequence schedules into the grid, tagging each row with its schedule
 * object. The sales order, line item and work order links raise ClimbUp with a display level and
 * the related ID as text. The Details button, the context menu item and a double-click all go
 * through GetDetails, which raises DrillDown for the selected sequence.
 */
using System;
using System.Drawing;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.TrackingShared;

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>
    /// The user control with details of the assembly.
    /// </summary>
    public class TrackingDisplayAssemblyControl : UserControl
    {
        /// <summary>
        /// Set by Initialize and must be non-null before DisplayAssembly is called.
        /// </summary>
        private TrackingDataAccess m_oDataAccess;
        /// <summary>
        /// Set by Initialize. It supplies AlternateRowColor to the grid and to the history control,
        /// and InitializeControls reads it on every call.
        /// </summary>
        private SchedulerConfiguration m_oSchedulerConfig;
        /// <summary>
        /// Set by DisplayAssembly and read by the Get methods and navigation handlers.
        /// </summary>
        private TormeVex.Scheduling.Assembly m_oAssembly;
        /// <summary>
        /// Set by DisplayAssembly together with the assembly. It supplies the three header link
        /// texts, the IDs those links send, and the WorkOrderID used to query schedules.
        /// </summary>
        private TormeVex.Scheduling.WorkOrder m_oWorkOrder;

        #region Component Designer code
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.LinkLabel llLineItemNumber;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.LinkLabel llSalesOrderNumber;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblAssembly;
        private System.Windows.Forms.LinkLabel llWorkOrderNumber;
        /// <summary>
        /// Given only the alternate row color here, by Initialize.
        /// </summary>
        private ZALDETIA.TrackingShared.HistoryListViewControl historyListViewControl1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.GroupBox gbxAssmSeqList;
        private System.Windows.Forms.GroupBox gbxAssmHistory;
        private System.Windows.Forms.GroupBox gbxCommonInfo;
        private System.Windows.Forms.Panel pnlLower;
        private System.Windows.Forms.ToolStrip toolStripAssembly;
        private System.Windows.Forms.ToolStripButton toolStripButtonDetails;
        private System.Windows.Forms.SplitContainer splitContainerTopBottom;
        private System.Windows.Forms.SplitContainer splitContainerLeftRight;
        /// <summary>
        /// Each row's Tag holds the AssemblySequenceSchedule shown in that row, and GetDetails
        /// reads it back.
        /// </summary>
        private System.Windows.Forms.DataGridView dgvAssemblies;
        private System.Windows.Forms.ContextMenuStrip cmsAssemblies;
        private System.Windows.Forms.ToolStripMenuItem detailsToolStripMenuItem;
        /// <summary>
        /// These column Name values are the string keys used for cell lookups in
        /// DisplayAssemblySchedules, so renaming a column breaks those lookups.
        /// </summary>
        private DataGridViewTextBoxColumn chSequence;
        private DataGridViewTextBoxColumn chLocation;
        private DataGridViewTextBoxColumn chSubLocation;
        private DataGridViewTextBoxColumn chSchedule;
        private DataGridViewTextBoxColumn chStatus;
        private System.ComponentModel.IContainer components;
        #endregion

        /// <summary>
        /// Event that occurs when the user wants to navigate up the hierarchy.
        /// </summary>
        public event DrillUpDownEvent ClimbUp;

        /// <summary>
        /// Event that occurs when the user wants to navigate down the hierarchy.
        /// </summary>
        public event DrillUpDownEvent DrillDown;

        /// <summary>
        /// Constructor
        /// </summary>
        public TrackingDisplayAssemblyControl()
        {
            // Must run first, because it creates the split containers that are resized just below.
            InitializeComponent();

            using (Graphics g = this.CreateGraphics()) // Auto scale zoom ratio
            {
                // Designer distances assume 96 DPI and are rescaled to the screen's DPI. At 144
                // DPI, 206 becomes 309 and 460 becomes 690. Convert.ToInt32 rounds halves to the
                // nearest even number.
                splitContainerTopBottom.SplitterDistance = Convert.ToInt32(206 * g.DpiX / 96);
                splitContainerLeftRight.SplitterDistance = Convert.ToInt32(460 * g.DpiX / 96);
            }
        }

        /// <summary>
        /// Overrided Dispose function.
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> if managed resources should be disposed; 
        /// otherwise false.
        /// </param>
        protected override void Dispose(bool disposing)
        {
            // components owns cmsAssemblies, so disposing it also disposes the context menu.
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            // The base class is disposed after the components container, whatever the disposing
            // flag is.
            base.Dispose(disposing);
        }

        /// <summary>
        /// Required method for Designer support.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.label6 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.llLineItemNumber = new System.Windows.Forms.LinkLabel();
            this.label12 = new System.Windows.Forms.Label();
            this.llSalesOrderNumber = new System.Windows.Forms.LinkLabel();
            this.label1 = new System.Windows.Forms.Label();
            this.lblAssembly = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.llWorkOrderNumber = new System.Windows.Forms.LinkLabel();
            this.label5 = new System.Windows.Forms.Label();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.gbxAssmSeqList = new System.Windows.Forms.GroupBox();
            this.dgvAssemblies = new System.Windows.Forms.DataGridView();
            this.cmsAssemblies = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.detailsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripAssembly = new System.Windows.Forms.ToolStrip();
            this.toolStripButtonDetails = new System.Windows.Forms.ToolStripButton();
            this.gbxAssmHistory = new System.Windows.Forms.GroupBox();
            this.historyListViewControl1 = new ZALDETIA.TrackingShared.HistoryListViewControl();
            this.gbxCommonInfo = new System.Windows.Forms.GroupBox();
            this.pnlLower = new System.Windows.Forms.Panel();
            this.splitContainerTopBottom = new System.Windows.Forms.SplitContainer();
            this.splitContainerLeftRight = new System.Windows.Forms.SplitContainer();
            this.chSequence = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSubLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSchedule = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gbxAssmSeqList.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies)).BeginInit();
            this.cmsAssemblies.SuspendLayout();
            this.toolStripAssembly.SuspendLayout();
            this.gbxAssmHistory.SuspendLayout();
            this.gbxCommonInfo.SuspendLayout();
            this.pnlLower.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTopBottom)).BeginInit();
            this.splitContainerTopBottom.Panel1.SuspendLayout();
            this.splitContainerTopBottom.Panel2.SuspendLayout();
            this.splitContainerTopBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerLeftRight)).BeginInit();
            this.splitContainerLeftRight.Panel1.SuspendLayout();
            this.splitContainerLeftRight.Panel2.SuspendLayout();
            this.splitContainerLeftRight.SuspendLayout();
            this.SuspendLayout();
            // 
            // label6
            // 
            this.label6.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label6.Location = new Point(10, 16);
            this.label6.Name = "label6";
            this.label6.Size = new Size(112, 23);
            this.label6.TabIndex = 59;
            this.label6.Text = "Sales order number:";
            // 
            // label7
            // 
            this.label7.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label7.Location = new Point(10, 74);
            this.label7.Name = "label7";
            this.label7.Size = new Size(112, 23);
            this.label7.TabIndex = 60;
            this.label7.Text = "Work order number:";
            // 
            // llLineItemNumber
            // 
            this.llLineItemNumber.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
                        | AnchorStyles.Right)));
            this.llLineItemNumber.Location = new Point(128, 45);
            this.llLineItemNumber.Name = "llLineItemNumber";
            this.llLineItemNumber.Size = new Size(769, 23);
            this.llLineItemNumber.TabIndex = 62;
            this.llLineItemNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.llLineItemNumber.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llLineItemNumber_LinkClicked);
            // 
            // label12
            // 
            this.label12.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label12.Location = new Point(10, 132);
            this.label12.Name = "label12";
            this.label12.Size = new Size(112, 23);
            this.label12.TabIndex = 64;
            this.label12.Text = "Description:";
            // 
            // llSalesOrderNumber
            // 
            this.llSalesOrderNumber.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
                        | AnchorStyles.Right)));
            this.llSalesOrderNumber.Location = new Point(128, 16);
            this.llSalesOrderNumber.Name = "llSalesOrderNumber";
            this.llSalesOrderNumber.Size = new Size(769, 23);
            this.llSalesOrderNumber.TabIndex = 56;
            this.llSalesOrderNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.llSalesOrderNumber.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llSalesOrderNumber_LinkClicked);
            // 
            // label1
            // 
            this.label1.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label1.Location = new Point(10, 45);
            this.label1.Name = "label1";
            this.label1.Size = new Size(112, 23);
            this.label1.TabIndex = 51;
            this.label1.Text = "Line item number:";
            // 
            // lblAssembly
            // 
            this.lblAssembly.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
                        | AnchorStyles.Right)));
            this.lblAssembly.Location = new Point(128, 103);
            this.lblAssembly.Name = "lblAssembly";
            this.lblAssembly.Size = new Size(769, 23);
            this.lblAssembly.TabIndex = 58;
            this.lblAssembly.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // label4
            // 
            this.label4.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.label4.Location = new Point(10, 103);
            this.label4.Name = "label4";
            this.label4.Size = new Size(112, 23);
            this.label4.TabIndex = 57;
            this.label4.Text = "Assembly:";
            // 
            // llWorkOrderNumber
            // 
            this.llWorkOrderNumber.Anchor = ((AnchorStyles)(((AnchorStyles.Top | AnchorStyles.Left) 
                        | AnchorStyles.Right)));
            this.llWorkOrderNumber.Location = new Point(128, 74);
            this.llWorkOrderNumber.Name = "llWorkOrderNumber";
            this.llWorkOrderNumber.Size = new Size(769, 23);
            this.llWorkOrderNumber.TabIndex = 67;
            this.llWorkOrderNumber.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.llWorkOrderNumber.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llWorkOrderNumber_LinkClicked);
            // 
            // label5
            // 
            this.label5.Location = new Point(0, 600);
            this.label5.Name = "label5";
            this.label5.Size = new Size(100, 8);
            this.label5.TabIndex = 73;
            // 
            // txtDescription
            // 
            this.txtDescription.Anchor = ((AnchorStyles)((((AnchorStyles.Top | AnchorStyles.Bottom) 
                        | AnchorStyles.Left)
                        | AnchorStyles.Right)));
            this.txtDescription.BackColor = System.Drawing.SystemColors.Window;
            this.txtDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.txtDescription.Location = new Point(128, 132);
            this.txtDescription.Multiline = true;
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.ReadOnly = true;
            this.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtDescription.Size = new Size(769, 67);
            this.txtDescription.TabIndex = 74;
            this.txtDescription.TabStop = false;
            // 
            // gbxAssmSeqList
            // 
            this.gbxAssmSeqList.BackColor = System.Drawing.SystemColors.Window;
            this.gbxAssmSeqList.Controls.Add(this.dgvAssemblies);
            this.gbxAssmSeqList.Controls.Add(this.toolStripAssembly);
            this.gbxAssmSeqList.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbxAssmSeqList.Location = new Point(0, 0);
            this.gbxAssmSeqList.Name = "gbxAssmSeqList";
            this.gbxAssmSeqList.Size = new Size(467, 401);
            this.gbxAssmSeqList.TabIndex = 75;
            this.gbxAssmSeqList.TabStop = false;
            this.gbxAssmSeqList.Text = "Assembly sequence list";
            // 
            // dgvAssemblies
            // 
            this.dgvAssemblies.AllowUserToAddRows = false;
            this.dgvAssemblies.AllowUserToDeleteRows = false;
            this.dgvAssemblies.AllowUserToResizeRows = false;
            this.dgvAssemblies.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvAssemblies.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvAssemblies.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvAssemblies.Columns.AddRange(new DataGridViewColumn[] {
            this.chSequence,
            this.chLocation,
            this.chSubLocation,
            this.chSchedule,
            this.chStatus});
            this.dgvAssemblies.ContextMenuStrip = this.cmsAssemblies;
            this.dgvAssemblies.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvAssemblies.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgvAssemblies.Location = new Point(3, 41);
            this.dgvAssemblies.MultiSelect = false;
            this.dgvAssemblies.Name = "dgvAssemblies";
            this.dgvAssemblies.ReadOnly = true;
            this.dgvAssemblies.RowHeadersVisible = false;
            this.dgvAssemblies.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvAssemblies.Size = new Size(461, 357);
            this.dgvAssemblies.TabIndex = 70;
            this.dgvAssemblies.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssemblies_CellDoubleClick);
            this.dgvAssemblies.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvAssemblies_CellMouseDown);
            // 
            // cmsAssemblies
            // 
            this.cmsAssemblies.Items.AddRange(new ToolStripItem[] {
            this.detailsToolStripMenuItem});
            this.cmsAssemblies.Name = "cmsAssemblies";
            this.cmsAssemblies.Size = new Size(110, 26);
            // 
            // detailsToolStripMenuItem
            // 
            this.detailsToolStripMenuItem.Image = ZALDETIA.SchedulerNET.Properties.Resources.XPInfo;
            this.detailsToolStripMenuItem.Name = "detailsToolStripMenuItem";
            this.detailsToolStripMenuItem.Size = new Size(109, 22);
            this.detailsToolStripMenuItem.Text = "Details";
            this.detailsToolStripMenuItem.Click += new System.EventHandler(this.detailsToolStripMenuItem_Click);
            // 
            // toolStripAssembly
            // 
            this.toolStripAssembly.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripAssembly.Items.AddRange(new ToolStripItem[] {
            this.toolStripButtonDetails});
            this.toolStripAssembly.Location = new Point(3, 16);
            this.toolStripAssembly.Name = "toolStripAssembly";
            this.toolStripAssembly.Size = new Size(461, 25);
            this.toolStripAssembly.Stretch = true;
            this.toolStripAssembly.TabIndex = 69;
            // 
            // toolStripButtonDetails
            // 
            this.toolStripButtonDetails.Image = ZALDETIA.SchedulerNET.Properties.Resources.XPInfo;
            this.toolStripButtonDetails.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolStripButtonDetails.Name = "toolStripButtonDetails";
            this.toolStripButtonDetails.Size = new Size(62, 22);
            this.toolStripButtonDetails.Text = "Details";
            this.toolStripButtonDetails.Click += new System.EventHandler(this.btnAssemblySequenceDetails_Click);
            // 
            // gbxAssmHistory
            // 
            this.gbxAssmHistory.BackColor = System.Drawing.SystemColors.Window;
            this.gbxAssmHistory.Controls.Add(this.historyListViewControl1);
            this.gbxAssmHistory.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbxAssmHistory.Location = new Point(0, 0);
            this.gbxAssmHistory.Name = "gbxAssmHistory";
            this.gbxAssmHistory.Size = new Size(432, 401);
            this.gbxAssmHistory.TabIndex = 76;
            this.gbxAssmHistory.TabStop = false;
            this.gbxAssmHistory.Text = "Assembly history";
            // 
            // historyListViewControl1
            // 
            this.historyListViewControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.historyListViewControl1.Location = new Point(3, 16);
            this.historyListViewControl1.Name = "historyListViewControl1";
            this.historyListViewControl1.Size = new Size(426, 382);
            this.historyListViewControl1.TabIndex = 71;
            // 
            // gbxCommonInfo
            // 
            this.gbxCommonInfo.BackColor = System.Drawing.SystemColors.Window;
            this.gbxCommonInfo.Controls.Add(this.label6);
            this.gbxCommonInfo.Controls.Add(this.label1);
            this.gbxCommonInfo.Controls.Add(this.llSalesOrderNumber);
            this.gbxCommonInfo.Controls.Add(this.txtDescription);
            this.gbxCommonInfo.Controls.Add(this.label4);
            this.gbxCommonInfo.Controls.Add(this.label12);
            this.gbxCommonInfo.Controls.Add(this.llWorkOrderNumber);
            this.gbxCommonInfo.Controls.Add(this.lblAssembly);
            this.gbxCommonInfo.Controls.Add(this.llLineItemNumber);
            this.gbxCommonInfo.Controls.Add(this.label7);
            this.gbxCommonInfo.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbxCommonInfo.Location = new Point(0, 0);
            this.gbxCommonInfo.Name = "gbxCommonInfo";
            this.gbxCommonInfo.Size = new Size(903, 206);
            this.gbxCommonInfo.TabIndex = 77;
            this.gbxCommonInfo.TabStop = false;
            this.gbxCommonInfo.Text = "General information";
            // 
            // pnlLower
            // 
            this.pnlLower.Controls.Add(this.splitContainerTopBottom);
            this.pnlLower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlLower.Location = new Point(0, 0);
            this.pnlLower.Name = "pnlLower";
            this.pnlLower.Size = new Size(903, 611);
            this.pnlLower.TabIndex = 78;
            // 
            // splitContainerTopBottom
            // 
            this.splitContainerTopBottom.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerTopBottom.Location = new Point(0, 0);
            this.splitContainerTopBottom.Name = "splitContainerTopBottom";
            this.splitContainerTopBottom.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerTopBottom.Panel1
            // 
            this.splitContainerTopBottom.Panel1.Controls.Add(this.gbxCommonInfo);
            // 
            // splitContainerTopBottom.Panel2
            // 
            this.splitContainerTopBottom.Panel2.Controls.Add(this.splitContainerLeftRight);
            this.splitContainerTopBottom.Size = new Size(903, 611);
            this.splitContainerTopBottom.SplitterDistance = 206;
            this.splitContainerTopBottom.TabIndex = 78;
            // 
            // splitContainerLeftRight
            // 
            this.splitContainerLeftRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerLeftRight.Location = new Point(0, 0);
            this.splitContainerLeftRight.Name = "splitContainerLeftRight";
            // 
            // splitContainerLeftRight.Panel1
            // 
            this.splitContainerLeftRight.Panel1.Controls.Add(this.gbxAssmSeqList);
            // 
            // splitContainerLeftRight.Panel2
            // 
            this.splitContainerLeftRight.Panel2.Controls.Add(this.gbxAssmHistory);
            this.splitContainerLeftRight.Size = new Size(903, 401);
            this.splitContainerLeftRight.SplitterDistance = 467;
            this.splitContainerLeftRight.TabIndex = 0;
            // 
            // chSequence
            // 
            this.chSequence.FillWeight = 17F;
            this.chSequence.HeaderText = "Sequence #";
            this.chSequence.Name = "chSequence";
            this.chSequence.ReadOnly = true;
            // 
            // chLocation
            // 
            this.chLocation.FillWeight = 19F;
            this.chLocation.HeaderText = "Location";
            this.chLocation.Name = "chLocation";
            this.chLocation.ReadOnly = true;
            // 
            // chSubLocation
            // 
            this.chSubLocation.FillWeight = 19F;
            this.chSubLocation.HeaderText = "Sub location";
            this.chSubLocation.Name = "chSubLocation";
            this.chSubLocation.ReadOnly = true;
            // 
            // chSchedule
            // 
            this.chSchedule.FillWeight = 25F;
            this.chSchedule.HeaderText = "Schedule Name";
            this.chSchedule.Name = "chSchedule";
            this.chSchedule.ReadOnly = true;
            // 
            // chStatus
            // 
            this.chStatus.FillWeight = 20F;
            this.chStatus.HeaderText = "Status";
            this.chStatus.Name = "chStatus";
            this.chStatus.ReadOnly = true;
            // 
            // TrackingDisplayAssemblyControl
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.pnlLower);
            this.Controls.Add(this.label5);
            this.Name = "TrackingDisplayAssemblyControl";
            this.Size = new Size(903, 611);
            this.gbxAssmSeqList.ResumeLayout(false);
            this.gbxAssmSeqList.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvAssemblies)).EndInit();
            this.cmsAssemblies.ResumeLayout(false);
            this.toolStripAssembly.ResumeLayout(false);
            this.toolStripAssembly.PerformLayout();
            this.gbxAssmHistory.ResumeLayout(false);
            this.gbxCommonInfo.ResumeLayout(false);
            this.gbxCommonInfo.PerformLayout();
            this.pnlLower.ResumeLayout(false);
            this.splitContainerTopBottom.Panel1.ResumeLayout(false);
            this.splitContainerTopBottom.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerTopBottom)).EndInit();
            this.splitContainerTopBottom.ResumeLayout(false);
            this.splitContainerLeftRight.Panel1.ResumeLayout(false);
            this.splitContainerLeftRight.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerLeftRight)).EndInit();
            this.splitContainerLeftRight.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Initialize stuff
        /// </summary>
        /// 
        /// <param name="da">
        /// <see cref="TrackingDataAccess">TrackingDataAccess</see> object
        /// </param>
        /// 
        /// <param name="config">
        /// <see cref="SchedulerConfiguration">SchedulerConfiguration</see> object
        /// </param>
        public void Initialize(TrackingDataAccess da, SchedulerConfiguration config)
        {
            // Nothing is null-checked here. A null data access object only fails later, when
            // DisplayAssemblySchedules queries it.
            m_oDataAccess = da;
            m_oSchedulerConfig = config;

            // Requires m_oSchedulerConfig to be assigned first, because InitializeControls reads
            // AlternateRowColor from it. Initialize must run before DisplayAssembly.
            InitializeControls();

            // The history control gets the same alternating row color as the assembly grid.
            historyListViewControl1.Initialize(m_oSchedulerConfig.AlternateRowColor);
        }

        /// <summary>
        /// Blanks the header texts, empties the grid and reapplies the alternating row style.
        /// Initialize and DisplayAssembly both call it, and it throws a NullReferenceException if
        /// the configuration has not been set.
        /// </summary>
        private void InitializeControls()
        {
            llSalesOrderNumber.Text = "";
            llLineItemNumber.Text = "";
            llWorkOrderNumber.Text = "";
            lblAssembly.Text = "";
            txtDescription.Text = "";
            // This clear is what leaves the grid empty when DisplayAssembly receives a null
            // assembly.
            dgvAssemblies.Rows.Clear();

            // A new style object is built on each call and replaces the grid's previous one.
            DataGridViewCellStyle cellStyle = new DataGridViewCellStyle();
            cellStyle.BackColor = m_oSchedulerConfig.AlternateRowColor;
            dgvAssemblies.AlternatingRowsDefaultCellStyle = cellStyle;
        }

        /// <summary>
        /// Displays info about the assembly.
        /// </summary>
        /// <param name="assembly">
        /// <see cref="ZALDETIA.TrackingShared.Assembly">Assembly</see> object.
        /// </param>
        /// <param name="wo">
        /// <see cref="TormeVex.Scheduling.WorkOrder">WorkOrder</see> object.
        /// </param>
        public void DisplayAssembly(TormeVex.Scheduling.Assembly assembly, TormeVex.Scheduling.WorkOrder wo)
        {
            // Clears the previous assembly's values first, so a null assembly leaves every field
            // blank and the grid empty.
            InitializeControls();

            // The previous assembly is replaced even by null, after which GetAssemblyID throws.
            m_oAssembly = assembly;
            // The work order is stored even when the assembly is null, and only the assembly is
            // null-checked. The Get methods and link handlers need a non-null work order.
            m_oWorkOrder = wo;

            // For a null assembly the data access object is never queried.
            if (m_oAssembly != null)
            {
                // The header is filled before the schedule query, so it still shows if that query
                // throws.
                DisplayCommonInfo();
                DisplayAssemblySchedules();
            }
        }

        /// <summary>
        /// Quote ID
        /// </summary>
        /// <returns>
        /// GUID for the quote displayed.
        /// </returns>
        public Guid GetQuoteID()
        {
            // Each Get method reads the stored work order or assembly directly, so calling one
            // before DisplayAssembly, or after it received null, throws.
            return m_oWorkOrder.QuoteID;
        }

        /// <summary>
        /// LineItem ID
        /// </summary>
        /// <returns>
        /// GUID for the line item displayed.
        /// </returns>
        public Guid GetLineItemID()
        {
            return m_oWorkOrder.LineItemID;
        }

        /// <summary>
        /// WorkOrder ID
        /// </summary>
        /// <returns>
        /// ID for the work order displayed.
        /// </returns>
        public int GetWorkOrderID()
        {
            return m_oWorkOrder.WorkOrderID;
        }

        /// <summary>
        /// Assembly ID
        /// </summary>
        /// <returns>
        /// ID for the assembly displayed
        /// </returns>
        public int GetAssemblyID()
        {
            return m_oAssembly.AssemblyID;
        }

        /// <summary>
        /// Assumes both m_oWorkOrder and m_oAssembly are set. DisplayAssembly calls this only for a
        /// non-null assembly.
        /// </summary>
        private void DisplayCommonInfo()
        {
            llSalesOrderNumber.Text = m_oWorkOrder.SalesOrderNumber;
            // Only the line item number needs converting to text. The sales order and work order
            // numbers are assigned as they are.
            llLineItemNumber.Text = m_oWorkOrder.LineItemNumber.ToString();
            llWorkOrderNumber.Text = m_oWorkOrder.WorkOrderNumber;
            lblAssembly.Text = m_oAssembly.AssemblyName;
            txtDescription.Text = m_oAssembly.Description;
        }

        /// <summary>
        /// Queries the data access object by the current work order ID and assembly ID, then adds
        /// one grid row per schedule in the order the list returns them.
        /// </summary>
        private void DisplayAssemblySchedules()
        {
            dgvAssemblies.Rows.Clear();

            List<AssemblySequenceSchedule> schedules = m_oDataAccess.GetAssemblySequenceSchedulesForWorkOrderAndAssembly(m_oWorkOrder.WorkOrderID, m_oAssembly.AssemblyID);
            // A null list leaves the grid empty.
            if (schedules != null)
            {
                // An empty list adds no rows, but the grid is still refreshed.
                for (int i = 0; i < schedules.Count; i++)
                {
                    AssemblySequenceSchedule schedule = schedules[i];

                    dgvAssemblies.Rows.Add();

                    // Row i is the row just added only because the grid was cleared above and
                    // AllowUserToAddRows is false, so there is no trailing new-row placeholder.
                    dgvAssemblies.Rows[i].Cells["chSequence"].Value = schedule.AssemblySequence.SequenceNumber.ToString();
                    // Location and sub location are stored as they come, while the sequence number
                    // and status are turned into strings. For example, sequence number 3 shows as
                    // "3".
                    dgvAssemblies.Rows[i].Cells["chLocation"].Value = schedule.AssemblySequence.Location;
                    dgvAssemblies.Rows[i].Cells["chSubLocation"].Value = schedule.AssemblySequence.SubLocation;
                    dgvAssemblies.Rows[i].Cells["chSchedule"].Value = schedule.Schedule.MasterScheduleName;
                    dgvAssemblies.Rows[i].Cells["chStatus"].Value = schedule.Status.ToString();
                    // GetDetails casts this Tag back to AssemblySequenceSchedule, so every row
                    // must carry one.
                    dgvAssemblies.Rows[i].Tag = schedule;
                }

                // Repaints the grid once, after all rows have been filled.
                dgvAssemblies.Refresh();
            }
        }

        /// <summary>
        /// Shared by the toolbar button, the context menu item and a grid double-click, so all
        /// three act on the same selected row.
        /// </summary>
        private void GetDetails()
        {
            // With nothing selected, no navigation happens. MultiSelect is false, so there is at
            // most one selected row.
            if (dgvAssemblies.SelectedRows.Count > 0)
            {
                // The cast throws if a row's Tag is not an AssemblySequenceSchedule.
                AssemblySequenceSchedule sequence = (AssemblySequenceSchedule)dgvAssemblies.SelectedRows[0].Tag;
                // Passes the sequence ID as a string. Handlers receive only the display level and
                // this text.
                if (DrillDown != null)
                    DrillDown(DisplayOptions.ASSEMBLY_SEQUENCE, sequence.AssemblySequence.AssemblySequenceID.ToString());
            }
        }

        /// <summary>
        /// Each link sends a hierarchy level plus the matching ID of the stored work order as text.
        /// The quote and line item IDs are GUIDs in their default hyphenated form.
        /// </summary>
        private void llSalesOrderNumber_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            // Navigation is silently skipped when no handler is attached.
            if (ClimbUp != null)
                ClimbUp(DisplayOptions.QUOTE, m_oWorkOrder.QuoteID.ToString());
        }

        private void llLineItemNumber_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (ClimbUp != null)
                ClimbUp(DisplayOptions.LINE_ITEM, m_oWorkOrder.LineItemID.ToString());
        }

        /// <summary>
        /// The integer work order ID is sent as its decimal text, so ID 1057 becomes "1057".
        /// </summary>
        private void llWorkOrderNumber_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            if (ClimbUp != null)
                ClimbUp(DisplayOptions.WORK_ORDER, m_oWorkOrder.WorkOrderID.ToString());
        }

        private void btnAssemblySequenceDetails_Click(object sender, EventArgs e)
        {
            this.GetDetails();
        }

        private void detailsToolStripMenuItem_Click(object sender, EventArgs e)
        {
            this.GetDetails();
        }

        /// <summary>
        /// The clicked cell's indexes are ignored, so a double-click on a column header also opens
        /// details for whichever row is currently selected.
        /// </summary>
        private void dgvAssemblies_CellDoubleClick(object sender, DataGridViewCellEventArgs e)
        {
            this.GetDetails();
        }

        /// <summary>
        /// Only right-clicks need handling here, because a left click already selects the row
        /// through the grid's own behaviour.
        /// </summary>
        private void dgvAssemblies_CellMouseDown(object sender, DataGridViewCellMouseEventArgs e)
        {
            // Select the row we right-clicked on
            if (e.RowIndex > -1 && e.Button == MouseButtons.Right && !dgvAssemblies.Rows[e.RowIndex].Selected)
            {
                // The context menu's Details reads SelectedRows[0], so the right-clicked row must
                // be selected before the menu opens. A RowIndex of -1 is the header row and is
                // ignored.
                dgvAssemblies.ClearSelection();
                // With MultiSelect off, this makes the right-clicked row the only entry in
                // SelectedRows.
                dgvAssemblies.Rows[e.RowIndex].Selected = true;
            }
        }
    }
}
