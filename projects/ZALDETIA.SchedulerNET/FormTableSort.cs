/*
 * Lets the user split a production run's work orders from a master list into any number of named
 * tables by drag and drop, then save, reopen, view or print reports for those tables. The
 * constructor fills the master list from the run sorted by work order number, loads the workcenter
 * filter and builds the sorter catalog that the sort dialog offers. The master list and every
 * table share the GenericMouseDown, GenericDragOver and GenericDragDrop handlers, so a row can
 * move in any direction, and each row's Tag carries its WorkOrder. m_oHotBox marks the selected
 * table and drives which edit and remove commands are enabled, while LayoutListViews places tables
 * in a grid in panel2's control order. Filtering and opening a saved sort both run ClearTables
 * first, because they work from the full master list that it restores.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Threading;
using System.IO;


using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.SchedulerNET
{
	public class FormTableSort : System.Windows.Forms.Form
	{
		/// <summary>
		/// INITIAL_X and INITIAL_Y are the top-left of the table grid inside panel2. A y of 52 puts
		/// the first row below the "Tables" label, which sits at y 16 and is 16 high.
		/// </summary>
		private const int INITIAL_X = 8;
		private const int INITIAL_Y = 52;
		/// <summary>
		/// Every table gets this fixed size, and one grid step adds the spacing: 130 + 8 = 138
		/// across and 160 + 8 = 168 down.
		/// </summary>
		private const int LISTBOX_WIDTH = 130;
		private const int LISTBOX_HEIGHT = 160;
		private const int HORIZONTAL_SPACING = 8;
		private const int VERTICAL_SPACING = 8;

		/// <summary>
		/// These collaborators come in through the constructor. m_oCallParadigm loads and unloads
		/// routings and BOMs per order, m_oDataAccess supplies workstations, report definitions and
		/// saved table sorts, and m_oDataProvider writes the report XML files.
		/// </summary>
		private BaseDataAccess	  m_oDataAccess;
		private CallParadigm	  m_oCallParadigm;
		private IDataProvider     m_oDataProvider;
		private SchedulerConfiguration m_oConfig;

		/// <summary>
		/// The master list is rebuilt from CloneMe of this list each time Initialize runs, so later
		/// drags and filters work on list view rows and not on this list.
		/// </summary>
		private WorkOrderList     m_oAllOrders;
		private ProductionRun     m_oProductionRun;

		/// <summary>
		/// PrintReports sets these four fields before each print and PrintReportThread reads them,
		/// because the thread start delegate takes no arguments.
		/// </summary>
		private System.Collections.ArrayList AllReports;
		private ActiveReport CurrentReport;
		private string DataFilePath;
		private PrinterSettings PrinterSetting;

		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.ListView listViewMaster;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ColumnHeader columnHeaderWO;
		private System.Windows.Forms.ContextMenu contextMenu1;
		private System.Windows.Forms.ContextMenu contextMenu2;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.MenuItem menuItem5;
		private System.Windows.Forms.MenuItem menuItem6;
		private System.Windows.Forms.MenuItem menuItemExit;
		private System.Windows.Forms.MenuItem menuItemAddTable;
		private System.Windows.Forms.MenuItem menuItemRemoveTable;
		private System.Windows.Forms.MenuItem menuItemNew;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.MenuItem menuItemSort;
		private System.Windows.Forms.MenuItem menuItemPrint;
		private System.Windows.Forms.MenuItem menuItemAlign;
		private System.Windows.Forms.ImageList imageList1;
		private System.Windows.Forms.MenuItem menuItemEditTable;
		private System.Windows.Forms.Panel panel3;
		private System.Windows.Forms.ColumnHeader columnHeaderItemNumber;
		private System.Windows.Forms.MenuItem menuItemDetails;
		private System.Windows.Forms.MenuItem menuItemDetails2;


		/// <summary>
		/// Built once by InitializeSorterObjects and passed to FormSortTableSort each time the
		/// master sort dialog opens.
		/// </summary>
		private ArrayList m_oSorters;
		private bool m_bAscending;
		/// <summary>
		/// Next grid position for a table. AddTable moves it on, and LayoutListViews resets and
		/// rewrites it on every layout pass.
		/// </summary>
		private int m_iCurrentX;
		private int m_iCurrentY;
		/// <summary>
		/// m_iNumTables counts tables now in panel2 and decides whether ClearTables prompts.
		/// m_iTableID only numbers default table names and view names.
		/// </summary>
		private int m_iNumTables;
		private int m_iTableID;
		private System.Windows.Forms.Panel panel4;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ToolBarButton toolBarButtonAdd;
		private System.Windows.Forms.ToolBarButton toolBarButtonEdit;
		private System.Windows.Forms.ToolBarButton toolBarButtonDelete;
		private System.Windows.Forms.Splitter splitter1;
		private System.Windows.Forms.MenuItem menuItemTablePrint;
		private System.Windows.Forms.ToolBarButton toolBarButtonPrint;
		private System.Windows.Forms.MenuItem menuItemSaveAs;
		private System.Windows.Forms.MenuItem menuItemOpen;
		private System.Windows.Forms.MenuItem menuItemClose;
		private System.Windows.Forms.MenuItem menuItem10;
		private System.Windows.Forms.MenuItem menuItem11;
		private System.Windows.Forms.MenuItem menuItemContextEditTable;
		private System.Windows.Forms.MenuItem menuItemRemove;
		private System.Windows.Forms.MenuItem menuItemAdd;
		private System.Windows.Forms.MenuItem menuItem7;
		private System.Windows.Forms.MenuItem menuItem8;
		private System.Windows.Forms.MenuItem menuItem4;
		/// <summary>
		/// The selected table, or null when none is. It only ever holds a table view from panel2,
		/// never listViewMaster, because GenericMouseDown and GenericDragDrop set it only for
		/// those.
		/// </summary>
		private System.Windows.Forms.ListView m_oHotBox;
		/// <summary>
		/// Index of the filter entry now in effect. comboBoxFilter_SelectedIndexChanged uses it to
		/// restore the combo when the user declines to clear tables.
		/// </summary>
		private int m_iSelectedFilter;

		private System.Windows.Forms.ColumnHeader columnHeaderSO;
		private System.Windows.Forms.ColumnHeader columnHeaderQty;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.ColumnHeader columnHeaderShippingBranch;
		/// <summary>
		/// True while code sets comboBoxFilter.SelectedIndex, so the change handler neither clears
		/// tables nor filters.
		/// </summary>
		private bool m_bInternalUpdate;

		private System.Windows.Forms.Panel panel5;
		private System.Windows.Forms.Panel panel6;
		private System.Windows.Forms.Splitter splitter2;
		private System.Windows.Forms.ComboBox comboBoxFilter;
		private System.Windows.Forms.Label label1;
		private IContainer components;

		/// <summary>
		/// The order of the steps matters: InitializeComponent creates the controls, m_oAllOrders
		/// must be set before Initialize fills the master list from it, and m_oDataAccess must be
		/// set before InitializeFilter asks it for workstations.
		/// </summary>
		public FormTableSort(ProductionRun oProductionRun, CallParadigm oCC, BaseDataAccess oDA, IDataProvider oDP, SchedulerConfiguration Configuration)
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			m_iCurrentX = INITIAL_X;
			m_iCurrentY = INITIAL_Y;
			m_iNumTables = 0;
			m_iTableID = 0;
			m_oProductionRun = oProductionRun;
			m_oAllOrders = m_oProductionRun.Orders;

			m_oCallParadigm = oCC;
			m_oDataAccess = oDA;
			m_oDataProvider = oDP;
			m_oConfig = Configuration;
			// Initialize sets the same four layout and ID counters again after loading the master
			// list.
			this.Initialize();
			this.InitializeFilter();
			this.InitializeSorterObjects();

			m_bAscending = false;

		}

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
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(FormTableSort));
			this.panel1 = new System.Windows.Forms.Panel();
			this.contextMenu2 = new System.Windows.Forms.ContextMenu();
			this.menuItemSort = new System.Windows.Forms.MenuItem();
			this.menuItemDetails = new System.Windows.Forms.MenuItem();
			this.panel6 = new System.Windows.Forms.Panel();
			this.splitter2 = new System.Windows.Forms.Splitter();
			this.listViewMaster = new System.Windows.Forms.ListView();
			this.columnHeaderWO = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderSO = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderItemNumber = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderQty = new System.Windows.Forms.ColumnHeader();
			this.columnHeaderShippingBranch = new System.Windows.Forms.ColumnHeader();
			this.panel5 = new System.Windows.Forms.Panel();
			this.label1 = new System.Windows.Forms.Label();
			this.comboBoxFilter = new System.Windows.Forms.ComboBox();
			this.panel2 = new System.Windows.Forms.Panel();
			this.contextMenu1 = new System.Windows.Forms.ContextMenu();
			this.menuItemAdd = new System.Windows.Forms.MenuItem();
			this.menuItemContextEditTable = new System.Windows.Forms.MenuItem();
			this.menuItemRemove = new System.Windows.Forms.MenuItem();
			this.menuItemAlign = new System.Windows.Forms.MenuItem();
			this.menuItemDetails2 = new System.Windows.Forms.MenuItem();
			this.menuItemTablePrint = new System.Windows.Forms.MenuItem();
			this.label2 = new System.Windows.Forms.Label();
			this.imageList1 = new System.Windows.Forms.ImageList(this.components);
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.menuItem5 = new System.Windows.Forms.MenuItem();
			this.menuItemNew = new System.Windows.Forms.MenuItem();
			this.menuItemOpen = new System.Windows.Forms.MenuItem();
			this.menuItemClose = new System.Windows.Forms.MenuItem();
			this.menuItem10 = new System.Windows.Forms.MenuItem();
			this.menuItemSaveAs = new System.Windows.Forms.MenuItem();
			this.menuItem11 = new System.Windows.Forms.MenuItem();
			this.menuItemExit = new System.Windows.Forms.MenuItem();
			this.menuItem6 = new System.Windows.Forms.MenuItem();
			this.menuItem7 = new System.Windows.Forms.MenuItem();
			this.menuItem8 = new System.Windows.Forms.MenuItem();
			this.menuItem4 = new System.Windows.Forms.MenuItem();
			this.menuItemAddTable = new System.Windows.Forms.MenuItem();
			this.menuItemEditTable = new System.Windows.Forms.MenuItem();
			this.menuItemPrint = new System.Windows.Forms.MenuItem();
			this.menuItemRemoveTable = new System.Windows.Forms.MenuItem();
			this.panel3 = new System.Windows.Forms.Panel();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.toolBarButtonAdd = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonEdit = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonDelete = new System.Windows.Forms.ToolBarButton();
			this.toolBarButtonPrint = new System.Windows.Forms.ToolBarButton();
			this.panel4 = new System.Windows.Forms.Panel();
			this.splitter1 = new System.Windows.Forms.Splitter();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.panel1.SuspendLayout();
			this.panel6.SuspendLayout();
			this.panel5.SuspendLayout();
			this.panel2.SuspendLayout();
			this.panel3.SuspendLayout();
			this.panel4.SuspendLayout();
			this.SuspendLayout();
			// 
			// panel1
			// 
			this.panel1.ContextMenu = this.contextMenu2;
			this.panel1.Controls.Add(this.panel6);
			this.panel1.Controls.Add(this.panel5);
			this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
			this.panel1.Name = "panel1";
			this.panel1.Size = new System.Drawing.Size(416, 525);
			this.panel1.TabIndex = 0;
			// 
			// contextMenu2
			// 
			this.contextMenu2.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemSort,
																						 this.menuItemDetails});
			this.contextMenu2.Popup += new System.EventHandler(this.contextMenu2_Popup);
			// 
			// menuItemSort
			// 
			this.menuItemSort.Index = 0;
			this.menuItemSort.Text = "Sort...";
			this.menuItemSort.Click += new System.EventHandler(this.menuItemSort_Click);
			// 
			// menuItemDetails
			// 
			this.menuItemDetails.Index = 1;
			this.menuItemDetails.Text = "Description...";
			this.menuItemDetails.Click += new System.EventHandler(this.menuItemDetails_Click);
			// 
			// panel6
			// 
			this.panel6.Controls.Add(this.splitter2);
			this.panel6.Controls.Add(this.listViewMaster);
			this.panel6.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel6.Location = new System.Drawing.Point(0, 28);
			this.panel6.Name = "panel6";
			this.panel6.Size = new System.Drawing.Size(416, 497);
			this.panel6.TabIndex = 2;
			// 
			// splitter2
			// 
			this.splitter2.Dock = System.Windows.Forms.DockStyle.Top;
			this.splitter2.Enabled = false;
			this.splitter2.Name = "splitter2";
			this.splitter2.Size = new System.Drawing.Size(416, 1);
			this.splitter2.TabIndex = 1;
			this.splitter2.TabStop = false;
			// 
			// listViewMaster
			// 
			this.listViewMaster.AllowDrop = true;
			this.listViewMaster.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
																							 this.columnHeaderWO,
																							 this.columnHeaderSO,
																							 this.columnHeaderItemNumber,
																							 this.columnHeaderQty,
																							 this.columnHeaderShippingBranch});
			this.listViewMaster.Dock = System.Windows.Forms.DockStyle.Fill;
			this.listViewMaster.FullRowSelect = true;
			this.listViewMaster.MultiSelect = false;
			this.listViewMaster.Name = "listViewMaster";
			this.listViewMaster.Size = new System.Drawing.Size(416, 497);
			this.listViewMaster.TabIndex = 0;
			this.listViewMaster.View = System.Windows.Forms.View.Details;
			this.listViewMaster.MouseHover += new System.EventHandler(this.listViewMaster_MouseHover);
			this.listViewMaster.SelectedIndexChanged += new System.EventHandler(this.listViewMaster_MouseHover);
			this.listViewMaster.ItemActivate += new System.EventHandler(this.listViewMaster_MouseHover);
			this.listViewMaster.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.listViewMaster_ColumnClick);
			this.listViewMaster.DoubleClick += new System.EventHandler(this.listViewMaster_DoubleClick);
			this.listViewMaster.MouseDown += new System.Windows.Forms.MouseEventHandler(this.GenericMouseDown);
			this.listViewMaster.DragOver += new System.Windows.Forms.DragEventHandler(this.GenericDragOver);
			this.listViewMaster.DragDrop += new System.Windows.Forms.DragEventHandler(this.GenericDragDrop);
			// 
			// columnHeaderWO
			// 
			this.columnHeaderWO.Text = "WorkOrder";
			this.columnHeaderWO.Width = 80;
			// 
			// columnHeaderSO
			// 
			this.columnHeaderSO.Text = "Sales Order";
			this.columnHeaderSO.Width = 80;
			// 
			// columnHeaderItemNumber
			// 
			this.columnHeaderItemNumber.Text = "Item Number";
			this.columnHeaderItemNumber.Width = 110;
			// 
			// columnHeaderQty
			// 
			this.columnHeaderQty.Text = "Qty";
			this.columnHeaderQty.Width = 40;
			// 
			// columnHeaderShippingBranch
			// 
			this.columnHeaderShippingBranch.Text = "Shipping Branch";
			this.columnHeaderShippingBranch.Width = 100;
			// 
			// panel5
			// 
			this.panel5.Controls.Add(this.label1);
			this.panel5.Controls.Add(this.comboBoxFilter);
			this.panel5.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel5.Name = "panel5";
			this.panel5.Size = new System.Drawing.Size(416, 28);
			this.panel5.TabIndex = 1;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 4);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(100, 21);
			this.label1.TabIndex = 1;
			this.label1.Text = "Workcenter Filter:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// comboBoxFilter
			// 
			this.comboBoxFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.comboBoxFilter.Location = new System.Drawing.Point(112, 4);
			this.comboBoxFilter.Name = "comboBoxFilter";
			this.comboBoxFilter.Size = new System.Drawing.Size(164, 21);
			this.comboBoxFilter.TabIndex = 0;
			this.comboBoxFilter.SelectedIndexChanged += new System.EventHandler(this.comboBoxFilter_SelectedIndexChanged);
			// 
			// panel2
			// 
			this.panel2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right));
			this.panel2.AutoScroll = true;
			this.panel2.BackColor = System.Drawing.SystemColors.Control;
			this.panel2.ContextMenu = this.contextMenu1;
			this.panel2.Controls.Add(this.label2);
			this.panel2.Location = new System.Drawing.Point(0, 40);
			this.panel2.Name = "panel2";
			this.panel2.Size = new System.Drawing.Size(400, 488);
			this.panel2.TabIndex = 1;
			this.panel2.Resize += new System.EventHandler(this.panel2_Resize);
			this.panel2.MouseDown += new System.Windows.Forms.MouseEventHandler(this.panel2_MouseDown);
			// 
			// contextMenu1
			// 
			this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																						 this.menuItemAdd,
																						 this.menuItemContextEditTable,
																						 this.menuItemRemove,
																						 this.menuItemAlign,
																						 this.menuItemDetails2,
																						 this.menuItemTablePrint});
			this.contextMenu1.Popup += new System.EventHandler(this.contextMenu1_Popup);
			// 
			// menuItemAdd
			// 
			this.menuItemAdd.Index = 0;
			this.menuItemAdd.Text = "Add Table...";
			this.menuItemAdd.Click += new System.EventHandler(this.AddTable_Click);
			// 
			// menuItemContextEditTable
			// 
			this.menuItemContextEditTable.Index = 1;
			this.menuItemContextEditTable.Text = "Edit Table...";
			this.menuItemContextEditTable.Click += new System.EventHandler(this.menuItemContextEditTable_Click);
			// 
			// menuItemRemove
			// 
			this.menuItemRemove.Index = 2;
			this.menuItemRemove.Text = "Remove Table";
			this.menuItemRemove.Click += new System.EventHandler(this.RemoveTable_Click);
			// 
			// menuItemAlign
			// 
			this.menuItemAlign.Index = 3;
			this.menuItemAlign.Text = "Align Tables";
			this.menuItemAlign.Visible = false;
			this.menuItemAlign.Click += new System.EventHandler(this.menuItemAlign_Click);
			// 
			// menuItemDetails2
			// 
			this.menuItemDetails2.Index = 4;
			this.menuItemDetails2.Text = "Description...";
			this.menuItemDetails2.Click += new System.EventHandler(this.menuItemDetails2_Click);
			// 
			// menuItemTablePrint
			// 
			this.menuItemTablePrint.Index = 5;
			this.menuItemTablePrint.Text = "Print...";
			this.menuItemTablePrint.Click += new System.EventHandler(this.menuItemTablePrint_Click);
			// 
			// label2
			// 
			this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((System.Byte)(0)));
			this.label2.ForeColor = System.Drawing.SystemColors.ControlText;
			this.label2.Location = new System.Drawing.Point(4, 16);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(44, 16);
			this.label2.TabIndex = 1;
			this.label2.Text = "Tables";
			// 
			// imageList1
			// 
			this.imageList1.ColorDepth = System.Windows.Forms.ColorDepth.Depth8Bit;
			this.imageList1.ImageSize = new System.Drawing.Size(16, 16);
			this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
			this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
			// 
			// mainMenu1
			// 
			this.mainMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItem5,
																					  this.menuItem6});
			// 
			// menuItem5
			// 
			this.menuItem5.Index = 0;
			this.menuItem5.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemNew,
																					  this.menuItemOpen,
																					  this.menuItemClose,
																					  this.menuItem10,
																					  this.menuItemSaveAs,
																					  this.menuItem11,
																					  this.menuItemExit});
			this.menuItem5.Text = "File";
			// 
			// menuItemNew
			// 
			this.menuItemNew.Index = 0;
			this.menuItemNew.Text = "New";
			this.menuItemNew.Click += new System.EventHandler(this.menuItemNew_Click);
			// 
			// menuItemOpen
			// 
			this.menuItemOpen.Index = 1;
			this.menuItemOpen.Text = "Open...";
			this.menuItemOpen.Click += new System.EventHandler(this.menuItemOpen_Click);
			// 
			// menuItemClose
			// 
			this.menuItemClose.Index = 2;
			this.menuItemClose.Text = "Close";
			this.menuItemClose.Click += new System.EventHandler(this.menuItemClose_Click);
			// 
			// menuItem10
			// 
			this.menuItem10.Index = 3;
			this.menuItem10.Text = "-";
			// 
			// menuItemSaveAs
			// 
			this.menuItemSaveAs.Index = 4;
			this.menuItemSaveAs.Text = "Save As...";
			this.menuItemSaveAs.Click += new System.EventHandler(this.menuItemSaveAs_Click);
			// 
			// menuItem11
			// 
			this.menuItem11.Index = 5;
			this.menuItem11.Text = "-";
			// 
			// menuItemExit
			// 
			this.menuItemExit.Index = 6;
			this.menuItemExit.Text = "Exit";
			this.menuItemExit.Click += new System.EventHandler(this.menuItemExit_Click);
			// 
			// menuItem6
			// 
			this.menuItem6.Index = 1;
			this.menuItem6.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItem7,
																					  this.menuItem4});
			this.menuItem6.Text = "Edit";
			// 
			// menuItem7
			// 
			this.menuItem7.Index = 0;
			this.menuItem7.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItem8});
			this.menuItem7.Text = "Master";
			// 
			// menuItem8
			// 
			this.menuItem8.Index = 0;
			this.menuItem8.Text = "Sort...";
			this.menuItem8.Click += new System.EventHandler(this.menuItemSort_Click);
			// 
			// menuItem4
			// 
			this.menuItem4.Index = 1;
			this.menuItem4.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
																					  this.menuItemAddTable,
																					  this.menuItemEditTable,
																					  this.menuItemPrint,
																					  this.menuItemRemoveTable});
			this.menuItem4.Text = "Tables";
			// 
			// menuItemAddTable
			// 
			this.menuItemAddTable.Index = 0;
			this.menuItemAddTable.Text = "Add...";
			this.menuItemAddTable.Click += new System.EventHandler(this.AddTable_Click);
			// 
			// menuItemEditTable
			// 
			this.menuItemEditTable.Index = 1;
			this.menuItemEditTable.Text = "Edit...";
			this.menuItemEditTable.Click += new System.EventHandler(this.menuItemEditTable_Click);
			// 
			// menuItemPrint
			// 
			this.menuItemPrint.Index = 2;
			this.menuItemPrint.Text = "Print...";
			this.menuItemPrint.Click += new System.EventHandler(this.menuItemTablePrint_Click);
			// 
			// menuItemRemoveTable
			// 
			this.menuItemRemoveTable.Index = 3;
			this.menuItemRemoveTable.Text = "Remove";
			this.menuItemRemoveTable.Click += new System.EventHandler(this.RemoveTable_Click);
			// 
			// panel3
			// 
			this.panel3.Controls.Add(this.toolBar1);
			this.panel3.Name = "panel3";
			this.panel3.Size = new System.Drawing.Size(492, 40);
			this.panel3.TabIndex = 2;
			// 
			// toolBar1
			// 
			this.toolBar1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
				| System.Windows.Forms.AnchorStyles.Left) 
				| System.Windows.Forms.AnchorStyles.Right)));
			this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																						this.toolBarButtonAdd,
																						this.toolBarButtonEdit,
																						this.toolBarButtonDelete,
																						this.toolBarButtonPrint});
			this.toolBar1.ButtonSize = new System.Drawing.Size(38, 36);
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.None;
			this.toolBar1.DropDownArrows = true;
			this.toolBar1.ImageList = this.imageList1;
			this.toolBar1.Name = "toolBar1";
			this.toolBar1.ShowToolTips = true;
			this.toolBar1.Size = new System.Drawing.Size(492, 39);
			this.toolBar1.TabIndex = 3;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// toolBarButtonAdd
			// 
			this.toolBarButtonAdd.ImageIndex = 0;
			this.toolBarButtonAdd.Text = "Add";
			this.toolBarButtonAdd.ToolTipText = "Add Table";
			// 
			// toolBarButtonEdit
			// 
			this.toolBarButtonEdit.ImageIndex = 2;
			this.toolBarButtonEdit.Text = "Edit";
			this.toolBarButtonEdit.ToolTipText = "Edit Table...";
			// 
			// toolBarButtonDelete
			// 
			this.toolBarButtonDelete.ImageIndex = 1;
			this.toolBarButtonDelete.Text = "Delete";
			this.toolBarButtonDelete.ToolTipText = "Delete table";
			// 
			// toolBarButtonPrint
			// 
			this.toolBarButtonPrint.ImageIndex = 3;
			this.toolBarButtonPrint.Text = "Print";
			this.toolBarButtonPrint.ToolTipText = "Print";
			// 
			// panel4
			// 
			this.panel4.Controls.Add(this.panel2);
			this.panel4.Controls.Add(this.panel3);
			this.panel4.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel4.Location = new System.Drawing.Point(416, 0);
			this.panel4.Name = "panel4";
			this.panel4.Size = new System.Drawing.Size(400, 525);
			this.panel4.TabIndex = 3;
			// 
			// splitter1
			// 
			this.splitter1.Location = new System.Drawing.Point(416, 0);
			this.splitter1.Name = "splitter1";
			this.splitter1.Size = new System.Drawing.Size(2, 525);
			this.splitter1.TabIndex = 4;
			this.splitter1.TabStop = false;
			// 
			// toolTip1
			// 
			this.toolTip1.AutoPopDelay = 0;
			this.toolTip1.InitialDelay = 500;
			this.toolTip1.ReshowDelay = 100;
			// 
			// FormTableSort
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(816, 525);
			this.Controls.Add(this.splitter1);
			this.Controls.Add(this.panel4);
			this.Controls.Add(this.panel1);
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.Menu = this.mainMenu1;
			this.Name = "FormTableSort";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Table Sort";
			this.panel1.ResumeLayout(false);
			this.panel6.ResumeLayout(false);
			this.panel5.ResumeLayout(false);
			this.panel2.ResumeLayout(false);
			this.panel3.ResumeLayout(false);
			this.panel4.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion


		/// <summary>
		/// Restores the master list to the full run and resets the grid origin and table counter.
		/// Removing existing table views is left to ClearTables, which calls this afterwards.
		/// </summary>
		private void Initialize()
		{
			this.InitializeWorkOrders();

			m_iCurrentX = INITIAL_X;
			m_iCurrentY = INITIAL_Y;
			m_iNumTables = 0;
			m_iTableID = 0;

			// DeselectHotBox greys out the edit and remove commands. It leaves m_oHotBox as it is,
			// so callers that drop the selection must clear the field themselves.
			this.DeselectHotBox();
		}

		/// <summary>
		/// Sorting follows the WorkOrderList pattern used throughout this form: clear the sort
		/// order, add comparers, then use the list that SortMe returns.
		/// </summary>
		private void InitializeWorkOrders()
		{
			WorkOrderList oWOL = null;
			oWOL = m_oAllOrders.CloneMe();
			oWOL.ClearSortOrder();
			oWOL.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
			oWOL = oWOL.SortMe();

			this.RefreshMasterList(oWOL);
		}

		/// <summary>
		/// The blank first entry stands for no filter, and FilterMasterList treats an empty name as
		/// a reset. The other entries are Workstation objects, and the selected item's ToString
		/// text is what FilterMasterList compares with each step's Name.
		/// </summary>
		private void InitializeFilter()
		{
			m_bInternalUpdate = true;

			// Set before the items change so that setting SelectedIndex below does not run the
			// clear-and-filter logic in the change handler.
			ArrayList Workstations = m_oDataAccess.GetAllWorkstations();

			comboBoxFilter.BeginUpdate();
			comboBoxFilter.Items.Clear();
			
			comboBoxFilter.Items.Add("");
			foreach (Workstation oWkstn in Workstations)
			{
				comboBoxFilter.Items.Add(oWkstn);
			}
		
			// Selecting index 0, the blank entry, matches m_iSelectedFilter being set to 0 just
			// after.
			comboBoxFilter.SelectedIndex = 0;
			comboBoxFilter.EndUpdate();

			m_iSelectedFilter = 0;
			m_bInternalUpdate = false;
		}

		/// <summary>
		/// Filtering only narrows the rows currently in the master list, so the caller must clear
		/// the tables first; ClearTables calls Initialize, which reloads the full run sorted by
		/// work order number before this runs. An empty name (the blank first combo entry) just
		/// reloads that full list.
		/// </summary>
		private void FilterMasterList(string WorkCenterName)
		{
            // Reset the list if nothing is selected.
			if (WorkCenterName.Length <= 0)
			{
				this.InitializeWorkOrders();
				return;
			}

			// Each row is kept only if some step of some assembly has exactly the chosen name. The
			// comparison is a plain string equality, so case and spacing must match.
			ListViewItem loListItem;
			WorkOrder oWorkOrder;
			for (int i=0; i<listViewMaster.Items.Count;i++)
			{
				// Routings are unloaded at the end of every pass, including for rows whose
				// assemblies were already present before the scan.
				bool match = false;
				loListItem = listViewMaster.Items[i];
				oWorkOrder = (WorkOrder) loListItem.Tag;

                // Populate the BOM because we'll need the Workcenters for filtering.
				if (oWorkOrder.Assemblies == null || oWorkOrder.Assemblies.Count <= 0)
				{
					// Routings are loaded on demand because the workcenter steps live in the
					// assemblies, and the order may arrive without them.
					m_oCallParadigm.LoadRoutings(ref oWorkOrder, m_oConfig.IgnoreModelError);
				}

				// The inner break leaves only the step loop, so the match flag is checked again
				// here to stop scanning further assemblies.
				foreach (SubAssembly loSA in oWorkOrder.Assemblies)
				{
					foreach (Workstation oStep in loSA.WorkCenterSteps)
					{
						if (oStep.Name == WorkCenterName)
						{
							// A match was found so stop checking.
							match=true;
							break;
						}
					}

					if (match)
						break;
				}
				
				// Remove the WorkOrder if no matching workorder was found.
				if (! match)
				{
					// Stepping the index back keeps the next item, which shifts into slot i after
					// the removal, from being skipped.
					listViewMaster.Items.Remove(loListItem);
					i--;
				}

				// Unload the BOM to free the memory.
				m_oCallParadigm.UnloadRoutings(ref oWorkOrder);

			}
		}

		/// <summary>
		/// Replaces every row. The five subitems follow the header order (work order, sales order,
		/// item, quantity, shipping branch), and the Tag keeps the WorkOrder that every other
		/// method reads back. GenericDragDrop and RemoveTable build rows in the same shape.
		/// </summary>
		private void RefreshMasterList(WorkOrderList oWOL)
		{
			// BeginUpdate and EndUpdate hold off repainting while all rows are replaced.
			listViewMaster.BeginUpdate();
			listViewMaster.Items.Clear();

			for (int i=0; i<oWOL.Count; i++)
			{
				WorkOrder oWO = oWOL[i];
				ListViewItem loListItem = new ListViewItem(new string[] {oWO.WorkOrderNumber,
																			oWO.SalesOrderNumber, 
																			oWO.ItemNumber,
																			oWO.Quantity.ToString(),
																			oWO.ShippingBranch});
				loListItem.Tag = oWO;
				listViewMaster.Items.Add(loListItem);
			}
			listViewMaster.EndUpdate();
		}

		/// <summary>
		/// Builds the list of sort choices shown by FormSortTableSort. Each entry pairs an
		/// ascending and a descending comparer, and entry 0, "(none)", has null for both.
		/// </summary>
		private void InitializeSorterObjects()
		{
			m_oSorters = new ArrayList();
			SorterStruct oSorter;

			oSorter = new SorterStruct();
			oSorter.DisplayName = "(none)";
			oSorter.SortByAsc = null;
			oSorter.SortByDesc = null;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Quote #";
			oSorter.SortByAsc = WorkOrder.SortByQuoteNumber;
			oSorter.SortByDesc = WorkOrder.SortByQuoteNumberDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Sales Order #";
			oSorter.SortByAsc = WorkOrder.SortBySalesOrderNumber;
			oSorter.SortByDesc = WorkOrder.SortBySalesOrderNumberDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Work Order #";
			oSorter.SortByAsc = WorkOrder.SortByWorkOrderNumber;
			oSorter.SortByDesc = WorkOrder.SortByWorkOrderNumberDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Item Number";
			oSorter.SortByAsc = WorkOrder.SortByItemNumber;
			oSorter.SortByDesc = WorkOrder.SortByItemNumberDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Date Requested";
			oSorter.SortByAsc = WorkOrder.SortByRequestDate;
			oSorter.SortByDesc = WorkOrder.SortByRequestDateDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Start By";
			oSorter.SortByAsc = WorkOrder.SortByStartByDate;
			oSorter.SortByDesc = WorkOrder.SortByStartByDateDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Ship Date";
			oSorter.SortByAsc =  WorkOrder.SortByShipDate;
			oSorter.SortByDesc = WorkOrder.SortByShipDateDesc;
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Shipping Branch";
			oSorter.SortByAsc = WorkOrder.SortByShippingBranch;
			oSorter.SortByDesc = WorkOrder.SortByShippingBranchDesc;
			m_oSorters.Add(oSorter);

			// The BOM-based choices pass a list of item names to clsSortByBomItem and its Desc
			// form, and both comparers of one choice share that list. menuItemSort_Click checks
			// for these two types to decide whether BOMs must be loaded.
			oSorter = new SorterStruct();
			oSorter.DisplayName = "Series";
			ArrayList items = new ArrayList();
			items.Add("Series");
			oSorter.SortByAsc = new WorkOrder.clsSortByBomItem(items);
			oSorter.SortByDesc = new WorkOrder.clsSortByBomItemDesc(items);
			m_oSorters.Add(oSorter);

			// This choice passes three names, so one sorter covers the plain, top and bottom forms
			// of the item.
			oSorter = new SorterStruct();
			oSorter.DisplayName = "Glass Thickness";
			items = new ArrayList();
			items.Add("Glass Thickness");
			items.Add("Glass Top Thickness");
			items.Add("Glass Bottom Thickness");
			oSorter.SortByAsc = new WorkOrder.clsSortByBomItem(items);
			oSorter.SortByDesc = new WorkOrder.clsSortByBomItemDesc(items);
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Swiggle";
			items = new ArrayList();
			items.Add("Swiggle");
			items.Add("Swiggle Top");
			items.Add("Swiggle Bottom");
			oSorter.SortByAsc = new WorkOrder.clsSortByBomItem(items);
			oSorter.SortByDesc = new WorkOrder.clsSortByBomItemDesc(items);
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Glass Type";
			items = new ArrayList();
			items.Add("Glass Type");
			items.Add("Top Glass Type");
			items.Add("Bottom Glass Type");
			oSorter.SortByAsc = new WorkOrder.clsSortByBomItem(items);
			oSorter.SortByDesc = new WorkOrder.clsSortByBomItemDesc(items);
			m_oSorters.Add(oSorter);

			oSorter = new SorterStruct();
			oSorter.DisplayName = "Grille Type";
			items = new ArrayList();
			items.Add("Grille Type");
			oSorter.SortByAsc = new WorkOrder.clsSortByBomItem(items);
			oSorter.SortByDesc = new WorkOrder.clsSortByBomItemDesc(items);
			m_oSorters.Add(oSorter);
		}

		/// <summary>
		/// Shared by listViewMaster and every table. Only the left button selects or starts a drag,
		/// so a right click for a context menu leaves the selection alone.
		/// </summary>
		private void GenericMouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			if (e.Button == MouseButtons.Left)
			{
				ListView oSender = (ListView) sender;

				// Only table list views live in panel2. Pressing on the master list starts a drag
				// but never changes the selected table.
				if (this.panel2.Controls.Contains(oSender))
				{
					if (m_oHotBox != null)
						this.DeselectHotBox();

					m_oHotBox = oSender;
					this.SelectHotBox();
				}

				// A double click does not start a drag, so listViewMaster's DoubleClick can still
				// open the description.
				if (e.Clicks > 1)
					return;

				// GetItemAt returns null over empty space or the header, and then no drag starts.
				ListViewItem oItem = oSender.GetItemAt(e.X, e.Y);
				if (oItem != null)
				{
					// The drag data is the WorkOrder itself, which GenericDragDrop reads back with
					// GetData(typeof(WorkOrder)).
					WorkOrder oWorkOrder = (WorkOrder) oItem.Tag;
					// DoDragDrop blocks until the drop finishes. The source row is removed only
					// when the result is All, which makes the drag a move. When GenericDragDrop
					// refuses a duplicate into the master list it sets the effect to None, and the
					// source keeps its row.
					DragDropEffects result = this.DoDragDrop(oWorkOrder, DragDropEffects.All);

					// Traces: dragging a master row onto a table adds a new row there; the effect
					// stays All, so the master row is removed. Dropping a table row on its own
					// table adds a copy and then removes the original, so the row moves to the
					// end. Dropping outside any list view returns None and nothing changes.
					if (result == DragDropEffects.All)
					{
						oSender.BeginUpdate();
						oSender.Items.Remove(oItem);
						oSender.EndUpdate();
					}

				}


			}
		}

		/// <summary>
		/// A new ListViewItem is built rather than reusing the dragged one, because the source
		/// removes its own item only after DoDragDrop returns.
		/// </summary>
		private void GenericDragDrop(object sender, System.Windows.Forms.DragEventArgs e)
		{

			// Data of any other type is refused, so files or text dropped from outside the form
			// change nothing.
			if (e.Data.GetDataPresent(typeof(WorkOrder)))
			{
				ListView oSender = (ListView) sender;

				WorkOrder oWorkOrder = (WorkOrder) e.Data.GetData(typeof(WorkOrder));
				ListViewItem loListItem = new ListViewItem(new string[] {oWorkOrder.WorkOrderNumber,
																			oWorkOrder.SalesOrderNumber, 
																			oWorkOrder.ItemNumber,
																			oWorkOrder.Quantity.ToString(),
																			oWorkOrder.ShippingBranch});
				loListItem.Tag = oWorkOrder;

				// Duplicates are matched by LineItemID, not by object reference. Tables may
				// receive the same line item twice; only the master list refuses it.
				bool isDupe = false;
				foreach (ListViewItem loListItemCheck in oSender.Items)
				{
					WorkOrder oWorkOrderCheck = (WorkOrder) loListItemCheck.Tag;
					if (oWorkOrderCheck.LineItemID == oWorkOrder.LineItemID)
					{
						isDupe = true;
						break;
					}
				}

				// Don't allow dupes into the master list.
				if (isDupe == true && oSender == listViewMaster)
				{
					e.Effect = DragDropEffects.None;
					return;
				}
				
				// The row is appended at the end; the master list's current sort is not reapplied.
				oSender.BeginUpdate();
				oSender.Items.Add(loListItem);
				oSender.EndUpdate();

                // Handle special case if we are dragging directly to hotbox.
				if (oSender != listViewMaster)
				{
					// Dropping onto a table also makes it the selected table, just as a click
					// would.
					this.DeselectHotBox();
					m_oHotBox = oSender;
					this.SelectHotBox();
				}

			}
			else
			{
				e.Effect = DragDropEffects.None;
				return;
			}
		}

		private void GenericDragOver(object sender, System.Windows.Forms.DragEventArgs e)
		{
			// Every drag over a list view is offered as All, so the effect the source sees depends
			// only on what GenericDragDrop leaves in e.Effect.
			e.Effect = DragDropEffects.All;
		}

		private void AddTable_Click(object sender, System.EventArgs e)
		{
			AddTable();
		}

		/// <summary>
		/// The toolbar calls RemoveTable directly, and RemoveTable checks m_oHotBox itself, so both
		/// paths do nothing when no table is selected.
		/// </summary>
		private void RemoveTable_Click(object sender, System.EventArgs e)
		{
			if (m_oHotBox != null)
				this.RemoveTable();
		}

		/// <summary>
		/// Resizing panel2 reflows the grid, so the number of tables per row follows the panel
		/// width.
		/// </summary>
		private void panel2_Resize(object sender, System.EventArgs e)
		{
			this.LayoutListViews();
		}

		/// <summary>
		/// Hit testing uses each control's Bounds against the click point in panel2's client
		/// coordinates. A press inside a table returns here and leaves selection to
		/// GenericMouseDown.
		/// </summary>
		private void panel2_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			foreach (Control loControl in panel2.Controls)
			{
				if (loControl is ListView)
				{
					ListView loListView = (ListView) loControl;

					if (loControl.Bounds.Contains(e.X, e.Y))
						return;
				}
			}

			if (m_oHotBox != null)
				this.DeselectHotBox();
			m_oHotBox = null;

		}

		/// <summary>
		/// Edit and Delete are only enabled while a table is selected. Print does not depend on the
		/// selection, because the reports cover all tables.
		/// </summary>
		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			if (e.Button == toolBarButtonAdd)
				AddTable();
			else if (e.Button == toolBarButtonEdit)
				EditTable();
			else if (e.Button == toolBarButtonDelete)
				RemoveTable();
			else if (e.Button == toolBarButtonPrint)
				PrintTable();
		}

		/// <summary>
		/// Each header click flips m_bAscending, whichever column was clicked. Clicking a new
		/// column can therefore start descending. The flag starts false, so the first click sorts
		/// ascending.
		/// </summary>
		private void listViewMaster_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
		{
			ArrayList resultSet = new ArrayList();
			m_bAscending = (! m_bAscending);

			// Only rows now in the master list are sorted, so rows moved into tables or removed by
			// the filter stay out. For example, clicking the Qty header (column 3) with the flag
			// turning true sorts by SortByQuantity.
			WorkOrderList oWOL = this.GetMasterWorkOrders();
			oWOL.ClearSortOrder();

			switch (e.Column)
			{
				case 0:
					if (m_bAscending)
						oWOL.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
					else
						oWOL.AddSortColumn(WorkOrder.SortByWorkOrderNumberDesc);
					break;
				case 1:
					if (m_bAscending)
						oWOL.AddSortColumn(WorkOrder.SortBySalesOrderNumber);
					else
						oWOL.AddSortColumn(WorkOrder.SortBySalesOrderNumberDesc);
					break;
				case 2:
					if (m_bAscending)
						oWOL.AddSortColumn(WorkOrder.SortByItemNumber);
					else
						oWOL.AddSortColumn(WorkOrder.SortByItemNumberDesc);
					break;
				case 3:
					if (m_bAscending)
						oWOL.AddSortColumn(WorkOrder.SortByQuantity);
					else
						oWOL.AddSortColumn(WorkOrder.SortByQuantityDesc);
					break;
				case 4:
					if (m_bAscending)
						oWOL.AddSortColumn(WorkOrder.SortByShippingBranch);
					else
						oWOL.AddSortColumn(WorkOrder.SortByShippingBranchDesc);
					break;
				default:
					break;
			}
			

			oWOL = oWOL.SortMe();
			this.RefreshMasterList(oWOL);
		}

		private void buttonOK_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
		}

		private void buttonCancel_Click(object sender, System.EventArgs e)
		{
			this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
		}

		/// <summary>
		/// The table's name is the text of its first column header. Only a Yes answer removes the
		/// table; No and Cancel both leave everything unchanged.
		/// </summary>
		private void RemoveTable()
		{
			if (m_oHotBox != null)
			{
				DialogResult result = ZALDETIABox.Show("Are you sure you want to delete " + m_oHotBox.Columns[0].Text + "?",
				"Confirm delete",
				MessageBoxButtons.YesNoCancel);
				if (result == DialogResult.Yes)
				{
					// New rows are built from each Tag rather than moving the table's
					// ListViewItems, so the table can then be disposed with its own items.
					if (m_oHotBox.Items.Count > 0)
					{
						this.listViewMaster.BeginUpdate();
						for (int i=0; i<m_oHotBox.Items.Count; i++)
						{
							ListViewItem oWOItem = m_oHotBox.Items[i];
							WorkOrder oWO = (WorkOrder) oWOItem.Tag;
							ListViewItem loListItem = new ListViewItem(
								new string[]
								{
									oWO.WorkOrderNumber,
									oWO.SalesOrderNumber,
									oWO.ItemNumber,
									oWO.Quantity.ToString(),
									oWO.ShippingBranch});
							loListItem.Tag=oWO;
							listViewMaster.Items.Add(loListItem);

						}
						this.listViewMaster.EndUpdate();
					}

					this.DeselectHotBox();

					// Every row of the removed table goes back to the end of the master list. The
					// master list's duplicate check is not applied here, and the current sort
					// order is not reapplied.
					this.panel2.Controls.Remove(m_oHotBox);
					// The view is removed from panel2 before it is disposed, and the field is
					// cleared so no later call uses the disposed view.
					m_oHotBox.Dispose();
					m_oHotBox = null;
					// ClearTables uses m_iNumTables only to decide whether to ask for
					// confirmation, so it must stay in step with the tables in panel2.
					m_iNumTables--;

					// Closes the gap left by the removed table.
					this.LayoutListViews();
				}
			}
		}

		/// <summary>
		/// The name edited here is stored only in the first column header. SaveTables,
		/// AssembleWorkOrders and RemoveTable all read it back from that header.
		/// </summary>
		private void EditTable()
		{
			if (m_oHotBox != null)
			{
				FormTableInfo oForm = new FormTableInfo();
				oForm.TableName = m_oHotBox.Columns[0].Text;
				oForm.ShowDialog(this);
				if (oForm.DialogResult == DialogResult.OK)
				{
					m_oHotBox.Columns[0].Text = oForm.TableName;
				}
				
			}
		}

		/// <summary>
		/// Called by ReportChooser when the user views one report. The XML covers every table
		/// through AssembleWorkOrders, not just the selected one, and only the MBSStrings type is
		/// generated here.
		/// </summary>
		private void ViewReport(IActiveReport oReport)
		{
			ActiveReport Report = (ActiveReport) oReport;

			// The directory is everything before the last backslash of the assembly path, and the
			// file goes there under a GUID name.
			string AppPath = typeof(FormTableSort).Assembly.Location;
			// The temp XML file goes beside the assembly under a GUID name. It is deleted after
			// the viewer closes, whether or not the report was shown.
			string TempPath = AppPath.Substring(0, AppPath.LastIndexOf("\\")) + "\\" + Guid.NewGuid().ToString() + ".xml";

			this.Cursor = Cursors.WaitCursor;
			System.Collections.ArrayList AllReports = m_oDataAccess.GetAllActiveReports();
			ArrayList workorders = AssembleWorkOrders(m_oProductionRun);
			bool ReportOK = false;
			switch (Report.ReportType)
			{
				case ReportType.MBSStrings:
					m_oDataProvider.GenerateMBSReportXML(TempPath, workorders);
					ReportOK = true;
					break;
				// Glass and CustomItems leave ReportOK false, which shows the unsupported message
				// below instead of a viewer.
				case ReportType.Glass:
					ReportOK = false;
					break;
				case ReportType.CustomItems:
					ReportOK = false;
					break;
				default:
					this.Cursor = Cursors.Default;
					// The cursor is reset before the throw so it is not left on the wait cursor.
					throw new Exception("ReportType isn't defined for this report.");
			}
			this.Cursor = Cursors.Default;

			if (!ReportOK)
			{
				ZALDETIABox.Show("Reports of type " + Report.ReportType.ToString() + " are not currently supported from the table sort.", "Error", MessageBoxButtons.OK);
			}
			else
			{
				ReportViewer Viewer = new ReportViewer();
				// The viewer dialog opens only when DisplayReport returns true. The viewer is
				// disposed in either case.
				if (Viewer.DisplayReport(TempPath, Report.Name, Report.Definition, Report.RecordSetPattern, AllReports))
					Viewer.ShowDialog(this);
				Viewer.Dispose();
			}

			FileInfo fileinfo = new FileInfo(TempPath);
			if (fileinfo.Exists)
				fileinfo.Delete();
		}

        /// <summary>
        /// Builds one clone of the run per table, headed by the table name, with only that table's
        /// orders. The master list is not included.
        /// </summary>
        private System.Collections.ArrayList AssembleWorkOrders(ProductionRun oPR)
        {
            // One ProductionRun clone is built per table view, in panel2 control order, with
            // HeadField1 holding the table name. An empty table yields a run with an empty order
            // list; with no tables the result is empty.
            ArrayList prs = new ArrayList();

            foreach (Control oControl in panel2.Controls)
            {
                ListView loLV;

                if ((loLV = oControl as ListView) != null)
                {
                    ProductionRun poPR = oPR.CloneMe();
                    poPR.HeadField1 = loLV.Columns[0].Text;
                    poPR.Orders = new WorkOrderList();

                    for (int i = 0; i < loLV.Items.Count; i++)
                    {
                        ListViewItem oItem = loLV.Items[i];
                        WorkOrder oWO = (WorkOrder)oItem.Tag;
                        poPR.Orders.Add(oWO);
                    }

                    prs.Add(poPR);
                }
            }

            return prs;
        }

        /// <summary>
        /// Called by ReportChooser with the chosen report definitions. The print dialog is shown
        /// once for the whole batch; Cancel prints nothing and writes no file.
        /// </summary>
        private void PrintReports(ArrayList Reports)
		{
			string AppPath = typeof(FormTableSort).Assembly.Location;
			string TempPath = AppPath.Substring(0, AppPath.LastIndexOf("\\")) + "\\" + Guid.NewGuid().ToString() + ".xml";
			AllReports = m_oDataAccess.GetAllActiveReports();

			PrintDialog MyPrintDialog = new PrintDialog();
            MyPrintDialog.AllowPrintToFile = false;
            MyPrintDialog.AllowSelection = false;
            MyPrintDialog.AllowSomePages = false;
            MyPrintDialog.PrintToFile = false;
            MyPrintDialog.Document = new PrintDocument();

            DialogResult result = MyPrintDialog.ShowDialog(this);
            
            if (result == DialogResult.OK) {
                // Stored in a field because PrintReportThread, which takes no arguments, passes
                // these settings to the viewer.
                this.PrinterSetting = MyPrintDialog.PrinterSettings;
                // The per-table runs are assembled once and reused for every report in the batch.
                ArrayList workorders = AssembleWorkOrders(m_oProductionRun);
                for (int i=0;i<Reports.Count;i++ )
                {
                    this.Cursor = Cursors.WaitCursor;
                    ActiveReport Report = (ActiveReport) Reports[i];
                    switch (Report.ReportType)
                    {
                        case ReportType.MBSStrings:
                            m_oDataProvider.GenerateMBSReportXML(TempPath, workorders);
                            break;
                        case ReportType.Glass:
                            m_oDataProvider.GenerateGlassReportXML(TempPath, workorders);
                            break;
                        case ReportType.CustomItems:
                            m_oDataProvider.GenerateCustomItemsReportXML(TempPath, workorders);
                            break;
                        default:
                            // An unknown type throws while the wait cursor is still showing.
                            throw new Exception("ReportType isn't defined for this report.");
                    }
                    this.Cursor = Cursors.Default;
                    this.DataFilePath = TempPath;
                    this.CurrentReport = Report;
                    // All reports share one TempPath. The file is regenerated per report and
                    // deleted after each print, and the print thread reads it through DataFilePath
                    // and CurrentReport.
                    ASITBox.Show(new System.Threading.Thread(new System.Threading.ThreadStart(this.PrintReportThread)), "Printing " + CurrentReport.Name, "Scheduler");

                    FileInfo fileinfo = new FileInfo(TempPath);
                    if (fileinfo.Exists)
                        fileinfo.Delete();
                }
            }
		}

		/// <summary>
		/// Reads only the fields PrintReports set just before starting it, so it must not run
		/// before those assignments.
		/// </summary>
		private void PrintReportThread()
		{
            ReportViewer Viewer = new ReportViewer();
			Viewer.PrintReport(this.DataFilePath, 
                this.CurrentReport.Name, 
                this.CurrentReport.Definition, 
                this.CurrentReport.RecordSetPattern, 
                this.AllReports, 
                this.PrinterSetting, 
                false,
                this.CurrentReport.ReportPrinterSettings, 
                this.CurrentReport.ReportPageSettings);
			Viewer.Dispose();
		}

		/// <summary>
		/// Works on all tables, with or without a selected table. ViewReport and PrintReports run
		/// as callbacks while the chooser dialog is open.
		/// </summary>
		private void PrintTable()
		{
			ArrayList RepDefs = m_oDataAccess.GetAllActiveReports();
			ReportChooser reportChooser = new ReportChooser(RepDefs);

			reportChooser.ViewReport += new ReportChooser.OnViewReportHandler(ViewReport);

			reportChooser.PrintReports +=new ReportChooser.OnPrintReportsHandler(PrintReports);

            reportChooser.ShowDialog(this);

            RepDefs.Clear();
			RepDefs = null;

		}

        /// <summary>
        /// Shared by the master and table Description commands and by a double click on the master
        /// list.
        /// </summary>
        private void ShowOrderDetails(WorkOrder oWO)
        {
            ZALDETIABox.Show(oWO.Description, "Description - Work Order #" + oWO.WorkOrderNumber, MessageBoxButtons.OK, true);
        }

		/// <summary>
		/// Returns the new view so OpenSaved can rename and fill it. The new table is not selected.
		/// It gets the same mouse and drag handlers as the master list, so rows can move between
		/// any two lists.
		/// </summary>
		private ListView AddTable()
		{
			// m_iTableID only ever increases, even across removes. Default names such as "Table 3"
			// stay unique until Initialize resets the counter to zero.
			m_iTableID++;
			ListView oListView = new ListView();
			ColumnHeader oColumn = new ColumnHeader();

			// Kept in step with RemoveTable's decrement. Here it makes ClearTables prompt once any
			// table exists.
			m_iNumTables++;

            // The position advances before the new view is placed, and LayoutListViews below
            // repositions every table anyway. The position after wrapping is derived, for example:
            // with panel2 400 wide, x goes 8, 146, 284, and then 422 + 130 > 400 wraps to the next
            // row at y 52 + 168 = 220.
            m_iCurrentX += LISTBOX_WIDTH + HORIZONTAL_SPACING;
            if (m_iCurrentX + LISTBOX_WIDTH > panel2.Width)
			{
				m_iCurrentX = INITIAL_X;
				m_iCurrentY += LISTBOX_HEIGHT + VERTICAL_SPACING;
			}
			
			// The third table added gets the header "Table 3" and the control name "listView3".
			oColumn.Text = "Table " + m_iTableID.ToString();
			oColumn.Width = 55;

			oListView.AllowDrop = true;
			oListView.Columns.Clear();
			oListView.Columns.Add(oColumn);
			// Tables show two 55-wide columns, so a row shows only its first two subitems, the
			// work order number and the sales order number.
			oListView.Columns.Add("", 55, HorizontalAlignment.Left);
			oListView.FullRowSelect = true;
			// Table headers cannot be clicked, so column sorting applies only to the master list.
			oListView.HeaderStyle = ColumnHeaderStyle.Nonclickable;
			oListView.Location = new Point(m_iCurrentX, m_iCurrentY);
			oListView.MultiSelect = false;
			oListView.Name = "listView" + m_iTableID.ToString();
			oListView.Size = new Size(LISTBOX_WIDTH, LISTBOX_HEIGHT);
			oListView.TabIndex = 0;
			oListView.View = View.Details;

			oListView.MouseDown += new MouseEventHandler(this.GenericMouseDown);
            oListView.DragOver += new DragEventHandler(this.GenericDragOver);
        	oListView.DragDrop += new DragEventHandler(this.GenericDragDrop);
         
            panel2.Controls.Add(oListView);
            this.LayoutListViews();

			return oListView;
		}

		/// <summary>
		/// Highlights the selected table in light gray and enables both the toolbar and menu forms
		/// of Edit and Remove. Print items are not touched.
		/// </summary>
		private void SelectHotBox()
		{
			if (m_oHotBox != null)
			{
				toolBarButtonDelete.Enabled = true;
				menuItemRemoveTable.Enabled = true;
				toolBarButtonEdit.Enabled = true;
				menuItemEditTable.Enabled = true;

				m_oHotBox.BackColor = Color.LightGray;
			}
		}

		/// <summary>
		/// The commands are disabled even when m_oHotBox is null, so this also sets the startup
		/// state.
		/// </summary>
		private void DeselectHotBox()
		{
			if (m_oHotBox != null)
				m_oHotBox.BackColor = Color.White;

			toolBarButtonDelete.Enabled = false;
			menuItemRemoveTable.Enabled = false;

			toolBarButtonEdit.Enabled = false;
			menuItemEditTable.Enabled = false;
		}

		private void ResetPosition()
		{
			m_iCurrentX = INITIAL_X;
			m_iCurrentY = INITIAL_Y;
		}

		/// <summary>
		/// The order of panel2.Controls decides placement. After a remove or a resize the remaining
		/// tables close up the gaps in that order.
		/// </summary>
		private void LayoutListViews()
		{
			// Example with panel2 560 wide: tables go at x 8, 146, 284 and 422 (422 + 130 = 552
			// fits). The cursor then reaches 560, and 560 + 130 > 560, so the fifth table starts
			// the next row at (8, 220). label2 is not a ListView and is skipped.
			this.ResetPosition();
            for (int i=0; i<panel2.Controls.Count; i++)
			{
				Control oControl = panel2.Controls[i];
				if (oControl is ListView)
				{
					ListView oListView = (ListView)oControl;
					oListView.Location = new Point(m_iCurrentX, m_iCurrentY);
					m_iCurrentX += LISTBOX_WIDTH + HORIZONTAL_SPACING;
					if (m_iCurrentX + LISTBOX_WIDTH > panel2.Width)
					{
						m_iCurrentX = INITIAL_X;
						m_iCurrentY += LISTBOX_HEIGHT + VERTICAL_SPACING;
					}
                }
			}
		}

		/// <summary>
		/// Returns the master rows' WorkOrders in their current display order, ready for
		/// ClearSortOrder, AddSortColumn and SortMe.
		/// </summary>
		private WorkOrderList GetMasterWorkOrders()
		{
			WorkOrderList oWOL = new WorkOrderList();
			ListViewItem loListItem;
			for (int i=0; i<listViewMaster.Items.Count; i++)
			{
				loListItem = listViewMaster.Items[i];
				oWOL.Add((WorkOrder) loListItem.Tag);
			}
			return oWOL;
		}

		/// <summary>
		/// Returns an empty list when no table is selected.
		/// </summary>
		private WorkOrderList GetHotWorkOrders()
		{
			WorkOrderList oWOL = new WorkOrderList();
			if (m_oHotBox != null)
			{
				WorkOrder oWO;
				ListViewItem oListItem;
				for (int i=0; i<m_oHotBox.Items.Count; i++)
				{
					oListItem = m_oHotBox.Items[i];
					oWO = (WorkOrder) oListItem.Tag;
					oWOL.Add(oWO);
				}
			}

			return oWOL;
		}

		/// <summary>
		/// Returns true when the tables were cleared, or there were none, so callers such as Open
		/// and the filter continue. It returns false on No or Cancel and leaves tables and master
		/// list as they were.
		/// </summary>
		private bool ClearTables()
		{
			bool ret = false;

			DialogResult result;
			if (m_iNumTables >0)
				result = ZALDETIABox.Show("Are you sure you want to clear all of " +
					"your tables?", "Confirm delete", MessageBoxButtons.YesNoCancel);
			else
				result = DialogResult.Yes;
			if (result == DialogResult.Yes)
			{
				// Stepping back after each removal keeps the control that shifts into slot i from
				// being skipped.
				for (int i=0; i<panel2.Controls.Count; i++)
				{
					Control oControl = panel2.Controls[i];
					if (oControl is ListView)
					{
						panel2.Controls.Remove(oControl);
						oControl.Dispose();
						i--;
					}
				}
				// Repaints panel2 at once so the removed tables disappear before the master list
				// is reloaded.
				panel2.Refresh();

				// Reloads the master list with every order in the run, so rows that were dragged
				// into tables come back, and it resets the layout and ID counters.
				this.Initialize();
				ret = true;
			}
			return ret;
		}

		/// <summary>
		/// The caller clears the tables first, so the master list holds the full run. Each saved
		/// line item is moved out of the master list into its table, matched by the text of
		/// LineItemID. An ID with no matching row is skipped, and only the first match is moved.
		/// </summary>
		private void OpenSaved()
		{
			// Lists only the saved sorts for this production run. The dialog can delete saved
			// sorts through the DeleteTableSort callback while it is open.
			ArrayList items = m_oDataAccess.GetAllTableSorts(m_oProductionRun);
			FormOpenSaved formOpenSaved = new FormOpenSaved(items);

			formOpenSaved.DeleteTableSort +=new FormOpenSaved.OnDeleteTableSortHandler(DeleteTableSort);

			formOpenSaved.ShowDialog(this);
			
			if (formOpenSaved.DialogResult == DialogResult.OK)
			{
				TableSort table_sort = formOpenSaved.SelectedTableSort;

                // Add the tables from the selected table sort.
				for (int i=0; i<table_sort.TableSortTables.Count; i++)
				{
					TableSortTable table = (TableSortTable) table_sort.TableSortTables[i];

					// AddTable assigns a default name and increments the ID counter; the saved
					// name then replaces the header text.
					ListView listView = this.AddTable();
					listView.Columns[0].Text = table.Name;
				
					for (int l=0; l<table.LineItems.Count; l++)
					{
						// LineItems holds objects, so both sides are compared as text. The same
						// ListViewItem is removed from the master list before it is added to the
						// table, because a ListViewItem cannot belong to two list views at once.
						string line_item = Convert.ToString(table.LineItems[l]);
						for (int w=0; w<listViewMaster.Items.Count; w++)
						{
							ListViewItem oListItem = listViewMaster.Items[w];
							WorkOrder oWO = (WorkOrder) oListItem.Tag;
							if (oWO.LineItemID.ToString() == line_item)
							{
								this.listViewMaster.Items.Remove(oListItem);
								listView.Items.Add(oListItem);
								break;
							}
						}
					}
				}
			}
		}

		/// <summary>
		/// Forwards deletes from the open dialog straight to the data store.
		/// </summary>
		private void DeleteTableSort(TableSort oTS)
		{
			m_oDataAccess.DeleteTableSort(oTS);
		}

		/// <summary>
		/// Each table is stored by name plus the LineItemIDs of its rows, so OpenSaved can rebuild
		/// it against the run's current orders. Table IDs are fresh GUIDs on every save.
		/// </summary>
		private void SaveTables()
		{
			// Cancel in the name dialog saves nothing. The master list is not saved; on reopening,
			// whatever rows are not claimed by a table stay in the master list.
			FormSaveAsSimple formSaveAsSimple = new FormSaveAsSimple();
			formSaveAsSimple.ShowDialog(this);
			if (formSaveAsSimple.DialogResult == DialogResult.OK)
			{
				string save_as_name = formSaveAsSimple.SaveAsName;
				Guid obj = Guid.NewGuid();
				TableSort table_sort = new TableSort(obj.ToString(), save_as_name);

				for (int i=0; i<this.panel2.Controls.Count; i++)
				{
					Control control = this.panel2.Controls[i];
					if (control is ListView)
					{
						ListView listView = (ListView) control;
						TableSortTable table = new TableSortTable();
						table.Name = listView.Columns[0].Text;
						table.TableID = Guid.NewGuid().ToString();

						for (int l=0; l<listView.Items.Count; l++)
						{
							ListViewItem oListItem = listView.Items[l];
							WorkOrder oWO = (WorkOrder) oListItem.Tag;
							// LineItemID values are stored as they are; OpenSaved later compares
							// them through their string form.
							table.LineItems.Add(oWO.LineItemID);
						}
						table_sort.TableSortTables.Add(table);
					}
				}

				m_oDataAccess.SaveTableSort(m_oProductionRun, table_sort);
			}
		}

		/// <summary>
		/// New and Close both just clear the tables and restore the full master list.
		/// </summary>
		private void menuItemNew_Click(object sender, System.EventArgs e)
		{
			this.ClearTables();
		}

		private void menuItemOpen_Click(object sender, System.EventArgs e)
		{
			// Opening runs only after the tables were cleared, because OpenSaved moves rows out of
			// the full master list.
			if (this.ClearTables())
				this.OpenSaved();
		}

		private void menuItemClose_Click(object sender, System.EventArgs e)
		{
			this.ClearTables();
		}

		private void menuItemSaveAs_Click(object sender, System.EventArgs e)
		{
			this.SaveTables();
		}

		private void menuItemExit_Click(object sender, System.EventArgs e)
		{
			// Setting DialogResult on a form shown modally closes it.
			this.DialogResult = System.Windows.Forms.DialogResult.OK;
		}

		private void menuItemAlign_Click(object sender, System.EventArgs e)
		{
			this.LayoutListViews();
		}

		private void menuItemEditTable_Click(object sender, System.EventArgs e)
		{
			EditTable();
		}

		private void menuItemContextEditTable_Click(object sender, System.EventArgs e)
		{
			EditTable();
		}

		private void menuItemSort_Click(object sender, System.EventArgs e)
		{
			// The dialog gets the sorter catalog and an empty starting selection. Its ResultSet
			// holds the chosen IComparer objects in the order they are added as sort columns.
			FormSortTableSort formsorttablesort = new FormSortTableSort(
				m_oSorters, new ArrayList());
			formsorttablesort.ShowDialog(this);

			if (formsorttablesort.DialogResult == DialogResult.OK)
			{
				this.Cursor = Cursors.WaitCursor;
				bool cloneBomRequired = false;
				ArrayList resultSet = formsorttablesort.ResultSet;

				WorkOrderList oWOL = this.GetMasterWorkOrders();
				oWOL.ClearSortOrder();
				// BOM-based sorters need the BOM loaded on every order before sorting. It is
				// unloaded again afterward.
				foreach (IComparer oSortByClause in resultSet)
				{
					oWOL.AddSortColumn(oSortByClause);

					if (oSortByClause is WorkOrder.clsSortByBomItem 
						|| oSortByClause is WorkOrder.clsSortByBomItemDesc)
						cloneBomRequired = true;
				}

				// BOMs are loaded on every master row before sorting and unloaded on every row
				// afterward, even when only one of the chosen sorters is BOM based.
				if (cloneBomRequired)
				{
					for (int i=0; i<oWOL.Count; i++)
					{
						WorkOrder oWO = oWOL[i];
						m_oCallParadigm.LoadBOM(ref oWO, m_oConfig.IgnoreModelError);
					}
				}

				oWOL = oWOL.SortMe();

				if (cloneBomRequired)
				{
					for (int i=0; i<oWOL.Count; i++)
					{
						WorkOrder oWO = oWOL[i];
						m_oCallParadigm.UnloadBOM(ref oWO);
					}
				}

				this.RefreshMasterList(oWOL);

				this.Cursor = Cursors.Default;

			}
		}

		private void menuItemDetails_Click(object sender, System.EventArgs e)
		{
			// The menu item and the double click act only when exactly one row is selected. The
			// list is single-select, so this means a row is selected.
			if (listViewMaster.SelectedItems != null && listViewMaster.SelectedItems.Count==1)
			{
                ListViewItem loListItem = listViewMaster.SelectedItems[0];
                WorkOrder oWO = (WorkOrder)loListItem.Tag;
                ShowOrderDetails(oWO);
            }
		}

		private void listViewMaster_DoubleClick(object sender, System.EventArgs e)
		{
			this.menuItemDetails_Click(sender, e);
		}

		private void menuItemDetails2_Click(object sender, System.EventArgs e)
		{
			// Same rule for the selected table, which must also exist.
			if (m_oHotBox != null && m_oHotBox.SelectedItems != null && m_oHotBox.SelectedItems.Count==1)
			{
				ListViewItem loListItem = m_oHotBox.SelectedItems[0];
				WorkOrder oWO = (WorkOrder) loListItem.Tag;
                ShowOrderDetails(oWO);
            }
		}

		/// <summary>
		/// Add Table stays enabled at all times. The other items follow whether a table is
		/// selected, and Description also needs exactly one selected row in it.
		/// </summary>
		private void contextMenu1_Popup(object sender, System.EventArgs e)
		{
			if (m_oHotBox == null)
			{
				this.menuItemRemove.Enabled = false;
				this.menuItemContextEditTable.Enabled = false;
                this.menuItemDetails2.Enabled = false;
                this.menuItemTablePrint.Enabled = false;
            }
            else
			{
				this.menuItemRemove.Enabled = true;
				this.menuItemContextEditTable.Enabled = true;
				this.menuItemTablePrint.Enabled = true;

				if (m_oHotBox.SelectedItems != null && m_oHotBox.SelectedItems.Count==1)
					this.menuItemDetails2.Enabled = true;
				else
					this.menuItemDetails2.Enabled = false;
			}
		}

		private void contextMenu2_Popup(object sender, System.EventArgs e)
		{
			if (listViewMaster.SelectedItems != null && listViewMaster.SelectedItems.Count==1)
				this.menuItemDetails.Enabled = true;
			else
				this.menuItemDetails.Enabled = false;
		}

		private void menuItemTablePrint_Click(object sender, System.EventArgs e)
		{
			this.PrintTable();
		}

		/// <summary>
		/// Also wired to SelectedIndexChanged and ItemActivate, so the tooltip text follows the
		/// selected row's description, not the row under the pointer.
		/// </summary>
		private void listViewMaster_MouseHover(object sender, System.EventArgs e)
		{
			if (listViewMaster.SelectedItems != null && listViewMaster.SelectedItems.Count==1)
			{
				ListViewItem loListItem = listViewMaster.SelectedItems[0];
				WorkOrder oWO = (WorkOrder) loListItem.Tag;

				this.toolTip1.SetToolTip(listViewMaster, oWO.Description);


				this.toolTip1.Active = true;
			}
		}

		/// <summary>
		/// Guarded by m_bInternalUpdate so that setting SelectedIndex from code (in
		/// InitializeFilter or when rolling back below) does not clear the tables or re-filter.
		/// When the user declines to clear the tables, the previous index is restored so the combo
		/// keeps matching the list shown.
		/// </summary>
		private void comboBoxFilter_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (! m_bInternalUpdate)
			{
				if (this.ClearTables())
				{
					// For the blank entry the selected item's text is empty, so FilterMasterList
					// just reloads the full list.
					this.FilterMasterList(this.comboBoxFilter.SelectedItem.ToString());
				}
				else
				{
					m_bInternalUpdate = true;
					comboBoxFilter.SelectedIndex = m_iSelectedFilter;
					m_bInternalUpdate = false;
				}
			}

			// Runs for both user and internal changes, so m_iSelectedFilter always holds the last
			// index actually in effect and can be used for the rollback above.
			m_iSelectedFilter = comboBoxFilter.SelectedIndex;
		}


    }
}
