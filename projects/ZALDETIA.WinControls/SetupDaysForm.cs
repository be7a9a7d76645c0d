/*
 * A modal dialog that keeps three kinds of preset days and turns them into dated entries for a
 * chosen date range. The preset kinds are days of the week split into weekdays and weekends,
 * fixed-date holidays, and floating holidays. Initialize must run first: it stores the
 * ICalendarDataAccess object, fills the list boxes and list views from it, and sets a default
 * range. Holiday add, edit and delete write straight through the data access object and then
 * reload their list and collection, while weekday and weekend moves stay in memory until Save.
 * Apply checks the range, builds the three result collections the caller reads through the public
 * properties, and closes with OK.
 */
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.WinControls.Data;
using TormeVex;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Summary description for SetupDaysForm.
	/// </summary>
	public class SetupDaysForm : System.Windows.Forms.Form
	{
        /// <summary>
        /// Assigned only in Initialize; the loaders, Save and every holiday handler call through
        /// it, so any of them used before Initialize throws a NullReferenceException.
        /// </summary>
        private ICalendarDataAccess m_oDataAccess;
        /// <summary>
        /// The move buttons edit this list in memory; only Save writes it back.
        /// </summary>
        private CalendarDayCollection m_oWeekdays;
        /// <summary>
        /// Preset weekend entries whose Day holds a DayOfWeek number, not a day of the month; the
        /// move buttons change it and CalculateAppliedWorkdays reads it to mark weekend dates.
        /// </summary>
        private CalendarDayCollection m_oWeekends;
        /// <summary>
        /// Fixed-date presets holding month and day; replaced by every reload of the holidays list
        /// view, so after an add, edit or delete it matches what the data access object last
        /// returned.
        /// </summary>
        private CalendarDayCollection m_oHolidays;
        /// <summary>
        /// Floating presets described by month, week and day of week; reloaded together with their
        /// list view and turned into real dates by ConvertFloatingHolidayToDate when Apply runs.
        /// </summary>
        private FloatingHolidayCollection m_oFloatingHolidays;
        
        /// <summary>
        /// Results of the last successful Apply, handed to the caller through the public
        /// properties.
        /// </summary>
        private CalendarDayCollection m_oAppliedWorkdays;
        private CalendarDayCollection m_oAppliedHolidays;
        /// <summary>
        /// Holds CalendarDay entries built from the floating presets, not FloatingHoliday objects,
        /// each with its resolved day, month and year.
        /// </summary>
        private CalendarDayCollection m_oAppliedFloatingHolidays;

        /// <summary>
        /// The upper panel holds the three tabs; the lower panel holds the range pickers and the
        /// Apply and Cancel buttons.
        /// </summary>
        private System.Windows.Forms.Panel panel_upper;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Panel panel_lower;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tpWorkdays;
		private System.Windows.Forms.TabPage tpHolidays;
		private System.Windows.Forms.TabPage tpFloatingHolidays;
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Button btnCancel;

        // Weekend Section
		private System.Windows.Forms.ListBox lbWeekdays;
        private System.Windows.Forms.ListBox lbWeekends;

        private System.Windows.Forms.Button btnSaveWorkdays;
        private System.Windows.Forms.Button btnMoveToWeekdays;
        private System.Windows.Forms.Button btnMoveToWeekends;

        private System.Windows.Forms.Label lblWeekdays;
        private System.Windows.Forms.Label lblWeekends; 

        // Holidays Section
		private System.Windows.Forms.ListView lvHolidays;
		private System.Windows.Forms.ColumnHeader chMonth;
		private System.Windows.Forms.ColumnHeader chDay;
		private System.Windows.Forms.ColumnHeader chDescription;

        private System.Windows.Forms.Button btnDeleteHoliday;
        private System.Windows.Forms.Button btnAddHoliday;

        private System.Windows.Forms.Label lblHolidays;

		private System.Windows.Forms.ColumnHeader columnHeader1;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Button btnDeleteFloatingHoliday;
		private System.Windows.Forms.Button btnAddFloatingHoliday;

		private System.Windows.Forms.ColumnHeader chMonth2;
		private System.Windows.Forms.ColumnHeader chWeek;
		private System.Windows.Forms.ColumnHeader chDayOfWeek;
		private System.Windows.Forms.ColumnHeader chDescription2;
		private System.Windows.Forms.Label lblStartDate;
		private System.Windows.Forms.Label lblEndDate;
		private System.Windows.Forms.ListView lvFloatingHolidays;

        /// <summary>
        /// Both pickers are read directly each time Apply runs, so the range always comes from
        /// their current values.
        /// </summary>
        private System.Windows.Forms.DateTimePicker dtpStartRange;
        private System.Windows.Forms.DateTimePicker dtpEndRange;
		private System.Windows.Forms.Button btnEditHoliday;
		private System.Windows.Forms.Button btnEditFloatingHoliday;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

        #region Constructor
		/// <summary>
		/// The designer puts day names in the list boxes as strings; Initialize must replace them
		/// before a move button is used, because the move code casts each item to DayOfWeek.
		/// </summary>
		public SetupDaysForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}
        #endregion

		/// <summary>
		/// Clean up any resources being used.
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

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.panel_upper = new System.Windows.Forms.Panel();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tpWorkdays = new System.Windows.Forms.TabPage();
            this.lblWeekends = new System.Windows.Forms.Label();
            this.lblWeekdays = new System.Windows.Forms.Label();
            this.btnMoveToWeekends = new System.Windows.Forms.Button();
            this.btnMoveToWeekdays = new System.Windows.Forms.Button();
            this.btnSaveWorkdays = new System.Windows.Forms.Button();
            this.lbWeekends = new System.Windows.Forms.ListBox();
            this.lbWeekdays = new System.Windows.Forms.ListBox();
			this.tpHolidays = new System.Windows.Forms.TabPage();
            this.lblHolidays = new System.Windows.Forms.Label();
            this.btnDeleteHoliday = new System.Windows.Forms.Button();
            this.btnAddHoliday = new System.Windows.Forms.Button();
            this.lvHolidays = new System.Windows.Forms.ListView();
			this.chMonth = new System.Windows.Forms.ColumnHeader();
			this.chDay = new System.Windows.Forms.ColumnHeader();
			this.chDescription = new System.Windows.Forms.ColumnHeader();
			this.tpFloatingHolidays = new System.Windows.Forms.TabPage();
			this.label1 = new System.Windows.Forms.Label();
			this.btnDeleteFloatingHoliday = new System.Windows.Forms.Button();
			this.btnAddFloatingHoliday = new System.Windows.Forms.Button();
			this.lvFloatingHolidays = new System.Windows.Forms.ListView();
			this.chMonth2 = new System.Windows.Forms.ColumnHeader();
			this.chWeek = new System.Windows.Forms.ColumnHeader();
			this.chDayOfWeek = new System.Windows.Forms.ColumnHeader();
			this.chDescription2 = new System.Windows.Forms.ColumnHeader();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel_lower = new System.Windows.Forms.Panel();
			this.lblEndDate = new System.Windows.Forms.Label();
			this.lblStartDate = new System.Windows.Forms.Label();
			this.btnCancel = new System.Windows.Forms.Button();
			this.btnApply = new System.Windows.Forms.Button();
			this.dtpStartRange = new System.Windows.Forms.DateTimePicker();
			this.dtpEndRange = new System.Windows.Forms.DateTimePicker();
			this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
			this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
			this.btnEditHoliday = new System.Windows.Forms.Button();
			this.btnEditFloatingHoliday = new System.Windows.Forms.Button();
			this.panel_upper.SuspendLayout();
			this.tabControl1.SuspendLayout();
			this.tpWorkdays.SuspendLayout();
			this.tpHolidays.SuspendLayout();
			this.tpFloatingHolidays.SuspendLayout();
			this.panel_lower.SuspendLayout();
			this.SuspendLayout();
            // 
            // panel_upper
            // 
            this.panel_upper.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tabControl1});
            this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel_upper.Name = "panel_upper";
            this.panel_upper.Size = new System.Drawing.Size(358, 272);
            this.panel_upper.TabIndex = 0;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.tpWorkdays,
            this.tpHolidays,
            this.tpFloatingHolidays});
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(358, 272);
            this.tabControl1.TabIndex = 0;
            // 
            // tpWorkdays
            // 
            this.tpWorkdays.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lblWeekends,
            this.lblWeekdays,
            this.btnMoveToWeekends,
            this.btnMoveToWeekdays,
            this.btnSaveWorkdays,
            this.lbWeekends,
            this.lbWeekdays});
            this.tpWorkdays.Location = new System.Drawing.Point(4, 22);
            this.tpWorkdays.Name = "tpWorkdays";
            this.tpWorkdays.Size = new System.Drawing.Size(350, 246);
            this.tpWorkdays.TabIndex = 0;
            this.tpWorkdays.Text = "Workdays";
            // 
            // lblWeekends
            // 
            this.lblWeekends.Location = new System.Drawing.Point(200, 24);
            this.lblWeekends.Name = "lblWeekends";
            this.lblWeekends.TabIndex = 6;
            this.lblWeekends.Text = "Weekends";
            // 
            // lblWeekdays
            // 
            this.lblWeekdays.Location = new System.Drawing.Point(24, 24);
            this.lblWeekdays.Name = "lblWeekdays";
            this.lblWeekdays.TabIndex = 5;
            this.lblWeekdays.Text = "Weekdays";
            // 
            // btnMoveToWeekends
            // 
            this.btnMoveToWeekends.Location = new System.Drawing.Point(152, 136);
            this.btnMoveToWeekends.Name = "btnMoveToWeekends";
            this.btnMoveToWeekends.Size = new System.Drawing.Size(24, 23);
            this.btnMoveToWeekends.TabIndex = 4;
            this.btnMoveToWeekends.Text = ">";
            this.btnMoveToWeekends.Click += new System.EventHandler(this.btnMoveToWeekends_Click);
            // 
            // btnMoveToWeekdays
            // 
            this.btnMoveToWeekdays.Location = new System.Drawing.Point(152, 72);
            this.btnMoveToWeekdays.Name = "btnMoveToWeekdays";
            this.btnMoveToWeekdays.Size = new System.Drawing.Size(24, 23);
            this.btnMoveToWeekdays.TabIndex = 3;
            this.btnMoveToWeekdays.Text = "<";
            this.btnMoveToWeekdays.Click += new System.EventHandler(this.btnMoveToWeekdays_Click);
            // 
            // btnSaveWorkdays
            // 
            this.btnSaveWorkdays.Location = new System.Drawing.Point(240, 208);
            this.btnSaveWorkdays.Name = "btnSaveWorkdays";
            this.btnSaveWorkdays.TabIndex = 2;
            this.btnSaveWorkdays.Text = "Save";
            this.btnSaveWorkdays.Click += new System.EventHandler(this.btnSaveWorkdays_Click);
            // 
            // lbWeekends
            // 
            this.lbWeekends.Items.AddRange(new object[] {
            "Saturday",
            "Sunday"});
            this.lbWeekends.Location = new System.Drawing.Point(192, 56);
            this.lbWeekends.Name = "lbWeekends";
            this.lbWeekends.Size = new System.Drawing.Size(120, 121);
            this.lbWeekends.TabIndex = 1;
            this.lbWeekends.DoubleClick += new System.EventHandler(this.lbWeekends_DoubleClick);
            // 
            // lbWeekdays
            // 
            this.lbWeekdays.Items.AddRange(new object[] {
            "Monday",
            "Tuesday",
            "Wednesday",
            "Thursday",
            "Friday"});
            this.lbWeekdays.Location = new System.Drawing.Point(16, 56);
            this.lbWeekdays.Name = "lbWeekdays";
            this.lbWeekdays.Size = new System.Drawing.Size(120, 121);
            this.lbWeekdays.TabIndex = 0;
            this.lbWeekdays.DoubleClick += new System.EventHandler(this.lbWeekdays_DoubleClick);
            // 
            // tpHolidays
            // 
            this.tpHolidays.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.btnEditHoliday,
            this.lblHolidays,
            this.btnDeleteHoliday,
            this.btnAddHoliday,
            this.lvHolidays});
            this.tpHolidays.Location = new System.Drawing.Point(4, 22);
            this.tpHolidays.Name = "tpHolidays";
            this.tpHolidays.Size = new System.Drawing.Size(350, 246);
            this.tpHolidays.TabIndex = 1;
            this.tpHolidays.Text = "Holidays";
            // 
            // lblHolidays
            // 
            this.lblHolidays.Location = new System.Drawing.Point(16, 24);
            this.lblHolidays.Name = "lblHolidays";
            this.lblHolidays.TabIndex = 8;
            this.lblHolidays.Text = "Preset Holidays";
            // 
            // btnDeleteHoliday
            // 
            this.btnDeleteHoliday.Location = new System.Drawing.Point(264, 208);
            this.btnDeleteHoliday.Name = "btnDeleteHoliday";
            this.btnDeleteHoliday.Size = new System.Drawing.Size(72, 23);
            this.btnDeleteHoliday.TabIndex = 7;
            this.btnDeleteHoliday.Text = "Delete";
            this.btnDeleteHoliday.Click += new System.EventHandler(this.btnDeleteHoliday_Click);
            // 
            // btnAddHoliday
            // 
            this.btnAddHoliday.Location = new System.Drawing.Point(104, 208);
            this.btnAddHoliday.Name = "btnAddHoliday";
            this.btnAddHoliday.TabIndex = 6;
            this.btnAddHoliday.Text = "Add...";
            this.btnAddHoliday.Click += new System.EventHandler(this.btnAddHoliday_Click);
            // 
            // lvHolidays
            // 
            this.lvHolidays.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chMonth,
            this.chDay,
            this.chDescription});
            this.lvHolidays.FullRowSelect = true;
            this.lvHolidays.Location = new System.Drawing.Point(16, 56);
            this.lvHolidays.MultiSelect = false;
            this.lvHolidays.Name = "lvHolidays";
            this.lvHolidays.Size = new System.Drawing.Size(320, 120);
            this.lvHolidays.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvHolidays.TabIndex = 5;
            this.lvHolidays.View = System.Windows.Forms.View.Details;
            this.lvHolidays.DoubleClick += new System.EventHandler(this.lvHolidays_DoubleClick);
            // 
            // chMonth
            // 
            this.chMonth.Text = "Month";
            // 
            // chDay
            // 
            this.chDay.Text = "Day";
            // 
            // chDescription
            // 
            this.chDescription.Text = "Description";
            this.chDescription.Width = 180;
            // 
            // tpFloatingHolidays
            // 
            this.tpFloatingHolidays.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.btnEditFloatingHoliday,
            this.label1,
            this.btnDeleteFloatingHoliday,
            this.btnAddFloatingHoliday,
            this.lvFloatingHolidays});
            this.tpFloatingHolidays.Location = new System.Drawing.Point(4, 22);
            this.tpFloatingHolidays.Name = "tpFloatingHolidays";
            this.tpFloatingHolidays.Size = new System.Drawing.Size(350, 246);
            this.tpFloatingHolidays.TabIndex = 2;
            this.tpFloatingHolidays.Text = "Floating Holidays";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(16, 24);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(128, 23);
            this.label1.TabIndex = 12;
            this.label1.Text = "Preset Floating Holidays";
            // 
            // btnDeleteFloatingHoliday
            // 
            this.btnDeleteFloatingHoliday.Location = new System.Drawing.Point(264, 208);
            this.btnDeleteFloatingHoliday.Name = "btnDeleteFloatingHoliday";
            this.btnDeleteFloatingHoliday.Size = new System.Drawing.Size(72, 23);
            this.btnDeleteFloatingHoliday.TabIndex = 11;
            this.btnDeleteFloatingHoliday.Text = "Delete";
            this.btnDeleteFloatingHoliday.Click += new System.EventHandler(this.btnDeleteFloatingHoliday_Click);
            // 
            // btnAddFloatingHoliday
            // 
            this.btnAddFloatingHoliday.Location = new System.Drawing.Point(104, 208);
            this.btnAddFloatingHoliday.Name = "btnAddFloatingHoliday";
            this.btnAddFloatingHoliday.TabIndex = 10;
            this.btnAddFloatingHoliday.Text = "Add...";
            this.btnAddFloatingHoliday.Click += new System.EventHandler(this.btnAddFloatingHoliday_Click);
            // 
            // lvFloatingHolidays
            // 
            this.lvFloatingHolidays.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chMonth2,
            this.chWeek,
            this.chDayOfWeek,
            this.chDescription2});
            this.lvFloatingHolidays.FullRowSelect = true;
            this.lvFloatingHolidays.Location = new System.Drawing.Point(16, 56);
            this.lvFloatingHolidays.MultiSelect = false;
            this.lvFloatingHolidays.Name = "lvFloatingHolidays";
            this.lvFloatingHolidays.Size = new System.Drawing.Size(320, 120);
            this.lvFloatingHolidays.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lvFloatingHolidays.TabIndex = 9;
            this.lvFloatingHolidays.View = System.Windows.Forms.View.Details;
            this.lvFloatingHolidays.DoubleClick += new System.EventHandler(this.lvFloatingHolidays_DoubleClick);
            // 
            // chMonth2
            // 
            this.chMonth2.Text = "Month";
            // 
            // chWeek
            // 
            this.chWeek.Text = "Week";
            // 
            // chDayOfWeek
            // 
            this.chDayOfWeek.Text = "Day";
            // 
            // chDescription2
            // 
            this.chDescription2.Text = "Description";
            this.chDescription2.Width = 120;
            // 
            // splitter1
            // 
            this.splitter1.Dock = System.Windows.Forms.DockStyle.Top;
            this.splitter1.Location = new System.Drawing.Point(0, 272);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(358, 3);
            this.splitter1.TabIndex = 1;
            this.splitter1.TabStop = false;
            // 
            // panel_lower
            // 
            this.panel_lower.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.lblEndDate,
            this.lblStartDate,
            this.btnCancel,
            this.btnApply,
            this.dtpStartRange,
            this.dtpEndRange});
            this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel_lower.Location = new System.Drawing.Point(0, 275);
            this.panel_lower.Name = "panel_lower";
            this.panel_lower.Size = new System.Drawing.Size(358, 145);
            this.panel_lower.TabIndex = 2;
            // 
            // lblEndDate
            // 
            this.lblEndDate.Location = new System.Drawing.Point(24, 64);
            this.lblEndDate.Name = "lblEndDate";
            this.lblEndDate.Size = new System.Drawing.Size(80, 23);
            this.lblEndDate.TabIndex = 5;
            this.lblEndDate.Text = "End Date:";
            // 
            // lblStartDate
            // 
            this.lblStartDate.Location = new System.Drawing.Point(24, 24);
            this.lblStartDate.Name = "lblStartDate";
            this.lblStartDate.Size = new System.Drawing.Size(80, 23);
            this.lblStartDate.TabIndex = 4;
            this.lblStartDate.Text = "Start Date:";
            // 
            // btnCancel
            // 
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(272, 104);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 23);
            this.btnCancel.TabIndex = 3;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnApply
            // 
            this.btnApply.Location = new System.Drawing.Point(192, 104);
            this.btnApply.Name = "btnApply";
            this.btnApply.Size = new System.Drawing.Size(72, 23);
            this.btnApply.TabIndex = 2;
            this.btnApply.Text = "Apply";
            this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
            // 
            // dtpStartRange
            // 
            this.dtpStartRange.Location = new System.Drawing.Point(112, 24);
            this.dtpStartRange.Name = "dtpStartRange";
            this.dtpStartRange.Size = new System.Drawing.Size(232, 20);
            this.dtpStartRange.TabIndex = 1;
            // 
            // dtpEndRange
            // 
            this.dtpEndRange.Location = new System.Drawing.Point(112, 64);
            this.dtpEndRange.Name = "dtpEndRange";
            this.dtpEndRange.Size = new System.Drawing.Size(232, 20);
            this.dtpEndRange.TabIndex = 0;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Month";
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Day";
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Description";
            this.columnHeader3.Width = 180;
            // 
            // btnEditHoliday
            // 
            this.btnEditHoliday.Location = new System.Drawing.Point(184, 208);
            this.btnEditHoliday.Name = "btnEditHoliday";
            this.btnEditHoliday.TabIndex = 9;
            this.btnEditHoliday.Text = "Edit";
            this.btnEditHoliday.Click += new System.EventHandler(this.btnEditHoliday_Click);
            // 
            // btnEditFloatingHoliday
            // 
            this.btnEditFloatingHoliday.Location = new System.Drawing.Point(184, 208);
            this.btnEditFloatingHoliday.Name = "btnEditFloatingHoliday";
            this.btnEditFloatingHoliday.TabIndex = 13;
            this.btnEditFloatingHoliday.Text = "Edit";
            this.btnEditFloatingHoliday.Click += new System.EventHandler(this.btnEditFloatingHoliday_Click);
            // 
            // SetupDaysForm
            // 
            this.AcceptButton = this.btnApply;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(358, 420);
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
            this.panel_lower,
            this.splitter1,
            this.panel_upper});
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SetupDaysForm";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Days Setup";
            this.panel_upper.ResumeLayout(false);
            this.tabControl1.ResumeLayout(false);
            this.tpWorkdays.ResumeLayout(false);
            this.tpHolidays.ResumeLayout(false);
            this.tpFloatingHolidays.ResumeLayout(false);
            this.panel_lower.ResumeLayout(false);
            this.ResumeLayout(false);

		}
		#endregion

        #region Public Methods
        /// <summary>
        /// Must be called before the form is shown, because every handler uses the data access
        /// object set here. The range defaults to today through one year later.
        /// </summary>
        public void Initialize(ICalendarDataAccess da)
        {
            m_oDataAccess = da;
            // The loaders run after the assignment above because each of them calls m_oDataAccess.
            InitializeWorkdaysListBoxes();
            InitializeHolidaysListView();
            InitializeFloatingHolidaysListView();

            // Today is midnight, so a holiday falling on the start date passes the range checks.
            // AddYears clamps at month end: a start of 29 February 2024 gives an end of 28
            // February 2025.
            dtpStartRange.Value = DateTime.Today;
            dtpEndRange.Value = DateTime.Today.AddYears(1);
        }

        private void InitializeWorkdaysListBoxes()
        {
            // Clearing drops the designer's string entries. From here the lists hold DayOfWeek
            // values, which MoveToWeekdays and MoveToWeekends cast back with (DayOfWeek)item.
            lbWeekdays.Items.Clear();
            // A null result is allowed here and is handled by the checks below.
            m_oWeekdays = m_oDataAccess.GetPresetWeekdays();

            lbWeekends.Items.Clear();
            m_oWeekends = m_oDataAccess.GetPresetWeekends();

            // Presets are created only when both lists are missing. If just one comes back null,
            // it stays null and its list box stays empty.
            if (m_oWeekdays == null && m_oWeekends == null)
            {
                // After the presets are created, both collections are read again so the list boxes
                // show what was stored.
                m_oDataAccess.CreatePresetDayOfWeeks();
                m_oWeekdays = m_oDataAccess.GetPresetWeekdays();
                m_oWeekends = m_oDataAccess.GetPresetWeekends();
            }

            if (m_oWeekdays != null)
            {
                for (int i = 0; i < m_oWeekdays.Count; i++)
                {
                    // Day is cast to DayOfWeek so the list box shows the enum name, for example 1
                    // as Monday, and the move code can cast the item back to the number.
                    lbWeekdays.Items.Add( (DayOfWeek)m_oWeekdays[i].Day );
                }
            }

            if (m_oWeekends != null)
            {
                for (int i = 0; i < m_oWeekends.Count; i++)
                {
                    lbWeekends.Items.Add((DayOfWeek)m_oWeekends[i].Day);
                }
            }
        }

        private void InitializeHolidaysListView()
        {
            lvHolidays.Items.Clear();
            // If this returns null, the view stays empty and Apply leaves the Holidays result as
            // it was.
            m_oHolidays = m_oDataAccess.GetAllPresetHolidays();

            if (m_oHolidays != null)
            {
                for (int i = 0; i < m_oHolidays.Count; i++)
                {
                    CalendarDay day = m_oHolidays[i];
                    string[] items = 
                        new string[] { day.Month.ToString(), day.Day.ToString(), day.Description };
                    ListViewItem lvi = new ListViewItem(items);
                    // Tag keeps the CalendarDay so Edit and Delete act on the stored object rather
                    // than on the row text.
                    lvi.Tag = day;
                    lvHolidays.Items.Add(lvi);
                }
            }
        }

        private void InitializeFloatingHolidaysListView()
        {
            lvFloatingHolidays.Items.Clear();
            m_oFloatingHolidays = m_oDataAccess.GetPresetFloatingHolidays();

            if (m_oFloatingHolidays != null)
            {
                for (int i = 0; i < m_oFloatingHolidays.Count; i++)
                {
                    FloatingHoliday day = m_oFloatingHolidays[i];
                    string[] items = 
                        new string[] { day.Month.ToString(), day.Week.ToString(), ((DayOfWeek)day.DayOfWeek).ToString(), day.Description };
                    ListViewItem lvi = new ListViewItem(items);
                    // Tag keeps the FloatingHoliday so Edit and Delete act on the stored object.
                    lvi.Tag = day;
                    lvFloatingHolidays.Items.Add(lvi);
                }
            }
        }

        /// <summary>
        /// Null until Apply succeeds; after that it holds one entry per day of the range.
        /// </summary>
        public CalendarDayCollection Workdays
        {
            get{return m_oAppliedWorkdays;}
        }

        /// <summary>
        /// Null until Apply, and Apply leaves it unchanged when there are no preset holidays.
        /// </summary>
        public CalendarDayCollection Holidays
        {
            get {return m_oAppliedHolidays; }
        }

        /// <summary>
        /// Null until Apply, and Apply leaves it unchanged when there are no preset floating
        /// holidays.
        /// </summary>
        public CalendarDayCollection FloatingHolidays
        {
            get { return m_oAppliedFloatingHolidays; }
        }
        #endregion

        #region Private Methods
        private void CalculateAppliedWorkdays()
        {
            // A fresh collection on each Apply, so a second Apply replaces the earlier result
            // instead of adding to it.
            m_oAppliedWorkdays = new CalendarDayCollection();
  
            // Any time of day in the start value is carried through AddDays, so every step lands
            // at the same time on the next day.
            DateTime dtCurrentDate = dtpStartRange.Value;

            // Full DateTime values are compared, so the end date is included and one CalendarDay
            // is added per day. Example: 1 to 3 March gives three entries.
            while ( (dtCurrentDate.Subtract(dtpEndRange.Value).TotalDays <= 0) )
            {
                CalendarDay day = new CalendarDay();

                // Here Day is the day of the month, unlike the weekend presets, where Day is a
                // weekday number.
                day.Day = dtCurrentDate.Day;
                day.Month = dtCurrentDate.Month;
                day.Year = dtCurrentDate.Year;

                // The weekday number is matched against CalendarDay.Day of the preset weekend
                // entries, where Day holds a DayOfWeek number rather than a day of the month.
                int currentDay = Convert.ToInt32(dtCurrentDate.DayOfWeek);
                bool IsWeekend = false;

                // Reads the in-memory weekend list, so moves not yet stored with Save still take
                // effect. Any day not found there is a workday. Holidays are not marked here; they
                // come back in separate collections.
                if(m_oWeekends != null)
                {
                    // When m_oWeekends is null this loop is skipped and every date in the range
                    // becomes a WorkDay.
                    for (int i = 0; i < m_oWeekends.Count;i++)
                    {
                        if (currentDay == m_oWeekends[i].Day)
                        {
                            IsWeekend = true;
                            day.Type = CalendarDayType.Weekend;
                            break;
                        }
                    }
                }

                if (!IsWeekend)
                {
                    day.Type = CalendarDayType.WorkDay;
                }
                // Entries are added in date order, starting with the first day of the range.
                m_oAppliedWorkdays.Add(day);
                dtCurrentDate = dtCurrentDate.AddDays(1.0);
            }
        }

        private void CalculateAppliedHolidays()
        {
            // The result collection is created only inside this check, so a null preset list keeps
            // any earlier result or null.
            if (m_oHolidays != null)
            {
                m_oAppliedHolidays = new CalendarDayCollection();

                // Record the first and last years for which to apply holidays
                int firstSectionYear = dtpStartRange.Value.Year;
                // Every calendar year the range touches is tried, and each date is then filtered
                // to the range. Example: for 10 March 2024 to 10 March 2025, 1 January yields only
                // 2025 and 25 December only 2024.
                int lastSectionYear = dtpEndRange.Value.Year;

                for (int i = 0; i < m_oHolidays.Count; i++)
                {
                    // Each preset is tried against every year in the range, so a range of three
                    // calendar years gives up to three entries for each preset.
                    CalendarDay day = m_oHolidays[i];

                    // Once for each of the years
                    for( int year = firstSectionYear; year <= lastSectionYear; year++)
                    {
                        // Presets hold only month and day, and the year comes from the loop. A
                        // preset of 29 February is skipped in a year that is not a leap year.
                        if (day.Day > DateTime.DaysInMonth(year, day.Month))
                        {
                            continue;
                        }
                        // The check above keeps the day inside the month; Month must still lie
                        // between 1 and 12, or the DateTime constructor throws.
                        DateTime dtTemp = new DateTime(year, day.Month, day.Day);

                        TimeSpan ts = dtTemp.Subtract(dtpStartRange.Value);
                        // Built dates fall at midnight, so a holiday on the start date counts only
                        // while the start value is itself at midnight, as Initialize sets it.
                        if (ts.TotalDays >= 0)
                        {
                            // in range
                            if (dtTemp.Subtract(dtpEndRange.Value).TotalDays <= 0)
                            {
                                // The preset is cloned so that the stored entry itself is never
                                // given a year.
                                CalendarDay temp = day.CloneMe();
                                // Only the clone gets the year; the clone keeps the preset's other
                                // fields, such as Description.
                                temp.Year = year;
                                m_oAppliedHolidays.Add(temp);
                            }
                        }
                    }
                }
            }
        }

        private void CalculateAppliedFloatingHolidays()
        {
            if (m_oFloatingHolidays != null)
            {
                // The same null rule as for fixed holidays: without presets the FloatingHolidays
                // result is not replaced.
                m_oAppliedFloatingHolidays = new CalendarDayCollection();

                // Record the first and last years for which to apply floating holidays
                int firstSectionYear = dtpStartRange.Value.Year;
                int lastSectionYear = dtpEndRange.Value.Year;

                // Once for each of the years
                for (int year = firstSectionYear; year <= lastSectionYear; year++)
                {
                    // Years form the outer loop, so results are grouped by year and then in preset
                    // order.
                    for (int i = 0; i < m_oFloatingHolidays.Count; i++)
                    {
                        // The resolved date can fall outside the range or even outside the preset
                        // month; the two checks below keep only dates inside the range.
                        DateTime dtTemp = ConvertFloatingHolidayToDate(m_oFloatingHolidays[i], year);

                        TimeSpan ts = dtTemp.Subtract(dtpStartRange.Value);
                        if (ts.TotalDays >= 0)
                        {
                            // in range
                            if (dtTemp.Subtract(dtpEndRange.Value).TotalDays <= 0)
                            {
                                CalendarDay day = new CalendarDay();
                                // Day, month and year come from the resolved date, so the entry
                                // records the actual date in that year.
                                day.Day = dtTemp.Day;
                                day.Month = dtTemp.Month;
                                day.Year = dtTemp.Year;
                                // Each entry is built fresh with the FloatingHoliday type and the
                                // preset's description.
                                day.Type = CalendarDayType.FloatingHoliday;
                                day.Description = m_oFloatingHolidays[i].Description;
                                m_oAppliedFloatingHolidays.Add(day);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Resolves a floating holiday to a date in the given year. DayOfWeek uses the DayOfWeek
        /// numbering (Sunday = 0) and must lie in 0 to 6, or the search loops below never end.
        /// </summary>
        private DateTime ConvertFloatingHolidayToDate(FloatingHoliday day, int year)
        {
            // Starts at midnight on the first of the month; the DateTime constructor throws if
            // Month is not between 1 and 12.
            DateTime floatingHolidayDate = new DateTime(year, day.Month, 1);
            int dayOfWeek = day.DayOfWeek;
            // Week is an offset in whole weeks from the first matching weekday: 0 keeps the first
            // match, 2 adds 14 days. Example: Monday in May 2024 first matches on May 6, so a Week
            // value of 2 gives May 20.
            int week = (int)day.Week;

            // Last
            if (week == (int)FloatingOfMonth.Last)
            {
                // One month forward from the first, then one day back, gives the month's last day;
                // the loop then walks back at most six days. Example: the last Monday of May 2024
                // starts at Friday May 31 and stops at May 27.
                floatingHolidayDate = floatingHolidayDate.AddMonths(1);
                // For example, May 2024 moves to 1 June and then back to 31 May.
                floatingHolidayDate = floatingHolidayDate.AddDays(-1);

                // The search walks back at most six days, because a full week always holds the
                // wanted weekday.
                while (Convert.ToInt32(floatingHolidayDate.DayOfWeek) != dayOfWeek)
                {
                    floatingHolidayDate = floatingHolidayDate.AddDays(-1);
                }
            }
            else
            {
                // Find the first day with the day of week we're looking for.
                while (Convert.ToInt32(floatingHolidayDate.DayOfWeek) != dayOfWeek)
                {
                    // The search walks forward at most six days, so the first match always lies
                    // between the 1st and the 7th.
                    floatingHolidayDate = floatingHolidayDate.AddDays(1);
                }

                // We now have the first day with the correct dayof week.  Add increments of
                // seven for the additional weeks.
                floatingHolidayDate = floatingHolidayDate.AddDays(week * 7);
            }

            // The result is always at midnight, since no time is ever added.
            return floatingHolidayDate;
        }

        private void MoveToWeekdays(object item)
        {
            // SelectedItem is null when nothing is selected, so a click with no selection does
            // nothing.
            if (item != null)
            {
                // Workdays lists
                lbWeekends.Items.Remove(item);

                // The list box item is a DayOfWeek, so its number matches CalendarDay.Day of the
                // preset entry.
                int day = (int)((DayOfWeek)item);
                CalendarDay weekDay = null;

                // The loop looks for the stored entry whose weekday number matches the moved item.
                for (int i = 0; i < m_oWeekends.Count; i++)
                {
                    if (m_oWeekends[i].Day == day)
                    {
                        weekDay = m_oWeekends[i];
                        m_oWeekends.Remove(weekDay);
                    }
                }

                // The item goes to the end of the list box, not into weekday order.
                lbWeekdays.Items.Add(item);

                // The same CalendarDay object moves between the collections with its Type flipped.
                // Save stores it from there.
                if (weekDay != null)
                {
                    weekDay.Type = CalendarDayType.WorkDay;
                    // From here the entry counts as a weekday for Apply and for Save, even before
                    // anything is stored.
                    m_oWeekdays.Add(weekDay);
                }
            }
        }

        private void MoveToWeekends(object item)
        {
            if (item != null)
            {
                // Workdays lists
                lbWeekdays.Items.Remove(item);

                // The same cast as in MoveToWeekdays: the list box item is a DayOfWeek, and its
                // number is compared with CalendarDay.Day.
                int day = (int)((DayOfWeek)item);
                CalendarDay weekDay = null;

                for (int i = 0; i < m_oWeekdays.Count; i++)
                {
                    if (m_oWeekdays[i].Day == day)
                    {
                        weekDay = m_oWeekdays[i];
                        // The matched entry leaves the weekday collection and is added below with
                        // its Type set to Weekend.
                        m_oWeekdays.Remove(weekDay);
                    }
                }

                lbWeekends.Items.Add(item);

                if (weekDay != null)
                {
                    weekDay.Type = CalendarDayType.Weekend;
                    // The next Apply marks this day as a weekend even before Save stores the
                    // change.
                    m_oWeekends.Add(weekDay);
                }
            }
        }
        #endregion

        #region Event Handlers
        private void btnApply_Click(object sender, System.EventArgs e)
        {
            // The end must be strictly later than the start. An equal or earlier end shows an
            // error and leaves the dialog open.
            if (dtpEndRange.Value.Subtract(dtpStartRange.Value).TotalDays <= 0)
            {
                ZALDETIABox.Show("Cannot apply to this range", "Error");
            }
            else
            {
                // Only Apply fills the Workdays, Holidays and FloatingHolidays results, and
                // nothing is saved here.
                CalculateAppliedWorkdays();
                CalculateAppliedHolidays();
                CalculateAppliedFloatingHolidays();
                // Setting DialogResult on a modal form already ends ShowDialog, and Close also
                // covers a form that was shown without ShowDialog.
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }

        private void btnCancel_Click(object sender, System.EventArgs e)
        {
            // Escape also leads here, because this button is the form's CancelButton; the result
            // properties keep whatever an earlier Apply left in them.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void btnMoveToWeekdays_Click(object sender, System.EventArgs e)
        {
            // The double-click handler below makes the same call, so both paths share the null
            // check in MoveToWeekdays.
            MoveToWeekdays(lbWeekends.SelectedItem);
        }

        private void lbWeekends_DoubleClick(object sender, System.EventArgs e)
        {
            MoveToWeekdays(lbWeekends.SelectedItem);
        }

        private void btnMoveToWeekends_Click(object sender, System.EventArgs e)
        {
            // Moves the selected weekday to the weekends; with no selection, MoveToWeekends
            // receives null and does nothing.
            MoveToWeekends(lbWeekdays.SelectedItem);
        }

        private void lbWeekdays_DoubleClick(object sender, System.EventArgs e)
        {
            MoveToWeekends(lbWeekdays.SelectedItem);
        }

        private void btnSaveWorkdays_Click(object sender, System.EventArgs e)
        {
            // Weekdays and weekends go in one collection; each entry's Type tells them apart.
            CalendarDayCollection days = new CalendarDayCollection();
            if(m_oWeekdays != null )
            {
                // AddRange adds the entries, not copies of the collection, so they carry the Type
                // values set by the move methods.
                days.AddRange(m_oWeekdays);
            }
            if(m_oWeekends != null )
            {
                days.AddRange(m_oWeekends);
            }
            // Until this call, moves affect only Apply in this dialog; the collections are not
            // reloaded afterwards.
            m_oDataAccess.SavePresetDayOfWeeks(days);
        }

		private void btnAddHoliday_Click(object sender, System.EventArgs e)
		{
			HolidaySelectionDialog dlgHolidaySelection = new HolidaySelectionDialog();
			// Null is passed here, where the edit handlers pass the selected preset.
			dlgHolidaySelection.Initialize(m_oDataAccess, null);
			if(dlgHolidaySelection.ShowDialog( ) == DialogResult.OK )
			{
				CalendarDay selDay = dlgHolidaySelection.SelectedDay;
				// The same save call is used for edits, and the list view reloads afterwards so it
				// shows the stored state.
				m_oDataAccess.SavePresetHoliday(selDay) ;
				// Reloading also refreshes m_oHolidays, which Apply reads.
				InitializeHolidaysListView();
			}
		}

		private void btnEditHoliday_Click(object sender, System.EventArgs e)
		{
			if( lvHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvHolidays.Items[lvHolidays.SelectedIndices[0]];
				// The Tag was set to the CalendarDay when the list view was filled.
				CalendarDay selDay = (CalendarDay) lvi.Tag;
				HolidaySelectionDialog dlgHolidaySelection = new HolidaySelectionDialog();
				dlgHolidaySelection.Initialize(m_oDataAccess, selDay);
				if(dlgHolidaySelection.ShowDialog( ) == DialogResult.OK )
				{
					selDay = dlgHolidaySelection.SelectedDay;
					m_oDataAccess.SavePresetHoliday(selDay) ;
					// The reload replaces both the rows and m_oHolidays, so the edited preset is
					// used by the next Apply.
					InitializeHolidaysListView();
				}
			}
		}

		private void btnDeleteHoliday_Click(object sender, System.EventArgs e)
		{
			if( lvHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvHolidays.Items[lvHolidays.SelectedIndices[0]];
				CalendarDay selDay = (CalendarDay) lvi.Tag;
				// The row is removed at once, but the reload below rebuilds the whole view from
				// the data access object anyway.
				lvHolidays.Items.RemoveAt(lvHolidays.SelectedIndices[0]);
				// Receives the stored object taken from the Tag, not a copy built from the row
				// text.
				m_oDataAccess.DeletePresetHoliday(selDay) ;
				InitializeHolidaysListView();
			}
		}

		/// <summary>
		/// Does the same as the Edit button, for the selected row.
		/// </summary>
		private void lvHolidays_DoubleClick(object sender, System.EventArgs e)
		{
			if( lvHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvHolidays.Items[lvHolidays.SelectedIndices[0]];
				CalendarDay selDay = (CalendarDay) lvi.Tag;
				HolidaySelectionDialog dlgHolidaySelection = new HolidaySelectionDialog();
				dlgHolidaySelection.Initialize(m_oDataAccess, selDay);
				if(dlgHolidaySelection.ShowDialog( ) == DialogResult.OK )
				{
					selDay = dlgHolidaySelection.SelectedDay;
					m_oDataAccess.SavePresetHoliday(selDay) ;
					InitializeHolidaysListView();
				}
			}
		}

		private void btnAddFloatingHoliday_Click(object sender, System.EventArgs e)
		{
			FloatingHolidaySelectionDialog dlgFloatingHolidaySelection = new FloatingHolidaySelectionDialog();
			// Null is passed here, where the floating edit handlers pass the selected preset.
			dlgFloatingHolidaySelection.Initialize(m_oDataAccess, null);
			if(dlgFloatingHolidaySelection.ShowDialog( ) == DialogResult.OK )
			{
				FloatingHoliday selDay = dlgFloatingHolidaySelection.SelectedFloatingHoliday;
				m_oDataAccess.SavePresetFloatingHoliday(selDay) ;
				// Reloading also refreshes m_oFloatingHolidays, which Apply reads.
				InitializeFloatingHolidaysListView();
			}
		}

		private void btnEditFloatingHoliday_Click(object sender, System.EventArgs e)
		{
			if( lvFloatingHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvFloatingHolidays.Items[lvFloatingHolidays.SelectedIndices[0]];
				// The Tag was set to the FloatingHoliday in InitializeFloatingHolidaysListView.
				FloatingHoliday selDay = (FloatingHoliday) lvi.Tag;
				FloatingHolidaySelectionDialog dlgHolidaySelection = new FloatingHolidaySelectionDialog();
				dlgHolidaySelection.Initialize(m_oDataAccess, selDay);
				if(dlgHolidaySelection.ShowDialog( ) == DialogResult.OK )
				{
					selDay = dlgHolidaySelection.SelectedFloatingHoliday;
					m_oDataAccess.SavePresetFloatingHoliday(selDay) ;
					// The reload replaces m_oFloatingHolidays as well, so the next Apply resolves
					// the edited preset.
					InitializeFloatingHolidaysListView();
				}
			}
		}

		private void btnDeleteFloatingHoliday_Click(object sender, System.EventArgs e)
		{
			if( lvFloatingHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvFloatingHolidays.Items[lvFloatingHolidays.SelectedIndices[0]];
				FloatingHoliday selDay = (FloatingHoliday) lvi.Tag;
				// The row goes first, and the reload below then rebuilds the view from the stored
				// presets.
				lvFloatingHolidays.Items.RemoveAt(lvFloatingHolidays.SelectedIndices[0]);
				m_oDataAccess.DeletePresetFloatingHoliday(selDay) ;
				InitializeFloatingHolidaysListView();
			}
		}

		/// <summary>
		/// Does the same as the floating Edit button, for the selected row.
		/// </summary>
		private void lvFloatingHolidays_DoubleClick(object sender, System.EventArgs e)
		{
			if( lvFloatingHolidays.SelectedIndices.Count > 0 )
			{
				ListViewItem lvi = lvFloatingHolidays.Items[lvFloatingHolidays.SelectedIndices[0]];
				FloatingHoliday selDay = (FloatingHoliday) lvi.Tag;
				FloatingHolidaySelectionDialog dlgHolidaySelection = new FloatingHolidaySelectionDialog();
				dlgHolidaySelection.Initialize(m_oDataAccess, selDay);
				if(dlgHolidaySelection.ShowDialog( ) == DialogResult.OK )
				{
					selDay = dlgHolidaySelection.SelectedFloatingHoliday;
					m_oDataAccess.SavePresetFloatingHoliday(selDay) ;
					InitializeFloatingHolidaysListView();
				}
			}
		}
        #endregion
    }
}
