/*
 * A user control that shows a tree of branches next to a month calendar for the selected branch,
 * with a colour legend and dialogs for editing days, shifts and company, branch or department
 * information. Initialize creates the data access, hands it to the month calendar, fills the tree,
 * copies the legend colours and applies the user's permissions, so it must run before the control
 * is used. Selecting a node runs SetSelectedNode, which records the selected data object, moves
 * the check marks and font to that node, sets the title and passes the branch to the calendar. The
 * toolbar and the context menu open modal dialogs that share the same data access and then refresh
 * the tree or calendar. Shift clicks, shift double-clicks and drag-drop from the calendar are
 * raised again through this control's own events.
 */
using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.WinControls
{
	/// <summary>
	/// Summary description for WorkDayCalendar.
	/// </summary>
	[System.ComponentModel.ToolboxItem(false)]
	[System.ComponentModel.DesignTimeVisible(false)]
	public class WorkDayCalendar : System.Windows.Forms.UserControl
	{
		#region Local property
		/// <summary>
		/// Set by SetUserSecurity and copied onto the Edit Days toolbar button by
		/// SetSecurityToControl.
		/// </summary>
		private bool m_bWorkCalendarEditDays;
		/// <summary>
		/// Set by SetUserSecurity; it enables the Apply Shifts button and the Apply Shift menu
		/// item, and miApplyShift_Click checks it again.
		/// </summary>
		private bool m_bWorkCalendarApplyShift;
		/// <summary>
		/// Supplies the user whose rights are looked up; when it is null, SetUserSecurity grants
		/// both rights.
		/// </summary>
		private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
		#endregion

		#region Event

		public event EventHandler AfterMonthChanged;

		public event EventHandler DateClicked;
		/// <summary>
		/// Raised from onDateShiftClicked with the calendar's cell as sender and the shift that was
		/// clicked.
		/// </summary>
		public event ZALDETIA.WinControls.Component.ShiftMouseEventHandler DateShiftClicked;
		public event EventHandler DateDoubleClicked;
		public event ZALDETIA.WinControls.Component.ShiftMouseEventHandler DateShiftDoubleClicked;
		public event MouseEventHandler DateMouseDown;

		public event ZALDETIA.WinControls.Component.IconMouseEventHandler IconMouseDown;
		public event DateRangeEventHandler ViewChanged;
		/// <summary>
		/// Raised from onMonthCalendarDragDrop with the calendar's own arguments passed through.
		/// </summary>
		public event DragEventHandler MonthCalendarDragDrop;

		#endregion

		#region Private fields

		private System.Windows.Forms.ImageList iconImage;
		/// <summary>
		/// Created in Initialize and shared by the month calendar and every dialog this control
		/// opens; while it is null, both tree builders return without touching the tree.
		/// </summary>
		private Data.ICalendarDataAccess m_oDataAccess;
		/// <summary>
		/// The node last marked by SetSelectedNode, kept so that its subtree can be unchecked and
		/// its font reset when another node is selected.
		/// </summary>
		private System.Windows.Forms.TreeNode oldNode;

		/// <summary>
		/// Level of the last recognised selection; its name also starts the title text.
		/// </summary>
		private Data.AccessLevel m_eCurrentLevel;
		private string m_sConnectionString;
		/// <summary>
		/// These three keep their last values until a node of that level, or a child of one, is
		/// selected again; the branch drives the calendar, EditDays and the reselection after a
		/// tree rebuild.
		/// </summary>
		private Data.Company m_oSelectedCompany;
		private Data.Branch m_oSelectedBranch;
		private Data.Department m_oSelectedDepartment;
		private bool isInit = true;

		private System.ComponentModel.IContainer components;

		private System.Windows.Forms.ImageList imgList;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.TreeView treeCompany;
		private System.Windows.Forms.ToolBarButton tbbDays;
		private System.Windows.Forms.ContextMenu cmTreeMenu;
		private System.Windows.Forms.MenuItem miEditInformation;
		private System.Windows.Forms.MenuItem miEditShift;
		private System.Windows.Forms.MenuItem menuItem1;
		private System.Windows.Forms.MenuItem miApplyShift;
		private System.Windows.Forms.Panel leftPanel;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.Panel panel4;
		private System.Windows.Forms.Panel panel5;
		private System.Windows.Forms.Panel panel8;
		/// <summary>
		/// Hidden until the first node is selected, then it shows the calendar of
		/// m_oSelectedBranch.
		/// </summary>
		private ZALDETIA.WinControls.MonthCalendarControl monthCalendarControl1;

		private System.Windows.Forms.Label lbTitle;
		private System.Windows.Forms.Label lblWorkday;
		private System.Windows.Forms.Label lblFloatingHoliday;
		private System.Windows.Forms.Button btnFloatingHoliday;
		private System.Windows.Forms.Label lblHoliday;
		private System.Windows.Forms.Button btnHoliday;
		private System.Windows.Forms.Label lblWeekend;
		private System.Windows.Forms.Button btnWeekend;
		private System.Windows.Forms.Button btnWorkday;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ToolBarButton tbbShifts;

		private DateTime defaultStartWorkTime;
		private DateTime defaultEndWorkTime;
		private DateTime endDateRange;

		private Data.ViewStatus viewStatus;

		#endregion

		/// <summary>
		/// Only the child controls are built here; the data access, tree, legend and permissions
		/// wait for Initialize.
		/// </summary>
		public WorkDayCalendar()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
		}

		#region Disposal

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Child components are released only on an explicit Dispose, not when called from a
			// finalizer.
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}

			base.Dispose( disposing );
		}

		#endregion		

		#region Designer-generated codes
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(WorkDayCalendar));
			this.imgList = new System.Windows.Forms.ImageList(this.components);
			this.iconImage = new System.Windows.Forms.ImageList(this.components);
			this.panel2 = new System.Windows.Forms.Panel();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.tbbDays = new System.Windows.Forms.ToolBarButton();
			this.tbbShifts = new System.Windows.Forms.ToolBarButton();
			this.treeCompany = new System.Windows.Forms.TreeView();
			this.cmTreeMenu = new System.Windows.Forms.ContextMenu();
			this.miEditInformation = new System.Windows.Forms.MenuItem();
			this.menuItem1 = new System.Windows.Forms.MenuItem();
			this.miEditShift = new System.Windows.Forms.MenuItem();
			this.miApplyShift = new System.Windows.Forms.MenuItem();
			this.leftPanel = new System.Windows.Forms.Panel();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.panel5 = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.lblFloatingHoliday = new System.Windows.Forms.Label();
			this.btnFloatingHoliday = new System.Windows.Forms.Button();
			this.lblHoliday = new System.Windows.Forms.Label();
			this.btnHoliday = new System.Windows.Forms.Button();
			this.lblWeekend = new System.Windows.Forms.Label();
			this.btnWeekend = new System.Windows.Forms.Button();
			this.lblWorkday = new System.Windows.Forms.Label();
			this.btnWorkday = new System.Windows.Forms.Button();
			this.panel8 = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.panel1 = new System.Windows.Forms.Panel();
			this.panel4 = new System.Windows.Forms.Panel();
			this.monthCalendarControl1 = new ZALDETIA.WinControls.MonthCalendarControl();
			this.panel3 = new System.Windows.Forms.Panel();
			this.lbTitle = new System.Windows.Forms.Label();
			this.panel2.SuspendLayout();
			this.leftPanel.SuspendLayout();
			this.panel5.SuspendLayout();
			this.panel8.SuspendLayout();
			this.panel1.SuspendLayout();
			this.panel4.SuspendLayout();
			this.panel3.SuspendLayout();
			this.SuspendLayout();
			// 
			// imgList
			// 
			this.imgList.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imgList.ImageSize = new System.Drawing.Size(16, 16);
			this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
			this.imgList.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// iconImage
			// 
			this.iconImage.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.iconImage.ImageSize = new System.Drawing.Size(16, 16);
			this.iconImage.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("iconImage.ImageStream")));
			this.iconImage.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// panel2
			// 
			this.panel2.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.toolBar1});
			this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(253, 29);
			this.panel2.TabIndex = 3;
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.tbbDays,
																						this.tbbShifts});
			this.toolBar1.ButtonSize = new System.Drawing.Size(100, 22);
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(253, 25);
			this.toolBar1.TabIndex = 0;
			this.toolBar1.TextAlign = System.Windows.Forms.ToolBarTextAlign.Right;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// tbbDays
			// 
			this.tbbDays.Text = "Edit Days";
			// 
			// tbbShifts
			// 
			this.tbbShifts.Text = "Apply Shifts";
			// 
			// treeCompany
			// 
			this.treeCompany.CheckBoxes = true;
			this.treeCompany.ContextMenu = this.cmTreeMenu;
			this.treeCompany.Dock = System.Windows.Forms.DockStyle.Fill;
			this.treeCompany.FullRowSelect = true;
			this.treeCompany.HideSelection = false;
			this.treeCompany.ImageIndex = -1;
			this.treeCompany.Name = "treeCompany";
			this.treeCompany.SelectedImageIndex = -1;
			this.treeCompany.Size = new System.Drawing.Size(253, 405);
			this.treeCompany.TabIndex = 1;
			this.treeCompany.MouseDown += new System.Windows.Forms.MouseEventHandler(this.treeCompany_MouseDown);
			this.treeCompany.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeCompany_AfterSelect);
			this.treeCompany.BeforeCheck += new System.Windows.Forms.TreeViewCancelEventHandler(this.treeCompany_BeforeCheck);
			// 
			// cmTreeMenu
			// 
			this.cmTreeMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					   this.miEditInformation,
																					   this.menuItem1,
																					   this.miEditShift,
																					   this.miApplyShift});
			// 
			// miEditInformation
			// 
			this.miEditInformation.Index = 0;
			this.miEditInformation.Text = "Edit Information...";
			this.miEditInformation.Click += new System.EventHandler(this.miEditInformation_Click);
			// 
			// menuItem1
			// 
			this.menuItem1.Index = 1;
			this.menuItem1.Text = "-";
			// 
			// miEditShift
			// 
			this.miEditShift.Index = 2;
			this.miEditShift.Text = "Edit Shift...";
			this.miEditShift.Click += new System.EventHandler(this.miEditShift_Click);
			// 
			// miApplyShift
			// 
			this.miApplyShift.Index = 3;
			this.miApplyShift.Text = "Apply Shift...";
			this.miApplyShift.Click += new System.EventHandler(this.miApplyShift_Click);
			// 
			// leftPanel
			// 
			this.leftPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.leftPanel.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.splitter2,
																					this.panel5,
																					this.panel8,
																					this.panel2});
			this.leftPanel.Dock = System.Windows.Forms.DockStyle.Left;
			this.leftPanel.Name = "leftPanel";
			this.leftPanel.Size = new System.Drawing.Size(257, 438);
			this.leftPanel.TabIndex = 3;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.splitter2.Location = new System.Drawing.Point(0, 348);
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(253, 3);
			this.splitter2.TabIndex = 6;
			this.splitter2.TabStop = false;
			// 
			// panel5
			// 
			this.panel5.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.label1,
																				 this.lblFloatingHoliday,
																				 this.btnFloatingHoliday,
																				 this.lblHoliday,
																				 this.btnHoliday,
																				 this.lblWeekend,
																				 this.btnWeekend,
																				 this.lblWorkday,
																				 this.btnWorkday});
			this.panel5.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.panel5.Location = new System.Drawing.Point(0, 351);
			this.panel5.Name = "panel5";
			this.panel5.Size = new System.Drawing.Size(253, 83);
			this.panel5.TabIndex = 5;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(9, 5);
			this.label1.Name = "label1";
			this.label1.TabIndex = 8;
			this.label1.Text = "Legend";
			// 
			// lblFloatingHoliday
			// 
			this.lblFloatingHoliday.Location = new System.Drawing.Point(155, 56);
			this.lblFloatingHoliday.Name = "lblFloatingHoliday";
			this.lblFloatingHoliday.Size = new System.Drawing.Size(88, 23);
			this.lblFloatingHoliday.TabIndex = 7;
			this.lblFloatingHoliday.Text = "Floating Holiday";
			this.lblFloatingHoliday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnFloatingHoliday
			// 
			this.btnFloatingHoliday.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnFloatingHoliday.Enabled = false;
			this.btnFloatingHoliday.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnFloatingHoliday.Location = new System.Drawing.Point(132, 56);
			this.btnFloatingHoliday.Name = "btnFloatingHoliday";
			this.btnFloatingHoliday.Size = new System.Drawing.Size(22, 23);
			this.btnFloatingHoliday.TabIndex = 6;
			// 
			// lblHoliday
			// 
			this.lblHoliday.Location = new System.Drawing.Point(155, 33);
			this.lblHoliday.Name = "lblHoliday";
			this.lblHoliday.Size = new System.Drawing.Size(88, 23);
			this.lblHoliday.TabIndex = 5;
			this.lblHoliday.Text = "Holiday";
			this.lblHoliday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnHoliday
			// 
			this.btnHoliday.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnHoliday.Enabled = false;
			this.btnHoliday.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnHoliday.Location = new System.Drawing.Point(132, 33);
			this.btnHoliday.Name = "btnHoliday";
			this.btnHoliday.Size = new System.Drawing.Size(22, 23);
			this.btnHoliday.TabIndex = 4;
			// 
			// lblWeekend
			// 
			this.lblWeekend.Location = new System.Drawing.Point(30, 56);
			this.lblWeekend.Name = "lblWeekend";
			this.lblWeekend.Size = new System.Drawing.Size(88, 23);
			this.lblWeekend.TabIndex = 3;
			this.lblWeekend.Text = "Weekend";
			this.lblWeekend.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnWeekend
			// 
			this.btnWeekend.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnWeekend.Enabled = false;
			this.btnWeekend.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnWeekend.Location = new System.Drawing.Point(7, 56);
			this.btnWeekend.Name = "btnWeekend";
			this.btnWeekend.Size = new System.Drawing.Size(22, 23);
			this.btnWeekend.TabIndex = 2;
			// 
			// lblWorkday
			// 
			this.lblWorkday.Location = new System.Drawing.Point(30, 33);
			this.lblWorkday.Name = "lblWorkday";
			this.lblWorkday.Size = new System.Drawing.Size(88, 23);
			this.lblWorkday.TabIndex = 1;
			this.lblWorkday.Text = "Workday";
			this.lblWorkday.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// btnWorkday
			// 
			this.btnWorkday.Cursor = System.Windows.Forms.Cursors.Default;
			this.btnWorkday.Enabled = false;
			this.btnWorkday.FlatStyle = System.Windows.Forms.FlatStyle.Flat;
			this.btnWorkday.Location = new System.Drawing.Point(7, 33);
			this.btnWorkday.Name = "btnWorkday";
			this.btnWorkday.Size = new System.Drawing.Size(22, 23);
			this.btnWorkday.TabIndex = 0;
			// 
			// panel8
			// 
			this.panel8.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.treeCompany});
			this.panel8.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel8.Location = new System.Drawing.Point(0, 29);
			this.panel8.Name = "panel8";
			this.panel8.Size = new System.Drawing.Size(253, 405);
			this.panel8.TabIndex = 4;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(257, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(3, 438);
			this.splitter1.TabIndex = 4;
			this.splitter1.TabStop = false;
			// 
			// panel1
			// 
			this.panel1.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.panel4,
																				 this.panel3});
			this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel1.Location = new System.Drawing.Point(260, 0);
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(389, 438);
			this.panel1.TabIndex = 5;
			// 
			// panel4
			// 
			this.panel4.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.monthCalendarControl1});
			this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel4.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.panel4.Location = new System.Drawing.Point(0, 30);
			this.panel4.Name = "panel4";
			this.panel4.Size = new System.Drawing.Size(389, 408);
			this.panel4.TabIndex = 4;
			// 
			// monthCalendarControl1
			// 
			this.monthCalendarControl1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.monthCalendarControl1.Name = "monthCalendarControl1";
			this.monthCalendarControl1.Size = new System.Drawing.Size(389, 408);
			this.monthCalendarControl1.TabIndex = 0;
			this.monthCalendarControl1.Visible = false;
			this.monthCalendarControl1.MonthCalendarDragDrop += new System.Windows.Forms.DragEventHandler(this.onMonthCalendarDragDrop);
			this.monthCalendarControl1.DateShiftDoubleClicked += new ZALDETIA.WinControls.Component.ShiftMouseEventHandler(this.onDateShiftDoubleClicked);
			this.monthCalendarControl1.DateShiftClicked += new ZALDETIA.WinControls.Component.ShiftMouseEventHandler(this.onDateShiftClicked);
			// 
			// panel3
			// 
			this.panel3.Controls.AddRange(new System.Windows.Forms.Control[] {
																				 this.lbTitle});
			this.panel3.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(389, 30);
			this.panel3.TabIndex = 3;
			// 
			// lbTitle
			// 
			this.lbTitle.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.lbTitle.Dock = System.Windows.Forms.DockStyle.Fill;
			this.lbTitle.Font = new System.Drawing.Font("Tahoma", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(222)));
			this.lbTitle.Name = "lbTitle";
			this.lbTitle.Size = new System.Drawing.Size(389, 30);
			this.lbTitle.TabIndex = 1;
			this.lbTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// WorkDayCalendar
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.panel1,
																		  this.splitter1,
																		  this.leftPanel});
			this.Name = "WorkDayCalendar";
			this.Size = new System.Drawing.Size(649, 438);
			this.panel2.ResumeLayout(false);
			this.leftPanel.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			this.panel8.ResumeLayout(false);
			this.panel1.ResumeLayout(false);
			this.panel4.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion		

		#region Methods

		/// <summary>
		/// With no application object, SetUserSecurity grants every permission.
		/// </summary>
		public void Initialize(string connectionString, bool UseFENMEROSchema) {
			Initialize(connectionString, null, UseFENMEROSchema);
		}

		/// <summary>
		/// The order matters: the tree needs the data access, the legend reads the calendar's cell
		/// format, and permissions are applied last to the finished controls.
		/// </summary>
		public void Initialize(string connectionString, ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, bool UseFENMEROSchema)
		{
			m_clsAppObject = ClsAppObject;
			m_sConnectionString = connectionString;
			// The data access has to exist before the month calendar is initialized with it and
			// before the tree is filled from it.
			m_oDataAccess = new Data.WorkDayCalendarDataAccess(connectionString, UseFENMEROSchema);
			monthCalendarControl1.Initialize(m_oDataAccess);
			// SetSelectedNode makes the calendar visible once a node is chosen.
			monthCalendarControl1.Visible = false;

			monthCalendarControl1.SetIconImages(iconImage);

			// Nothing is selected yet; SetSelectedNode sets the level when a node is chosen.
			m_eCurrentLevel = Data.AccessLevel.None;

			// User painting with double buffering cuts flicker when the control is resized.
			this.SetStyle(ControlStyles.UserPaint, true );
			this.SetStyle(ControlStyles.AllPaintingInWmPaint, true);
			this.SetStyle(ControlStyles.ResizeRedraw, true);
			this.SetStyle(ControlStyles.DoubleBuffer, true);

			isInit = false;

			// On a first call m_oSelectedBranch is still null, so no node is selected and the
			// calendar stays hidden.
			InitializeTreeViewBranchesOnly();
			InitializeLegend();
			SetUserSecurity();
		}

		private void SetUserSecurity()
		{
			// Runs once before the flags are read so that the toolbar buttons and the apply-shift
			// menu item start disabled, because both fields are still false, while the user's
			// rights are looked up.
			SetSecurityToControl();

			/* START  OF APPLICATION ROLE/USER SECURITY  */
			if(m_clsAppObject != null)
			{
				// Each right is looked up by name for the application object's user.
				m_bWorkCalendarEditDays		= ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPWorkCalendarEditDays");
                m_bWorkCalendarApplyShift = ZALDETIA.SchedulerNET.BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPWorkCalendarApplyShift");

			}
			else
			{
				// Without an application object there is no user to check, so every action is
				// allowed.
				m_bWorkCalendarEditDays = true;
				m_bWorkCalendarApplyShift = true;
			}
			/* END  OF APPLICATION ROLE/USER SECURITY  */
			SetSecurityToControl();
		}


		/// <summary>
		/// The Edit Information and Edit Shift menu items are not affected by these flags.
		/// </summary>
		private void SetSecurityToControl()
		{
			tbbDays.Enabled			= m_bWorkCalendarEditDays;
			tbbShifts.Enabled		= m_bWorkCalendarApplyShift;
			miApplyShift.Enabled	= m_bWorkCalendarApplyShift;
		}

		/// <summary>
		/// Builds a three-level tree of companies, branches and departments. A null child
		/// collection gives a node with no children.
		/// </summary>
		private void InitializeTreeViewAll()
		{
			// Before Initialize there is no data source, so the tree is left as it is.
			if(m_oDataAccess == null)
				return;

			// Clearing first makes repeated calls replace the tree rather than append to it.
			treeCompany.Nodes.Clear();
			Data.CompanyCollection companies = m_oDataAccess.GetAllCompanies();
			if (companies != null)
			{
				for (int i=0; i<companies.Count; i++)
				{
					Data.Company company	= companies[i];
					TreeNode companyNode	= new TreeNode(company.Name);
					companyNode.Tag = company;

					if (company.Branches != null)
					{
						for (int j=0; j<company.Branches.Count; j++)
						{
							Data.Branch branch = company.Branches[j];
							TreeNode branchNode	= new TreeNode(branch.Name);
							branchNode.Tag = branch;

							if (branch.Departments != null)
							{
								for (int k=0; k<branch.Departments.Count; k++)
								{
									Data.Department department = branch.Departments[k];
									TreeNode departmentNode		= new TreeNode(department.Name);
									departmentNode.Tag = department;

									branchNode.Nodes.Add(departmentNode);
								}
							}
							
							companyNode.Nodes.Add(branchNode);
						}
					}

					treeCompany.Nodes.Add(companyNode);
				}
			}

			// Expanded so that departments show without the user opening each branch.
			treeCompany.ExpandAll();

		}

		/// <summary>
		/// Lists every branch of every company as a root node, with no company or department nodes.
		/// </summary>
		private void InitializeTreeViewBranchesOnly()
		{
			if(m_oDataAccess == null)
				return;

			// Rebuilding from scratch picks up names saved through the edit dialogs.
			treeCompany.Nodes.Clear();
			Data.CompanyCollection companies = m_oDataAccess.GetAllCompanies();
			if (companies != null)
			{
				for (int i=0; i<companies.Count; i++)
				{
					Data.Company company	= companies[i];
					if (company.Branches != null)
					{
						for (int j=0; j<company.Branches.Count; j++)
						{
							Data.Branch branch = company.Branches[j];
							TreeNode branchNode	= new TreeNode(branch.Name);
							branchNode.Tag = branch;
							treeCompany.Nodes.Add(branchNode);

							// The tree is rebuilt with new nodes, so the previous branch is found
							// again by ID. Setting SelectedNode raises AfterSelect, which runs
							// SetSelectedNode again and restores the checks, font and title.
							if (m_oSelectedBranch != null && m_oSelectedBranch.ID == branch.ID)
								treeCompany.SelectedNode = branchNode;
						}
					}
				}
			}

			treeCompany.ExpandAll();

		}

		private void InitializeLegend()
		{
			// The legend colours come from the calendar's own cell format so both always show the
			// same colours.
			ZALDETIA.WinControls.Component.CellFormat cellFormat = monthCalendarControl1.GetCellFormat();
			btnWorkday.BackColor			= cellFormat.WorkDayBackColor;
			btnWeekend.BackColor			= cellFormat.WeekendBackColor;
			btnHoliday.BackColor			= cellFormat.HolidayBackColor;
			btnFloatingHoliday.BackColor	= cellFormat.FloatingHolidayBackColor;

		}

		/// <summary>
		/// Called after each save in this control and open to callers; the rebuild reselects the
		/// current branch by ID, which raises AfterSelect and passes the branch to the calendar
		/// again.
		/// </summary>
		public void RefreshCalendar()
		{
			this.InitializeTreeViewBranchesOnly();
			// The calendar returns to today's date, so the month the user was viewing is not kept.
			monthCalendarControl1.SetCurrentDate(DateTime.Today);
		}

		private void RefreshMonthCalendarControl()
		{
			monthCalendarControl1.RefreshCalendar();
		}

		#endregion

		#region Events

		protected override void OnResize(System.EventArgs e)
		{
			base.OnResize (e);

			// Fits the title to the control less a 10 px margin. For example, a width of 649 with
			// Left 0 gives 639.
			lbTitle.Width = this.Width - lbTitle.Left - 10;
			// Repaints the whole client area so that the resized title is drawn at once.
			this.Invalidate(this.ClientRectangle);
		}

		private void treeCompany_AfterSelect(object sender, System.Windows.Forms.TreeViewEventArgs e)
		{
			// Runs for mouse, keyboard and programmatic selection alike, including the reselection
			// done when the tree is rebuilt.
			SetSelectedNode(e.Node);
		}

		private void treeCompany_BeforeCheck(object sender, System.Windows.Forms.TreeViewCancelEventArgs e)
		{
			// Checkboxes mirror the current selection and are set only by CheckChildNode. Clicks
			// on a checkbox are cancelled, while programmatic changes come through with a
			// different action and pass.
			if(e.Action == TreeViewAction.ByMouse)
                e.Cancel = true;
		}

		private void treeCompany_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Selects the node under the pointer on any button, so a right-click moves the
			// selection first and the context menu acts on the node that was clicked.
			TreeNode node = treeCompany.GetNodeAt(e.X, e.Y);
			if(node != null)
				treeCompany.SelectedNode = node;
		}

		/// <summary>
		/// For example, a department node in the three-level tree sets the level to Department, the
		/// branch to its parent's Tag and the company to its grandparent's Tag.
		/// </summary>
		private void SetSelectedNode(TreeNode node)
		{
			if(node == null) return;

			object currentObj = node.Tag;

			// The check compares exact types, so a subclass of these data types falls through to
			// the final branch and changes nothing. A node whose Tag is null throws here.
			if(currentObj.GetType() == typeof(ZALDETIA.WinControls.Data.Company))
			{
				m_eCurrentLevel			= ZALDETIA.WinControls.Data.AccessLevel.Company;
				m_oSelectedCompany		= (Data.Company)currentObj;
			}
			else if(currentObj.GetType() == typeof(ZALDETIA.WinControls.Data.Branch))
			{
				m_eCurrentLevel			= ZALDETIA.WinControls.Data.AccessLevel.Branch;
				m_oSelectedBranch		= (Data.Branch)currentObj;

				// In the branches-only tree a branch node is a root with no parent, so the
				// selected company keeps whatever an earlier selection left in it.
				if(node.Parent != null)
					m_oSelectedCompany	= (ZALDETIA.WinControls.Data.Company)node.Parent.Tag;
			}
			else if(currentObj.GetType() == typeof(ZALDETIA.WinControls.Data.Department))
			{
				m_eCurrentLevel			= ZALDETIA.WinControls.Data.AccessLevel.Department;
				m_oSelectedDepartment	= (Data.Department)currentObj;

				if(node.Parent != null)
				{
					m_oSelectedBranch	= (Data.Branch)node.Parent.Tag;
					// This assumes a department node sits two levels deep under a branch and a
					// company, as the full tree builds it.
					m_oSelectedCompany	= (ZALDETIA.WinControls.Data.Company)node.Parent.Parent.Tag;
				}
			}
			else
			{
				// Any other Tag type leaves the selection, check marks and calendar as they were.
				return;
			}

			// Unchecks the whole subtree of the previous selection and resets its font before the
			// new node is marked.
			if(oldNode != null)
			{
				// Unchecking gets through treeCompany_BeforeCheck because it is not a mouse
				// action.
				CheckChildNode(oldNode, false);
				// The previous node goes back to 8 pt Tahoma while the new one gets 8.5 pt, which
				// marks the current selection along with the checks.
				oldNode.NodeFont = new Font("Tahoma", (float)8);
			}

			CheckChildNode(node, true);
			node.NodeFont = new Font("Tahoma", (float)8.5, FontStyle.Regular);
			// Reselecting the same node unchecks it and then checks it again, so it ends up
			// marked.
			oldNode = node;

			// Builds a title such as "Branch: " followed by the node text.
			lbTitle.Text = m_eCurrentLevel.ToString() + ": " + node.Text;

			// The first selection is what makes the calendar appear.
			monthCalendarControl1.Visible = true;
			// The calendar always shows a branch. When a company is selected this is the branch
			// from an earlier selection, which may be null.
			monthCalendarControl1.SetCurrentBranch(m_oSelectedBranch);
		}

		/// <summary>
		/// The recursion is only as deep as the tree: three levels in the full tree and one in the
		/// branches-only tree.
		/// </summary>
		private void CheckChildNode(TreeNode node, bool check)
		{
			// Marks a node and all of its descendants.
			node.Checked = check;
			if(node.Nodes.Count == 0) return;

			for (int i=0; i<node.Nodes.Count; i++)
			{
				CheckChildNode(node.Nodes[i], check);
			}
		}


		/// <summary>
		/// Edit Days works on m_oSelectedBranch, while Apply Shifts works on the selected node
		/// itself.
		/// </summary>
		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if(e.Button == tbbDays)
			{
				EditDays();
			}
			else if(e.Button == tbbShifts)
			{
				// If no node is selected, ApplyShifts opens nothing.
				ApplyShifts(treeCompany.SelectedNode);
			}
		}

		/// <summary>
		/// On OK, writes the dialog's three day lists to the selected branch, reports the three
		/// counts and then rebuilds the tree.
		/// </summary>
		private void EditDays()
		{
			SetupDaysForm frm = new SetupDaysForm();
			// The dialog gets the same data access that the calendar reads.
			frm.Initialize(m_oDataAccess);

			DialogResult ret = frm.ShowDialog(this);
			if(ret == DialogResult.OK)
			{
				Data.CalendarDayCollection list;

				Data.CalendarDayCollection workdays = frm.Workdays;
				// If no branch has been selected, the days are applied under the empty Guid
				// string.
				string id = Guid.Empty.ToString();
				// Reading the ID of a null branch throws, and the empty catch keeps the fallback
				// id assigned just above.
				try
				{
					id = m_oSelectedBranch.ID;
				}
				catch{}

				// This count covers both workdays and weekends, as the message below reports.
				int workdayCount = m_oDataAccess.ApplyDaysToCalendar(workdays, id, ZALDETIA.WinControls.Data.AccessLevel.Branch);

				list = frm.Holidays;
				// All three lists go to the same id at branch level, one call after another.
				int holidayCount = m_oDataAccess.ApplyDaysToCalendar(list, id, ZALDETIA.WinControls.Data.AccessLevel.Branch);

				list = frm.FloatingHolidays;
				int floatingHolidayCount = m_oDataAccess.ApplyDaysToCalendar(list, id, ZALDETIA.WinControls.Data.AccessLevel.Branch);

				// For example, counts of 5, 2 and 0 give three lines: "5 workday(s) and weekend(s)
				// applied.", "2 holiday(s) applied." and "0 floating holiday(s) applied."
				string msg = workdayCount.ToString() + " workday(s) and weekend(s) applied.\n";
				msg = msg + holidayCount.ToString() + " holiday(s) applied.\n";
				msg = msg + floatingHolidayCount.ToString() + " floating holiday(s) applied.";

				TormeVex.ZALDETIABox.Show(msg, "Information");

				// Rebuilds the tree, keeping the branch selection, and moves the calendar back to
				// today.
				RefreshCalendar();

			}
		}

		/// <summary>
		/// The permission flag is not read here; the toolbar button's Enabled state and
		/// miApplyShift_Click guard the two callers.
		/// </summary>
		private void ApplyShifts(TreeNode node)
		{
			// With no selected node, no dialog opens and the calendar is not refreshed.
			if(node != null)
			{
				ApplyShiftForm frm = new ApplyShiftForm();
				// If the Tag matches none of these types, the dialog is shown without being
				// initialized.
				if(node.Tag.GetType() == typeof(Data.Company))
				{
					frm.Initialize(m_oDataAccess, (Data.Company)node.Tag);
				}
				else if(node.Tag.GetType() == typeof(Data.Branch))
				{
					frm.Initialize(m_oDataAccess, (Data.Branch)node.Tag);
				}
				else if(node.Tag.GetType() == typeof(Data.Department))
				{
					frm.Initialize(m_oDataAccess, (Data.Department)node.Tag);
				}

				frm.ShowDialog(this);
				// The calendar is refreshed whatever the dialog returned.
				monthCalendarControl1.RefreshCalendar();
			}
		}

		/// <summary>
		/// Opens the edit dialog matching the selected node's type; on OK it saves the object the
		/// dialog returns and rebuilds the tree so that a changed name shows.
		/// </summary>
		private void miEditInformation_Click(object sender, System.EventArgs e)
		{
			TreeNode node = treeCompany.SelectedNode;
			if(node != null)
			{
				if(node.Tag.GetType() == typeof(Data.Company))
				{
					EditCompanyForm frm = new EditCompanyForm();
					frm.Initialize(m_oDataAccess, (Data.Company)node.Tag);
					DialogResult ret = frm.ShowDialog(this);

					if(ret == DialogResult.OK)
					{
						m_oDataAccess.SaveCompany(frm.Company);
						RefreshCalendar();
					}
					
				}
				else if(node.Tag.GetType() == typeof(Data.Branch))
				{
					EditBranchForm frm = new EditBranchForm();
					frm.Initialize(m_oDataAccess, (Data.Branch)node.Tag);
					DialogResult ret = frm.ShowDialog(this);

					if(ret == DialogResult.OK)
					{
						m_oDataAccess.SaveBranch(frm.Branch);
						RefreshCalendar();
					}
				}
				else if(node.Tag.GetType() == typeof(Data.Department))
				{
					EditDepartmentForm frm = new EditDepartmentForm();
					frm.Initialize(m_oDataAccess, (Data.Department)node.Tag);
					DialogResult ret = frm.ShowDialog(this);

					if(ret == DialogResult.OK)
					{
						m_oDataAccess.SaveDepartment(frm.Department);
						RefreshCalendar();
					}
				}
			}
		}

		/// <summary>
		/// Opens the shift editor for the selected node's level; nothing is saved or refreshed here
		/// afterwards, whatever the dialog returns.
		/// </summary>
		private void miEditShift_Click(object sender, System.EventArgs e)
		{
			TreeNode node = treeCompany.SelectedNode;
			if(node != null)
			{
				EditShiftForm frm = new EditShiftForm();

				if(node.Tag.GetType() == typeof(Data.Company))
				{
					frm.Initialize(m_oDataAccess, (Data.Company)node.Tag);
				}
				else if(node.Tag.GetType() == typeof(Data.Branch))
				{
					frm.Initialize(m_oDataAccess, (Data.Branch)node.Tag);
				}
				else if(node.Tag.GetType() == typeof(Data.Department))
				{
					frm.Initialize(m_oDataAccess, (Data.Department)node.Tag);
				}

				frm.ShowDialog(this);

			}
		}

		private void miApplyShift_Click(object sender, System.EventArgs e)
		{
			// Repeats the permission check so a call that bypasses the disabled menu item still
			// does nothing.
			if(!m_bWorkCalendarApplyShift)
				return;

			ApplyShifts(treeCompany.SelectedNode);
		}

		/// <summary>
		/// Passes the calendar's shift click on to listeners unchanged, with the cell as sender.
		/// </summary>
		private void onDateShiftClicked(ZALDETIA.WinControls.Component.Cell sender, Component.Shift shift, EventArgs e)
		{
			if(DateShiftClicked != null)
				DateShiftClicked(sender, shift, e);
		}

		/// <summary>
		/// Same forwarding as onDateShiftClicked, for double-clicks.
		/// </summary>
		private void onDateShiftDoubleClicked(ZALDETIA.WinControls.Component.Cell sender, Component.Shift shift, EventArgs e)
		{
			if(DateShiftDoubleClicked != null)
				DateShiftDoubleClicked(sender, shift, e);
		}

		/// <summary>
		/// Passes the calendar's drag-drop on with its original data and arguments.
		/// </summary>
		private void onMonthCalendarDragDrop(object data, DragEventArgs e)
		{
			if(MonthCalendarDragDrop != null)
			{
				MonthCalendarDragDrop(data, e);
			}
		}

		private void OnViewChanged(DateRangeEventArgs e)
		{
			// Listeners receive the view status text as the sender, not this control.
			if(ViewChanged != null)
				ViewChanged(viewStatus.ToString(), e);
		}

		#endregion

	}
}
