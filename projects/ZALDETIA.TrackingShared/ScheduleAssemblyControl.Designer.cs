using System.ComponentModel;

namespace ZALDETIA.TrackingShared
{
	partial class ScheduleAssemblyControl
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ScheduleAssemblyControl));
			this.gbxSchedule = new System.Windows.Forms.GroupBox();
			this.dgvAssm = new System.Windows.Forms.DataGridView();
			this.contextMenu1 = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.detailsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.paperworkToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.rushToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.removeRushToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.reworkToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
			this.toolStrip1 = new System.Windows.Forms.ToolStrip();
			this.toolStripButtonDetails = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonPaperwork = new System.Windows.Forms.ToolStripButton();
			this.btnRush = new System.Windows.Forms.ToolStripButton();
			this.btnRemoveRush = new System.Windows.Forms.ToolStripButton();
			this.btnRework = new System.Windows.Forms.ToolStripButton();
			this.toolStripButtonHistory = new System.Windows.Forms.ToolStripButton();
			this.historyListViewControl1 = new HistoryListViewControl();
			this.chRushRework = new System.Windows.Forms.DataGridViewImageColumn();
			this.chAssmName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAssmDesc = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chStartDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chSeqNum = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chSubLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chUser = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chScanTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.gbxSchedule.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvAssm)).BeginInit();
			this.contextMenu1.SuspendLayout();
			this.toolStrip1.SuspendLayout();
			this.SuspendLayout();
			// 
			// gbxSchedule
			// 
			this.gbxSchedule.Controls.Add(this.dgvAssm);
			this.gbxSchedule.Controls.Add(this.toolStrip1);
			this.gbxSchedule.Controls.Add(this.historyListViewControl1);
			resources.ApplyResources(this.gbxSchedule, "gbxSchedule");
			this.gbxSchedule.Name = "gbxSchedule";
			this.gbxSchedule.TabStop = false;
			// 
			// dgvAssm
			// 
			this.dgvAssm.AllowUserToAddRows = false;
			this.dgvAssm.AllowUserToDeleteRows = false;
			this.dgvAssm.AllowUserToResizeRows = false;
			this.dgvAssm.BackgroundColor = System.Drawing.SystemColors.Window;
			this.dgvAssm.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.dgvAssm.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chRushRework,
            this.chAssmName,
            this.chAssmDesc,
            this.chStartDate,
            this.chSeqNum,
            this.chLocation,
            this.chSubLocation,
            this.chStatus,
            this.chUser,
            this.chScanTime});
			this.dgvAssm.ContextMenuStrip = this.contextMenu1;
			resources.ApplyResources(this.dgvAssm, "dgvAssm");
			this.dgvAssm.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
			this.dgvAssm.Name = "dgvAssm";
			this.dgvAssm.ReadOnly = true;
			this.dgvAssm.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single;
			this.dgvAssm.RowHeadersVisible = false;
			this.dgvAssm.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
			this.dgvAssm.StandardTab = true;
			this.dgvAssm.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvAssm_CellDoubleClick);
			this.dgvAssm.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvAssm_CellMouseDown);
			this.dgvAssm.SelectionChanged += new System.EventHandler(this.dgvAssm_SelectionChanged);
			// 
			// contextMenu1
			// 
			this.contextMenu1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.detailsToolStripMenuItem,
            this.paperworkToolStripMenuItem,
            this.rushToolStripMenuItem,
            this.removeRushToolStripMenuItem,
            this.reworkToolStripMenuItem});
			this.contextMenu1.Name = "contextMenu1";
			resources.ApplyResources(this.contextMenu1, "contextMenu1");
			// 
			// detailsToolStripMenuItem
			// 
			this.detailsToolStripMenuItem.Image = TrackingShared.Properties.Resources.XPInfo;
			this.detailsToolStripMenuItem.Name = "detailsToolStripMenuItem";
			resources.ApplyResources(this.detailsToolStripMenuItem, "detailsToolStripMenuItem");
			this.detailsToolStripMenuItem.Click += new System.EventHandler(this.detailsToolStripMenuItem_Click);
			// 
			// paperworkToolStripMenuItem
			// 
			this.paperworkToolStripMenuItem.Image = TrackingShared.Properties.Resources.XPPaperwork;
			this.paperworkToolStripMenuItem.Name = "paperworkToolStripMenuItem";
			resources.ApplyResources(this.paperworkToolStripMenuItem, "paperworkToolStripMenuItem");
			this.paperworkToolStripMenuItem.Click += new System.EventHandler(this.paperworkToolStripMenuItem_Click);
			// 
			// rushToolStripMenuItem
			// 
			this.rushToolStripMenuItem.Image = TrackingShared.Properties.Resources.XPRush;
			this.rushToolStripMenuItem.Name = "rushToolStripMenuItem";
			resources.ApplyResources(this.rushToolStripMenuItem, "rushToolStripMenuItem");
			this.rushToolStripMenuItem.Click += new System.EventHandler(this.mnuMarkWorkOrderRushOrRemoveRush_Click);
			// 
			// removeRushToolStripMenuItem
			// 
			this.removeRushToolStripMenuItem.Image = TrackingShared.Properties.Resources.XPRemoveRush;
			this.removeRushToolStripMenuItem.Name = "removeRushToolStripMenuItem";
			resources.ApplyResources(this.removeRushToolStripMenuItem, "removeRushToolStripMenuItem");
			this.removeRushToolStripMenuItem.Click += new System.EventHandler(this.mnuMarkWorkOrderRushOrRemoveRush_Click);
			// 
			// reworkToolStripMenuItem
			// 
			this.reworkToolStripMenuItem.Image = TrackingShared.Properties.Resources.XPRework;
			this.reworkToolStripMenuItem.Name = "reworkToolStripMenuItem";
			resources.ApplyResources(this.reworkToolStripMenuItem, "reworkToolStripMenuItem");
			this.reworkToolStripMenuItem.Click += new System.EventHandler(this.reworkToolStripMenuItem_Click);
			// 
			// toolStrip1
			// 
			this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripButtonDetails,
            this.toolStripButtonPaperwork,
            this.btnRush,
            this.btnRemoveRush,
            this.btnRework,
            this.toolStripButtonHistory});
			resources.ApplyResources(this.toolStrip1, "toolStrip1");
			this.toolStrip1.Name = "toolStrip1";
			this.toolStrip1.Stretch = true;
			// 
			// toolStripButtonDetails
			// 
			this.toolStripButtonDetails.Image = TrackingShared.Properties.Resources.XPInfo;
			resources.ApplyResources(this.toolStripButtonDetails, "toolStripButtonDetails");
			this.toolStripButtonDetails.Name = "toolStripButtonDetails";
			this.toolStripButtonDetails.Click += new System.EventHandler(this.toolStripButtonDetails_Click);
			// 
			// toolStripButtonPaperwork
			// 
			this.toolStripButtonPaperwork.Image = TrackingShared.Properties.Resources.XPPaperwork;
			resources.ApplyResources(this.toolStripButtonPaperwork, "toolStripButtonPaperwork");
			this.toolStripButtonPaperwork.Name = "toolStripButtonPaperwork";
			this.toolStripButtonPaperwork.Click += new System.EventHandler(this.toolStripButtonPaperwork_Click);
			// 
			// btnRush
			// 
			this.btnRush.Image = TrackingShared.Properties.Resources.XPRush;
			resources.ApplyResources(this.btnRush, "btnRush");
			this.btnRush.Name = "btnRush";
			this.btnRush.Click += new System.EventHandler(this.mnuMarkWorkOrderRushOrRemoveRush_Click);
			// 
			// btnRemoveRush
			// 
			this.btnRemoveRush.Image = TrackingShared.Properties.Resources.XPRemoveRush;
			resources.ApplyResources(this.btnRemoveRush, "btnRemoveRush");
			this.btnRemoveRush.Name = "btnRemoveRush";
			this.btnRemoveRush.Click += new System.EventHandler(this.mnuMarkWorkOrderRushOrRemoveRush_Click);
			// 
			// btnRework
			// 
			this.btnRework.Image = TrackingShared.Properties.Resources.XPRework;
			resources.ApplyResources(this.btnRework, "btnRework");
			this.btnRework.Name = "btnRework";
			this.btnRework.Click += new System.EventHandler(this.btnRework_Click);
			// 
			// toolStripButtonHistory
			// 
			this.toolStripButtonHistory.Image = TrackingShared.Properties.Resources.XPHistory;
			resources.ApplyResources(this.toolStripButtonHistory, "toolStripButtonHistory");
			this.toolStripButtonHistory.Name = "toolStripButtonHistory";
			this.toolStripButtonHistory.Click += new System.EventHandler(this.toolStripButtonHistory_Click);
			// 
			// historyListViewControl1
			// 
			resources.ApplyResources(this.historyListViewControl1, "historyListViewControl1");
			this.historyListViewControl1.Name = "historyListViewControl1";
			// 
			// chRushRework
			// 
			resources.ApplyResources(this.chRushRework, "chRushRework");
			this.chRushRework.Name = "chRushRework";
			this.chRushRework.ReadOnly = true;
			// 
			// chAssmName
			// 
			resources.ApplyResources(this.chAssmName, "chAssmName");
			this.chAssmName.Name = "chAssmName";
			this.chAssmName.ReadOnly = true;
			// 
			// chAssmDesc
			// 
			resources.ApplyResources(this.chAssmDesc, "chAssmDesc");
			this.chAssmDesc.Name = "chAssmDesc";
			this.chAssmDesc.ReadOnly = true;
			// 
			// chStartDate
			// 
			resources.ApplyResources(this.chStartDate, "chStartDate");
			this.chStartDate.Name = "chStartDate";
			this.chStartDate.ReadOnly = true;
			// 
			// chSeqNum
			// 
			resources.ApplyResources(this.chSeqNum, "chSeqNum");
			this.chSeqNum.Name = "chSeqNum";
			this.chSeqNum.ReadOnly = true;
			// 
			// chLocation
			// 
			resources.ApplyResources(this.chLocation, "chLocation");
			this.chLocation.Name = "chLocation";
			this.chLocation.ReadOnly = true;
			// 
			// chSubLocation
			// 
			resources.ApplyResources(this.chSubLocation, "chSubLocation");
			this.chSubLocation.Name = "chSubLocation";
			this.chSubLocation.ReadOnly = true;
			// 
			// chStatus
			// 
			resources.ApplyResources(this.chStatus, "chStatus");
			this.chStatus.Name = "chStatus";
			this.chStatus.ReadOnly = true;
			// 
			// chUser
			// 
			resources.ApplyResources(this.chUser, "chUser");
			this.chUser.Name = "chUser";
			this.chUser.ReadOnly = true;
			// 
			// chScanTime
			// 
			resources.ApplyResources(this.chScanTime, "chScanTime");
			this.chScanTime.Name = "chScanTime";
			this.chScanTime.ReadOnly = true;
			// 
			// ScheduleAssemblyControl
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.gbxSchedule);
			this.Name = "ScheduleAssemblyControl";
			this.gbxSchedule.ResumeLayout(false);
			this.gbxSchedule.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvAssm)).EndInit();
			this.contextMenu1.ResumeLayout(false);
			this.toolStrip1.ResumeLayout(false);
			this.toolStrip1.PerformLayout();
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.GroupBox gbxSchedule;
		private System.Windows.Forms.DataGridView dgvAssm;
		private System.Windows.Forms.ToolStrip toolStrip1;
		private System.Windows.Forms.ToolStripButton toolStripButtonDetails;
		private System.Windows.Forms.ToolStripButton toolStripButtonPaperwork;
		private System.Windows.Forms.ToolStripButton btnRush;
		private System.Windows.Forms.ToolStripButton btnRemoveRush;
		private System.Windows.Forms.ToolStripButton btnRework;
		private System.Windows.Forms.ToolStripButton toolStripButtonHistory;
		private System.Windows.Forms.ContextMenuStrip contextMenu1;
		private System.Windows.Forms.ToolStripMenuItem detailsToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem paperworkToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem rushToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem removeRushToolStripMenuItem;
		private System.Windows.Forms.ToolStripMenuItem reworkToolStripMenuItem;
		private HistoryListViewControl historyListViewControl1;
		private System.Windows.Forms.DataGridViewImageColumn chRushRework;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAssmName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAssmDesc;
		private System.Windows.Forms.DataGridViewTextBoxColumn chStartDate;
		private System.Windows.Forms.DataGridViewTextBoxColumn chSeqNum;
		private System.Windows.Forms.DataGridViewTextBoxColumn chLocation;
		private System.Windows.Forms.DataGridViewTextBoxColumn chSubLocation;
		private System.Windows.Forms.DataGridViewTextBoxColumn chStatus;
		private System.Windows.Forms.DataGridViewTextBoxColumn chUser;
		private System.Windows.Forms.DataGridViewTextBoxColumn chScanTime;
	}
}
