namespace TorraTo.Modules.Workflow
{
    partial class WorkflowTaskTabPage
    {
        private System.ComponentModel.IContainer components;

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WorkflowTaskTabPage));
            TenTec.Windows.iGridLib.iGColPattern iGColPattern1 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern2 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern3 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern4 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern5 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern6 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern7 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern8 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern9 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern10 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern11 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern12 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern13 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern14 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern15 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern16 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern17 = new TenTec.Windows.iGridLib.iGColPattern();
            this.iGridTasksCol0CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol0ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol1CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol1ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol2CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol2ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol3CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol3ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol4CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol4ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol5CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol5ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol6CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol6ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol7CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol7ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol8CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol8ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol9CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol9ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol10CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol10ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol11CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol11ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol13CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol13ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGrid1DefaultCellStyle2 = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1DefaultColHdrStyle2 = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.pnlTaskChbxs = new System.Windows.Forms.Panel();
            this.chbxShowAllTasks = new System.Windows.Forms.CheckBox();
            this.nudPageSizeTasks = new System.Windows.Forms.NumericUpDown();
            this.chbxShowFinished = new System.Windows.Forms.CheckBox();
            this.lblPageSizeTasks = new System.Windows.Forms.Label();
            this.chbxShowInactive = new System.Windows.Forms.CheckBox();
            this.btnNextTasks = new System.Windows.Forms.Button();
            this.btnPrevTasks = new System.Windows.Forms.Button();
            this.lblPageTasks = new System.Windows.Forms.Label();
            this.pnlTasks = new System.Windows.Forms.Panel();
            this.iGridTasks = new TenTec.Windows.iGridLib.iGrid();
            this.toolStripTasks = new System.Windows.Forms.ToolStrip();
            this.btnCompleteTask = new System.Windows.Forms.ToolStripButton();
            this.btnDismissTask = new System.Windows.Forms.ToolStripButton();
            this.btnViewTaskInfo = new System.Windows.Forms.ToolStripButton();
            this.btnViewTaskHistory = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnClaimTask = new System.Windows.Forms.ToolStripButton();
            this.btnUnclaimTask = new System.Windows.Forms.ToolStripButton();
            this.pnlTaskFilters = new System.Windows.Forms.Panel();
            this.cmboTaskViews = new System.Windows.Forms.ComboBox();
            this.lblTaskGroupBy = new System.Windows.Forms.Label();
            this.lblTaskGroup = new System.Windows.Forms.Label();
            this.cmboGroups = new System.Windows.Forms.ComboBox();
            this.menuTasks = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.completeTaskToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.dismissTaskToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewTaskInfoToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewTaskHistoryToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.claimTaskToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.unclaimTaskToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.viewQuoteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.iGridTasksCol14CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol14ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol15CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol15ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGridTasksCol16CellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGridTasksCol16ColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.pnlTaskChbxs.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudPageSizeTasks)).BeginInit();
            this.pnlTasks.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.iGridTasks)).BeginInit();
            this.toolStripTasks.SuspendLayout();
            this.pnlTaskFilters.SuspendLayout();
            this.menuTasks.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTaskChbxs
            // 
            this.pnlTaskChbxs.Controls.Add(this.chbxShowAllTasks);
            this.pnlTaskChbxs.Controls.Add(this.nudPageSizeTasks);
            this.pnlTaskChbxs.Controls.Add(this.chbxShowFinished);
            this.pnlTaskChbxs.Controls.Add(this.lblPageSizeTasks);
            this.pnlTaskChbxs.Controls.Add(this.chbxShowInactive);
            this.pnlTaskChbxs.Controls.Add(this.btnNextTasks);
            this.pnlTaskChbxs.Controls.Add(this.btnPrevTasks);
            this.pnlTaskChbxs.Controls.Add(this.lblPageTasks);
            resources.ApplyResources(this.pnlTaskChbxs, "pnlTaskChbxs");
            this.pnlTaskChbxs.Name = "pnlTaskChbxs";
            // 
            // chbxShowAllTasks
            // 
            resources.ApplyResources(this.chbxShowAllTasks, "chbxShowAllTasks");
            this.chbxShowAllTasks.Name = "chbxShowAllTasks";
            this.chbxShowAllTasks.UseVisualStyleBackColor = true;
            this.chbxShowAllTasks.CheckedChanged += new System.EventHandler(this.chbxShowAllTasks_CheckedChanged);
            // 
            // nudPageSizeTasks
            // 
            this.nudPageSizeTasks.Increment = new decimal(new int[] { 10, 0, 0, 0 });
            resources.ApplyResources(this.nudPageSizeTasks, "nudPageSizeTasks");
            this.nudPageSizeTasks.Minimum = new decimal(new int[] { 10, 0, 0, 0 });
            this.nudPageSizeTasks.Name = "nudPageSizeTasks";
            this.nudPageSizeTasks.Value = new decimal(new int[] { 100, 0, 0, 0 });
            this.nudPageSizeTasks.ValueChanged += new System.EventHandler(this.nudPageSizeTasks_ValueChanged);
            // 
            // chbxShowFinished
            // 
            resources.ApplyResources(this.chbxShowFinished, "chbxShowFinished");
            this.chbxShowFinished.Name = "chbxShowFinished";
            this.chbxShowFinished.UseVisualStyleBackColor = true;
            this.chbxShowFinished.CheckedChanged += new System.EventHandler(this.TaskFilterChanged);
            // 
            // lblPageSizeTasks
            // 
            resources.ApplyResources(this.lblPageSizeTasks, "lblPageSizeTasks");
            this.lblPageSizeTasks.Name = "lblPageSizeTasks";
            // 
            // chbxShowInactive
            // 
            resources.ApplyResources(this.chbxShowInactive, "chbxShowInactive");
            this.chbxShowInactive.Name = "chbxShowInactive";
            this.chbxShowInactive.UseVisualStyleBackColor = true;
            this.chbxShowInactive.CheckedChanged += new System.EventHandler(this.TaskFilterChanged);
            // 
            // btnNextTasks
            // 
            resources.ApplyResources(this.btnNextTasks, "btnNextTasks");
            this.btnNextTasks.Name = "btnNextTasks";
            this.btnNextTasks.UseVisualStyleBackColor = true;
            this.btnNextTasks.Click += new System.EventHandler(this.btnNextTasks_Click);
            // 
            // btnPrevTasks
            // 
            resources.ApplyResources(this.btnPrevTasks, "btnPrevTasks");
            this.btnPrevTasks.Name = "btnPrevTasks";
            this.btnPrevTasks.UseVisualStyleBackColor = true;
            this.btnPrevTasks.Click += new System.EventHandler(this.btnPrevTasks_Click);
            // 
            // lblPageTasks
            // 
            resources.ApplyResources(this.lblPageTasks, "lblPageTasks");
            this.lblPageTasks.Name = "lblPageTasks";
            // 
            // pnlTasks
            // 
            this.pnlTasks.Controls.Add(this.iGridTasks);
            resources.ApplyResources(this.pnlTasks, "pnlTasks");
            this.pnlTasks.Name = "pnlTasks";
            // 
            // iGridTasks
            // 
            iGColPattern1.AllowGrouping = false;
            iGColPattern1.CellStyle = this.iGridTasksCol0CellStyle;
            iGColPattern1.ColHdrStyle = this.iGridTasksCol0ColHdrStyle;
            iGColPattern1.Key = "Name";
            resources.ApplyResources(iGColPattern1, "iGColPattern1");
            iGColPattern2.CellStyle = this.iGridTasksCol14CellStyle;
            iGColPattern2.ColHdrStyle = this.iGridTasksCol14ColHdrStyle;
            iGColPattern2.Key = "UserName";
            resources.ApplyResources(iGColPattern2, "iGColPattern2");
            iGColPattern3.AllowGrouping = false;
            iGColPattern3.CellStyle = this.iGridTasksCol1CellStyle;
            iGColPattern3.ColHdrStyle = this.iGridTasksCol1ColHdrStyle;
            iGColPattern3.Key = "Type";
            resources.ApplyResources(iGColPattern3, "iGColPattern3");
            iGColPattern4.CellStyle = this.iGridTasksCol2CellStyle;
            iGColPattern4.ColHdrStyle = this.iGridTasksCol2ColHdrStyle;
            iGColPattern4.Key = "QuoteNumber";
            iGColPattern4.SortType = TenTec.Windows.iGridLib.iGSortType.ByAuxValue;
            resources.ApplyResources(iGColPattern4, "iGColPattern4");
            iGColPattern5.CellStyle = this.iGridTasksCol3CellStyle;
            iGColPattern5.ColHdrStyle = this.iGridTasksCol3ColHdrStyle;
            iGColPattern5.Key = "Priority";
            iGColPattern5.ShowWhenGrouped = true;
            resources.ApplyResources(iGColPattern5, "iGColPattern5");
            iGColPattern6.AllowGrouping = false;
            iGColPattern6.CellStyle = this.iGridTasksCol4CellStyle;
            iGColPattern6.ColHdrStyle = this.iGridTasksCol4ColHdrStyle;
            iGColPattern6.Key = "DeadlineDate";
            iGColPattern6.ShowWhenGrouped = true;
            iGColPattern6.SortType = TenTec.Windows.iGridLib.iGSortType.ByAuxValue;
            resources.ApplyResources(iGColPattern6, "iGColPattern6");
            iGColPattern7.AllowGrouping = false;
            iGColPattern7.CellStyle = this.iGridTasksCol5CellStyle;
            iGColPattern7.ColHdrStyle = this.iGridTasksCol5ColHdrStyle;
            iGColPattern7.Key = "StartDate";
            iGColPattern7.ShowWhenGrouped = true;
            iGColPattern7.SortType = TenTec.Windows.iGridLib.iGSortType.ByAuxValue;
            resources.ApplyResources(iGColPattern7, "iGColPattern7");
            iGColPattern8.CellStyle = this.iGridTasksCol6CellStyle;
            iGColPattern8.ColHdrStyle = this.iGridTasksCol6ColHdrStyle;
            iGColPattern8.Key = "Status";
            resources.ApplyResources(iGColPattern8, "iGColPattern8");
            iGColPattern9.CellStyle = this.iGridTasksCol7CellStyle;
            iGColPattern9.ColHdrStyle = this.iGridTasksCol7ColHdrStyle;
            iGColPattern9.CustomGrouping = true;
            iGColPattern9.Key = "Deadline";
            resources.ApplyResources(iGColPattern9, "iGColPattern9");
            iGColPattern9.Visible = false;
            iGColPattern10.CellStyle = this.iGridTasksCol8CellStyle;
            iGColPattern10.ColHdrStyle = this.iGridTasksCol8ColHdrStyle;
            iGColPattern10.CustomGrouping = true;
            iGColPattern10.Key = "StartDay";
            resources.ApplyResources(iGColPattern10, "iGColPattern10");
            iGColPattern10.Visible = false;
            iGColPattern11.CellStyle = this.iGridTasksCol9CellStyle;
            iGColPattern11.ColHdrStyle = this.iGridTasksCol9ColHdrStyle;
            iGColPattern11.Key = "ClientName";
            resources.ApplyResources(iGColPattern11, "iGColPattern11");
            iGColPattern12.CellStyle = this.iGridTasksCol10CellStyle;
            iGColPattern12.ColHdrStyle = this.iGridTasksCol10ColHdrStyle;
            iGColPattern12.Key = "QuoteName";
            resources.ApplyResources(iGColPattern12, "iGColPattern12");
            iGColPattern13.CellStyle = this.iGridTasksCol11CellStyle;
            iGColPattern13.ColHdrStyle = this.iGridTasksCol11ColHdrStyle;
            iGColPattern13.Key = "ProjectName";
            resources.ApplyResources(iGColPattern13, "iGColPattern13");
            iGColPattern14.AllowGrouping = false;
            iGColPattern14.Key = "Notes";
            iGColPattern14.SortType = TenTec.Windows.iGridLib.iGSortType.None;
            resources.ApplyResources(iGColPattern14, "iGColPattern14");
            iGColPattern15.CellStyle = this.iGridTasksCol13CellStyle;
            iGColPattern15.ColHdrStyle = this.iGridTasksCol13ColHdrStyle;
            iGColPattern15.Key = "Triggers";
            resources.ApplyResources(iGColPattern15, "iGColPattern15");
            iGColPattern16.CellStyle = this.iGridTasksCol15CellStyle;
            iGColPattern16.ColHdrStyle = this.iGridTasksCol15ColHdrStyle;
            iGColPattern16.Key = "PONumber";
            resources.ApplyResources(iGColPattern16, "iGColPattern16");
            iGColPattern17.CellStyle = this.iGridTasksCol16CellStyle;
            iGColPattern17.ColHdrStyle = this.iGridTasksCol16ColHdrStyle;
            iGColPattern17.Key = "WorkflowStartTime";
            resources.ApplyResources(iGColPattern17, "iGColPattern17");
            this.iGridTasks.Cols.AddRange(new TenTec.Windows.iGridLib.iGColPattern[] {
            iGColPattern1,
            iGColPattern2,
            iGColPattern3,
            iGColPattern4,
            iGColPattern5,
            iGColPattern6,
            iGColPattern7,
            iGColPattern8,
            iGColPattern9,
            iGColPattern10,
            iGColPattern11,
            iGColPattern12,
            iGColPattern13,
            iGColPattern14,
            iGColPattern15,
            iGColPattern16,
            iGColPattern17});
            this.iGridTasks.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle2;
            this.iGridTasks.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle2;
            resources.ApplyResources(this.iGridTasks, "iGridTasks");
            this.iGridTasks.Header.Height = ((int)(resources.GetObject("iGridTasks.Header.Height")));
            this.iGridTasks.Name = "iGridTasks";
            this.iGridTasks.ReadOnly = true;
            this.iGridTasks.RowMode = true;
            this.iGridTasks.SelectionChanged += new System.EventHandler(this.iGridTasks_SelectionChanged);
            this.iGridTasks.CustomGroupValue += new TenTec.Windows.iGridLib.iGCustomGroupValueEventHandler(this.iGridTasks_CustomGroupValue);
            this.iGridTasks.AfterAutoGroupRowCreated += new TenTec.Windows.iGridLib.iGAfterAutoGroupRowCreatedEventHandler(this.iGridTasks_AfterAutoGroupRowCreated);
            this.iGridTasks.MouseClick += new System.Windows.Forms.MouseEventHandler(this.iGridTasks_MouseClick);
            this.iGridTasks.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.iGridTasks_MouseDoubleClick);
            // 
            // toolStripTasks
            // 
            this.toolStripTasks.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripTasks.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnCompleteTask,
            this.btnDismissTask,
            this.btnViewTaskInfo,
            this.btnViewTaskHistory,
            this.toolStripSeparator1,
            this.btnClaimTask,
            this.btnUnclaimTask});
            resources.ApplyResources(this.toolStripTasks, "toolStripTasks");
            this.toolStripTasks.Name = "toolStripTasks";
            // 
            // btnCompleteTask
            // 
            resources.ApplyResources(this.btnCompleteTask, "btnCompleteTask");
            this.btnCompleteTask.Name = "btnCompleteTask";
            this.btnCompleteTask.Click += new System.EventHandler(this.btnCompleteTask_Click);
            // 
            // btnDismissTask
            // 
            resources.ApplyResources(this.btnDismissTask, "btnDismissTask");
            this.btnDismissTask.Name = "btnDismissTask";
            this.btnDismissTask.Click += new System.EventHandler(this.btnDismissTask_Click);
            // 
            // btnViewTaskInfo
            // 
            resources.ApplyResources(this.btnViewTaskInfo, "btnViewTaskInfo");
            this.btnViewTaskInfo.Name = "btnViewTaskInfo";
            this.btnViewTaskInfo.Click += new System.EventHandler(this.btnViewTaskInfo_Click);
            // 
            // btnViewTaskHistory
            // 
            resources.ApplyResources(this.btnViewTaskHistory, "btnViewTaskHistory");
            this.btnViewTaskHistory.Name = "btnViewTaskHistory";
            this.btnViewTaskHistory.Click += new System.EventHandler(this.btnViewTaskHistory_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // btnClaimTask
            // 
            resources.ApplyResources(this.btnClaimTask, "btnClaimTask");
            this.btnClaimTask.Name = "btnClaimTask";
            this.btnClaimTask.Click += new System.EventHandler(this.btnClaimTask_Click);
            // 
            // btnUnclaimTask
            // 
            resources.ApplyResources(this.btnUnclaimTask, "btnUnclaimTask");
            this.btnUnclaimTask.Name = "btnUnclaimTask";
            this.btnUnclaimTask.Click += new System.EventHandler(this.btnUnclaimTask_Click);
            // 
            // pnlTaskFilters
            // 
            this.pnlTaskFilters.Controls.Add(this.cmboTaskViews);
            this.pnlTaskFilters.Controls.Add(this.lblTaskGroupBy);
            this.pnlTaskFilters.Controls.Add(this.lblTaskGroup);
            this.pnlTaskFilters.Controls.Add(this.cmboGroups);
            resources.ApplyResources(this.pnlTaskFilters, "pnlTaskFilters");
            this.pnlTaskFilters.Name = "pnlTaskFilters";
            // 
            // cmboTaskViews
            // 
            this.cmboTaskViews.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmboTaskViews.FormattingEnabled = true;
            resources.ApplyResources(this.cmboTaskViews, "cmboTaskViews");
            this.cmboTaskViews.Name = "cmboTaskViews";
            this.cmboTaskViews.SelectedIndexChanged += new System.EventHandler(this.TaskFilterChanged);
            // 
            // lblTaskGroupBy
            // 
            resources.ApplyResources(this.lblTaskGroupBy, "lblTaskGroupBy");
            this.lblTaskGroupBy.Name = "lblTaskGroupBy";
            // 
            // lblTaskGroup
            // 
            resources.ApplyResources(this.lblTaskGroup, "lblTaskGroup");
            this.lblTaskGroup.Name = "lblTaskGroup";
            // 
            // cmboGroups
            // 
            this.cmboGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmboGroups.FormattingEnabled = true;
            resources.ApplyResources(this.cmboGroups, "cmboGroups");
            this.cmboGroups.Name = "cmboGroups";
            this.cmboGroups.SelectedIndexChanged += new System.EventHandler(this.TaskFilterChanged);
            // 
            // menuTasks
            // 
            this.menuTasks.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.completeTaskToolStripMenuItem,
            this.dismissTaskToolStripMenuItem,
            this.viewTaskInfoToolStripMenuItem,
            this.viewTaskHistoryToolStripMenuItem,
            this.claimTaskToolStripMenuItem,
            this.unclaimTaskToolStripMenuItem,
            this.viewQuoteToolStripMenuItem});
            this.menuTasks.Name = "menuTasks";
            resources.ApplyResources(this.menuTasks, "menuTasks");
            // 
            // completeTaskToolStripMenuItem
            // 
            this.completeTaskToolStripMenuItem.Name = "completeTaskToolStripMenuItem";
            resources.ApplyResources(this.completeTaskToolStripMenuItem, "completeTaskToolStripMenuItem");
            this.completeTaskToolStripMenuItem.Click += new System.EventHandler(this.btnCompleteTask_Click);
            // 
            // dismissTaskToolStripMenuItem
            // 
            this.dismissTaskToolStripMenuItem.Name = "dismissTaskToolStripMenuItem";
            resources.ApplyResources(this.dismissTaskToolStripMenuItem, "dismissTaskToolStripMenuItem");
            this.dismissTaskToolStripMenuItem.Click += new System.EventHandler(this.btnDismissTask_Click);
            // 
            // viewTaskInfoToolStripMenuItem
            // 
            this.viewTaskInfoToolStripMenuItem.Name = "viewTaskInfoToolStripMenuItem";
            resources.ApplyResources(this.viewTaskInfoToolStripMenuItem, "viewTaskInfoToolStripMenuItem");
            this.viewTaskInfoToolStripMenuItem.Click += new System.EventHandler(this.btnViewTaskInfo_Click);
            // 
            // viewTaskHistoryToolStripMenuItem
            // 
            this.viewTaskHistoryToolStripMenuItem.Name = "viewTaskHistoryToolStripMenuItem";
            resources.ApplyResources(this.viewTaskHistoryToolStripMenuItem, "viewTaskHistoryToolStripMenuItem");
            this.viewTaskHistoryToolStripMenuItem.Click += new System.EventHandler(this.btnViewTaskHistory_Click);
            // 
            // claimTaskToolStripMenuItem
            // 
            this.claimTaskToolStripMenuItem.Name = "claimTaskToolStripMenuItem";
            resources.ApplyResources(this.claimTaskToolStripMenuItem, "claimTaskToolStripMenuItem");
            this.claimTaskToolStripMenuItem.Click += new System.EventHandler(this.btnClaimTask_Click);
            // 
            // unclaimTaskToolStripMenuItem
            // 
            this.unclaimTaskToolStripMenuItem.Name = "unclaimTaskToolStripMenuItem";
            resources.ApplyResources(this.unclaimTaskToolStripMenuItem, "unclaimTaskToolStripMenuItem");
            this.unclaimTaskToolStripMenuItem.Click += new System.EventHandler(this.btnUnclaimTask_Click);
            // 
            // viewQuoteToolStripMenuItem
            // 
            this.viewQuoteToolStripMenuItem.Name = "viewQuoteToolStripMenuItem";
            resources.ApplyResources(this.viewQuoteToolStripMenuItem, "viewQuoteToolStripMenuItem");
            this.viewQuoteToolStripMenuItem.Click += new System.EventHandler(this.viewQuoteToolStripMenuItem_Click);
            // 
            // WorkflowTaskTabPage
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlTasks);
            this.Controls.Add(this.toolStripTasks);
            this.Controls.Add(this.pnlTaskFilters);
            this.Controls.Add(this.pnlTaskChbxs);
            this.Name = "WorkflowTaskTabPage";
            this.pnlTaskChbxs.ResumeLayout(false);
            this.pnlTaskChbxs.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudPageSizeTasks)).EndInit();
            this.pnlTasks.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.iGridTasks)).EndInit();
            this.toolStripTasks.ResumeLayout(false);
            this.toolStripTasks.PerformLayout();
            this.pnlTaskFilters.ResumeLayout(false);
            this.pnlTaskFilters.PerformLayout();
            this.menuTasks.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Panel pnlTaskChbxs;
        private System.Windows.Forms.CheckBox chbxShowAllTasks;
        private System.Windows.Forms.NumericUpDown nudPageSizeTasks;
        private System.Windows.Forms.CheckBox chbxShowFinished;
        private System.Windows.Forms.Label lblPageSizeTasks;
        private System.Windows.Forms.CheckBox chbxShowInactive;
        private System.Windows.Forms.Button btnNextTasks;
        private System.Windows.Forms.Button btnPrevTasks;
        private System.Windows.Forms.Label lblPageTasks;
        private System.Windows.Forms.Panel pnlTasks;
        private System.Windows.Forms.ToolStrip toolStripTasks;
        private System.Windows.Forms.ToolStripButton btnCompleteTask;
        private System.Windows.Forms.ToolStripButton btnDismissTask;
        private System.Windows.Forms.ToolStripButton btnViewTaskInfo;
        private System.Windows.Forms.ToolStripButton btnViewTaskHistory;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton btnClaimTask;
        private System.Windows.Forms.ToolStripButton btnUnclaimTask;
        private System.Windows.Forms.Panel pnlTaskFilters;
        private System.Windows.Forms.ComboBox cmboTaskViews;
        private System.Windows.Forms.Label lblTaskGroupBy;
        private System.Windows.Forms.Label lblTaskGroup;
        private System.Windows.Forms.ComboBox cmboGroups;
        private TenTec.Windows.iGridLib.iGCellStyle iGrid1DefaultCellStyle2;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1DefaultColHdrStyle2;
        private TenTec.Windows.iGridLib.iGrid iGridTasks;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol0CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol0ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol1CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol1ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol2CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol2ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol3CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol3ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol4CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol4ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol5CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol5ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol6CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol6ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol7CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol7ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol8CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol8ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol9CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol9ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol10CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol10ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol11CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol11ColHdrStyle;
        private System.Windows.Forms.ContextMenuStrip menuTasks;
        private System.Windows.Forms.ToolStripMenuItem completeTaskToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem dismissTaskToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewTaskInfoToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewTaskHistoryToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem claimTaskToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem unclaimTaskToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem viewQuoteToolStripMenuItem;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol13CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol13ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol14CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol14ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol15CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol15ColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGridTasksCol16CellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGridTasksCol16ColHdrStyle;
    }
}
