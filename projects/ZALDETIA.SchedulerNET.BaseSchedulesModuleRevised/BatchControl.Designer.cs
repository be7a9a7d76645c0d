namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    partial class BatchControl
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ContextMenuStrip cmsMenuStrip;
        private System.Windows.Forms.ToolStripMenuItem viewPaperworkToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewErrorsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem reprocessToolStripMenuItem;
        private System.Windows.Forms.TabControl tabProcessed;
        private System.Windows.Forms.TabPage tpProcessing;
        private System.Windows.Forms.ListView lvBatch;
        private System.Windows.Forms.ColumnHeader chBatchName;
        private System.Windows.Forms.ColumnHeader chNumAttempts;
        private System.Windows.Forms.ColumnHeader chQueueDate;
        private System.Windows.Forms.ColumnHeader chReleaseProcessed;
        private System.Windows.Forms.ColumnHeader chReportsProcessed;
        private System.Windows.Forms.ColumnHeader chMachinesProcessed;
        private System.Windows.Forms.ColumnHeader chHasError;
        private System.Windows.Forms.ColumnHeader chReleaseQueueID;
        private System.Windows.Forms.ToolStrip tsToolbar;
        private System.Windows.Forms.ToolStripButton tsbRefresh;
        private System.Windows.Forms.ToolStripButton tsbPaperwork;
        private System.Windows.Forms.ToolStripButton tsbViewErrors;
        private System.Windows.Forms.ToolStripButton tsbReprocess;
        private System.Windows.Forms.TabPage tpProcessed;
        private System.Windows.Forms.ToolStrip tsProcessedMenu;
        private System.Windows.Forms.ToolStripButton tsbProcRefresh;
        private System.Windows.Forms.ToolStripButton tsbProcPaperwork;
        private System.Windows.Forms.ListView lvProcessed;
        private System.Windows.Forms.ColumnHeader chProcBatchNum;
        private System.Windows.Forms.ColumnHeader chProcStartDate;
        private System.Windows.Forms.ColumnHeader chCompletionDate;
        private System.Windows.Forms.ColumnHeader chProcNumAssm;
        private System.Windows.Forms.ColumnHeader chNumAssm;
        private System.Windows.Forms.ContextMenuStrip cmsProcessed;
        private System.Windows.Forms.ToolStripMenuItem tsmProcRefresh;
        private System.Windows.Forms.ToolStripMenuItem tsmProcPaperwork;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.cmsMenuStrip = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.viewPaperworkToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewErrorsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.reprocessToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tabProcessed = new System.Windows.Forms.TabControl();
            this.tpProcessing = new System.Windows.Forms.TabPage();
            this.lvBatch = new System.Windows.Forms.ListView();
            this.chBatchName = new System.Windows.Forms.ColumnHeader();
            this.chNumAttempts = new System.Windows.Forms.ColumnHeader();
            this.chQueueDate = new System.Windows.Forms.ColumnHeader();
            this.chReleaseProcessed = new System.Windows.Forms.ColumnHeader();
            this.chReportsProcessed = new System.Windows.Forms.ColumnHeader();
            this.chMachinesProcessed = new System.Windows.Forms.ColumnHeader();
            this.chHasError = new System.Windows.Forms.ColumnHeader();
            this.chReleaseQueueID = new System.Windows.Forms.ColumnHeader();
            this.chNumAssm = new System.Windows.Forms.ColumnHeader();
            this.tsToolbar = new System.Windows.Forms.ToolStrip();
            this.tsbRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbPaperwork = new System.Windows.Forms.ToolStripButton();
            this.tsbViewErrors = new System.Windows.Forms.ToolStripButton();
            this.tsbReprocess = new System.Windows.Forms.ToolStripButton();
            this.tpProcessed = new System.Windows.Forms.TabPage();
            this.lvProcessed = new System.Windows.Forms.ListView();
            this.chProcBatchNum = new System.Windows.Forms.ColumnHeader();
            this.chProcStartDate = new System.Windows.Forms.ColumnHeader();
            this.chCompletionDate = new System.Windows.Forms.ColumnHeader();
            this.chProcNumAssm = new System.Windows.Forms.ColumnHeader();
            this.cmsProcessed = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmProcRefresh = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmProcPaperwork = new System.Windows.Forms.ToolStripMenuItem();
            this.tsProcessedMenu = new System.Windows.Forms.ToolStrip();
            this.tsbProcRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbProcPaperwork = new System.Windows.Forms.ToolStripButton();
            this.cmsMenuStrip.SuspendLayout();
            this.tabProcessed.SuspendLayout();
            this.tpProcessing.SuspendLayout();
            this.tsToolbar.SuspendLayout();
            this.tpProcessed.SuspendLayout();
            this.cmsProcessed.SuspendLayout();
            this.tsProcessedMenu.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmsMenuStrip
            // 
            this.cmsMenuStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.viewPaperworkToolStripMenuItem,
            this.viewErrorsToolStripMenuItem,
            this.reprocessToolStripMenuItem});
            this.cmsMenuStrip.Name = "cmsMenuStrip";
            this.cmsMenuStrip.Size = new System.Drawing.Size(174, 70);
            // 
            // viewPaperworkToolStripMenuItem
            // 
            this.viewPaperworkToolStripMenuItem.Name = "viewPaperworkToolStripMenuItem";
            this.viewPaperworkToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.viewPaperworkToolStripMenuItem.Text = "View Paperwork...";
            this.viewPaperworkToolStripMenuItem.Visible = false;
            this.viewPaperworkToolStripMenuItem.Click += new System.EventHandler(this.viewPaperworkToolStripMenuItem_Click);
            // 
            // viewErrorsToolStripMenuItem
            // 
            this.viewErrorsToolStripMenuItem.Name = "viewErrorsToolStripMenuItem";
            this.viewErrorsToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.viewErrorsToolStripMenuItem.Text = "View Errors...";
            this.viewErrorsToolStripMenuItem.Click += new System.EventHandler(this.viewErrorsToolStripMenuItem_Click);
            // 
            // reprocessToolStripMenuItem
            // 
            this.reprocessToolStripMenuItem.Name = "reprocessToolStripMenuItem";
            this.reprocessToolStripMenuItem.Size = new System.Drawing.Size(173, 22);
            this.reprocessToolStripMenuItem.Text = "Reprocess";
            this.reprocessToolStripMenuItem.Click += new System.EventHandler(this.reprocessToolStripMenuItem_Click);
            // 
            // tabProcessed
            // 
            this.tabProcessed.Controls.Add(this.tpProcessing);
            this.tabProcessed.Controls.Add(this.tpProcessed);
            this.tabProcessed.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabProcessed.Location = new System.Drawing.Point(0, 0);
            this.tabProcessed.Name = "tabProcessed";
            this.tabProcessed.SelectedIndex = 0;
            this.tabProcessed.Size = new System.Drawing.Size(899, 573);
            this.tabProcessed.TabIndex = 2;
            this.tabProcessed.SelectedIndexChanged += new System.EventHandler(this.tabProcessed_SelectedIndexChanged);
            // 
            // tpProcessing
            // 
            this.tpProcessing.Controls.Add(this.lvBatch);
            this.tpProcessing.Controls.Add(this.tsToolbar);
            this.tpProcessing.Location = new System.Drawing.Point(4, 22);
            this.tpProcessing.Name = "tpProcessing";
            this.tpProcessing.Padding = new System.Windows.Forms.Padding(3);
            this.tpProcessing.Size = new System.Drawing.Size(891, 547);
            this.tpProcessing.TabIndex = 0;
            this.tpProcessing.Text = "Processing";
            this.tpProcessing.UseVisualStyleBackColor = true;
            // 
            // lvBatch
            // 
            this.lvBatch.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chBatchName,
            this.chNumAttempts,
            this.chQueueDate,
            this.chReleaseProcessed,
            this.chReportsProcessed,
            this.chMachinesProcessed,
            this.chHasError,
            this.chReleaseQueueID,
            this.chNumAssm});
            this.lvBatch.ContextMenuStrip = this.cmsMenuStrip;
            this.lvBatch.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvBatch.FullRowSelect = true;
            this.lvBatch.HideSelection = false;
            this.lvBatch.Location = new System.Drawing.Point(3, 28);
            this.lvBatch.Name = "lvBatch";
            this.lvBatch.Size = new System.Drawing.Size(885, 516);
            this.lvBatch.TabIndex = 2;
            this.lvBatch.UseCompatibleStateImageBehavior = false;
            this.lvBatch.View = System.Windows.Forms.View.Details;
            // 
            // chBatchName
            // 
            this.chBatchName.Text = "Batch #";
            this.chBatchName.Width = 80;
            // 
            // chNumAttempts
            // 
            this.chNumAttempts.Text = "# of Attempts";
            this.chNumAttempts.Width = 80;
            // 
            // chQueueDate
            // 
            this.chQueueDate.Text = "Queue Date";
            this.chQueueDate.Width = 80;
            // 
            // chReleaseProcessed
            // 
            this.chReleaseProcessed.Text = "Release Processed";
            this.chReleaseProcessed.Width = 120;
            // 
            // chReportsProcessed
            // 
            this.chReportsProcessed.Text = "Reports Processed";
            this.chReportsProcessed.Width = 120;
            // 
            // chMachinesProcessed
            // 
            this.chMachinesProcessed.Text = "Machines Processed";
            this.chMachinesProcessed.Width = 120;
            // 
            // chHasError
            // 
            this.chHasError.Text = "Has Error";
            // 
            // chReleaseQueueID
            // 
            this.chReleaseQueueID.Text = "ReleaseQueueID";
            this.chReleaseQueueID.Width = 0;
            // 
            // chNumAssm
            // 
            this.chNumAssm.Text = "# of Assemblies";
            this.chNumAssm.Width = 100;
            // 
            // tsToolbar
            // 
            this.tsToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsToolbar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbRefresh,
            this.tsbPaperwork,
            this.tsbViewErrors,
            this.tsbReprocess});
            this.tsToolbar.Location = new System.Drawing.Point(3, 3);
            this.tsToolbar.Name = "tsToolbar";
            this.tsToolbar.Size = new System.Drawing.Size(885, 25);
            this.tsToolbar.TabIndex = 1;
            // 
            // tsbRefresh
            // 
            this.tsbRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            this.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRefresh.Name = "tsbRefresh";
            this.tsbRefresh.Size = new System.Drawing.Size(65, 22);
            this.tsbRefresh.Text = "Refresh";
            this.tsbRefresh.Click += new System.EventHandler(this.tsbRefresh_Click);
            // 
            // tsbPaperwork
            // 
            this.tsbPaperwork.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPaperwork;
            this.tsbPaperwork.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbPaperwork.Name = "tsbPaperwork";
            this.tsbPaperwork.Size = new System.Drawing.Size(78, 22);
            this.tsbPaperwork.Text = "Paperwork";
            this.tsbPaperwork.Visible = false;
            this.tsbPaperwork.Click += new System.EventHandler(this.tsbPaperwork_Click);
            // 
            // tsbViewErrors
            // 
            this.tsbViewErrors.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPWarning;
            this.tsbViewErrors.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbViewErrors.Name = "tsbViewErrors";
            this.tsbViewErrors.Size = new System.Drawing.Size(81, 22);
            this.tsbViewErrors.Text = "View Errors";
            this.tsbViewErrors.Click += new System.EventHandler(this.tsbViewErrors_Click);
            // 
            // tsbReprocess
            // 
            this.tsbReprocess.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRework;
            this.tsbReprocess.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbReprocess.Name = "tsbReprocess";
            this.tsbReprocess.Size = new System.Drawing.Size(77, 22);
            this.tsbReprocess.Text = "Reprocess";
            this.tsbReprocess.Click += new System.EventHandler(this.tsbReprocess_Click);
            // 
            // tpProcessed
            // 
            this.tpProcessed.Controls.Add(this.lvProcessed);
            this.tpProcessed.Controls.Add(this.tsProcessedMenu);
            this.tpProcessed.Location = new System.Drawing.Point(4, 22);
            this.tpProcessed.Name = "tpProcessed";
            this.tpProcessed.Padding = new System.Windows.Forms.Padding(3);
            this.tpProcessed.Size = new System.Drawing.Size(891, 547);
            this.tpProcessed.TabIndex = 1;
            this.tpProcessed.Text = "Processed";
            this.tpProcessed.UseVisualStyleBackColor = true;
            // 
            // lvProcessed
            // 
            this.lvProcessed.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chProcBatchNum,
            this.chProcStartDate,
            this.chCompletionDate,
            this.chProcNumAssm});
            this.lvProcessed.ContextMenuStrip = this.cmsProcessed;
            this.lvProcessed.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvProcessed.FullRowSelect = true;
            this.lvProcessed.Location = new System.Drawing.Point(3, 28);
            this.lvProcessed.Name = "lvProcessed";
            this.lvProcessed.Size = new System.Drawing.Size(885, 516);
            this.lvProcessed.TabIndex = 3;
            this.lvProcessed.UseCompatibleStateImageBehavior = false;
            this.lvProcessed.View = System.Windows.Forms.View.Details;
            // 
            // chProcBatchNum
            // 
            this.chProcBatchNum.Text = "Batch #";
            // 
            // chProcStartDate
            // 
            this.chProcStartDate.Text = "Start Date";
            this.chProcStartDate.Width = 160;
            // 
            // chCompletionDate
            // 
            this.chCompletionDate.Text = "Completion Date";
            this.chCompletionDate.Width = 160;
            // 
            // chProcNumAssm
            // 
            this.chProcNumAssm.Text = "# of Assemblies";
            this.chProcNumAssm.Width = 120;
            // 
            // cmsProcessed
            // 
            this.cmsProcessed.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmProcRefresh,
            this.tsmProcPaperwork});
            this.cmsProcessed.Name = "cmsProcessed";
            this.cmsProcessed.Size = new System.Drawing.Size(149, 48);
            // 
            // tsmProcRefresh
            // 
            this.tsmProcRefresh.Name = "tsmProcRefresh";
            this.tsmProcRefresh.Size = new System.Drawing.Size(148, 22);
            this.tsmProcRefresh.Text = "Refresh";
            this.tsmProcRefresh.ToolTipText = "Refresh the list";
            this.tsmProcRefresh.Click += new System.EventHandler(this.tsbProcRefresh_Click);
            // 
            // tsmProcPaperwork
            // 
            this.tsmProcPaperwork.Name = "tsmProcPaperwork";
            this.tsmProcPaperwork.Size = new System.Drawing.Size(148, 22);
            this.tsmProcPaperwork.Text = "Paperwork...";
            this.tsmProcPaperwork.ToolTipText = "Display the available paperwork";
            this.tsmProcPaperwork.Click += new System.EventHandler(this.tsbProcPaperwork_Click);
            // 
            // tsProcessedMenu
            // 
            this.tsProcessedMenu.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsProcessedMenu.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbProcRefresh,
            this.tsbProcPaperwork});
            this.tsProcessedMenu.Location = new System.Drawing.Point(3, 3);
            this.tsProcessedMenu.Name = "tsProcessedMenu";
            this.tsProcessedMenu.Size = new System.Drawing.Size(885, 25);
            this.tsProcessedMenu.TabIndex = 2;
            // 
            // tsbProcRefresh
            // 
            this.tsbProcRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            this.tsbProcRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbProcRefresh.Name = "tsbProcRefresh";
            this.tsbProcRefresh.Size = new System.Drawing.Size(65, 22);
            this.tsbProcRefresh.Text = "Refresh";
            this.tsbProcRefresh.Click += new System.EventHandler(this.tsbProcRefresh_Click);
            // 
            // tsbProcPaperwork
            // 
            this.tsbProcPaperwork.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPPaperwork;
            this.tsbProcPaperwork.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbProcPaperwork.Name = "tsbProcPaperwork";
            this.tsbProcPaperwork.Size = new System.Drawing.Size(78, 22);
            this.tsbProcPaperwork.Text = "Paperwork";
            this.tsbProcPaperwork.Click += new System.EventHandler(this.tsbProcPaperwork_Click);
            // 
            // BatchControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabProcessed);
            this.Name = "BatchControl";
            this.Size = new System.Drawing.Size(899, 573);
            this.cmsMenuStrip.ResumeLayout(false);
            this.tabProcessed.ResumeLayout(false);
            this.tpProcessing.ResumeLayout(false);
            this.tpProcessing.PerformLayout();
            this.tsToolbar.ResumeLayout(false);
            this.tsToolbar.PerformLayout();
            this.tpProcessed.ResumeLayout(false);
            this.tpProcessed.PerformLayout();
            this.cmsProcessed.ResumeLayout(false);
            this.tsProcessedMenu.ResumeLayout(false);
            this.tsProcessedMenu.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
