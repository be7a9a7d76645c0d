/*
 * Shift templates for one owner level are loaded into a checkable list. Each row keeps its Shift
 * object in Tag, and GetShiftsInListView reads those objects back. Each public Initialize overload
 * first records the access level and owner, then calls the private Initialize, which stores the
 * data access and fills the list. The branch and department overloads then look up the parent
 * owners through the data access. Add, Edit and Delete change only the list, through
 * AddShiftDialog. Apply gathers the checked rows and, for the Branch or Today choice, passes them
 * with a date range to SaveShiftInstancesForBranch.
 */
#region
using System;
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.WinControls.Data;
using ZALDETIA.WinControls.Component;
#endregion

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Lists the shifts of one company, branch or department and applies the checked ones as dated
	/// instances. Call one public Initialize overload before showing it.
	/// </summary>
	public class ApplyShiftForm : System.Windows.Forms.Form
	{
		/// <summary>
		/// Null until the private Initialize runs; every load, lookup and save goes through it, so
		/// no handler works before an Initialize overload has been called.
		/// </summary>
		private ICalendarDataAccess m_oDataAccess;
		/// <summary>
		/// Set directly by the company overload; the branch and department overloads look it up
		/// from the branch after the data access is stored.
		/// </summary>
		private Company m_oCompany;
		/// <summary>
		/// Set by the branch overload or looked up from the department; it stays null when the
		/// company overload is used.
		/// </summary>
		private Branch m_oBranch;
		private Department m_oDepartment;
		/// <summary>
		/// Chooses which Get…Shifts call InitializeListView makes and which owner ID btnAdd_Click
		/// hands to the dialog.
		/// </summary>
		private AccessLevel m_eAccessLevel;

		#region default controls

		private System.Windows.Forms.ListView lvShifts;
		private System.Windows.Forms.ColumnHeader colDescription;
		private System.Windows.Forms.ColumnHeader colStartTime;
		private System.Windows.Forms.ColumnHeader colDuration;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button btnAdd;
		private System.Windows.Forms.Button btnCancel;
		private System.Windows.Forms.Button btnApply;
		private System.Windows.Forms.Label lblEndDate;
		private System.Windows.Forms.Label lblStartDate;
		private System.Windows.Forms.DateTimePicker dtpStartRange;
		private System.Windows.Forms.DateTimePicker dtpEndRange;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.RadioButton rbCompany;
		private System.Windows.Forms.RadioButton rbBranch;
		private System.Windows.Forms.RadioButton rbDepartment;
		private System.Windows.Forms.RadioButton rbToday;
		private System.Windows.Forms.Panel panel_apply;
		private System.Windows.Forms.Label lblCompanyName;
		private System.Windows.Forms.Label lblBranchName;
		private System.Windows.Forms.Label lblDepartmentName;
		private System.Windows.Forms.Label lblTodayDate;
		private System.Windows.Forms.Label lblTitle;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel_company;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Panel panel_branch;
		private System.Windows.Forms.Panel panel5;
		private System.Windows.Forms.Panel panel_department;
		private System.Windows.Forms.Panel panel_date;
		private System.Windows.Forms.Button btnEdit;
		#endregion
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		/// <summary>
		/// Leaves every data field unset; one of the public Initialize overloads has to follow
		/// before the form is used.
		/// </summary>
		public ApplyShiftForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
		}


		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if (disposing)
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lvShifts = new System.Windows.Forms.ListView();
			this.colDescription = new System.Windows.Forms.ColumnHeader();
			this.colStartTime = new System.Windows.Forms.ColumnHeader();
			this.colDuration = new System.Windows.Forms.ColumnHeader();
			this.btnCancel = new System.Windows.Forms.Button();
			this.butDelete = new System.Windows.Forms.Button();
			this.btnAdd = new System.Windows.Forms.Button();
			this.btnApply = new System.Windows.Forms.Button();
			this.lblEndDate = new System.Windows.Forms.Label();
			this.lblStartDate = new System.Windows.Forms.Label();
			this.dtpStartRange = new System.Windows.Forms.DateTimePicker();
			this.dtpEndRange = new System.Windows.Forms.DateTimePicker();
			this.label1 = new System.Windows.Forms.Label();
			this.lblCompanyName = new System.Windows.Forms.Label();
			this.rbCompany = new System.Windows.Forms.RadioButton();
			this.rbBranch = new System.Windows.Forms.RadioButton();
			this.lblBranchName = new System.Windows.Forms.Label();
			this.rbDepartment = new System.Windows.Forms.RadioButton();
			this.lblDepartmentName = new System.Windows.Forms.Label();
			this.rbToday = new System.Windows.Forms.RadioButton();
			this.lblTodayDate = new System.Windows.Forms.Label();
			this.panel_apply = new System.Windows.Forms.Panel();
			this.lblTitle = new System.Windows.Forms.Label();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel3 = new System.Windows.Forms.Panel();
			this.panel5 = new System.Windows.Forms.Panel();
			this.panel_date = new System.Windows.Forms.Panel();
			this.panel_department = new System.Windows.Forms.Panel();
			this.panel_branch = new System.Windows.Forms.Panel();
			this.panel_company = new System.Windows.Forms.Panel();
			this.btnEdit = new System.Windows.Forms.Button();
			this.panel_apply.SuspendLayout();
			this.panel1.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel5.SuspendLayout();
			this.panel_date.SuspendLayout();
			this.panel_department.SuspendLayout();
			this.panel_branch.SuspendLayout();
			this.panel_company.SuspendLayout();
			this.SuspendLayout();
			// 
			// lvShifts
			// 
			this.lvShifts.CheckBoxes = true;
			this.lvShifts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																						this.colDescription,
																						this.colStartTime,
																						this.colDuration});
			this.lvShifts.FullRowSelect = true;
			this.lvShifts.Location = new System.Drawing.Point(16, 56);
			this.lvShifts.MultiSelect = false;
			this.lvShifts.Name = "lvShifts";
			this.lvShifts.Size = new System.Drawing.Size(328, 128);
			this.lvShifts.TabIndex = 8;
			this.lvShifts.View = System.Windows.Forms.View.Details;
			this.lvShifts.DoubleClick += new System.EventHandler(this.lvShifts_DoubleClick);
			// 
			// colDescription
			// 
			this.colDescription.Text = "Description";
			this.colDescription.Width = 150;
			// 
			// colStartTime
			// 
			this.colStartTime.Text = "Start Time";
			this.colStartTime.Width = 80;
			// 
			// colDuration
			// 
			this.colDuration.Text = "Duration";
			// 
			// btnCancel
			// 
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(272, 96);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(72, 23);
			this.btnCancel.TabIndex = 14;
			this.btnCancel.Text = "Close";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// butDelete
			// 
			this.butDelete.Location = new System.Drawing.Point(272, 192);
			this.butDelete.Name = "butDelete";
			this.butDelete.Size = new System.Drawing.Size(72, 24);
			this.butDelete.TabIndex = 13;
			this.butDelete.Text = "Delete";
			this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
			// 
			// btnAdd
			// 
			this.btnAdd.Location = new System.Drawing.Point(112, 192);
			this.btnAdd.Name = "btnAdd";
			this.btnAdd.Size = new System.Drawing.Size(72, 24);
			this.btnAdd.TabIndex = 12;
			this.btnAdd.Text = "Add";
			this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
			// 
			// btnApply
			// 
			this.btnApply.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnApply.Location = new System.Drawing.Point(192, 96);
			this.btnApply.Name = "btnApply";
			this.btnApply.Size = new System.Drawing.Size(72, 23);
			this.btnApply.TabIndex = 15;
			this.btnApply.Text = "Apply";
			this.btnApply.Click += new System.EventHandler(this.btnApply_Click);
			// 
			// lblEndDate
			// 
			this.lblEndDate.Location = new System.Drawing.Point(24, 56);
			this.lblEndDate.Name = "lblEndDate";
			this.lblEndDate.Size = new System.Drawing.Size(80, 23);
			this.lblEndDate.TabIndex = 19;
			this.lblEndDate.Text = "End Date:";
			// 
			// lblStartDate
			// 
			this.lblStartDate.Location = new System.Drawing.Point(24, 24);
			this.lblStartDate.Name = "lblStartDate";
			this.lblStartDate.Size = new System.Drawing.Size(80, 23);
			this.lblStartDate.TabIndex = 18;
			this.lblStartDate.Text = "Start Date:";
			// 
			// dtpStartRange
			// 
			this.dtpStartRange.Location = new System.Drawing.Point(112, 24);
			this.dtpStartRange.Name = "dtpStartRange";
			this.dtpStartRange.Size = new System.Drawing.Size(232, 20);
			this.dtpStartRange.TabIndex = 17;
			// 
			// dtpEndRange
			// 
			this.dtpEndRange.Location = new System.Drawing.Point(112, 56);
			this.dtpEndRange.Name = "dtpEndRange";
			this.dtpEndRange.Size = new System.Drawing.Size(232, 20);
			this.dtpEndRange.TabIndex = 16;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(16, 224);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(128, 23);
			this.label1.TabIndex = 0;
			this.label1.Text = "Apply checked shifts to:";
			// 
			// lblCompanyName
			// 
			this.lblCompanyName.Location = new System.Drawing.Point(96, 0);
			this.lblCompanyName.Name = "lblCompanyName";
			this.lblCompanyName.Size = new System.Drawing.Size(216, 23);
			this.lblCompanyName.TabIndex = 1;
			this.lblCompanyName.Text = "Company Name";
			this.lblCompanyName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// rbCompany
			// 
			this.rbCompany.Location = new System.Drawing.Point(8, 0);
			this.rbCompany.Name = "rbCompany";
			this.rbCompany.Size = new System.Drawing.Size(88, 24);
			this.rbCompany.TabIndex = 0;
			this.rbCompany.Text = "Company: ";
			this.rbCompany.CheckedChanged += new System.EventHandler(this.rbCompany_CheckedChanged);
			// 
			// rbBranch
			// 
			this.rbBranch.Location = new System.Drawing.Point(8, 0);
			this.rbBranch.Name = "rbBranch";
			this.rbBranch.Size = new System.Drawing.Size(88, 24);
			this.rbBranch.TabIndex = 0;
			this.rbBranch.Text = "Branch: ";
			this.rbBranch.CheckedChanged += new System.EventHandler(this.rbBranch_CheckedChanged);
			// 
			// lblBranchName
			// 
			this.lblBranchName.Location = new System.Drawing.Point(96, 0);
			this.lblBranchName.Name = "lblBranchName";
			this.lblBranchName.Size = new System.Drawing.Size(216, 23);
			this.lblBranchName.TabIndex = 2;
			this.lblBranchName.Text = "Branch Name";
			this.lblBranchName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// rbDepartment
			// 
			this.rbDepartment.Location = new System.Drawing.Point(8, 0);
			this.rbDepartment.Name = "rbDepartment";
			this.rbDepartment.Size = new System.Drawing.Size(88, 24);
			this.rbDepartment.TabIndex = 0;
			this.rbDepartment.Text = "Department: ";
			this.rbDepartment.CheckedChanged += new System.EventHandler(this.rbDepartment_CheckedChanged);
			// 
			// lblDepartmentName
			// 
			this.lblDepartmentName.Location = new System.Drawing.Point(96, 0);
			this.lblDepartmentName.Name = "lblDepartmentName";
			this.lblDepartmentName.Size = new System.Drawing.Size(216, 23);
			this.lblDepartmentName.TabIndex = 3;
			this.lblDepartmentName.Text = "Department Name";
			this.lblDepartmentName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// rbToday
			// 
			this.rbToday.Checked = true;
			this.rbToday.Location = new System.Drawing.Point(8, 0);
			this.rbToday.Name = "rbToday";
			this.rbToday.Size = new System.Drawing.Size(88, 24);
			this.rbToday.TabIndex = 0;
			this.rbToday.TabStop = true;
			this.rbToday.Text = "Today: ";
			this.rbToday.CheckedChanged += new System.EventHandler(this.rbToday_CheckedChanged);
			// 
			// lblTodayDate
			// 
			this.lblTodayDate.Location = new System.Drawing.Point(96, 0);
			this.lblTodayDate.Name = "lblTodayDate";
			this.lblTodayDate.Size = new System.Drawing.Size(216, 23);
			this.lblTodayDate.TabIndex = 4;
			this.lblTodayDate.Text = "lblTodayDate";
			this.lblTodayDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// panel_apply
			// 
			this.panel_apply.Controls.AddRange(new System.Windows.Forms.Control[] {
																					   this.dtpStartRange,
																					   this.dtpEndRange,
																					   this.lblEndDate,
																					   this.lblStartDate,
																					   this.btnCancel,
																					   this.btnApply});
			this.panel_apply.Location = new System.Drawing.Point(0, 344);
			this.panel_apply.Name = "panel_apply";
			this.panel_apply.Size = new System.Drawing.Size(360, 144);
			this.panel_apply.TabIndex = 26;
			// 
			// lblTitle
			// 
			this.lblTitle.Location = new System.Drawing.Point(16, 16);
			this.lblTitle.Name = "lblTitle";
			this.lblTitle.Size = new System.Drawing.Size(328, 23);
			this.lblTitle.TabIndex = 9;
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panel3,
																				 this.panel_company});
			this.panel1.Location = new System.Drawing.Point(16, 248);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(328, 96);
			this.panel1.TabIndex = 27;
			// 
			// panel3
			// 
			this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panel5,
																				 this.panel_branch});
			this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel3.Location = new System.Drawing.Point(0, 24);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(328, 72);
			this.panel3.TabIndex = 1;
			// 
			// panel5
			// 
			this.panel5.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panel_date,
																				 this.panel_department});
			this.panel5.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel5.Location = new System.Drawing.Point(0, 24);
			this.panel5.Name = "panel5";
			this.panel5.Size = new System.Drawing.Size(328, 48);
			this.panel5.TabIndex = 1;
			// 
			// panel_date
			// 
			this.panel_date.Controls.AddRange(new System.Windows.Forms.Control[] {
																					 this.rbToday,
																					 this.lblTodayDate});
			this.panel_date.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_date.Location = new System.Drawing.Point(0, 24);
			this.panel_date.Name = "panel_date";
			this.panel_date.Size = new System.Drawing.Size(328, 24);
			this.panel_date.TabIndex = 1;
			// 
			// panel_department
			// 
			this.panel_department.Controls.AddRange(new System.Windows.Forms.Control[] {
																						   this.rbDepartment,
																						   this.lblDepartmentName});
			this.panel_department.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_department.Name = "panel_department";
			this.panel_department.Size = new System.Drawing.Size(328, 24);
			this.panel_department.TabIndex = 0;
			// 
			// panel_branch
			// 
			this.panel_branch.Controls.AddRange(new System.Windows.Forms.Control[] {
																					   this.rbBranch,
																					   this.lblBranchName});
			this.panel_branch.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_branch.Name = "panel_branch";
			this.panel_branch.Size = new System.Drawing.Size(328, 24);
			this.panel_branch.TabIndex = 0;
			// 
			// panel_company
			// 
			this.panel_company.Controls.AddRange(new System.Windows.Forms.Control[] {
																						this.lblCompanyName,
																						this.rbCompany});
			this.panel_company.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_company.Name = "panel_company";
			this.panel_company.Size = new System.Drawing.Size(328, 24);
			this.panel_company.TabIndex = 0;
			// 
			// btnEdit
			// 
			this.btnEdit.Location = new System.Drawing.Point(192, 192);
			this.btnEdit.Name = "btnEdit";
			this.btnEdit.Size = new System.Drawing.Size(72, 24);
			this.btnEdit.TabIndex = 28;
			this.btnEdit.Text = "Edit";
			this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
			// 
			// ApplyShiftForm
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(360, 486);
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.btnEdit,
																		  this.panel1,
																		  this.label1,
																		  this.btnAdd,
																		  this.lblTitle,
																		  this.lvShifts,
																		  this.panel_apply,
																		  this.butDelete});
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ApplyShiftForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "ApplyShiftForm";
			this.panel_apply.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			this.panel_date.ResumeLayout(false);
			this.panel_department.ResumeLayout(false);
			this.panel_branch.ResumeLayout(false);
			this.panel_company.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion


		#region Initialize methods
		/// <summary>
		/// Reads company.Name straight away, so a null company throws here before anything is
		/// loaded.
		/// </summary>
		public void Initialize( ICalendarDataAccess da, Company company )
		{
			m_eAccessLevel = AccessLevel.Company;
			m_oCompany		= company;
			lblTitle.Text   = "Shifts from " + m_oCompany.Name;
			lblCompanyName.Text = m_oCompany.Name;
			// m_eAccessLevel and the owner object must be set before this call, because
			// InitializeListView picks which shifts to load from them.
			Initialize(da);
			// At company level the branch and department rows are hidden, leaving Company and
			// Today.
			panel_branch.Visible = false;
			panel_department.Visible = false;
		}

		/// <summary>
		/// The company lookup needs m_oDataAccess, so it has to come after Initialize(da). Loading
		/// the list earlier is fine because branch level reads only m_oBranch.
		/// </summary>
		public void Initialize( ICalendarDataAccess da,Branch branch)
		{
			m_eAccessLevel = AccessLevel.Branch;
			m_oBranch		= branch;
			lblTitle.Text   = "Shifts from " + m_oBranch.Name;
			lblBranchName.Text = m_oBranch.Name;
			Initialize(da);

			//retrieving company
			m_oCompany = m_oDataAccess.GetCompany(m_oBranch);
			lblCompanyName.Text = m_oCompany.Name;
			// Company, Branch and Today remain visible at branch level.
			panel_department.Visible = false;
		}


		/// <summary>
		/// No panel is hidden here, so all four apply targets are offered. The branch must be found
		/// before the company, because GetCompany takes the branch.
		/// </summary>
		public void Initialize( ICalendarDataAccess da,Department dept)
		{
			m_eAccessLevel = AccessLevel.Department;
			m_oDepartment	= dept;
			lblTitle.Text   = "Shifts from " + m_oDepartment.Name;	
			lblDepartmentName.Text = m_oDepartment.Name;
			Initialize(da);

			//retrieving company & branch
			m_oBranch = m_oDataAccess.GetBranch(dept);
			lblBranchName.Text = m_oBranch.Name;
			m_oCompany = m_oDataAccess.GetCompany(m_oBranch);
			lblCompanyName.Text = m_oCompany.Name;
		}
		
		/// <summary>
		/// Shared tail of the three public overloads. It expects m_eAccessLevel and the matching
		/// owner field to be set already.
		/// </summary>
		private void Initialize( ICalendarDataAccess da )
		{
			m_oDataAccess = da;
			InitializeListView();
			// This label is set once, while Apply reads DateTime.Today again at click time, so the
			// two can differ if the form stays open past midnight.
			lblTodayDate.Text = DateTime.Today.ToLongDateString();
			// The designer already checks rbToday, so this may not raise CheckedChanged; the date
			// pickers are disabled explicitly below for that reason.
			rbToday.Checked = true;
			dtpStartRange.Enabled = false;
			dtpEndRange.Enabled = false;
		}

		/// <summary>
		/// Clears and rebuilds the rows from stored data, so any unsaved add, edit or delete would
		/// be lost if this ran again. For an access level outside the three cases, shifts stays
		/// null and the list stays empty.
		/// </summary>
		private void InitializeListView()
		{
			lvShifts.Items.Clear();
			ShiftCollection shifts = null;
			switch(m_eAccessLevel)
			{
				case AccessLevel.Company:
					shifts = m_oDataAccess.GetCompanyShifts(m_oCompany);
					break;
				case AccessLevel.Branch:
					shifts = m_oDataAccess.GetBranchShifts(m_oBranch);
					break;
				case AccessLevel.Department:
					shifts = m_oDataAccess.GetDepartmentShifts(m_oDepartment);
					break;
			}
			if (shifts != null)
			{
				for(int i=0;i<shifts.Count;i++)
				{
					Shift s = shifts[i];
					string sStartTime;
					// Only the minute is zero-padded: 8 and 5 give "8:05", 14 and 30 give "14:30".
					if (s.StartMinute<10)
						sStartTime = s.StartHour + ":0" + s.StartMinute;
					else
						sStartTime = s.StartHour + ":" + s.StartMinute;
					// Duration is shown by its own ToString, with no unit or padding added.
					string[] arr = new string[]{s.Description,sStartTime.ToString(),s.Duration.ToString()};
					ListViewItem item = new ListViewItem(arr);
					// Tag is the only link from a row back to its Shift; Edit, Apply and
					// GetShiftsInListView all cast it back.
					item.Tag = shifts[i];
					lvShifts.Items.Add(item);
				}
			}
		}

		/// <summary>
		/// Rewrites an existing row in place, with the same start-time format as
		/// InitializeListView. The item must already have three subitems, because indexes 1 and 2
		/// are written directly.
		/// </summary>
		private void AssignShiftToListViewItem(ListViewItem item, Shift shift)
		{
			item.SubItems[0].Text = shift.Description;
			string sStartTime;
			if (shift.StartMinute<10)
				sStartTime = shift.StartHour + ":0" + shift.StartMinute;
			else
				sStartTime = shift.StartHour + ":" + shift.StartMinute;
			item.SubItems[1].Text = sStartTime;
			item.SubItems[2].Text = shift.Duration.ToString();
			item.Tag = shift;
		}

		/// <summary>
		/// Returns every shift in the list, including unsaved additions and edits; an empty list
		/// gives an empty collection, not null.
		/// </summary>
		private ShiftCollection GetShiftsInListView()
		{
			ShiftCollection sc = new ShiftCollection();
			if (lvShifts.Items.Count>0)
			{
				for(int i=0;i<lvShifts.Items.Count;i++)
				{
					Shift shift  = (Shift)(lvShifts.Items[i].Tag);
					sc.Add(shift);
				}
			}
			return sc;
		}
		#endregion

		#region Events

		private void lvShifts_DoubleClick(object sender, System.EventArgs e)
		{
			if (lvShifts.SelectedItems.Count>0)
			{
				// MultiSelect is false, so index 0 is the only selected row.
				ListViewItem item = lvShifts.SelectedItems[0];
				Shift shift  = (Shift)(item.Tag);
				AddShiftDialog f = new AddShiftDialog();
				// The dialog receives the current list, including the shift being edited.
				f.Initialize(m_oDataAccess,shift, shift.ShiftOwnerID, shift.ShiftOwnerType,GetShiftsInListView());
				DialogResult result = f.ShowDialog(this);
				if(result == DialogResult.OK)
				{
					shift = f.Shift;
					// The row and its Tag take the dialog's Shift only on OK; on Cancel the row is
					// left as it was.
					AssignShiftToListViewItem(item,shift);
				}
			}
		}

		/// <summary>
		/// A null shift tells the dialog to create a new one. The owner ID comes from whichever
		/// owner matches the current access level.
		/// </summary>
		private void btnAdd_Click(object sender, System.EventArgs e)
		{
			AddShiftDialog dialog = new AddShiftDialog();
			switch(m_eAccessLevel)
			{
				case AccessLevel.Company:
					dialog.Initialize(m_oDataAccess,null, m_oCompany.ID, m_eAccessLevel,GetShiftsInListView());
					break;
				case AccessLevel.Branch:
					dialog.Initialize(m_oDataAccess,null, m_oBranch.ID, m_eAccessLevel,GetShiftsInListView());
					break;
				case AccessLevel.Department:
					dialog.Initialize(m_oDataAccess,null, m_oDepartment.ID, m_eAccessLevel,GetShiftsInListView());
					break;				
			}
			DialogResult result = dialog.ShowDialog(this);
			if(result == DialogResult.OK)
			{
				// Three empty strings give the item the subitems that AssignShiftToListViewItem
				// writes by index.
				ListViewItem item = new ListViewItem(new string[]{"","",""});
				Shift shift = dialog.Shift;
				// Unlike loaded shifts, a shift added here carries an empty owner ID and
				// AccessLevel.None.
				shift.ShiftOwnerID=Guid.Empty.ToString();
				shift.ShiftOwnerType = AccessLevel.None;
																			   
				AssignShiftToListViewItem(item,shift);
				lvShifts.Items.Add(item);
			}
		}

		/// <summary>
		/// Same flow as lvShifts_DoubleClick, reached through the button instead.
		/// </summary>
		private void btnEdit_Click(object sender, System.EventArgs e)
		{
			if (lvShifts.SelectedItems.Count>0)
			{
				ListViewItem item = lvShifts.SelectedItems[0];
				Shift shift  = (Shift)(item.Tag);
				AddShiftDialog f = new AddShiftDialog();
				f.Initialize(m_oDataAccess,shift, shift.ShiftOwnerID, shift.ShiftOwnerType, GetShiftsInListView());
				DialogResult result = f.ShowDialog(this);
				if(result == DialogResult.OK)
				{
					shift = f.Shift;
					AssignShiftToListViewItem(item,shift);
				}
			}
		}

		private void butDelete_Click(object sender, System.EventArgs e)
		{
			if (lvShifts.SelectedItems.Count>0)
			{
				ListViewItem item = lvShifts.SelectedItems[0];
				// Only the list item is removed; no data access call is made here.
				lvShifts.Items.Remove(item);
			}
		}

		/// <summary>
		/// Only checked rows are applied; with none checked the dialog still closes with OK and no
		/// message is shown.
		/// </summary>
		private void btnApply_Click(object sender, System.EventArgs e)
		{
			if (lvShifts.CheckedItems.Count>0)
			{
				// Only the checked rows go into the collection, in the order they appear in
				// CheckedItems.
				ShiftCollection sc = new ShiftCollection();
				for(int i=0;i<lvShifts.CheckedItems.Count;i++)
				{
					Shift s = (Shift)(lvShifts.CheckedItems[i].Tag);
					// Each applied shift keeps its template ID in OwnerShiftID and gets an empty
					// ID before it goes to the data access.
					s.OwnerShiftID = s.ID;
					s.ID = Guid.Empty.ToString();
					sc.Add(s);
				}

				// Both counts start at 0. With Company or Department selected, no save call runs,
				// so the message reports 0 and 0.
				int recInsert =0, recUpdate =0;

				// This radio and rbDepartment enable the date pickers, but only the Branch branch
				// below reads their values.
				if (rbCompany.Checked)
				{
				}
				else if (rbBranch.Checked)
				{
					// recUpdate comes before recInsert in this call, and the message below reads
					// them by name, so keep the argument order.
					m_oDataAccess.SaveShiftInstancesForBranch(m_oBranch, dtpStartRange.Value,dtpEndRange.Value, sc, ref recUpdate, ref recInsert);
				}
				else if (rbDepartment.Checked)
				{
				}
				else if (rbToday.Checked)
				{
					// "Today" is a one-day range, with the same date as start and end.
					m_oDataAccess.SaveShiftInstancesForBranch(m_oBranch, DateTime.Today,DateTime.Today, sc, ref recUpdate, ref recInsert);
				}

				string msg = recInsert.ToString() + " record(s) inserted and " + recUpdate.ToString() + " record(s) updated.";
				ZALDETIABox.Show(msg, "Information");
				
			}
			// btnApply also has DialogResult OK from the designer, so the dialog returns OK either
			// way.
			Close();
			DialogResult = DialogResult.OK;

		}

		/// <summary>
		/// btnCancel also carries DialogResult.Cancel from the designer, so the result is Cancel
		/// either way.
		/// </summary>
		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			Close();
			DialogResult = DialogResult.Cancel;
		}

		/// <summary>
		/// Any choice other than Today enables the date pickers, because only Today supplies its
		/// own fixed date.
		/// </summary>
		private void rbCompany_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rbCompany.Checked)
			{
				rbBranch.Checked = false;
				rbDepartment.Checked = false;
				rbToday.Checked = false;
				dtpStartRange.Enabled = true;
				dtpEndRange.Enabled = true;
			}
		}

		private void rbBranch_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rbBranch.Checked)
			{
				rbCompany.Checked = false;
				rbDepartment.Checked = false;
				rbToday.Checked = false;
				dtpStartRange.Enabled = true;
				dtpEndRange.Enabled = true;
			}
		}

		private void rbDepartment_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rbDepartment.Checked)
			{
				rbCompany.Checked = false;
				rbBranch.Checked = false;
				rbToday.Checked = false;
				dtpStartRange.Enabled = true;
				dtpEndRange.Enabled = true;
			}
		}

		/// <summary>
		/// Each radio button sits in its own panel, so WinForms does not make them mutually
		/// exclusive; each handler clears the other three by hand.
		/// </summary>
		private void rbToday_CheckedChanged(object sender, System.EventArgs e)
		{
			if (rbToday.Checked)
			{
				rbCompany.Checked = false;
				rbBranch.Checked = false;
				rbDepartment.Checked = false;
				// Today ignores the pickers, so they are disabled to match what Apply will use.
				dtpStartRange.Enabled = false;
				dtpEndRange.Enabled = false;
			}
		}



		#endregion
	}
}
