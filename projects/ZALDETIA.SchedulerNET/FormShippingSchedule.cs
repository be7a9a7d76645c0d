/*
 * Searches work orders by status and optional search options, shows them in a
 * ShippingScheduleControl, and offers context-menu actions on the selected orders. Callers
 * construct the form and then call Initialize. Initialize fills the status combo, loads the
 * control, takes the control's view into m_oIView, refreshes the status bar and reads the user's
 * permissions. DoSearch reloads the current view by name and builds a FilterList from the checked
 * search options. It then asks the data access object to fill the view with orders matching the
 * combo's StatusFilter and hands the view to the control. The date and ship-method actions write
 * through the data access object and then call DoSearch, so the grid shows the stored values.
 * m_oIView is state shared by most methods, and the security and status bar code need it to be
 * non-null.
 */
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;
using System.ComponentModel;
using System.Collections;
using System.Collections.Generic;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.View;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for FormShippingSchedule.
	/// </summary>
	public partial class FormShippingSchedule : System.Windows.Forms.Form
	{
        /// <summary>
        /// Current view shown in the grid. It is null until Initialize runs. SetViewByName, the
        /// Change View dialog and the edit path replace it, and SetSecurityToControl and
        /// RefreshStatusTab read it.
        /// </summary>
        private ZALDETIA.View.IView m_oIView = null;

		private ZALDETIA.View.IView m_oViewClone; //this is needed if the user edit a while applying a filter
        
        /// <summary>
        /// Supplies the User for permission checks, reports and view lists. SetUserSecurity
        /// tolerates null here, but the change view, reports and search paths read its User without
        /// a check, so they need a non-null object.
        /// </summary>
        private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject = null;
        
        /// <summary>
        /// Reused across searches. DoSearch clears it first, so it only ever holds the options of
        /// the latest search.
        /// </summary>
        private CommonLibrary.Scheduling.FilterList m_Filters = new CommonLibrary.Scheduling.FilterList(); 


        /// <summary>
        /// Permission flags filled by SetUserSecurity and applied by SetSecurityToControl. They
        /// start false, so the guarded menu items are disabled until permissions are read.
        /// </summary>
        bool m_bViewWO = false;
        bool m_bEditWO = false;
        bool m_bApplyFilter = false;
        bool m_bEditFilter = false;
        bool m_bItemChangeShipDate = false;
        bool m_bItemReports = false;
        bool m_bItemChangeShipMethod = false;
        bool m_bItemChangeExportToCSV = false;
        bool m_bItemChangePlanShipDate = false;

		// ***** BEGIN DATABASE RELATED ITEMS 
        private BaseDataAccess m_oDataAccess = null;
        /// <summary>
        /// Passed to ViewReporting when reports are opened; this form only reads it.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// Cleared and released in Dispose.
        /// </summary>
        private WorkOrderList m_oAllWorkOrders;
        /// <summary>
        /// Grid control that owns the displayed rows and the selection. The context menu is
        /// attached to it, and most menu handlers read its SelectedOrders.
        /// </summary>
        private ShippingScheduleControl shippingScheduleControl1;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.ContextMenu contextMenu1;
        private System.Windows.Forms.ComboBox comboBoxFilter;
        private System.Windows.Forms.MenuItem menuItemViewShipped;
        private System.Windows.Forms.MenuItem menuItemReports;
        private System.Windows.Forms.MenuItem menuItemChangeShipDate;
        private System.Windows.Forms.Button buttonSearch;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private System.Windows.Forms.CheckBox ckxSONumber;
        private System.Windows.Forms.Label to1;
        private System.Windows.Forms.DateTimePicker dtpShipDate1;
        private System.Windows.Forms.DateTimePicker dtpShipDate2;
        private System.Windows.Forms.CheckBox ckxShipDate;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtShipmentNumber;
        private System.Windows.Forms.TextBox txtCustomerNumber;
        private System.Windows.Forms.TextBox txtSONumber2;
        private System.Windows.Forms.TextBox txtSONumber1;
        private System.Windows.Forms.CheckBox ckxShipmentNumber;
        private System.Windows.Forms.CheckBox ckxCustomerNumber;
        private System.Windows.Forms.Panel panelLeft;
        private System.Windows.Forms.Panel panelFill;
        private System.Windows.Forms.Panel panelsplit;
        private System.Windows.Forms.StatusBar statusBar1;
        private System.Windows.Forms.StatusBarPanel statusBarPanel1;
        private System.Windows.Forms.StatusBarPanel statusBarPanel2;
        private System.Windows.Forms.StatusBarPanel statusBarPanel3;
        private System.Windows.Forms.Panel panelRight;
        private System.Windows.Forms.MenuItem menuItemChangeView;
        private System.Windows.Forms.MenuItem menuItemViewOrder;
        private System.Windows.Forms.MenuItem menuItemExportToCSV;
        private System.Windows.Forms.MenuItem menuItemChangeShipMethod;
        private System.Windows.Forms.MenuItem menuItemViewEditFilter;
        private System.Windows.Forms.MenuItem menuItemSep;
        private System.Windows.Forms.MenuItem menuItemApplyFilter;
        private System.Windows.Forms.MenuItem menuSelectAll;
        private System.Windows.Forms.MenuItem menuItemClearOverridenSort;
        private System.Windows.Forms.MenuItem menuItemChangePlanShipDate;
        /// <summary>
        /// Used by the help provider set up in the constructor. The keyword is a topic path inside
        /// this help file, opened with HelpNavigator.Topic.
        /// </summary>
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/The_Tools_Menu/Manage_Orders.htm";


        /// <summary>
        /// In this form the event is only checked for a subscriber. Both the actual and the plan
        /// ship date items do nothing unless something is attached.
        /// </summary>
        public event OnChangeShipDateHandler ChangeShipDate;
        /// <summary>
        /// Checked for a subscriber before the ship method change runs, and otherwise not raised
        /// here.
        /// </summary>
        public event OnChangeHandlerWithReturn ChangeShipMethod;
        
        /// <summary>
        /// Stores the dependencies and builds the controls but loads no data. Initialize must be
        /// called before the form is used, because the menu and status bar code read m_oIView.
        /// </summary>
        public FormShippingSchedule(BaseDataAccess oDA, SchedulerConfiguration oConfig, clsApplicationObject ClsAppObject)
		{
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = oDA; //this is not expected to be disposed here.
            m_oConfig = oConfig; //this is not expected to be disposed here.

			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			// initialize help provider
			this.hpHelpProvider = new HelpProvider();
			
			// enable or disable help support
			this.HelpButton = true;
			
			// set-up help provider
			this.hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			// The help button, or F1, opens HELP_FILE_TOPIC inside HELP_FILE_NAME for this form.
			this.hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			this.hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			this.hpHelpProvider.SetShowHelp(this,true);
		}

        /// <summary>
        /// Sets, enable or disable controls on the 
        /// form after reading/loading 
        /// user's privileges.
        /// </summary>
        private void SetUserSecurity()
        {
            // The first pass runs while every permission flag still holds its last value (false on
            // first load), so all guarded menu items start disabled. If the user object is
            // missing, they stay disabled.
            SetSecurityToControl();

            if (m_clsAppObject != null)
            {

                // m_bViewWO and m_bEditWO are read separately, but they are only used together to
                // enable the View/Edit Work Order item.
                m_bViewWO               = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPViewWO");
                m_bEditWO               = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPEditWO");
                m_bEditFilter           = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPViewEdit");
                m_bApplyFilter          = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPViewApplyFilter");
                m_bItemChangeShipDate   = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPMOChgShpDate");
                m_bItemChangePlanShipDate  = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPMOChgPlanShpDate");
                m_bItemChangeShipMethod = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPMOChgShipMethod");
                m_bItemReports          = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPMOReports");
                m_bItemChangeExportToCSV = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPMOExportToCSV");
            }

            // The second pass applies the permissions just read from the user's security.
            SetSecurityToControl();
        }

        /// <summary>
        /// Enable or disable form's controls based
        /// on the user's previlages.
        /// </summary>
        private void SetSecurityToControl()
        {
            // ID 0 marks the generated default view (see GetView), which has no stored definition,
            // so filter editing is offered only for saved views. This line reads m_oIView, so a
            // view must be assigned before any call here.
            menuItemViewEditFilter.Enabled       = m_bEditFilter && (this.m_oIView.ID != 0);
            // Only the items listed here follow the flags. Change View and Select All are not
            // touched by this method, and Clear Overridden Sort is governed by RefreshStatusTab.
            menuItemApplyFilter.Enabled          = m_bApplyFilter;
            menuItemChangeShipDate.Enabled   = m_bItemChangeShipDate;
            menuItemChangePlanShipDate.Enabled = m_bItemChangePlanShipDate;
            menuItemChangeShipMethod.Enabled = m_bItemChangeShipMethod;
            menuItemReports.Enabled          = m_bItemReports;
            menuItemChangeShipMethod.Enabled   = m_bItemChangeShipMethod;
            // Either privilege is enough to enable the item; this method does not tell the two
            // apart.
            menuItemViewOrder.Enabled = m_bViewWO || m_bEditWO;
            menuItemExportToCSV.Enabled = m_bItemChangeExportToCSV;
          
        }

        
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
            // Managed cleanup runs only for an explicit Dispose call, not when disposing is false.
            if (disposing)
            {
                if (shippingScheduleControl1 != null)
                {
                    shippingScheduleControl1.Dispose();
                }

              

                // The data access object and the configuration are owned by the caller and are not
                // disposed here.
                if (m_oAllWorkOrders != null)
                {
                    // The list is emptied before the reference is dropped, so any other holder of
                    // the same list also sees it empty.
                    m_oAllWorkOrders.Clear();
                    m_oAllWorkOrders = null;
                }
                

            }
			// Runs in both cases. The base form releases its handle and disposes its child
			// controls.
			base.Dispose( disposing );
		}

        #region Windows Form Designer generated code

        /// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormShippingSchedule));
            this.contextMenu1 = new System.Windows.Forms.ContextMenu();
            this.menuItemExportToCSV = new System.Windows.Forms.MenuItem();
            this.menuItemChangeShipMethod = new System.Windows.Forms.MenuItem();
            this.menuItemChangeShipDate = new System.Windows.Forms.MenuItem();
            this.menuItemChangePlanShipDate = new System.Windows.Forms.MenuItem();
            this.menuItemViewOrder = new System.Windows.Forms.MenuItem();
            this.menuItemReports = new System.Windows.Forms.MenuItem();
            this.menuItemSep = new System.Windows.Forms.MenuItem();
            this.menuItemViewEditFilter = new System.Windows.Forms.MenuItem();
            this.menuItemChangeView = new System.Windows.Forms.MenuItem();
            this.menuItemViewShipped = new System.Windows.Forms.MenuItem();
            this.menuItemApplyFilter = new System.Windows.Forms.MenuItem();
            this.menuSelectAll = new System.Windows.Forms.MenuItem();
            this.menuItemClearOverridenSort = new System.Windows.Forms.MenuItem();
            this.imageList1 = new System.Windows.Forms.ImageList();
            this.comboBoxFilter = new System.Windows.Forms.ComboBox();
            this.panelLeft = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtSONumber2 = new System.Windows.Forms.TextBox();
            this.txtCustomerNumber = new System.Windows.Forms.TextBox();
            this.ckxCustomerNumber = new System.Windows.Forms.CheckBox();
            this.to1 = new System.Windows.Forms.Label();
            this.dtpShipDate1 = new System.Windows.Forms.DateTimePicker();
            this.dtpShipDate2 = new System.Windows.Forms.DateTimePicker();
            this.ckxShipDate = new System.Windows.Forms.CheckBox();
            this.txtShipmentNumber = new System.Windows.Forms.TextBox();
            this.ckxShipmentNumber = new System.Windows.Forms.CheckBox();
            this.txtSONumber1 = new System.Windows.Forms.TextBox();
            this.ckxSONumber = new System.Windows.Forms.CheckBox();
            this.buttonSearch = new System.Windows.Forms.Button();
            this.panelFill = new System.Windows.Forms.Panel();
            this.panelRight = new System.Windows.Forms.Panel();
            this.shippingScheduleControl1 = new ZALDETIA.SchedulerNET.ShippingScheduleControl();
            this.statusBar1 = new System.Windows.Forms.StatusBar();
            this.statusBarPanel1 = new System.Windows.Forms.StatusBarPanel();
            this.statusBarPanel2 = new System.Windows.Forms.StatusBarPanel();
            this.statusBarPanel3 = new System.Windows.Forms.StatusBarPanel();
            this.panelsplit = new System.Windows.Forms.Panel();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panelLeft.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.panelFill.SuspendLayout();
            this.panelRight.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel3)).BeginInit();
            this.SuspendLayout();
            // 
            // contextMenu1
            // 
            this.contextMenu1.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.menuItemExportToCSV,
            this.menuItemChangeShipMethod,
            this.menuItemChangeShipDate,
            this.menuItemChangePlanShipDate,
            this.menuItemViewOrder,
            this.menuItemReports,
            this.menuItemSep,
            this.menuItemViewEditFilter,
            this.menuItemChangeView,
            this.menuItemViewShipped,
            this.menuItemApplyFilter,
            this.menuSelectAll,
            this.menuItemClearOverridenSort});
            this.contextMenu1.Popup += new System.EventHandler(this.contextMenu1_Popup);
            // 
            // menuItemExportToCSV
            // 
            this.menuItemExportToCSV.Index = 0;
            this.menuItemExportToCSV.Text = "Export To CSV...";
            this.menuItemExportToCSV.Click += new System.EventHandler(this.menuItemExportToCSV_Click);
            // 
            // menuItemChangeShipMethod
            // 
            this.menuItemChangeShipMethod.Index = 1;
            this.menuItemChangeShipMethod.Text = "Change Ship Method...";
            this.menuItemChangeShipMethod.Click += new System.EventHandler(this.menuItemChangeShipMethod_Click);
            // 
            // menuItemChangeShipDate
            // 
            this.menuItemChangeShipDate.Index = 2;
            this.menuItemChangeShipDate.Text = "Change Actual Ship Date...";
            this.menuItemChangeShipDate.Click += new System.EventHandler(this.menuItemChangeShipDate_Click);
            // 
            // menuItemChangePlanShipDate
            // 
            this.menuItemChangePlanShipDate.Index = 3;
            this.menuItemChangePlanShipDate.Text = "Change Plan Ship Date...";
            this.menuItemChangePlanShipDate.Click += new System.EventHandler(this.menuItemChangePlanShipDate_Click);
            // 
            // menuItemViewOrder
            // 
            this.menuItemViewOrder.Index = 4;
            this.menuItemViewOrder.Text = "View/Edit Work Order...";
            this.menuItemViewOrder.Click += new System.EventHandler(this.menuItemViewOrder_Click);
            // 
            // menuItemReports
            // 
            this.menuItemReports.Index = 5;
            this.menuItemReports.Text = "Reports...";
            this.menuItemReports.Click += new System.EventHandler(this.menuItemReports_Click);
            // 
            // menuItemSep
            // 
            this.menuItemSep.Index = 6;
            this.menuItemSep.Text = "-";
            this.menuItemSep.Visible = false;
            // 
            // menuItemViewEditFilter
            // 
            this.menuItemViewEditFilter.Index = 7;
            this.menuItemViewEditFilter.Text = "View/Edit Filter...";
            this.menuItemViewEditFilter.Click += new System.EventHandler(this.menuItemViewEditFilter_Click);
            // 
            // menuItemChangeView
            // 
            this.menuItemChangeView.Index = 8;
            this.menuItemChangeView.Text = "Change View...";
            this.menuItemChangeView.Click += new System.EventHandler(this.menuItemChangeView_Click);
            // 
            // menuItemViewShipped
            // 
            this.menuItemViewShipped.Index = 9;
            this.menuItemViewShipped.Text = "View Shipped...";
            this.menuItemViewShipped.Visible = false;
            this.menuItemViewShipped.Click += new System.EventHandler(this.menuItemViewShipped_Click);
            // 
            // menuItemApplyFilter
            // 
            this.menuItemApplyFilter.Index = 10;
            this.menuItemApplyFilter.Text = "Apply Filter";
            this.menuItemApplyFilter.Click += new System.EventHandler(this.menuItemApplyFilter_Click);
            // 
            // menuSelectAll
            // 
            this.menuSelectAll.Index = 11;
            this.menuSelectAll.Text = "Select All";
            this.menuSelectAll.Click += new System.EventHandler(this.menuItem1_Click);
            // 
            // menuItemClearOverridenSort
            // 
            this.menuItemClearOverridenSort.Index = 12;
            this.menuItemClearOverridenSort.Text = "Clear Overridden Sort";
            this.menuItemClearOverridenSort.Click += new System.EventHandler(this.menuItemClearOverridenSort_Click);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // comboBoxFilter
            // 
            this.comboBoxFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxFilter.ItemHeight = 13;
            this.comboBoxFilter.Location = new System.Drawing.Point(46, 41);
            this.comboBoxFilter.Name = "comboBoxFilter";
            this.comboBoxFilter.Size = new System.Drawing.Size(168, 21);
            this.comboBoxFilter.TabIndex = 0;
            this.comboBoxFilter.SelectedIndexChanged += new System.EventHandler(this.comboBoxFilter_SelectedIndexChanged);
            // 
            // panelLeft
            // 
            this.panelLeft.BackColor = System.Drawing.Color.White;
            this.panelLeft.Controls.Add(this.label1);
            this.panelLeft.Controls.Add(this.groupBox1);
            this.panelLeft.Controls.Add(this.buttonSearch);
            this.panelLeft.Controls.Add(this.comboBoxFilter);
            this.panelLeft.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelLeft.Location = new System.Drawing.Point(0, 0);
            this.panelLeft.Name = "panelLeft";
            this.panelLeft.Size = new System.Drawing.Size(272, 481);
            this.panelLeft.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(30, 13);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(204, 19);
            this.label1.TabIndex = 6;
            this.label1.Text = "Search for WorkOrders with status:";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.txtSONumber2);
            this.groupBox1.Controls.Add(this.txtCustomerNumber);
            this.groupBox1.Controls.Add(this.ckxCustomerNumber);
            this.groupBox1.Controls.Add(this.to1);
            this.groupBox1.Controls.Add(this.dtpShipDate1);
            this.groupBox1.Controls.Add(this.dtpShipDate2);
            this.groupBox1.Controls.Add(this.ckxShipDate);
            this.groupBox1.Controls.Add(this.txtShipmentNumber);
            this.groupBox1.Controls.Add(this.ckxShipmentNumber);
            this.groupBox1.Controls.Add(this.txtSONumber1);
            this.groupBox1.Controls.Add(this.ckxSONumber);
            this.groupBox1.Location = new System.Drawing.Point(12, 108);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(244, 272);
            this.groupBox1.TabIndex = 2;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Search Options";
            // 
            // label2
            // 
            this.label2.Enabled = false;
            this.label2.Location = new System.Drawing.Point(108, 56);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(16, 23);
            this.label2.TabIndex = 38;
            this.label2.Text = "to";
            this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // txtSONumber2
            // 
            this.txtSONumber2.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSONumber2.Enabled = false;
            this.txtSONumber2.Location = new System.Drawing.Point(124, 56);
            this.txtSONumber2.MaxLength = 20;
            this.txtSONumber2.Name = "txtSONumber2";
            this.txtSONumber2.Size = new System.Drawing.Size(84, 20);
            this.txtSONumber2.TabIndex = 2;
            this.txtSONumber2.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtSONumber2_KeyDown);
            // 
            // txtCustomerNumber
            // 
            this.txtCustomerNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtCustomerNumber.Enabled = false;
            this.txtCustomerNumber.Location = new System.Drawing.Point(18, 228);
            this.txtCustomerNumber.MaxLength = 100;
            this.txtCustomerNumber.Name = "txtCustomerNumber";
            this.txtCustomerNumber.Size = new System.Drawing.Size(204, 20);
            this.txtCustomerNumber.TabIndex = 9;
            this.txtCustomerNumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtCustomerNumber_KeyDown);
            // 
            // ckxCustomerNumber
            // 
            this.ckxCustomerNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.ckxCustomerNumber.Location = new System.Drawing.Point(18, 204);
            this.ckxCustomerNumber.Name = "ckxCustomerNumber";
            this.ckxCustomerNumber.Size = new System.Drawing.Size(204, 24);
            this.ckxCustomerNumber.TabIndex = 8;
            this.ckxCustomerNumber.Text = "CustomerNumber";
            this.ckxCustomerNumber.CheckedChanged += new System.EventHandler(this.ckxCustomerNumber_CheckedChanged);
            // 
            // to1
            // 
            this.to1.Enabled = false;
            this.to1.Location = new System.Drawing.Point(106, 170);
            this.to1.Name = "to1";
            this.to1.Size = new System.Drawing.Size(16, 23);
            this.to1.TabIndex = 34;
            this.to1.Text = "to";
            this.to1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // dtpShipDate1
            // 
            this.dtpShipDate1.Enabled = false;
            this.dtpShipDate1.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpShipDate1.Location = new System.Drawing.Point(18, 170);
            this.dtpShipDate1.Name = "dtpShipDate1";
            this.dtpShipDate1.Size = new System.Drawing.Size(88, 20);
            this.dtpShipDate1.TabIndex = 6;
            // 
            // dtpShipDate2
            // 
            this.dtpShipDate2.Enabled = false;
            this.dtpShipDate2.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpShipDate2.Location = new System.Drawing.Point(122, 169);
            this.dtpShipDate2.Name = "dtpShipDate2";
            this.dtpShipDate2.Size = new System.Drawing.Size(88, 20);
            this.dtpShipDate2.TabIndex = 7;
            // 
            // ckxShipDate
            // 
            this.ckxShipDate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.ckxShipDate.Location = new System.Drawing.Point(18, 143);
            this.ckxShipDate.Name = "ckxShipDate";
            this.ckxShipDate.Size = new System.Drawing.Size(204, 24);
            this.ckxShipDate.TabIndex = 5;
            this.ckxShipDate.Text = "Plan Ship Date";
            this.ckxShipDate.CheckedChanged += new System.EventHandler(this.ckxShipDate_CheckedChanged);
            // 
            // txtShipmentNumber
            // 
            this.txtShipmentNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtShipmentNumber.Enabled = false;
            this.txtShipmentNumber.Location = new System.Drawing.Point(19, 110);
            this.txtShipmentNumber.MaxLength = 20;
            this.txtShipmentNumber.Name = "txtShipmentNumber";
            this.txtShipmentNumber.Size = new System.Drawing.Size(205, 20);
            this.txtShipmentNumber.TabIndex = 4;
            this.txtShipmentNumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtShipmentNumber_KeyDown);
            // 
            // ckxShipmentNumber
            // 
            this.ckxShipmentNumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.ckxShipmentNumber.Location = new System.Drawing.Point(19, 86);
            this.ckxShipmentNumber.Name = "ckxShipmentNumber";
            this.ckxShipmentNumber.Size = new System.Drawing.Size(205, 24);
            this.ckxShipmentNumber.TabIndex = 3;
            this.ckxShipmentNumber.Text = "Shipment Number";
            this.ckxShipmentNumber.CheckedChanged += new System.EventHandler(this.ckxShipmentNumber_CheckedChanged);
            // 
            // txtSONumber1
            // 
            this.txtSONumber1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtSONumber1.Enabled = false;
            this.txtSONumber1.Location = new System.Drawing.Point(20, 56);
            this.txtSONumber1.MaxLength = 20;
            this.txtSONumber1.Name = "txtSONumber1";
            this.txtSONumber1.Size = new System.Drawing.Size(84, 20);
            this.txtSONumber1.TabIndex = 1;
            this.txtSONumber1.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtSONumber1_KeyDown);
            // 
            // ckxSONumber
            // 
            this.ckxSONumber.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.ckxSONumber.Location = new System.Drawing.Point(20, 28);
            this.ckxSONumber.Name = "ckxSONumber";
            this.ckxSONumber.Size = new System.Drawing.Size(204, 24);
            this.ckxSONumber.TabIndex = 0;
            this.ckxSONumber.Text = "Sales Order Number";
            this.ckxSONumber.CheckedChanged += new System.EventHandler(this.ckxSONumber_CheckedChanged);
            // 
            // buttonSearch
            // 
            this.buttonSearch.Location = new System.Drawing.Point(84, 76);
            this.buttonSearch.Name = "buttonSearch";
            this.buttonSearch.Size = new System.Drawing.Size(75, 20);
            this.buttonSearch.TabIndex = 1;
            this.buttonSearch.Text = "Search";
            this.buttonSearch.Click += new System.EventHandler(this.buttonSearch_Click);
            // 
            // panelFill
            // 
            this.panelFill.Controls.Add(this.panelRight);
            this.panelFill.Controls.Add(this.panelsplit);
            this.panelFill.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelFill.Location = new System.Drawing.Point(272, 0);
            this.panelFill.Name = "panelFill";
            this.panelFill.Size = new System.Drawing.Size(592, 481);
            this.panelFill.TabIndex = 3;
            // 
            // panelRight
            // 
            this.panelRight.Controls.Add(this.shippingScheduleControl1);
            this.panelRight.Controls.Add(this.statusBar1);
            this.panelRight.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelRight.Location = new System.Drawing.Point(8, 0);
            this.panelRight.Name = "panelRight";
            this.panelRight.Size = new System.Drawing.Size(584, 481);
            this.panelRight.TabIndex = 1;
            // 
            // shippingScheduleControl1
            // 
            this.shippingScheduleControl1.ContextMenu = this.contextMenu1;
            this.shippingScheduleControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.shippingScheduleControl1.Location = new System.Drawing.Point(0, 0);
            this.shippingScheduleControl1.Name = "shippingScheduleControl1";
            this.shippingScheduleControl1.Size = new System.Drawing.Size(584, 457);
            this.shippingScheduleControl1.TabIndex = 0;
            this.shippingScheduleControl1.TabStop = false;
            // 
            // statusBar1
            // 
            this.statusBar1.Location = new System.Drawing.Point(0, 457);
            this.statusBar1.Name = "statusBar1";
            this.statusBar1.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.statusBarPanel1,
            this.statusBarPanel2,
            this.statusBarPanel3});
            this.statusBar1.ShowPanels = true;
            this.statusBar1.Size = new System.Drawing.Size(584, 24);
            this.statusBar1.SizingGrip = false;
            this.statusBar1.TabIndex = 4;
            this.statusBar1.Text = "statusBar1";
            // 
            // statusBarPanel1
            // 
            this.statusBarPanel1.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.statusBarPanel1.Name = "statusBarPanel1";
            this.statusBarPanel1.Width = 564;
            // 
            // statusBarPanel2
            // 
            this.statusBarPanel2.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            this.statusBarPanel2.Name = "statusBarPanel2";
            this.statusBarPanel2.Width = 10;
            // 
            // statusBarPanel3
            // 
            this.statusBarPanel3.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            this.statusBarPanel3.Name = "statusBarPanel3";
            this.statusBarPanel3.Width = 10;
            // 
            // panelsplit
            // 
            this.panelsplit.Dock = System.Windows.Forms.DockStyle.Left;
            this.panelsplit.Location = new System.Drawing.Point(0, 0);
            this.panelsplit.Name = "panelsplit";
            this.panelsplit.Size = new System.Drawing.Size(8, 481);
            this.panelsplit.TabIndex = 2;
            // 
            // splitter1
            // 
            this.splitter1.Location = new System.Drawing.Point(272, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 481);
            this.splitter1.TabIndex = 7;
            this.splitter1.TabStop = false;
            // 
            // FormShippingSchedule
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(864, 481);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panelFill);
            this.Controls.Add(this.panelLeft);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(248, 128);
            this.Name = "FormShippingSchedule";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Manage Orders";
            this.panelLeft.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.panelFill.ResumeLayout(false);
            this.panelRight.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.statusBarPanel3)).EndInit();
            this.ResumeLayout(false);

        }
		#endregion

        #region Event Management

        /// <summary>
        /// Handles the click action for changing work orders status.
        /// </summary>
        /// <param name="oWOL">Selected list of work order.</param>
        private void OnStatusChange(TormeVex.Scheduling.WorkOrderList  oWOL)
        {
            // Sets every order in the list to the status chosen in the dialog, with one database
            // update per order.
            FormChangeStatus frmStatus = new FormChangeStatus();


            // The dialog is preset from the first order only. With an empty list it opens with its
            // own defaults.
            if (oWOL.Count > 0)
            {
                frmStatus.Status = oWOL[0].CurrentScheduledStatus;
                // The closed-shipment flag is looked up for the first order only and handed to the
                // dialog.
                frmStatus.IsInShipment = m_oDataAccess.IsInClosedShipment(oWOL[0].WorkOrderID);
            }
            
            frmStatus.ShowDialog(this);

            if (frmStatus.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                Cursor = Cursors.WaitCursor;
                WorkOrder oWO;
                // The status is read once, so every order in the list receives the same value.
                ScheduledStatus oSS = frmStatus.Status;
                
                // If an update throws, orders earlier in the list keep the new status and later
                // ones are left unchanged.
                for (int i=0; i<oWOL.Count; i++)
                {
                    oWO = oWOL[i];
                    // The stored status is updated first, then the in-memory order, so the grid
                    // matches what was saved.
                    m_oDataAccess.UpdateScheduledStatus(oWO, oSS);
                    oWO.CurrentScheduledStatus = oSS;
                }

                Cursor = Cursors.Default;
            }           

        }

        /// <summary>
        /// Refreshes status bar, using current view.
        /// </summary>
        private void RefreshStatusTab()
        {
            string sFilter = string.Empty;
            string sSort = string.Empty;
            bool overridingSort = false;
            // The cast requires m_oIView to be a non-null BaseView; otherwise this line throws
            // before any panel is updated.
            ZALDETIA.View.BaseView oView = (ZALDETIA.View.BaseView)m_oIView;
            statusBarPanel1.Text = "Current View: " + m_oIView.Name;

            // A non-empty ViewSortFields list means the user overrode the view's default sort.
            // Only then can the override be cleared from the menu.
            if (oView.ViewSortFields.Count > 0)
            {
                overridingSort = true;
                menuItemClearOverridenSort.Enabled = true;
                // Every entry that is not a SortByViewColumn is cast to SortByViewColumnDesc, so
                // these are the only two sort types this loop can handle.
                foreach (IComparer sortField in oView.ViewSortFields)
                {
                    if (sortField is SortByViewColumn)
                    {
                        // Sort entries that point past the view's field list are left out of the
                        // text. If all of them are left out, sSort stays empty and the sort panel
                        // is not updated.
                        if (((SortByViewColumn)sortField).SortField <= m_oIView.Fields.Count - 1)
                        {
                            // Names are joined with ", ". Example: fields [Order, Customer, Date]
                            // and sort entries 2 then 0 give "Date, Customer".
                            if (sSort != string.Empty)
                            {
                                sSort = sSort + ", " + m_oIView.Fields[((SortByViewColumn)sortField).SortField].ToString();
                            }
                            else
                            {
                                sSort += m_oIView.Fields[((SortByViewColumn)sortField).SortField].ToString();
                            }
                        }
                    }
                    else
                    {
                        // Descending entries produce the same text as ascending ones, so the
                        // status bar does not show the sort direction.
                        if (((SortByViewColumnDesc)sortField).SortField <= m_oIView.Fields.Count - 1)
                        {
                            if (sSort != string.Empty)
                            {
                                sSort = sSort + ", " + m_oIView.Fields[((SortByViewColumnDesc)sortField).SortField].ToString();
                            }
                            else
                            {
                                sSort += m_oIView.Fields[((SortByViewColumnDesc)sortField).SortField].ToString();
                            }
                        }
                    }
                }
            }
            else
            {
                // With no override there is nothing to clear, so the menu item is disabled.
                menuItemClearOverridenSort.Enabled = false;
                if (oView.DefaultSortFields.Count > 0)
                {
                    // Both arrays are sized from DefaultSortFields.Count but filled from fields
                    // whose DefaultSortIndex is 0 or more, so those two counts must match.
                    string[] sortText = new string[oView.DefaultSortFields.Count];
                    int[] idText = new int[oView.DefaultSortFields.Count];

                    // index counts only fields that take part in the default sort, so the arrays
                    // are filled in field order before sorting.
                    int index = 0;
                    foreach (ViewField vf in m_oIView.Fields)
                    {
                        if (vf.DefaultSortIndex >= 0)
                        {
                            idText[index] = vf.DefaultSortIndex;
                            sortText[index] = vf.Name;
                            index++;
                        }
                    }


                    // Bubble sort that puts the default sort columns in DefaultSortIndex order and
                    // keeps each name paired with its index. Example: fields A, B, C with indices
                    // 2, 0, 1 give "B, C, A".
                    for (int i = idText.Length - 1; i > 0; i--)
                    {
                        // Temporary holders for one swap. idText and sortText are swapped together
                        // so each name stays with its index.
                        string sText="";
                        int iID = 0;
                        for (int j = 0; j < i; j++)
                        {
                            if (idText[j] > idText[j + 1])
                            {
                                iID = idText[j + 1];
                                idText[j + 1] = idText[j];
                                idText[j] = iID;
                                sText = sortText[j + 1];
                                sortText[j + 1] = sortText[j];
                                sortText[j] = sText;
                            }
                        }
                    }

                    // After sorting, the names are joined in ascending DefaultSortIndex order.
                    for (int i = 0; i < sortText.Length; i++)
                    {
                        if (sSort != string.Empty)
                        {
                            sSort = sSort + ", " + sortText[i];
                        }
                        else
                        {
                            sSort += sortText[i];
                        }
                    }

                }
                else
                {
                    // A view with no default sort and no override shows "Sort : None".
                    sSort = "None";
                }
            }

            foreach (ViewField vf in m_oIView.Fields)
            {
                // Fields without filter values add nothing to the filter text.
                if (vf.Filters.Count > 0)
                {
                    // The first filtered field has nothing before it, so its own FilterOperand is
                    // never shown.
                    if (sFilter.Length > 0)
                    {
                        // Each field's own FilterOperand joins it to the text before it. Example:
                        // "(Status Open Closed ) AND (Customer 42 )".
                        sFilter = sFilter + " " + vf.FilterOperand.ToString().ToUpper() + " ";
                    }

                    sFilter = sFilter + "(" + vf.Name + " ";
                    // Each value is trimmed and followed by a space, which is why the text has a
                    // space before ")".
                    foreach (string sValue in vf.Filters)
                    {
                        sFilter = sFilter + sValue.Trim() + " ";
                    }
                    sFilter += ")";
                }
            }

            if (sFilter != String.Empty)
            {
                statusBarPanel2.Text = "Filter : " + sFilter;
            }
            else
            {
                // Shown when no field of the view has filter values.
                statusBarPanel2.Text = "Filter : None";
            }

            // An empty sSort leaves statusBarPanel3 with whatever text it already had.
            if (sSort != string.Empty)
            {
                if (overridingSort)
                {
                    statusBarPanel3.Text = "Sort [overridden] : " + sSort;
                }
                else
                {
                    statusBarPanel3.Text = "Sort : " + sSort;
                }

            }

        }
       
        #endregion

        #region Class Public Properties
        
        /// <summary>
        /// Public entry point that loads the first data. It is meant to run once after
        /// construction, before the user can reach any menu item.
        /// </summary>
        public void Initialize()
        {
            //Initialize the list off all the filters to load
            InitializeFilter();

            // A default view is assigned first because the control's View replaces it once the
            // control is initialized.
            m_oIView = WorkOrderView.GenerateDefaultViewManageOrders();

            // The handler is attached before Initialize so status bar refreshes raised during
            // loading are received.
            shippingScheduleControl1.RefreshStatusTab += new OnRefreshStatusTabTabHandler(RefreshStatusTab);
            // The control receives the same data access and application objects as the form.
            shippingScheduleControl1.Initialize(m_oDataAccess, m_clsAppObject);
            // m_oIView now holds whatever the control reports as its View, replacing the default
            // assigned above.
            m_oIView = shippingScheduleControl1.View;
                        
            //Set the status bar of the last view loaded
            RefreshStatusTab();
            
            // This must run after m_oIView is set, because SetSecurityToControl reads the view's
            // ID.
            SetUserSecurity();
        }

        /// <summary>
        /// Initializes the filter for the combo box.
        /// </summary>
        private void InitializeFilter()
        {
            // The order of items matters: index 0 ("All Orders") is the default, and the search
            // warning looks for it by its text.
            comboBoxFilter.BeginUpdate();
            // Clearing first means a second call does not add duplicate filters.
            comboBoxFilter.Items.Clear();

            // "All Orders" lists every status, so with no other options it selects orders of every
            // status.
            StatusFilter oFilter = new StatusFilter("All Orders");
            oFilter.Status.Add(ScheduledStatus.NotStarted);
            oFilter.Status.Add(ScheduledStatus.OnHold);
            oFilter.Status.Add(ScheduledStatus.InProduction);
            oFilter.Status.Add(ScheduledStatus.InProcess);
            oFilter.Status.Add(ScheduledStatus.Finished);
            oFilter.Status.Add(ScheduledStatus.Shipped);
            oFilter.Status.Add(ScheduledStatus.Invoiced);
            oFilter.Status.Add(ScheduledStatus.Canceled);
            comboBoxFilter.Items.Add(oFilter);

            // "In Production" covers both InProduction and InProcess orders.
            oFilter = new StatusFilter("In Production");
            oFilter.Status.Add(ScheduledStatus.InProduction);
            oFilter.Status.Add(ScheduledStatus.InProcess);
            comboBoxFilter.Items.Add(oFilter);

            oFilter = new StatusFilter("Finished");
            oFilter.Status.Add(ScheduledStatus.Finished);
            comboBoxFilter.Items.Add(oFilter);

            oFilter = new StatusFilter("Shipped");
            oFilter.Status.Add(ScheduledStatus.Shipped);
            comboBoxFilter.Items.Add(oFilter);

            oFilter = new StatusFilter("Invoiced");
            oFilter.Status.Add(ScheduledStatus.Invoiced);
            comboBoxFilter.Items.Add(oFilter);

            oFilter = new StatusFilter("Canceled");
            oFilter.Status.Add(ScheduledStatus.Canceled);
            comboBoxFilter.Items.Add(oFilter);



            // Selecting index 0 raises SelectedIndexChanged, whose handler is empty. BeginUpdate
            // and EndUpdate keep the combo from redrawing while items are added.
            comboBoxFilter.SelectedIndex = 0;
            comboBoxFilter.EndUpdate();
        }
        #endregion

        #region Context Menu Actions
        /// <summary>
        /// Displays calendar and then finalizes the action of 
        /// changing the work order's shipping date.
        /// </summary>
        /// <param name="sender">Default sender.</param>
        /// <param name="e">Default event arguments sent.</param>
        private void menuItemChangeShipDate_Click(object sender, System.EventArgs e)
        {
            // All selected rows are acted on. The pre-filled date comes from the first one.
            List<ZALDETIA.View.IViewTag> ListOfOrders = shippingScheduleControl1.SelectedOrders;
            // The action runs only when something is subscribed to ChangeShipDate. Otherwise the
            // click does nothing.
            if (ListOfOrders.Count > 0 && ChangeShipDate != null)
            {

                DateTime oDateTemp = DateTime.MinValue;
                if (ListOfOrders.Count > 0)
                {
                    IViewTag vt = (IViewTag)ListOfOrders[0];
                    // The dialog is preset from the first selected order only, but the chosen date
                    // is written to every selected order.
                    oDateTemp =  m_oDataAccess.GetDateValueFromData(vt.ID, (byte)3, FilterTypeDateSchedule.ActualShipDates);

                }

                // A new dialog is created on each click and is closed and disposed below, whether
                // or not the user confirmed.
                FormChangeShipDate oChangeDate = new FormChangeShipDate(false);

                oChangeDate.SelectedDate = oDateTemp;
                oChangeDate.LabelText = "Actual Ship Date";
                


                if (oChangeDate.ShowDialog(this) == DialogResult.OK)
                {


                    // Repaints the form after the dialog closes and before the blocking update.
                    Refresh();
                    
                    Cursor = Cursors.WaitCursor;

                    // One call writes the chosen date to all selected orders.
                    m_oDataAccess.UpdateDateValueFromData(ListOfOrders, ViewTypes.SchedulerView, oChangeDate.SelectedDate, FilterTypeDateSchedule.ActualShipDates);
                    
                    // Searches again so the grid shows the stored values after the update.
                    DoSearch();

                    Cursor = Cursors.Default;
                }
                
                oChangeDate.Close();
                oChangeDate.Dispose();
                oChangeDate = null;

            }
        }
       
        /// <summary>
        /// Left empty, so changing the status in the combo has no effect until the next search.
        /// </summary>
        private void comboBoxFilter_SelectedIndexChanged(object sender, System.EventArgs e)
        {
        }

        
        /// <summary>
        /// Resolves a view name to a view this user may see. "Default" keeps the generated default
        /// view without a database lookup. A name that is not found, or a view that is refused,
        /// also leaves the default view in place.
        /// </summary>
        private void SetViewByName(string ViewName)
        {
            

            // The default is assigned first, so every rejection path below still leaves a usable
            // view.
            m_oIView = WorkOrderView.GenerateDefaultViewManageOrders();
            if (ViewName != "Default")
            {
                // The privilege is read again on each call, and m_clsAppObject must be non-null
                // here.
                bool bSecurity = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPDoNotExcludeDataViews");
                // A null result, for a name not found, falls through and keeps the default view.
                IView oView = m_oDataAccess.GetViewByName(ViewName);
                if (oView != null)
                {
                    // Views of another type, or order-data views for users without
                    // MPDoNotExcludeDataViews, are rejected here and the default view is kept.
                    if (oView.ViewType != ViewTypes.SchedulerView || (bSecurity == false && oView.DataType == ViewDataType.Orders))
                    {
                        oView = null;
                    }
                }

                

                if (oView != null)
                {
                    m_oIView = oView;

                    
                }
            }
        }

        /// <summary>
        /// Runs the search with the current view, checked options and combo status. The Search
        /// button, the Enter key in the text boxes and the data-changing menu actions call it.
        /// </summary>
        private void DoSearch()
        {
            // Any exception from reloading, loading or filling shows one generic message. The
            // finally block restores the cursor on every exit, including the early returns.
            try
            {
                Cursor = Cursors.WaitCursor;

                // m_oIView is null only if Initialize has not run yet.
                if (m_oIView == null)
                {
                    m_oIView = WorkOrderView.GenerateDefaultViewManageOrders();
                }
                else
                {
                    // The view is reloaded by name on every search, so in-memory changes to it are
                    // dropped. A view that is not a scheduler view, or an orders-data view when
                    // the user lacks MPDoNotExcludeDataViews, falls back to the default view.
                    SetViewByName(m_oIView.Name);
                }

                // Set Filter options.
                m_Filters.Clear();

                CommonLibrary.Scheduling.Filter oFilter = null;

                // Sales Order Number Filter
                if (ckxSONumber.Checked)
                {
                    oFilter = new CommonLibrary.Scheduling.Filter();
                    // Two-element range: [0] is the "from" box and [1] is the "to" box.
                    string[] sValue = new string[2];
                    // Both sales order bounds are passed as typed, and either may be empty.
                    sValue[0] = txtSONumber1.Text;
                    sValue[1] = txtSONumber2.Text;
                    oFilter.Type = CommonLibrary.Scheduling.FilterType.oSONumber;
                    oFilter.Value = sValue;
                    m_Filters.Add(oFilter);
                }

                // Shipment Number
                if (ckxShipmentNumber.Checked)
                {
                    // This block only validates the text. The filter below stores the text, not
                    // the parsed number.
                    try
                    {
                        // Convert.ToInt32 throws on non-numeric or out-of-range text, and the
                        // catch below handles that case. Zero, negative and blank values are
                        // refused here.
                        if (txtShipmentNumber.Text.Trim() == "" || System.Convert.ToInt32((txtShipmentNumber.Text.Trim())) <= 0)
                        {
                                System.Windows.Forms.MessageBox.Show("Shipment number needs to numeric and greater than 0");   
                                // Returning inside the try still runs the finally block, so the
                                // cursor is restored.
                                return;
                            
                        }
                    }
                    catch
                    {
                       
                        this.Cursor = Cursors.Default;
                        System.Windows.Forms.MessageBox.Show("Shipment number needs to numeric and greater than 0"); 
                        return;
                        
                    }

                    // Reached only after validation. Example: "  17 " passes, the box is rewritten
                    // to "17" and "17" is stored as the value.
                    oFilter = new CommonLibrary.Scheduling.Filter();
                    oFilter.Type = CommonLibrary.Scheduling.FilterType.oShipmentNumber;
                    // The trimmed number is written back so the box shows the exact value
                    // searched.
                    txtShipmentNumber.Text = txtShipmentNumber.Text.Trim();
                    oFilter.Value = txtShipmentNumber.Text;
                    m_Filters.Add(oFilter);
                }

                // Ship Date
                if (ckxShipDate.Checked)
                {
                    // The "Plan Ship Date" checkbox maps to this filter type, with the two picker
                    // values as a two-element range.
                    oFilter = new CommonLibrary.Scheduling.Filter();
                    oFilter.Type = CommonLibrary.Scheduling.FilterType.oScheduledDatesSalesOrderSchedule;
                    DateTime[] dValue = new DateTime[2];
                    // Picker values are passed as they are, including their time of day. Both ends
                    // are passed even if the first is later than the second.
                    dValue[0] = dtpShipDate1.Value;
                    dValue[1] = dtpShipDate2.Value;
                    oFilter.Value = dValue;
                    m_Filters.Add(oFilter);
                }

                //Customer Number
                if (ckxCustomerNumber.Checked)
                {
                    // The customer text is passed untrimmed and may be empty.
                    oFilter = new CommonLibrary.Scheduling.Filter();
                    oFilter.Type = CommonLibrary.Scheduling.FilterType.oCustomer;
                    oFilter.Value = txtCustomerNumber.Text;
                    m_Filters.Add(oFilter);
                }

                StatusFilter oStatus;

                // Status filter
                oStatus = (StatusFilter)comboBoxFilter.SelectedItem;

                // The data access object fills m_oIView in place with orders that match the status
                // and the filter list.
                m_oDataAccess.GetOrdersWithStatus(m_oIView, oStatus, m_Filters);

                // The grid is given the filled view first and is then asked to update its display.
                shippingScheduleControl1.FillData(m_oIView);
                shippingScheduleControl1.ViewUpdate();

            }
            catch
            {
                System.Windows.Forms.MessageBox.Show("Error on FormShippingSchedule");
            }
            finally
            {
                this.Cursor = Cursors.Default;
            }

        }
        

        /// <summary>
        /// The no-criteria warning lives only here. Pressing Enter in a search text box calls
        /// DoSearch directly and skips it.
        /// </summary>
        private void buttonSearch_Click(object sender, System.EventArgs e)
        {
            // A warning is shown only for the widest search: "All Orders" with no option checked.
            // The comparison uses the combo text, so the item name must stay "All Orders".
            if (comboBoxFilter.Text.ToLower().Trim() == "All Orders".ToLower() && 
                !this.ckxSONumber.Checked && !this.ckxShipmentNumber.Checked && 
                !this.ckxShipDate.Checked && !this.ckxCustomerNumber.Checked)
            {
                

                // Cancel stops the search. OK continues to DoSearch.
                if (CommonLibrary.ZALDETIABox.Show("Retrieving data without providing search parameters may take some time. Would you like to continue?"
                    , "Search Validation", MessageBoxButtons.OKCancel) == DialogResult.Cancel)
                {
                    return;
                
                }
            }

            DoSearch();
        }

       

		
		private void menuItemChangeStatus_Click(object sender, System.EventArgs e)
		{
            if (shippingScheduleControl1.SelectedOrders.Count > 0)
            {
            }

		}

        private void menuItemViewShipped_Click(object sender, System.EventArgs e)
        {
        }

        /// <summary>
        /// Opens the report chooser for the selected orders. With no selection the click does
        /// nothing.
        /// </summary>
        private void menuItemReports_Click(object sender, System.EventArgs e)
        {

            if (shippingScheduleControl1.SelectedOrders.Count > 0)
            {
                System.Collections.ArrayList AL = new ArrayList();
                // Default reports come first, then the user's active reports, all for the
                // ViewOrders type.
                AL = m_oDataAccess.GetAllScheduleDefaultActiveReports(m_clsAppObject.User, SchedulerActiveReportTypes.ViewOrders);
                AL.AddRange(m_oDataAccess.GetAllScheduleActiveReports(true, m_clsAppObject.User, SchedulerActiveReportTypes.ViewOrders));
                List<IViewTag> workordersToPrint = new List<IViewTag>();

                workordersToPrint = shippingScheduleControl1.SelectedOrders;


                // ViewReporting receives the current view, the selected orders, the
                // configuration's column-name setting and the user name. The chooser's print and
                // view events are routed to it.
                ViewReporting ReportView = new ViewReporting(m_oDataAccess, m_oIView, workordersToPrint, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User.UserName);

                ReportChooser oReport = new ReportChooser(AL);
                // Printing and viewing are handled by ViewReporting, which is built over the
                // current view and only the selected orders.
                oReport.PrintReports += new ZALDETIA.SchedulerNET.ReportChooser.OnPrintReportsHandler(ReportView.AdvancedPrintReportsForView);
                oReport.ViewReport += new ZALDETIA.SchedulerNET.ReportChooser.OnViewReportHandler(ReportView.AdvancedViewReportForView);

                // ShowDialog blocks until the chooser closes. The print and view handlers run
                // while it is open.
                oReport.ShowDialog(this);
                oReport.Close();
                oReport.Dispose();

            }
        }
        
        
        /// <summary>
        /// Shows or hides the items that act on a selection. The view, filter and Select All items
        /// stay visible. View Shipped is hidden in InitializeComponent and is not changed here.
        /// </summary>
        private void ShowHideContextMenu(bool Status)
        {
            
            menuItemChangeShipDate.Visible   = Status;
            menuItemReports.Visible = Status;
            menuItemChangeShipMethod.Visible = Status;
            menuItemViewOrder.Visible   = Status;
            menuItemExportToCSV.Visible = Status;
            // The separator appears only together with the selection items above it.
            menuItemSep.Visible = Status;
        }

        /// <summary>
        /// Hiding everything first means a right-click with no selection shows only the view and
        /// filter items.
        /// </summary>
        private void contextMenu1_Popup(object sender, System.EventArgs e)
        {
            //Hide the menu
            ShowHideContextMenu(false);
            if (shippingScheduleControl1.SelectedOrders.Count > 0)
            {
                ShowHideContextMenu(true);
                // Security is applied again after items are shown, so they become visible but stay
                // disabled without the right permission.
                SetSecurityToControl();
            }
        }
        #endregion

        /// <summary>
        /// Unchecking an option disables its boxes but keeps their text. DoSearch ignores options
        /// that are not checked.
        /// </summary>
        private void ckxSONumber_CheckedChanged(object sender, System.EventArgs e)
        {
            txtSONumber1.Enabled = ckxSONumber.Checked;
            txtSONumber2.Enabled = ckxSONumber.Checked;
            if (txtSONumber1.Enabled)
            {
                txtSONumber1.Focus();
            }
            
        }

        /// <summary>
        /// Focus moves to the shipment box only when the option is turned on.
        /// </summary>
        private void ckxShipmentNumber_CheckedChanged(object sender, System.EventArgs e)
        {
            txtShipmentNumber.Enabled = ckxShipmentNumber.Checked;
            if (txtShipmentNumber.Enabled)
            {
                txtShipmentNumber.Focus();
            }
        }

        /// <summary>
        /// Both pickers follow the checkbox. The "to" labels stay disabled either way.
        /// </summary>
        private void ckxShipDate_CheckedChanged(object sender, System.EventArgs e)
        {
            dtpShipDate1.Enabled = ckxShipDate.Checked;
            dtpShipDate2.Enabled = ckxShipDate.Checked;
            if (dtpShipDate1.Enabled)
            {
                dtpShipDate1.Focus();
            }
        }

        /// <summary>
        /// Same pattern for the customer box.
        /// </summary>
        private void ckxCustomerNumber_CheckedChanged(object sender, System.EventArgs e)
        {
            txtCustomerNumber.Enabled = ckxCustomerNumber.Checked;
            if (txtCustomerNumber.Enabled)
            {
                txtCustomerNumber.Focus();
            }
        }

        /// <summary>
        /// Lets the user pick another scheduler view, then shows and searches with it.
        /// </summary>
        private void menuItemChangeView_Click(object sender, System.EventArgs e)
        {
            // Switching views clears the applied filter mark, because the new view starts
            // unfiltered.
            menuItemApplyFilter.Checked = false;
            // Without MPDoNotExcludeDataViews the list is asked to exclude data views, matching
            // the check in SetViewByName.
            bool bSecurity = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPDoNotExcludeDataViews");
            FormChangeView oChangeView = new FormChangeView(m_oDataAccess.GetAllViewsForSpecificViewTypeWithUserFiltering(ViewTypes.SchedulerView, m_clsAppObject.User, !bSecurity));
            oChangeView.Text = "Change View";
            // Preselects the view currently shown.
            oChangeView.SelectedView = this.m_oIView;
            oChangeView.ShowDialog(this);
            // The result and the selection are read before the dialog is disposed.
            DialogResult eDialogResult = oChangeView.DialogResult;
            IView OView = oChangeView.SelectedView;
            oChangeView.Close();
            oChangeView.Dispose();


            if (eDialogResult == DialogResult.OK)
            {
                // DoSearch then reloads this view by name through SetViewByName. The status bar is
                // refreshed first, from the view the dialog returned.
                m_oIView = OView;
                RefreshStatusTab();
                DoSearch();

            }
            
        }

        /// <summary>
        /// Returns the stored definition of a view: a newly generated default for ID 0, otherwise
        /// the view loaded by ID.
        /// </summary>
        private IView GetView(IView oIView)
        {
            IView oIViewResult = null;
            // ID 0 means the generated default view, which cannot be loaded from the database.
            if (oIView.ID == 0)
            {
                oIViewResult = WorkOrderView.GenerateDefaultViewManageOrders();
            }
            else
            {
                oIViewResult = m_oDataAccess.GetViewByID(oIView.ID);
            }
            return oIViewResult;
        }

        /// <summary>
        /// Writes the selected orders, laid out by the current view's stored definition, to a CSV
        /// file the user names. With no selection the click does nothing.
        /// </summary>
        private void menuItemExportToCSV_Click(object sender, System.EventArgs e)
        {
            //ask for name
            if (shippingScheduleControl1.SelectedOrders.Count > 0)
            {
                // The export uses the stored definition of the view, reloaded by ID, not the one
                // shown. ID 0 gives a fresh default view.
                IView viewToUse = GetView(m_oIView);
                
                // The view is filled with only the selected orders before it is turned into CSV
                // text.
                m_oDataAccess.GetOrdersWithStatus(viewToUse, shippingScheduleControl1.SelectedOrders);
                // AddExtension with DefaultExt "csv" appends ".csv" when the user types no
                // extension. RestoreDirectory puts the process's current directory back after the
                // dialog.
                SaveFileDialog oFileOpen = new SaveFileDialog();
                oFileOpen.DefaultExt = "csv";
                oFileOpen.Filter = "CSV Files(*.csv)|*.csv|All files (*.*)|*.*";
                oFileOpen.Title = "Save File As";
                oFileOpen.AddExtension = true;
                oFileOpen.CreatePrompt = false;
                oFileOpen.RestoreDirectory = true;

                // The wait cursor is set before the save dialog opens and reset after it closes,
                // whether the user saves or cancels.
                Cursor = Cursors.WaitCursor;

                if (oFileOpen.ShowDialog(this) == DialogResult.OK)
                {
                    // The CSV text is built only after a file name is confirmed. A cancelled
                    // dialog leaves no file.
                    string dataExport = viewToUse.GenerateToCSV();
                    Stream myStream;

                    // OpenFile creates the chosen file, or overwrites it if it already exists.
                    if ((myStream = oFileOpen.OpenFile()) != null)
                    {
                        // A StreamWriter built on a stream writes UTF-8 without a byte order mark.
                        System.IO.StreamWriter oStreamWriter = new System.IO.StreamWriter(myStream);
                        oStreamWriter.Write(dataExport);
                        // Closing the writer also closes the underlying stream, so the second
                        // Close has nothing left to do.
                        oStreamWriter.Close();
                        myStream.Close();
                    }

                }

                oFileOpen.Dispose();
                oFileOpen = null;
                Cursor = Cursors.Default;
            }
        }
        
        /// <summary>
        /// Replaces the shipping method of all selected orders with the one chosen in the dialog,
        /// then searches again.
        /// </summary>
        private void menuItemChangeShipMethod_Click(object sender, System.EventArgs e)
        {
            List<IViewTag> ListOfOrders = shippingScheduleControl1.SelectedOrders;
            // The action runs only when something is subscribed to ChangeShipMethod.
            if (ListOfOrders.Count > 0 && ChangeShipMethod != null)
            {

                // A new dialog is created on each click and is closed and disposed below.
                FormChangeShipMethod oChange = new FormChangeShipMethod(m_oDataAccess);
                oChange.LabelText = "New Ship Method";
                oChange.FormTitle = "Change Ship Method";
                
                if (oChange.ShowDialog(this) == DialogResult.OK)
                {

                    ShippingMethod oSelectedShippingMethod = oChange.ShippingMethod;


                    Refresh();

                    Cursor = Cursors.WaitCursor;


                    // The shipping method ID is written through the same update call that handles
                    // the date fields, selected by FilterTypeDateSchedule.ShippingMethods.
                    m_oDataAccess.UpdateDateValueFromData(ListOfOrders, ViewTypes.SchedulerView, oChange.ShippingMethod.ShippingMethodID, FilterTypeDateSchedule.ShippingMethods);
                    // Searches again so the grid shows the stored ship method.
                    DoSearch();

                    Cursor = Cursors.Default;
                }
                
                oChange.Close();
                oChange.Dispose();
                oChange = null;

            }
        }
        
        /// <summary>
        /// KeyData includes modifier keys, so only a plain Enter triggers the search; Shift+Enter,
        /// for example, does not.
        /// </summary>
        private void txtSONumber1_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Return)
            {
                this.DoSearch();
            }
        }

        /// <summary>
        /// Same Enter handling for the upper sales order bound.
        /// </summary>
        private void txtSONumber2_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Return)
            {
                this.DoSearch();
            }
        }

        /// <summary>
        /// Same Enter handling. The shipment number is still validated inside DoSearch.
        /// </summary>
        private void txtShipmentNumber_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Return)
            {
                this.DoSearch();
            }
        }
        /// <summary>
        /// Same Enter handling for the customer box.
        /// </summary>
        private void txtCustomerNumber_KeyDown(object sender, System.Windows.Forms.KeyEventArgs e)
        {
            if (e.KeyData == Keys.Return)
            {
                this.DoSearch();
            }
        }

        /// <summary>
        /// Opens the view editor for the current saved view, then searches again if the user
        /// confirmed.
        /// </summary>
        private void menuItemViewEditFilter_Click(object sender, System.EventArgs e)
        {
            // Matches the menu rule in SetSecurityToControl: the generated default view (ID 0)
            // cannot be edited.
            if (this.m_oIView.ID != 0)
            {
                // Any clone kept while a filter was applied is merged back into m_oIView and then
                // dropped before the view is edited.
                m_oDataAccess.CloneViewNotSame(this.m_oViewClone, ref m_oIView);
                m_oViewClone = null;

                // The applied filter mark is cleared because the view is about to be edited.
                menuItemApplyFilter.Checked = false;
                FormSetupView oFormViewAdministration = new FormSetupView(m_oIView, m_oDataAccess, m_clsAppObject.User, false, ViewTypes.ALL);
                oFormViewAdministration.Text = "Edit View - " + m_oIView.Name;
                oFormViewAdministration.ShowDialog(this);

                if (oFormViewAdministration.DialogResult == DialogResult.OK)
                {

                    // DoSearch reloads the view by name, so the grid shows the view as stored
                    // after the editor closes.
                    DoSearch();
                    // Runs after the search so the status bar describes the reloaded view.
                    RefreshStatusTab();
                }

                oFormViewAdministration.Close();
                oFormViewAdministration.Dispose();
                oFormViewAdministration = null;

            }
        }

        private void menuItemApplyFilter_Click(object sender, System.EventArgs e)
        {

            // The check mark follows the state the control reports after toggling, not simply the
            // opposite of the old state.
            menuItemApplyFilter.Checked = this.shippingScheduleControl1.ApplyFilterFillData(menuItemApplyFilter.Checked);

        }

        /// <summary>
        /// Wired to the "Select All" item in InitializeComponent, and selects every row in the
        /// grid.
        /// </summary>
        private void menuItem1_Click(object sender, System.EventArgs e)
        {
            shippingScheduleControl1.SelectAllItems();
        }
        
        /// <summary>
        /// Builds a copy of the current view whose items are copies of the view items for every row
        /// the control holds, in the control's order. Example: control rows T2, T1 and view items
        /// I1(T1), I2(T2) give [copy of I2, copy of I1].
        /// </summary>
        private IView CreateViewWithAllItems()
        {
            // The loop below reads m_oIView.ViewItems, so the items to copy come from the current
            // view, not from the clone.
            IView oView = m_oIView.CloneMe();
            oView.ViewItems.Clear();

            List<IViewTag> oViewTagList = new List<IViewTag>();
            // GetAllItems gives every row tag in the control, not only the selected ones.
            oViewTagList = shippingScheduleControl1.GetAllItems;

            IViewTag oViewTag;
            IViewItem oViewItem;

            for (int i = 0; i < oViewTagList.Count; i++)
            {
                oViewTag = oViewTagList[i];
                for (int j = 0; j < m_oIView.ViewItems.Count; j++)
                {
                    oViewItem = m_oIView.ViewItems[j];
                    
                    // Items are matched to tags by reference, so only tags taken from this view's
                    // items will match. Copies are added in the control's item order.
                    if (oViewItem.Tag == oViewTag)
                    {
                        oView.ViewItems.Add(oViewItem.CloneMe());
                        // The break stops at the first item with this tag, so each tag yields at
                        // most one copy.
                        break;
                    }
                }
            }

            return oView;
        }

        /// <summary>
        /// Same as CreateViewWithAllItems, but limited to the selected rows.
        /// </summary>
        private IView CreateViewWithSelectedItems()
        {
            IView oView = m_oIView.CloneMe();
            oView.ViewItems.Clear();

            List<IViewTag> oViewTagList = new List<IViewTag>();

            oViewTagList = shippingScheduleControl1.SelectedOrders;

            IViewTag oViewTag;
            IViewItem oViewItem;

            for (int i = 0; i < oViewTagList.Count; i++)
            {
                oViewTag = oViewTagList[i];
                for (int j = 0; j < m_oIView.ViewItems.Count; j++)
                {
                    oViewItem = m_oIView.ViewItems[j];

                    // Same reference match as above, limited to the selected orders. A selected
                    // tag with no matching item is skipped.
                    if (oViewItem.Tag == oViewTag)
                    {
                        oView.ViewItems.Add(oViewItem.CloneMe());
                        break;
                    }
                }
            }

            return oView;
        }


        /// <summary>
        /// Passes an empty sort list to the control's ViewUpdate. The menu item is enabled by
        /// RefreshStatusTab only while an override exists.
        /// </summary>
        private void menuItemClearOverridenSort_Click(object sender, EventArgs e)
        {
            shippingScheduleControl1.ViewUpdate(new ArrayList());
        }

        /// <summary>
        /// Sets the plan ship date of the selected orders. Any exception is caught below and
        /// reported with its message.
        /// </summary>
        private void menuItemChangePlanShipDate_Click(object sender, EventArgs e)
        {
            try
            {
                List<IViewTag> ListOfOrders = shippingScheduleControl1.SelectedOrders;

                // This also depends on a ChangeShipDate subscriber. The plan ship date is read and
                // written as FilterTypeDateSchedule.CustomerRequestDate.
                if (ListOfOrders.Count > 0 && ChangeShipDate != null)
                {

                    DateTime oDateTemp = DateTime.MinValue;
                    if (ListOfOrders.Count > 0)
                    {
                        IViewTag vt = (IViewTag)ListOfOrders[0];
                        // The pre-filled date comes from the first selected order's
                        // CustomerRequestDate value.
                        oDateTemp = m_oDataAccess.GetDateValueFromData(vt.ID, (byte)3, FilterTypeDateSchedule.CustomerRequestDate);
                    }

                    FormChangeShipDate oChangeDate = new FormChangeShipDate(false);

                    oChangeDate.SelectedDate = oDateTemp;
                    oChangeDate.LabelText = "Plan Ship Date";
                    



                    if (oChangeDate.ShowDialog(this) == DialogResult.OK)
                    {

                        

                        Refresh();

                        Cursor = Cursors.WaitCursor;

                        // All selected orders receive the same date, then the search reloads the
                        // grid.
                        m_oDataAccess.UpdateDateValueFromData(ListOfOrders, ViewTypes.SchedulerView,  oChangeDate.SelectedDate, FilterTypeDateSchedule.CustomerRequestDate);

                        DoSearch();

                        Cursor = Cursors.Default;
                    }
                    
                    oChangeDate.Close();
                    oChangeDate.Dispose();
                    oChangeDate = null;


                }
            }
            catch (Exception ex)
            {
                // Resets the cursor, since an exception may leave the wait cursor set before the
                // message is shown.
                Cursor = Cursors.Default;
                MessageBox.Show("Error on menuItemChangePlanShipDate: " + ex.Message);

            }
        }

        
    }
}
