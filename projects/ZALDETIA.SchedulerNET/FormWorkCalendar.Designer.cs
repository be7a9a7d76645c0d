namespace ZALDETIA.SchedulerNET
{
    partial class FormWorkCalendar
    {
        private System.ComponentModel.IContainer components = null;
        private MindFusion.Scheduling.WinForms.Calendar mfMonth;
        private System.Windows.Forms.RadioButton optInclude;
        private System.Windows.Forms.RadioButton optExclude;
        private System.Windows.Forms.GroupBox grpDays;
        private System.Windows.Forms.DateTimePicker dtpTo;
        private System.Windows.Forms.Label lblTo;
        private System.Windows.Forms.DateTimePicker dtpFrom;
        private System.Windows.Forms.Label lblFrom;
        private System.Windows.Forms.CheckBox chkSaturday;
        private System.Windows.Forms.CheckBox chkFriday;
        private System.Windows.Forms.CheckBox chkThursday;
        private System.Windows.Forms.CheckBox chkWednesday;
        private System.Windows.Forms.CheckBox chkTuesday;
        private System.Windows.Forms.CheckBox chkMonday;
        private System.Windows.Forms.CheckBox chkSunday;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.ComboBox cboDateType;
        private System.Windows.Forms.Label lblDateType;
        private System.Windows.Forms.TabControl tabWorkCalendar;
        private System.Windows.Forms.TabPage tpWorkCalendar;
        private System.Windows.Forms.TabPage tpHistory;
        private System.Windows.Forms.DataGridView dgvHistory;
        private System.Windows.Forms.ToolStrip tsHistory;
        private System.Windows.Forms.ToolStripButton tsbtnHistoryRefresh;
        private System.Windows.Forms.GroupBox groupBoxSchedules;
        private System.Windows.Forms.Button buttonClose;
        private System.Windows.Forms.CheckedListBox checkedListBoxSchedules;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormWorkCalendar));
            this.mfMonth = new MindFusion.Scheduling.WinForms.Calendar();
            this.optInclude = new System.Windows.Forms.RadioButton();
            this.optExclude = new System.Windows.Forms.RadioButton();
            this.grpDays = new System.Windows.Forms.GroupBox();
            this.chkSaturday = new System.Windows.Forms.CheckBox();
            this.chkFriday = new System.Windows.Forms.CheckBox();
            this.chkThursday = new System.Windows.Forms.CheckBox();
            this.chkWednesday = new System.Windows.Forms.CheckBox();
            this.chkTuesday = new System.Windows.Forms.CheckBox();
            this.chkMonday = new System.Windows.Forms.CheckBox();
            this.chkSunday = new System.Windows.Forms.CheckBox();
            this.dtpTo = new System.Windows.Forms.DateTimePicker();
            this.lblTo = new System.Windows.Forms.Label();
            this.dtpFrom = new System.Windows.Forms.DateTimePicker();
            this.lblFrom = new System.Windows.Forms.Label();
            this.btnAdd = new System.Windows.Forms.Button();
            this.cboDateType = new System.Windows.Forms.ComboBox();
            this.lblDateType = new System.Windows.Forms.Label();
            this.tabWorkCalendar = new System.Windows.Forms.TabControl();
            this.tpWorkCalendar = new System.Windows.Forms.TabPage();
            this.buttonClose = new System.Windows.Forms.Button();
            this.groupBoxSchedules = new System.Windows.Forms.GroupBox();
            this.checkedListBoxSchedules = new System.Windows.Forms.CheckedListBox();
            this.tpHistory = new System.Windows.Forms.TabPage();
            this.dgvHistory = new System.Windows.Forms.DataGridView();
            this.tsHistory = new System.Windows.Forms.ToolStrip();
            this.tsbtnHistoryRefresh = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.mfMonth)).BeginInit();
            this.grpDays.SuspendLayout();
            this.tabWorkCalendar.SuspendLayout();
            this.tpWorkCalendar.SuspendLayout();
            this.groupBoxSchedules.SuspendLayout();
            this.tpHistory.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvHistory)).BeginInit();
            this.tsHistory.SuspendLayout();
            this.SuspendLayout();
            // 
            // mfMonth
            // 
            this.mfMonth.CurrentTime = new System.DateTime(2008, 4, 13, 0, 0, 0, 0);
            this.mfMonth.Date = new System.DateTime(2008, 4, 17, 0, 0, 0, 0);
            this.mfMonth.DateTimeFormat = ((System.Globalization.DateTimeFormatInfo)(resources.GetObject("mfMonth.DateTimeFormat")));
            this.mfMonth.EndDate = new System.DateTime(2008, 8, 27, 0, 0, 0, 0);
            this.mfMonth.Location = new System.Drawing.Point(8, 6);
            this.mfMonth.MonthRangeSettings.MonthsPerRow = 1;
            this.mfMonth.MonthRangeSettings.NumberOfMonths = 2;
            this.mfMonth.MonthRangeSettings.ScrollInterval = 1;
            this.mfMonth.MonthRangeSettings.VisibleRows = 2;
            this.mfMonth.Name = "mfMonth";
            this.mfMonth.Selection.AllowMultiple = default(MindFusion.Scheduling.WinForms.State);
            this.mfMonth.ShowToolTips = true;
            this.mfMonth.Size = new System.Drawing.Size(562, 226);
            this.mfMonth.TabIndex = 4;
            this.mfMonth.Theme = (MindFusion.Scheduling.WinForms.ThemeType)1;
            this.mfMonth.TooltipDisplaying += new MindFusion.Scheduling.WinForms.TooltipEventHandler(this.mfMonth_TooltipDisplaying);
            this.mfMonth.DateClick += new MindFusion.Scheduling.WinForms.ResourceDateEventHandler(this.mfMonth_DateClick);
            this.mfMonth.VisibleDateChanged += new MindFusion.Scheduling.WinForms.DateChangedEventHandler(this.mfMonth_VisibleDateChanged);
            // 
            // optInclude
            // 
            this.optInclude.AutoSize = true;
            this.optInclude.Checked = true;
            this.optInclude.Location = new System.Drawing.Point(183, 239);
            this.optInclude.Name = "optInclude";
            this.optInclude.Size = new System.Drawing.Size(60, 17);
            this.optInclude.TabIndex = 5;
            this.optInclude.TabStop = true;
            this.optInclude.Text = "Include";
            this.optInclude.UseVisualStyleBackColor = true;
            // 
            // optExclude
            // 
            this.optExclude.AutoSize = true;
            this.optExclude.Location = new System.Drawing.Point(249, 239);
            this.optExclude.Name = "optExclude";
            this.optExclude.Size = new System.Drawing.Size(63, 17);
            this.optExclude.TabIndex = 6;
            this.optExclude.Text = "Exclude";
            this.optExclude.UseVisualStyleBackColor = true;
            // 
            // grpDays
            // 
            this.grpDays.Controls.Add(this.chkSaturday);
            this.grpDays.Controls.Add(this.chkFriday);
            this.grpDays.Controls.Add(this.chkThursday);
            this.grpDays.Controls.Add(this.chkWednesday);
            this.grpDays.Controls.Add(this.chkTuesday);
            this.grpDays.Controls.Add(this.chkMonday);
            this.grpDays.Controls.Add(this.chkSunday);
            this.grpDays.Location = new System.Drawing.Point(9, 291);
            this.grpDays.Name = "grpDays";
            this.grpDays.Size = new System.Drawing.Size(311, 67);
            this.grpDays.TabIndex = 9;
            this.grpDays.TabStop = false;
            this.grpDays.Text = "Days of the Week";
            // 
            // chkSaturday
            // 
            this.chkSaturday.AutoSize = true;
            this.chkSaturday.Location = new System.Drawing.Point(152, 42);
            this.chkSaturday.Name = "chkSaturday";
            this.chkSaturday.Size = new System.Drawing.Size(68, 17);
            this.chkSaturday.TabIndex = 6;
            this.chkSaturday.Text = "Saturday";
            this.chkSaturday.UseVisualStyleBackColor = true;
            // 
            // chkFriday
            // 
            this.chkFriday.AutoSize = true;
            this.chkFriday.Location = new System.Drawing.Point(82, 42);
            this.chkFriday.Name = "chkFriday";
            this.chkFriday.Size = new System.Drawing.Size(54, 17);
            this.chkFriday.TabIndex = 5;
            this.chkFriday.Text = "Friday";
            this.chkFriday.UseVisualStyleBackColor = true;
            // 
            // chkThursday
            // 
            this.chkThursday.AutoSize = true;
            this.chkThursday.Location = new System.Drawing.Point(6, 42);
            this.chkThursday.Name = "chkThursday";
            this.chkThursday.Size = new System.Drawing.Size(70, 17);
            this.chkThursday.TabIndex = 4;
            this.chkThursday.Text = "Thursday";
            this.chkThursday.UseVisualStyleBackColor = true;
            // 
            // chkWednesday
            // 
            this.chkWednesday.AutoSize = true;
            this.chkWednesday.Location = new System.Drawing.Point(225, 19);
            this.chkWednesday.Name = "chkWednesday";
            this.chkWednesday.Size = new System.Drawing.Size(83, 17);
            this.chkWednesday.TabIndex = 3;
            this.chkWednesday.Text = "Wednesday";
            this.chkWednesday.UseVisualStyleBackColor = true;
            // 
            // chkTuesday
            // 
            this.chkTuesday.AutoSize = true;
            this.chkTuesday.Location = new System.Drawing.Point(152, 19);
            this.chkTuesday.Name = "chkTuesday";
            this.chkTuesday.Size = new System.Drawing.Size(67, 17);
            this.chkTuesday.TabIndex = 2;
            this.chkTuesday.Text = "Tuesday";
            this.chkTuesday.UseVisualStyleBackColor = true;
            // 
            // chkMonday
            // 
            this.chkMonday.AutoSize = true;
            this.chkMonday.Location = new System.Drawing.Point(82, 19);
            this.chkMonday.Name = "chkMonday";
            this.chkMonday.Size = new System.Drawing.Size(64, 17);
            this.chkMonday.TabIndex = 1;
            this.chkMonday.Text = "Monday";
            this.chkMonday.UseVisualStyleBackColor = true;
            // 
            // chkSunday
            // 
            this.chkSunday.AutoSize = true;
            this.chkSunday.Location = new System.Drawing.Point(6, 19);
            this.chkSunday.Name = "chkSunday";
            this.chkSunday.Size = new System.Drawing.Size(62, 17);
            this.chkSunday.TabIndex = 0;
            this.chkSunday.Text = "Sunday";
            this.chkSunday.UseVisualStyleBackColor = true;
            // 
            // dtpTo
            // 
            this.dtpTo.Checked = false;
            this.dtpTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpTo.Location = new System.Drawing.Point(211, 265);
            this.dtpTo.Name = "dtpTo";
            this.dtpTo.Size = new System.Drawing.Size(101, 20);
            this.dtpTo.TabIndex = 12;
            // 
            // lblTo
            // 
            this.lblTo.AutoSize = true;
            this.lblTo.Location = new System.Drawing.Point(183, 269);
            this.lblTo.Name = "lblTo";
            this.lblTo.Size = new System.Drawing.Size(23, 13);
            this.lblTo.TabIndex = 11;
            this.lblTo.Text = "To:";
            // 
            // dtpFrom
            // 
            this.dtpFrom.Checked = false;
            this.dtpFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpFrom.Location = new System.Drawing.Point(68, 265);
            this.dtpFrom.Name = "dtpFrom";
            this.dtpFrom.Size = new System.Drawing.Size(109, 20);
            this.dtpFrom.TabIndex = 10;
            // 
            // lblFrom
            // 
            this.lblFrom.AutoSize = true;
            this.lblFrom.Location = new System.Drawing.Point(6, 269);
            this.lblFrom.Name = "lblFrom";
            this.lblFrom.Size = new System.Drawing.Size(33, 13);
            this.lblFrom.TabIndex = 7;
            this.lblFrom.Text = "From:";
            // 
            // btnAdd
            // 
            this.btnAdd.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAdd.Location = new System.Drawing.Point(413, 375);
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Size = new System.Drawing.Size(75, 23);
            this.btnAdd.TabIndex = 10;
            this.btnAdd.Text = "&Add";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // cboDateType
            // 
            this.cboDateType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDateType.FormattingEnabled = true;
            this.cboDateType.Items.AddRange(new object[] {
            "Single date",
            "Date range"});
            this.cboDateType.Location = new System.Drawing.Point(68, 238);
            this.cboDateType.Name = "cboDateType";
            this.cboDateType.Size = new System.Drawing.Size(109, 21);
            this.cboDateType.TabIndex = 11;
            this.cboDateType.SelectedIndexChanged += new System.EventHandler(this.cboDateType_SelectedIndexChanged);
            // 
            // lblDateType
            // 
            this.lblDateType.AutoSize = true;
            this.lblDateType.Location = new System.Drawing.Point(6, 241);
            this.lblDateType.Name = "lblDateType";
            this.lblDateType.Size = new System.Drawing.Size(56, 13);
            this.lblDateType.TabIndex = 12;
            this.lblDateType.Text = "Date type:";
            // 
            // tabWorkCalendar
            // 
            this.tabWorkCalendar.Controls.Add(this.tpWorkCalendar);
            this.tabWorkCalendar.Controls.Add(this.tpHistory);
            this.tabWorkCalendar.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabWorkCalendar.Location = new System.Drawing.Point(0, 0);
            this.tabWorkCalendar.Name = "tabWorkCalendar";
            this.tabWorkCalendar.SelectedIndex = 0;
            this.tabWorkCalendar.Size = new System.Drawing.Size(589, 432);
            this.tabWorkCalendar.TabIndex = 13;
            this.tabWorkCalendar.SelectedIndexChanged += new System.EventHandler(this.tabWorkCalendar_SelectedIndexChanged);
            // 
            // tpWorkCalendar
            // 
            this.tpWorkCalendar.Controls.Add(this.buttonClose);
            this.tpWorkCalendar.Controls.Add(this.groupBoxSchedules);
            this.tpWorkCalendar.Controls.Add(this.mfMonth);
            this.tpWorkCalendar.Controls.Add(this.dtpTo);
            this.tpWorkCalendar.Controls.Add(this.grpDays);
            this.tpWorkCalendar.Controls.Add(this.lblTo);
            this.tpWorkCalendar.Controls.Add(this.btnAdd);
            this.tpWorkCalendar.Controls.Add(this.lblDateType);
            this.tpWorkCalendar.Controls.Add(this.optInclude);
            this.tpWorkCalendar.Controls.Add(this.cboDateType);
            this.tpWorkCalendar.Controls.Add(this.lblFrom);
            this.tpWorkCalendar.Controls.Add(this.dtpFrom);
            this.tpWorkCalendar.Controls.Add(this.optExclude);
            this.tpWorkCalendar.Location = new System.Drawing.Point(4, 22);
            this.tpWorkCalendar.Name = "tpWorkCalendar";
            this.tpWorkCalendar.Padding = new System.Windows.Forms.Padding(3);
            this.tpWorkCalendar.Size = new System.Drawing.Size(581, 406);
            this.tpWorkCalendar.TabIndex = 0;
            this.tpWorkCalendar.Text = "Work Calendar";
            this.tpWorkCalendar.UseVisualStyleBackColor = true;
            // 
            // buttonClose
            // 
            this.buttonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.buttonClose.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonClose.Location = new System.Drawing.Point(495, 375);
            this.buttonClose.Name = "buttonClose";
            this.buttonClose.Size = new System.Drawing.Size(75, 23);
            this.buttonClose.TabIndex = 14;
            this.buttonClose.Text = "&Close";
            this.buttonClose.UseVisualStyleBackColor = true;
            // 
            // groupBoxSchedules
            // 
            this.groupBoxSchedules.Controls.Add(this.checkedListBoxSchedules);
            this.groupBoxSchedules.Location = new System.Drawing.Point(323, 240);
            this.groupBoxSchedules.Name = "groupBoxSchedules";
            this.groupBoxSchedules.Size = new System.Drawing.Size(250, 118);
            this.groupBoxSchedules.TabIndex = 13;
            this.groupBoxSchedules.TabStop = false;
            this.groupBoxSchedules.Text = "Schedules";
            // 
            // checkedListBoxSchedules
            // 
            this.checkedListBoxSchedules.CheckOnClick = true;
            this.checkedListBoxSchedules.Dock = System.Windows.Forms.DockStyle.Fill;
            this.checkedListBoxSchedules.FormattingEnabled = true;
            this.checkedListBoxSchedules.Location = new System.Drawing.Point(3, 16);
            this.checkedListBoxSchedules.Name = "checkedListBoxSchedules";
            this.checkedListBoxSchedules.Size = new System.Drawing.Size(244, 94);
            this.checkedListBoxSchedules.TabIndex = 0;
            this.checkedListBoxSchedules.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.checkedListBoxSchedules_ItemCheck);
            // 
            // tpHistory
            // 
            this.tpHistory.Controls.Add(this.dgvHistory);
            this.tpHistory.Controls.Add(this.tsHistory);
            this.tpHistory.Location = new System.Drawing.Point(4, 22);
            this.tpHistory.Name = "tpHistory";
            this.tpHistory.Padding = new System.Windows.Forms.Padding(3);
            this.tpHistory.Size = new System.Drawing.Size(581, 406);
            this.tpHistory.TabIndex = 1;
            this.tpHistory.Text = "History";
            this.tpHistory.UseVisualStyleBackColor = true;
            // 
            // dgvHistory
            // 
            this.dgvHistory.AllowUserToAddRows = false;
            this.dgvHistory.AllowUserToDeleteRows = false;
            this.dgvHistory.AllowUserToResizeRows = false;
            this.dgvHistory.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvHistory.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvHistory.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvHistory.Location = new System.Drawing.Point(3, 28);
            this.dgvHistory.Name = "dgvHistory";
            this.dgvHistory.ReadOnly = true;
            this.dgvHistory.Size = new System.Drawing.Size(575, 375);
            this.dgvHistory.TabIndex = 1;
            // 
            // tsHistory
            // 
            this.tsHistory.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsHistory.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnHistoryRefresh});
            this.tsHistory.Location = new System.Drawing.Point(3, 3);
            this.tsHistory.Name = "tsHistory";
            this.tsHistory.Size = new System.Drawing.Size(575, 25);
            this.tsHistory.TabIndex = 0;
            this.tsHistory.Text = "toolStrip1";
            // 
            // tsbtnHistoryRefresh
            // 
            this.tsbtnHistoryRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnHistoryRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnHistoryRefresh.Name = "tsbtnHistoryRefresh";
            this.tsbtnHistoryRefresh.Size = new System.Drawing.Size(66, 22);
            this.tsbtnHistoryRefresh.Text = "Refresh";
            this.tsbtnHistoryRefresh.Click += new System.EventHandler(this.tsbtnHistoryRefresh_Click);
            // 
            // FormWorkCalendar
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(589, 432);
            this.Controls.Add(this.tabWorkCalendar);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.MinimumSize = new System.Drawing.Size(351, 458);
            this.Name = "FormWorkCalendar";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Work Calendar Setup";
            ((System.ComponentModel.ISupportInitialize)(this.mfMonth)).EndInit();
            this.grpDays.ResumeLayout(false);
            this.grpDays.PerformLayout();
            this.tabWorkCalendar.ResumeLayout(false);
            this.tpWorkCalendar.ResumeLayout(false);
            this.tpWorkCalendar.PerformLayout();
            this.groupBoxSchedules.ResumeLayout(false);
            this.tpHistory.ResumeLayout(false);
            this.tpHistory.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvHistory)).EndInit();
            this.tsHistory.ResumeLayout(false);
            this.tsHistory.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
