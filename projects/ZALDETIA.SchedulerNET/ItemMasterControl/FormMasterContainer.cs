/*
 * Shows containers in a virtual list whose columns, row values, sort and status bar come from one
 * view, m_oView. The list is filtered by the left search panel, and the form runs add, edit,
 * delete, unload, journal, print and drill-down actions on the selected rows. The constructor
 * resolves the preference file, loads the saved view, applies the user's rights and fills the
 * branch and type lists. A search copies the panel into m_oCurrentFilters on the UI thread. A
 * worker thread then queries the data layer and invokes PopulateView, which fills
 * m_oView.ViewItems for lstContainer_QueryItem to read on demand. Sort and view changes go through
 * ViewUpdate, which rebinds and rewrites the preference file.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using System.IO;
using System.Xml;
using System.Threading;
using System.Linq;

using ZALDETIA.SchedulerNET;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;
using ZALDETIA.View;
using ZALDETIA.Controls.VirtualListView;
using ZALDETIA.User;
using ZALDETIA.InventoryManager;
using Branch = ZALDETIA.InventoryManager.Branch;

namespace ZALDETIA.ItemMasterControl
{
    /// <summary>
    /// Every row action finds its container through the ContainerViewTag ID stored on the selected
    /// list items, not through the row text. Delete, print and unload load the container again from
    /// m_oDataAccess by that ID before acting on it.
    /// </summary>
    public class FormMasterContainer : System.Windows.Forms.Form
    {
        #region Local Variables

        /// <summary>
        /// Created in the constructor and bound to this form, so the title-bar help button and F1
        /// open HELP_FILE_TOPIC inside HELP_FILE_NAME.
        /// </summary>
        HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Container_Management/Master_Container_Form.htm";

        //dataAccess
        private clsApplicationObject m_oAppObject;
        /// <summary>
        /// The current view. LoadPreferences, SetViewByName and miChangeView_Click replace it, and
        /// the search worker reads it while querying. Column layout, row values, sorting and the
        /// status bar all follow its Fields list.
        /// </summary>
        private IView m_oView;
        /// <summary>
        /// Serves every query and write on this form. Its User is also the user recorded on
        /// inventory transactions and the fallback user for printing reports.
        /// </summary>
        private BaseDataAccess m_oDataAccess;

        //sorting mechanism
        private int m_iLastColumnClicked = 0;
        /// <summary>
        /// Works with m_iLastColumnClicked. Both start at column 0 and false, so a first click on
        /// column 0 flips to true and sorts ascending, and a second click on it sorts descending.
        /// </summary>
        private bool m_bAscending;
        /// <summary>
        /// Rebuilt from m_oView in the constructor and after every search, and handed to FormSort
        /// so the Sort dialog offers the current view's fields.
        /// </summary>
        private List<SorterStruct> alSorterObjects;

        //security
        private bool m_bEdit;
        /// <summary>
        /// Edit and delete rights are captured once by SetSecurity and applied to the context menu
        /// each time it pops up.
        /// </summary>
        private bool m_bDelete;

        //preferences
        private bool m_bManuallyChangedView = false;

        //threading
        private Thread m_oThread;
        /// <summary>
        /// Written by DoSearch on the UI thread just before the worker starts, and read only by
        /// that worker. A later search replaces it before starting the next thread.
        /// </summary>
        private FilterList m_oCurrentFilters;
        /// <summary>
        /// Wraps parameterless calls so the worker can run LoadPreferences, PopulateView and
        /// BindData on the UI thread through Invoke.
        /// </summary>
        public delegate void BindDataDelegate();
        /// <summary>
        /// Lets UpdateUI re-invoke itself on the UI thread when called from another thread.
        /// </summary>
        public delegate void UpdateStatusBar();

        //sort
        private Branch SelectedBranch;
        /// <summary>
        /// This and SelectedBranch remember the last item picked in each combo. PopulateComboSearch
        /// uses them to reselect after the lists are reloaded, and the checkbox handlers set them
        /// to null when unchecked.
        /// </summary>
        private ContainerType SelectedType;

        // Selected scheduler configuration
        private SchedulerConfiguration m_oSchedulerConfig;

        #endregion

        #region Form Constructor

        /// <summary>
        /// The file stores only the current view's id and name. Column widths, sort and filters are
        /// not saved in it.
        /// </summary>
        private const string PREFERENCE_FILE_NAME = "MasterContainer.xml";
        /// <summary>
        /// Full path built in the constructor. LoadPreferences reads it on every search, and
        /// SavePreferences rewrites it on every sort change.
        /// </summary>
        private string m_sPreferenceFile;

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ContextMenu cmNew;
        private System.Windows.Forms.MenuItem miNewContainer;
        private System.Windows.Forms.MenuItem miNewBatchContainer;
        private System.Windows.Forms.ImageList imageList1;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.ToolBar toolBar1;
        private System.Windows.Forms.ToolBarButton tbNew;
        private System.Windows.Forms.ToolBarButton tbEdit;
        private System.Windows.Forms.ToolBarButton tbDelete;
        private System.Windows.Forms.ToolBarButton tbJournal;
        private CheckBox chkType;
        private ZALDETIA.Controls.AutoCompleteComboBox cbxType;
        private CheckBox chkCode;
        private TextBox txtCode;
        private ZALDETIA.Controls.AutoCompleteComboBox cbxBranch;
        private CheckBox chkBranch;
        private Button btnSearch;
        private StatusBar statusBar1;
        private StatusBarPanel sbCurrentView;
        private StatusBarPanel sbFilter;
        private StatusBarPanel sbSort;
        private System.Windows.Forms.MenuItem menuItem7;
        private System.Windows.Forms.MenuItem miJournal;
        private System.Windows.Forms.MenuItem miSort;
        private System.Windows.Forms.MenuItem miClearSort;
        private System.Windows.Forms.MenuItem miChangeView;
        private System.Windows.Forms.MenuItem miAdd;
        private System.Windows.Forms.MenuItem miEdit;
        private System.Windows.Forms.MenuItem miDelete;
        /// <summary>
        /// A virtual list. The designer's five columns are replaced by SetColumnListView whenever
        /// the view changes, and the rows come from lstContainer_QueryItem, not from Items.
        /// </summary>
        private VirtualListView lstContainer;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.ColumnHeader columnHeader3;
        private System.Windows.Forms.ColumnHeader columnHeader5;
        private System.Windows.Forms.ContextMenu cmContainer;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.CheckBox chkActive;
        private System.Windows.Forms.MenuItem menuItem4;
        private System.Windows.Forms.MenuItem miPrint;
        private System.Windows.Forms.MenuItem miReport;
        private System.Windows.Forms.ContextMenu cmPrint;
        private System.Windows.Forms.MenuItem mnuPrintLabel;
        private System.Windows.Forms.MenuItem mnuPrintReport;
        private System.Windows.Forms.ToolBarButton tbPrint;
        private System.Windows.Forms.MenuItem miDrillDown;
        private System.Windows.Forms.MenuItem miUnloadContainer;
        private System.Windows.Forms.ToolBarButton tbUnload;
        private System.ComponentModel.IContainer components;  /// Required designer variable.

        /// <summary>
        /// SchConfig is dereferenced at once to choose the preference path, so it must not be null.
        /// LoadPreferences ends in ViewUpdate, which also calls SavePreferences, so building the
        /// form always rewrites the preference file.
        /// </summary>
        public FormMasterContainer(Icon icon,
                                   clsApplicationObject clsAppObject,
                                   BaseDataAccess oDA,
                                   SchedulerConfiguration SchConfig)
        {
            InitializeComponent();
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;

            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // Save Selected scheduler configuration
            m_oSchedulerConfig = SchConfig;

            this.Icon = icon;
            m_oAppObject = clsAppObject;
            m_oDataAccess = oDA;

            // On a terminal server session with the shared folder option set, the preference file
            // goes in the configured shared directory. Otherwise it sits next to the assembly.
            if (m_oSchedulerConfig.SharedAppFolderForTerminalServices && TormeVex.TerminalServer.TerminalServer.IsTerminalSession())
            {
                // With the shared-folder option set inside a terminal session, a configured
                // directory D gives the path D\MasterContainer.xml.
                m_sPreferenceFile = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + FormMasterContainer.PREFERENCE_FILE_NAME;
            }
            else
            {
                // Cuts the assembly location at its last separator and appends the file name. An
                // assembly at C:\App\Lib.dll gives C:\App\MasterContainer.xml.
                string sAssemblyPath = (typeof(FormMasterContainer)).Assembly.Location;
                m_sPreferenceFile = sAssemblyPath.Substring(0, sAssemblyPath.LastIndexOf(Path.DirectorySeparatorChar)) + Path.DirectorySeparatorChar + FormMasterContainer.PREFERENCE_FILE_NAME;
            }

            // LoadPreferences must run before InitializeSorterObjects, because it sets m_oView,
            // which the sorter objects are built from.
            LoadPreferences();

            Initialize();

            InitializeSorterObjects();
        }

        /// <summary>
        /// Makes a new list on each call, so repeated searches do not pile up sorter entries from
        /// earlier views.
        /// </summary>
        private void InitializeSorterObjects()
        {
            alSorterObjects = new List<SorterStruct>();
            alSorterObjects.AddRange(m_oView.GenerateSorterStructs());
        }
        #endregion

        #region Windows Generated Code

        /// <summary>
        /// The designer components are released only on an explicit dispose, but the search thread
        /// is stopped whatever the disposing flag is.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if(components!=null)
                {
                    components.Dispose();
                }
            }

            // A search still running on the background thread is aborted, so it does not call
            // Invoke on a disposed form.
            if (m_oThread != null)
            {
                if (m_oThread.IsAlive)
                    m_oThread.Abort();
                // Cleared so that a later DoSearch or Dispose does not try to abort a finished
                // thread.
                m_oThread = null;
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMasterContainer));
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnSearch = new System.Windows.Forms.Button();
            this.cbxBranch = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.chkBranch = new System.Windows.Forms.CheckBox();
            this.txtCode = new System.Windows.Forms.TextBox();
            this.chkCode = new System.Windows.Forms.CheckBox();
            this.cbxType = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.chkType = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.chkActive = new System.Windows.Forms.CheckBox();
            this.cmNew = new System.Windows.Forms.ContextMenu();
            this.miNewContainer = new System.Windows.Forms.MenuItem();
            this.miNewBatchContainer = new System.Windows.Forms.MenuItem();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.toolBar1 = new System.Windows.Forms.ToolBar();
            this.tbNew = new System.Windows.Forms.ToolBarButton();
            this.tbEdit = new System.Windows.Forms.ToolBarButton();
            this.tbDelete = new System.Windows.Forms.ToolBarButton();
            this.tbJournal = new System.Windows.Forms.ToolBarButton();
            this.tbPrint = new System.Windows.Forms.ToolBarButton();
            this.cmPrint = new System.Windows.Forms.ContextMenu();
            this.mnuPrintLabel = new System.Windows.Forms.MenuItem();
            this.mnuPrintReport = new System.Windows.Forms.MenuItem();
            this.tbUnload = new System.Windows.Forms.ToolBarButton();
            this.statusBar1 = new System.Windows.Forms.StatusBar();
            this.sbCurrentView = new System.Windows.Forms.StatusBarPanel();
            this.sbFilter = new System.Windows.Forms.StatusBarPanel();
            this.sbSort = new System.Windows.Forms.StatusBarPanel();
            this.cmContainer = new System.Windows.Forms.ContextMenu();
            this.miAdd = new System.Windows.Forms.MenuItem();
            this.miEdit = new System.Windows.Forms.MenuItem();
            this.miDelete = new System.Windows.Forms.MenuItem();
            this.miUnloadContainer = new System.Windows.Forms.MenuItem();
            this.miJournal = new System.Windows.Forms.MenuItem();
            this.menuItem7 = new System.Windows.Forms.MenuItem();
            this.miPrint = new System.Windows.Forms.MenuItem();
            this.miReport = new System.Windows.Forms.MenuItem();
            this.menuItem4 = new System.Windows.Forms.MenuItem();
            this.miSort = new System.Windows.Forms.MenuItem();
            this.miClearSort = new System.Windows.Forms.MenuItem();
            this.miChangeView = new System.Windows.Forms.MenuItem();
            this.miDrillDown = new System.Windows.Forms.MenuItem();
            this.lstContainer = new ZALDETIA.Controls.VirtualListView.VirtualListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader3 = new System.Windows.Forms.ColumnHeader();
            this.columnHeader5 = new System.Windows.Forms.ColumnHeader();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.sbCurrentView)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbFilter)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbSort)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.White;
            this.panel1.Controls.Add(this.btnSearch);
            this.panel1.Controls.Add(this.cbxBranch);
            this.panel1.Controls.Add(this.chkBranch);
            this.panel1.Controls.Add(this.txtCode);
            this.panel1.Controls.Add(this.chkCode);
            this.panel1.Controls.Add(this.cbxType);
            this.panel1.Controls.Add(this.chkType);
            this.panel1.Controls.Add(this.groupBox1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Left;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(208, 518);
            this.panel1.TabIndex = 0;
            // 
            // btnSearch
            // 
            this.btnSearch.BackColor = System.Drawing.SystemColors.Control;
            this.btnSearch.Location = new System.Drawing.Point(104, 288);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new System.Drawing.Size(75, 23);
            this.btnSearch.TabIndex = 6;
            this.btnSearch.Text = "Search";
            this.btnSearch.UseVisualStyleBackColor = false;
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // cbxBranch
            // 
            this.cbxBranch.DisplayMember = "BranchName";
            this.cbxBranch.Enabled = false;
            this.cbxBranch.LimitToList = true;
            this.cbxBranch.Location = new System.Drawing.Point(24, 200);
            this.cbxBranch.Name = "cbxBranch";
            this.cbxBranch.Size = new System.Drawing.Size(160, 21);
            this.cbxBranch.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.DropDownList;
            this.cbxBranch.TabIndex = 5;
            this.cbxBranch.ValueMember = "BranchID";
            this.cbxBranch.SelectedIndexChanged += new System.EventHandler(this.cbxBranch_SelectedIndexChanged);
            // 
            // chkBranch
            // 
            this.chkBranch.Location = new System.Drawing.Point(24, 176);
            this.chkBranch.Name = "chkBranch";
            this.chkBranch.Size = new System.Drawing.Size(104, 24);
            this.chkBranch.TabIndex = 4;
            this.chkBranch.Text = "Branch";
            this.chkBranch.CheckedChanged += new System.EventHandler(this.chkBranch_CheckedChanged);
            // 
            // txtCode
            // 
            this.txtCode.Enabled = false;
            this.txtCode.Location = new System.Drawing.Point(24, 136);
            this.txtCode.MaxLength = 50;
            this.txtCode.Name = "txtCode";
            this.txtCode.Size = new System.Drawing.Size(160, 20);
            this.txtCode.TabIndex = 3;
            // 
            // chkCode
            // 
            this.chkCode.Location = new System.Drawing.Point(24, 112);
            this.chkCode.Name = "chkCode";
            this.chkCode.Size = new System.Drawing.Size(104, 24);
            this.chkCode.TabIndex = 2;
            this.chkCode.Text = "Container Code";
            this.chkCode.CheckedChanged += new System.EventHandler(this.chkCode_CheckedChanged);
            // 
            // cbxType
            // 
            this.cbxType.BackColor = System.Drawing.SystemColors.Window;
            this.cbxType.DisplayMember = "Name";
            this.cbxType.Enabled = false;
            this.cbxType.LimitToList = true;
            this.cbxType.Location = new System.Drawing.Point(24, 72);
            this.cbxType.Name = "cbxType";
            this.cbxType.Size = new System.Drawing.Size(160, 21);
            this.cbxType.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.DropDownList;
            this.cbxType.TabIndex = 1;
            this.cbxType.ValueMember = "ContainerTypeID";
            this.cbxType.SelectedIndexChanged += new System.EventHandler(this.cbxType_SelectedIndexChanged);
            // 
            // chkType
            // 
            this.chkType.BackColor = System.Drawing.Color.White;
            this.chkType.Location = new System.Drawing.Point(24, 48);
            this.chkType.Name = "chkType";
            this.chkType.Size = new System.Drawing.Size(104, 24);
            this.chkType.TabIndex = 0;
            this.chkType.Text = "Container Type";
            this.chkType.UseVisualStyleBackColor = false;
            this.chkType.CheckedChanged += new System.EventHandler(this.chkType_CheckedChanged);
            // 
            // groupBox1
            // 
            this.groupBox1.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right));
            this.groupBox1.Controls.Add(this.chkActive);
            this.groupBox1.Location = new System.Drawing.Point(8, 8);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(192, 328);
            this.groupBox1.TabIndex = 7;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Search Options";
            // 
            // chkActive
            // 
            this.chkActive.Checked = true;
            this.chkActive.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkActive.Location = new System.Drawing.Point(16, 224);
            this.chkActive.Name = "chkActive";
            this.chkActive.Size = new System.Drawing.Size(104, 24);
            this.chkActive.TabIndex = 0;
            this.chkActive.Text = "Active";
            // 
            // cmNew
            // 
            this.cmNew.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miNewContainer,
            this.miNewBatchContainer});
            // 
            // miNewContainer
            // 
            this.miNewContainer.Index = 0;
            this.miNewContainer.Text = "New Container...";
            this.miNewContainer.Click += new System.EventHandler(this.miNewContainer_Click);
            // 
            // miNewBatchContainer
            // 
            this.miNewBatchContainer.Index = 1;
            this.miNewBatchContainer.Text = "New Batch Container...";
            this.miNewBatchContainer.Click += new System.EventHandler(this.miNewBatchContainer_Click);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            this.imageList1.Images.SetKeyName(1, "");
            this.imageList1.Images.SetKeyName(2, "");
            this.imageList1.Images.SetKeyName(3, "");
            this.imageList1.Images.SetKeyName(4, "");
            this.imageList1.Images.SetKeyName(5, "");
            // 
            // splitter1
            // 
            this.splitter1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.splitter1.Location = new System.Drawing.Point(208, 0);
            this.splitter1.Name = "splitter1";
            this.splitter1.Size = new System.Drawing.Size(3, 518);
            this.splitter1.TabIndex = 3;
            this.splitter1.TabStop = false;
            // 
            // toolBar1
            // 
            this.toolBar1.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
            this.tbNew,
            this.tbEdit,
            this.tbDelete,
            this.tbJournal,
            this.tbPrint,
            this.tbUnload});
            this.toolBar1.ButtonSize = new System.Drawing.Size(50, 36);
            this.toolBar1.DropDownArrows = true;
            this.toolBar1.ImageList = this.imageList1;
            this.toolBar1.Location = new System.Drawing.Point(211, 0);
            this.toolBar1.Name = "toolBar1";
            this.toolBar1.ShowToolTips = true;
            this.toolBar1.Size = new System.Drawing.Size(637, 50);
            this.toolBar1.TabIndex = 4;
            this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
            // 
            // tbNew
            // 
            this.tbNew.DropDownMenu = this.cmNew;
            this.tbNew.ImageIndex = 0;
            this.tbNew.Name = "tbNew";
            this.tbNew.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
            this.tbNew.Text = "New";
            // 
            // tbEdit
            // 
            this.tbEdit.ImageIndex = 1;
            this.tbEdit.Name = "tbEdit";
            this.tbEdit.Text = "Edit";
            // 
            // tbDelete
            // 
            this.tbDelete.ImageIndex = 2;
            this.tbDelete.Name = "tbDelete";
            this.tbDelete.Text = "Delete";
            // 
            // tbJournal
            // 
            this.tbJournal.ImageIndex = 3;
            this.tbJournal.Name = "tbJournal";
            this.tbJournal.Text = "Journal";
            // 
            // tbPrint
            // 
            this.tbPrint.DropDownMenu = this.cmPrint;
            this.tbPrint.ImageIndex = 4;
            this.tbPrint.Name = "tbPrint";
            this.tbPrint.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton;
            this.tbPrint.Text = "Print";
            // 
            // cmPrint
            // 
            this.cmPrint.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.mnuPrintLabel,
            this.mnuPrintReport});
            // 
            // mnuPrintLabel
            // 
            this.mnuPrintLabel.Index = 0;
            this.mnuPrintLabel.Text = "Print Label ...";
            this.mnuPrintLabel.Click += new System.EventHandler(this.mnuPrintLabel_Click);
            // 
            // mnuPrintReport
            // 
            this.mnuPrintReport.Index = 1;
            this.mnuPrintReport.Text = "Print Report ...";
            this.mnuPrintReport.Click += new System.EventHandler(this.mnuPrintReport_Click);
            // 
            // tbUnload
            // 
            this.tbUnload.ImageIndex = 5;
            this.tbUnload.Name = "tbUnload";
            this.tbUnload.Text = "Unload";
            this.tbUnload.ToolTipText = "Unload";
            // 
            // statusBar1
            // 
            this.statusBar1.Location = new System.Drawing.Point(211, 496);
            this.statusBar1.Name = "statusBar1";
            this.statusBar1.Panels.AddRange(new System.Windows.Forms.StatusBarPanel[] {
            this.sbCurrentView,
            this.sbFilter,
            this.sbSort});
            this.statusBar1.ShowPanels = true;
            this.statusBar1.Size = new System.Drawing.Size(637, 22);
            this.statusBar1.TabIndex = 6;
            this.statusBar1.Text = "statusBar1";
            // 
            // sbCurrentView
            // 
            this.sbCurrentView.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring;
            this.sbCurrentView.Name = "sbCurrentView";
            this.sbCurrentView.Text = "Current View : Default";
            this.sbCurrentView.Width = 444;
            // 
            // sbFilter
            // 
            this.sbFilter.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            this.sbFilter.Name = "sbFilter";
            this.sbFilter.Text = "Filter : None";
            this.sbFilter.Width = 76;
            // 
            // sbSort
            // 
            this.sbSort.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents;
            this.sbSort.Name = "sbSort";
            this.sbSort.Text = "Sort : Overridden";
            // 
            // cmContainer
            // 
            this.cmContainer.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miAdd,
            this.miEdit,
            this.miDelete,
            this.miUnloadContainer,
            this.miJournal,
            this.menuItem7,
            this.miPrint,
            this.miReport,
            this.menuItem4,
            this.miSort,
            this.miClearSort,
            this.miChangeView,
            this.miDrillDown});
            this.cmContainer.Popup += new System.EventHandler(this.cmContainer_Popup);
            // 
            // miAdd
            // 
            this.miAdd.Index = 0;
            this.miAdd.Text = "Add Container...";
            this.miAdd.Click += new System.EventHandler(this.miAdd_Click);
            // 
            // miEdit
            // 
            this.miEdit.Index = 1;
            this.miEdit.Text = "Edit Container...";
            this.miEdit.Click += new System.EventHandler(this.miEdit_Click);
            // 
            // miDelete
            // 
            this.miDelete.Index = 2;
            this.miDelete.Text = "Delete Container...";
            this.miDelete.Click += new System.EventHandler(this.miDelete_Click);
            // 
            // miUnloadContainer
            // 
            this.miUnloadContainer.Index = 3;
            this.miUnloadContainer.Text = "Unload Container ...";
            this.miUnloadContainer.Click += new System.EventHandler(this.miUnloadContainer_Click);
            // 
            // miJournal
            // 
            this.miJournal.Index = 4;
            this.miJournal.Text = "View Container Journal...";
            this.miJournal.Click += new System.EventHandler(this.miJournal_Click);
            // 
            // menuItem7
            // 
            this.menuItem7.Index = 5;
            this.menuItem7.Text = "-";
            // 
            // miPrint
            // 
            this.miPrint.Index = 6;
            this.miPrint.Text = "Print Label...";
            this.miPrint.Click += new System.EventHandler(this.miPrint_Click);
            // 
            // miReport
            // 
            this.miReport.Index = 7;
            this.miReport.Text = "Print Report...";
            this.miReport.Click += new System.EventHandler(this.miReport_Click);
            // 
            // menuItem4
            // 
            this.menuItem4.Index = 8;
            this.menuItem4.Text = "-";
            // 
            // miSort
            // 
            this.miSort.Index = 9;
            this.miSort.Text = "Sort...";
            this.miSort.Click += new System.EventHandler(this.miSort_Click);
            // 
            // miClearSort
            // 
            this.miClearSort.Enabled = false;
            this.miClearSort.Index = 10;
            this.miClearSort.Text = "Clear Overridden Sort";
            this.miClearSort.Click += new System.EventHandler(this.miClearSort_Click);
            // 
            // miChangeView
            // 
            this.miChangeView.Index = 11;
            this.miChangeView.Text = "Change Current View...";
            this.miChangeView.Click += new System.EventHandler(this.miChangeView_Click);
            // 
            // miDrillDown
            // 
            this.miDrillDown.Index = 12;
            this.miDrillDown.Text = "Drill Down ...";
            this.miDrillDown.Click += new System.EventHandler(this.miDrillDown_Click);
            // 
            // lstContainer
            // 
            this.lstContainer.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.columnHeader2,
            this.columnHeader4,
            this.columnHeader3,
            this.columnHeader5});
            this.lstContainer.ContextMenu = this.cmContainer;
            this.lstContainer.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lstContainer.FullRowSelect = true;
            this.lstContainer.Location = new System.Drawing.Point(211, 50);
            this.lstContainer.MappingNames = null;
            this.lstContainer.Name = "lstContainer";
            this.lstContainer.Size = new System.Drawing.Size(637, 446);
            this.lstContainer.TabIndex = 7;
            this.lstContainer.UseCompatibleStateImageBehavior = false;
            this.lstContainer.View = System.Windows.Forms.View.Details;
            this.lstContainer.QueryItem += new ZALDETIA.Controls.VirtualListView.VirtualListView.QueryItemHandler(this.lstContainer_QueryItem);
            this.lstContainer.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstContainer_ColumnClick);
            this.lstContainer.DoubleClick += new System.EventHandler(this.lstContainer_DoubleClick);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Container Code";
            this.columnHeader1.Width = 100;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "Container Type";
            this.columnHeader2.Width = 100;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Parent Container";
            this.columnHeader4.Width = 100;
            // 
            // columnHeader3
            // 
            this.columnHeader3.Text = "Branch";
            this.columnHeader3.Width = 100;
            // 
            // columnHeader5
            // 
            this.columnHeader5.Text = "Description";
            this.columnHeader5.Width = 200;
            // 
            // FormMasterContainer
            // 
            this.AcceptButton = this.btnSearch;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(848, 518);
            this.Controls.Add(this.lstContainer);
            this.Controls.Add(this.statusBar1);
            this.Controls.Add(this.toolBar1);
            this.Controls.Add(this.splitter1);
            this.Controls.Add(this.panel1);
            this.Name = "FormMasterContainer";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Master Container";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.sbCurrentView)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbFilter)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.sbSort)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #endregion

        #region Member Variables & Methods

        #region Public Member Method
        #endregion

        #region Private Member Method

        /// <summary>
        /// SetSecurity runs before the combos are filled. The designer leaves both combos disabled,
        /// so at construction PopulateComboSearch loads their items but makes no selection.
        /// </summary>
        private void Initialize()
        {
            SetSecurity();
            PopulateComboSearch();
        }
        /// <summary>
        /// Menu visibility and button state follow the user's rights. m_bEdit and m_bDelete are
        /// applied each time the context menu opens.
        /// </summary>
        private void SetSecurity()
        {
            // Each right is looked up separately. TPContainerAdd decides both tbNew.Enabled and
            // miAdd.Visible. The batch item is hidden rather than disabled when the right is
            // missing.
            this.miNewBatchContainer.Visible = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerCreateBatch");
            this.tbNew.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerAdd");
            this.tbEdit.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerEdit");
            this.tbDelete.Enabled = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerDelete");

            this.miAdd.Visible = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerAdd");
            this.m_bEdit = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerEdit");
            this.m_bDelete = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "TPContainerDelete");
        }
        /// <summary>
        /// Rows carry the ContainerWithQuantity object as their tag. The journal, delete and edit
        /// buttons are enabled only when at least one row exists.
        /// </summary>
        private void PopulateListView(List<ContainerWithQuantity> alContainers)
        {
            lstContainer.BeginUpdate();
            lstContainer.Items.Clear();

            if (alContainers.Count > 0)
            {
                for (int i = 0; i < alContainers.Count; i++)
                {
                    ContainerWithQuantity container = alContainers[i];
                    ListViewItem Item = new ListViewItem(container.ContainerCode);
                    Item.SubItems.Add(container.ContainerTypeName);
                    Item.SubItems.Add(container.ParentContainerCode);
                    Item.SubItems.Add(container.BranchName);
                    Item.SubItems.Add(container.Description);
                    Item.Tag = container;
                    lstContainer.Items.Add(Item);
                }

                lstContainer.EndUpdate();

                this.tbJournal.Enabled = true;
                this.tbDelete.Enabled = true;
                this.tbEdit.Enabled = true;
            }
            else
            {
                this.tbJournal.Enabled = false;
                this.tbDelete.Enabled = false;
                this.tbEdit.Enabled = false;
            }
            lstContainer.EndUpdate();
        }
        /// <summary>
        /// The branch and type lists are reloaded from the database after adds and edits. A
        /// previous branch choice is matched again by BranchID because the reloaded items are new
        /// objects. The type is restored through SelectedItem instead.
        /// </summary>
        private void PopulateComboSearch()
        {
            // Each call replaces both lists completely with fresh objects from the data layer.
            // Clearing the items also resets the selected index to -1.
            BranchList oBrList = m_oDataAccess.GetAllLocation(true);
            cbxBranch.Items.Clear();
            cbxBranch.BeginUpdate();
            for (int i = 0; i < oBrList.Count; i++)
            {
                cbxBranch.Items.Add(oBrList[i]);
            }
            // A previous selection is restored only while the combo is enabled, which means its
            // checkbox is ticked. A disabled combo is left with no selection.
            if (cbxBranch.Items.Count > 0 && cbxBranch.Enabled)
            {
                if (SelectedBranch == null)
                {
                    cbxBranch.SelectedIndex = -1;
                }
                else
                {
                    for (int i = 0; i < cbxBranch.Items.Count; i++)
                    {
                        if (((Branch)cbxBranch.Items[i]).BranchID == SelectedBranch.BranchID)
                        {
                            cbxBranch.SelectedIndex = i;
                            break;
                        }
                    }
                    // Setting SelectedIndex in the loop already fires
                    // cbxBranch_SelectedIndexChanged. This line points SelectedBranch at the
                    // reloaded object. If no reloaded branch has the stored ID, the index stays -1
                    // and SelectedBranch keeps the old object.
                    if (cbxBranch.SelectedIndex >= 0)
                    {
                        SelectedBranch = (Branch)cbxBranch.SelectedItem;
                    }
                }

            }
            cbxBranch.EndUpdate();

            // The container types are reloaded the same way as the branches, replacing every item.
            List<ContainerType> alContainerType = m_oDataAccess.GetAllContainerTypes();
            cbxType.Items.Clear();
            cbxType.BeginUpdate();
            for (int i = 0; i < alContainerType.Count; i++)
            {
                cbxType.Items.Add(alContainerType[i]);
            }
            if (cbxType.Items.Count > 0 && cbxType.Enabled)
            {
                if (SelectedType == null)
                {
                    cbxType.SelectedIndex = -1;
                }
                else
                {
                    cbxType.SelectedItem = SelectedType;
                }
            }
            cbxType.EndUpdate();
        }

        /// <summary>
        /// Checking the box picks the first type, and that fires cbxType_SelectedIndexChanged,
        /// which sets SelectedType. Unchecking clears SelectedType so a reload does not restore it.
        /// </summary>
        private void chkType_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chkType.Checked == true)
            {
                if (cbxType.Items.Count > 0)
                {
                    cbxType.SelectedIndex = 0;
                }
                cbxType.Enabled = true;
            }
            else
            {
                cbxType.Enabled = false;
                cbxType.SelectedIndex = -1;
                SelectedType = null;
            }

            lstContainer.Select();
        }

        /// <summary>
        /// Same rule as the type box. Checking picks the first branch, and unchecking clears
        /// SelectedBranch.
        /// </summary>
        private void chkBranch_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chkBranch.Checked == true)
            {
                if (cbxBranch.Items.Count > 0)
                {
                    cbxBranch.SelectedIndex = 0;
                }
                cbxBranch.Enabled = true;
            }
            else
            {
                cbxBranch.Enabled = false;
                cbxBranch.SelectedIndex = -1;
                SelectedBranch = null;
            }
            lstContainer.Select();
        }

        /// <summary>
        /// Unchecking empties the code box, so ticking it again starts with blank text. GetFilters
        /// also ignores the box while it is unchecked.
        /// </summary>
        private void chkCode_CheckedChanged(object sender, System.EventArgs e)
        {
            if (chkCode.Checked == true)
            {
                txtCode.Enabled = true;
                txtCode.Select();
            }
            else
            {
                txtCode.Enabled = false;
                txtCode.Text = "";
            }
            lstContainer.Select();
        }

        #endregion

        #region Event for Toolbar Buttons

        /// <summary>
        /// e.Button is compared by reference with each designer button. A click on the body of the
        /// New drop-down button calls AddContainer, and its arrow opens cmNew.
        /// </summary>
        private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
        {
            if (e.Button == tbNew)
            {
                AddContainer();
            }

            else if (e.Button == tbEdit)
            {
                // Edit and journal need exactly one selected row. Delete accepts one or more.
                if (lstContainer.SelectedItems.Count == 1)
                {
                    EditContainer();
                }
                else
                {
                    ZALDETIABox.Show("Please choose a container", "Warning", MessageBoxButtons.OK);
                }
            }
            else if (e.Button == tbDelete)
            {
                if (lstContainer.SelectedItems.Count > 0)
                {
                    DeleteContainer();
                }
                else
                    ZALDETIABox.Show("Please choose one or more container(s)", "Warning", MessageBoxButtons.OK);
            }
            else if (e.Button == tbJournal)
            {
                if (lstContainer.SelectedItems.Count == 1)
                {
                    ShowJournal();
                }
                else
                {
                    ZALDETIABox.Show("Please choose a container", "Warning", MessageBoxButtons.OK);
                }
            }
            else if (e.Button == tbPrint)
            {
                // Print forwards to the label path, which also needs exactly one selected row. The
                // report entry in the drop-down menu calls mnuPrintReport_Click.
                mnuPrintLabel_Click(sender, e);
            }
            else if (e.Button == tbUnload)
            {
                this.miUnloadContainer_Click(sender, e);
            }

        }
        /// <summary>
        /// When the dialog returns OK, the list is searched again and the branch and type lists
        /// reloaded. The dialog form is disposed whatever the result.
        /// </summary>
        private void AddContainer()
        {
            FormContainer formContainer = new FormContainer(this.Icon,m_oDataAccess,m_oAppObject,m_oSchedulerConfig);

            if (formContainer.ShowDialog(this) == DialogResult.OK)
            {
                DoSearch();
                PopulateComboSearch();
            }
            formContainer.Dispose();
        }
        /// <summary>
        /// Opens the editor on the container in the first selected row. The branch and type lists
        /// are reloaded even when the dialog is cancelled, but the list is searched again only on
        /// OK.
        /// </summary>
        private void EditContainer()
        {
            FormContainer formContainer = new FormContainer(this.Icon,m_oDataAccess,m_oAppObject,((ContainerViewTag)lstContainer.SelectedItems[0].Tag).ID,m_oSchedulerConfig);

            if (formContainer.ShowDialog(this) == DialogResult.OK)
            {
                DoSearch();
            }
            PopulateComboSearch();
            formContainer.Dispose();
        }
        /// <summary>
        /// The container loaded here is the first selected row. Its code goes into the
        /// single-delete prompt and the bubble-up description, and its parent chain is the one
        /// whose quantities are compared.
        /// </summary>
        private void DeleteContainer()
        {
            // drResult starts as No, so the delete block runs only after an explicit Yes.
            // bAnyDeleted records whether any DeleteContainer call returned true.
            DialogResult drResult = DialogResult.No;
            bool bAnyDeleted = false;
            ContainerWithQuantity container = m_oDataAccess.GetContainer(((ContainerViewTag)lstContainer.SelectedItems[0].Tag).ID, true);

            //check items inside container
            List<ItemContainer> iccParts = m_oDataAccess.GetAllItemsForContainer(container.ContainerID);
            // Deletion is refused while the loaded container still holds items.
            if (iccParts.Count > 0)
            {
                ZALDETIABox.Show("Selected container still contains some items, please unload all items inside first","Information",MessageBoxButtons.OK);
                return;
            }

            if (lstContainer.SelectedItems.Count == 1)
            {
                drResult = ZALDETIABox.Show("Are you sure you want to delete " + container.ContainerCode + "?", "Warning", MessageBoxButtons.YesNo);
            }
            else
            {
                drResult = ZALDETIABox.Show("Are you sure you want to delete " + lstContainer.SelectedItems.Count.ToString() + " containers?", "Warning", MessageBoxButtons.YesNo);
            }

            if (drResult == DialogResult.Yes)
            {
                this.Cursor = Cursors.WaitCursor;

                #region Get Original Container Quantity Before Delete.
                List<ContainerWithQuantity> alBeforeContainerQty = new List<ContainerWithQuantity>();
                List<ContainerWithQuantity> alAfterContainerQty = new List<ContainerWithQuantity>();
                // A parent ID of 0 means there is no parent container. Before and after quantity
                // lists are only read for the parent chain, so BubbleUpContainerTransaction can
                // post the difference up the chain.
                int iSelectedContainerParentID = container.ParentContainerID;

                if (iSelectedContainerParentID != 0)
                {
                    alBeforeContainerQty = m_oDataAccess.GetContainerAndAllParents(iSelectedContainerParentID);
                }
                #endregion
                // Each selected container is handled in turn: its remaining parts are written down
                // to zero, then the container row is deleted.
                for (int i = 0; i < lstContainer.SelectedItems.Count; i++)
                {
                    List<ItemContainer> icItem = m_oDataAccess.GetPartsInContainer(((ContainerViewTag)lstContainer.SelectedItems[i].Tag).ID);
                    for (int temp = 0; temp < icItem.Count; temp++)
                    {
                        ItemContainer ic = new ItemContainer();
                        ic = icItem[temp];
                        double dOldQty = ic.QtyOnHand;
                        // Writes each remaining part's quantity down to zero (old quantity
                        // dOldQty, new 0) as a "Delete container" transaction before the container
                        // row is removed.
                        m_oDataAccess.UpdateItemLocationAndInventoryTransaction(ic.ItemID, ic.LocationID, 0,
                                                                    dOldQty, 0, dOldQty,
                                                                    0, 0, 0, "Delete container",
                                                                    null, null, ic.ContainerID,
                                                                    null, null, null,
                                                                    null, null, null, m_oDataAccess.User.UserID, null,
                                                                    InventoryTransactionDocType.Others,
                                                                    TransactionSources.Scheduler, null);
                    }
                    // The OR keeps the flag true once any delete succeeds. Results false, true,
                    // false leave it true, so the bubble-up below still runs.
                    bAnyDeleted |= m_oDataAccess.DeleteContainer(((ContainerViewTag)lstContainer.SelectedItems[i].Tag).ID);
                }

                if (bAnyDeleted)
                {
                    if (iSelectedContainerParentID != 0)
                    {
                        alAfterContainerQty = m_oDataAccess.GetContainerAndAllParents(iSelectedContainerParentID);
                    }
                    // Runs when at least one DeleteContainer call in the loop succeeded.
                    m_oDataAccess.BubbleUpContainerTransaction(0, "Delete container " + container.ContainerCode, alBeforeContainerQty, alAfterContainerQty);
                }
                // The search runs after every confirmed delete, even when nothing was deleted. The
                // cursor is reset as soon as the search thread starts, not when it finishes.
                DoSearch();
                this.Cursor = Cursors.Default;
            }
        }
        /// <summary>
        /// The journal form is disposed right after its modal dialog closes.
        /// </summary>
        private void ShowJournal()
        {
            FormContainerJournal formViewContainerJournal;
            formViewContainerJournal = new FormContainerJournal(((ContainerViewTag)lstContainer.SelectedItems[0].Tag).ID, m_oDataAccess);
            formViewContainerJournal.ShowDialog(this);
            formViewContainerJournal.Hide();
            formViewContainerJournal.Dispose();
        }

        #region Context Menu - New Container
        /// <summary>
        /// Same flow as AddContainer, except that the using block disposes the dialog.
        /// </summary>
        private void miNewContainer_Click(object sender, System.EventArgs e)
        {
            using (FormContainer formContainer = new FormContainer(this.Icon, m_oDataAccess, m_oAppObject, m_oSchedulerConfig))
            {
                if (formContainer.ShowDialog(this) == DialogResult.OK)
                {
                    DoSearch();
                    PopulateComboSearch();
                }
            }
        }
        #endregion

        #region Context Menu - New Batch Container
        /// <summary>
        /// On OK the list is searched again and the combos reloaded, so new containers appear at
        /// once.
        /// </summary>
        private void miNewBatchContainer_Click(object sender, System.EventArgs e)
        {
            using (FormCreateBatch frmCreateBatch = new FormCreateBatch(m_oDataAccess, m_oAppObject, m_oSchedulerConfig))
            {
                if (frmCreateBatch.ShowDialog(this) == DialogResult.OK)
                {
                    DoSearch();
                    PopulateComboSearch();
                }
            }
        }
        #endregion

        private void cbxType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // An index of -1 (cleared) leaves SelectedType as it was. The checkbox handler clears
            // it explicitly.
            if (cbxType.SelectedIndex >= 0)
            {
                SelectedType = (ContainerType)cbxType.SelectedItem;
            }
            lstContainer.Select();
        }

        /// <summary>
        /// As with the type combo, a cleared index (-1) leaves SelectedBranch unchanged, and
        /// chkBranch_CheckedChanged clears it.
        /// </summary>
        private void cbxBranch_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            if (cbxBranch.SelectedIndex >= 0)
            {
                SelectedBranch = (Branch)cbxBranch.SelectedItem;
            }
            lstContainer.Select();
        }

        /// <summary>
        /// btnSearch is the form's AcceptButton, so pressing Enter on the form runs this search as
        /// well.
        /// </summary>
        private void btnSearch_Click(object sender, System.EventArgs e)
        {
            DoSearch();
        }
        /// <summary>
        /// Each search aborts any search still running, then starts a fresh background thread. The
        /// filters are read here on the UI thread, before the thread starts, because the worker
        /// reads m_oCurrentFilters and must not touch the controls itself.
        /// </summary>
        private void DoSearch()
        {
            if (this.m_oThread != null)
            {
                //----- terminate the previous searching
                if (this.m_oThread.IsAlive)
                    this.m_oThread.Abort();
            }

            m_oThread = new System.Threading.Thread(new ThreadStart(DoRefreshSearch));
            // Below-normal priority lets the UI thread be scheduled ahead of the query.
            m_oThread.Priority = ThreadPriority.BelowNormal;

            // The "Searching..." placeholder must go in before the thread starts, so it can't
            // overwrite rows the worker has already bound.
            StartSearching();

            m_oCurrentFilters = GetFilters();

            m_oThread.Start();
        }

        /// <summary>
        /// ViewItems is emptied here as well. Any row the virtual list asks for before PopulateView
        /// finishes is then past the end, and lstContainer_QueryItem returns its placeholder.
        /// </summary>
        private void StartSearching()
        {
            this.lstContainer.BeginUpdate();
            this.lstContainer.Items.Clear();
            m_oView.ViewItems.Clear();
            ListViewItem item = new ListViewItem("Searching...");
            this.lstContainer.Items.Add(item);
            this.lstContainer.EndUpdate();
        }

        /// <summary>
        /// Runs on the background search thread. Only the query runs here; LoadPreferences and
        /// PopulateView are invoked on the UI thread.
        /// </summary>
        private void DoRefreshSearch()
        {
            // Sets a default view if m_oView is null, so the query below always has a view to
            // read.
            if (m_oView == null)
            {
                m_oView = ContainerView.GenerateDefaultView();
            }

            // Invoke blocks the worker until LoadPreferences has finished on the UI thread. Any
            // view it restores from the file is therefore in place before the query is built.
            this.Invoke(new BindDataDelegate(LoadPreferences));
            // The query runs on the worker with the view left by LoadPreferences and the filters
            // copied by DoSearch.
            DataTable dtView = m_oDataAccess.GetContainerView(m_oView, m_oCurrentFilters);
            // The anonymous delegate captures dtView. Invoke waits until PopulateView has filled
            // the view items and rebound the list.
            this.Invoke(new BindDataDelegate(delegate { PopulateView(dtView); }));
        }
        /// <summary>
        /// Builds one ViewItem per row, with values in the same order as m_oView.Fields.
        /// lstContainer_QueryItem relies on that order to map each value to its column.
        /// </summary>
        private void PopulateView(DataTable DT)
        {
            // For fields Code, Parent and Description and a row with ContainerCode "C1", a null
            // ParentContainerCode and Description "x", the item gets "C1", "None" and "x". A
            // matched field whose column is null keeps "NOT FOUND", except the parent field. A
            // field whose type is not TextField also keeps "NOT FOUND".
            m_oView.ViewItems.Clear();

            foreach (DataRow dr in DT.Rows)
            {
                ViewItem item = new ViewItem();

                //--- This is to avoid the col(i) looping why the field is not found in the table
                string sBackEndName = string.Empty;

                for (int i = 0; i < m_oView.Fields.Count; i++)
                {
                    string sData = string.Empty;
                    // A field whose backend name matches none of the cases below shows "NOT FOUND"
                    // rather than failing.
                    sData = "NOT FOUND";

                    ViewField vf = m_oView.Fields[i];
                    sBackEndName = vf.BackendName;
                    if (vf.FieldType == ViewFieldType.TextField)
                    {
                        // Backend names are compared in lower case, so their casing does not
                        // matter. Some fields read a column under another name: "branch" reads
                        // LocationName and "containertype" reads Name.
                        if (sBackEndName.ToLower() == "containercode")
                        {
                            if (dr["ContainerCode"] != DBNull.Value)
                            {
                                sData = dr["ContainerCode"].ToString();
                            }
                        }
                        else if (sBackEndName.ToLower() == "branch")
                        {
                            if (dr["LocationName"] != DBNull.Value)
                            {
                                sData = dr["LocationName"].ToString();
                            }
                        }
                        else if (sBackEndName.ToLower() == "description")
                        {
                            if (dr["Description"] != DBNull.Value)
                            {
                                sData = dr["Description"].ToString();
                            }
                        }
                        else if (sBackEndName.ToLower() == "isactive")
                        {
                            if (dr["IsActive"] != DBNull.Value)
                            {
                                // Boolean.ToString shows the flag as "True" or "False".
                                sData = Convert.ToBoolean(dr["IsActive"]).ToString();
                            }
                        }
                        else if (sBackEndName.ToLower() == "datecreated")
                        {
                            if (dr["DateCreated"] != DBNull.Value)
                            {
                                // The date is formatted with the current culture's default date
                                // and time pattern.
                                sData = Convert.ToDateTime(dr["DateCreated"]).ToString();
                            }
                        }
                        else if (sBackEndName.ToLower() == "parentcontainer")
                        {
                            if (dr["ParentContainerCode"] != DBNull.Value)
                            {
                                sData = dr["ParentContainerCode"].ToString();
                            }
                            else
                            {
                                // A container with no parent shows "None" instead of an empty
                                // cell.
                                sData = "None";
                            }
                        }
                        else if (sBackEndName.ToLower() == "containertype")
                        {
                            if (dr["Name"] != DBNull.Value)
                            {
                                sData = dr["Name"].ToString();
                            }
                        }
                    }
                    ViewValue value = new ViewValue();
                    value.Value = sData;
                    item.Fields.Add(value);
                }

                // Every row must carry a ContainerID, because Convert.ToInt32 throws on DBNull.
                ContainerViewTag viewTag = new ContainerViewTag();
                // The ID in the tag is what edit, delete, journal, print and drill-down read back
                // from the selected rows.
                viewTag.ID = Convert.ToInt32(dr["ContainerID"]);

                item.Tag = viewTag;

                m_oView.ViewItems.Add(item);
            }
            // The sorter list is rebuilt after each search because the view, and so its fields,
            // may have changed.
            InitializeSorterObjects();
            // The parameterless ViewUpdate clears the sort columns, so every search comes back in
            // the view's default sort and drops any sort set from a column click or the Sort
            // dialog.
            ViewUpdate();
        }
        /// <summary>
        /// Builds one filter per ticked option that has a value. The active filter is added every
        /// time. The local name only looks like a field name; a new list is returned on each call.
        /// </summary>
        private FilterList GetFilters()
        {
            FilterList m_oFilters = new FilterList();
            Filter filter;

            // Leading and trailing spaces are trimmed first, so "  AB1 " filters on "AB1". A
            // ticked box with only spaces adds no code filter.
            if (this.chkCode.Checked && this.txtCode.Text.Trim() != "")
            {
                filter = new Filter();
                filter.Type = FilterType.ContainerCode;
                // Container code is the only free-text filter, and it is passed through SQLHelper
                // before it goes to the data layer.
                filter.Value = SQLHelper.MakeSQLStatementSafeQuotesAllowed(txtCode.Text.Trim());
                m_oFilters.Add(filter);
            }
            // A ticked type or branch box with no selected item adds no filter. Filter.Value holds
            // the numeric ID for these and a string for the code and active filters.
            if (chkType.Checked && cbxType.SelectedItem != null)
            {
                filter = new Filter();
                filter.Type = FilterType.ContainerType;
                filter.Value = ((ContainerType)cbxType.SelectedItem).ContainerTypeID;
                m_oFilters.Add(filter);
            }
            if (chkBranch.Checked && cbxBranch.SelectedItem != null)
            {
                filter = new Filter();
                filter.Type = FilterType.ContainerBranch;
                filter.Value = ((Branch)cbxBranch.SelectedItem).BranchID;
                m_oFilters.Add(filter);
            }
            // An active filter is always sent. Checked asks for "1" (active only) and unchecked
            // asks for "0" (inactive only), so active and inactive containers are never listed
            // together.
            if (chkActive.Checked)
            {
                filter = new Filter();
                filter.Type = FilterType.ContainerIsActive;
                filter.Value = "1";
                m_oFilters.Add(filter);
            }
            else
            {
                filter = new Filter();
                filter.Type = FilterType.ContainerIsActive;
                filter.Value = "0";
                m_oFilters.Add(filter);
            }

            return m_oFilters;


        }

        /// <summary>
        /// Returns true only when every selected container has the same Internal value. With
        /// nothing selected it returns false. miReport_Click picks one report type for the whole
        /// selection, so mixed selections are blocked in the popup.
        /// </summary>
        private Boolean CheckInternalExternalContainer()
        {
            // Loads every selected container from the data layer each time the context menu opens,
            // one call per row.
            List<ZALDETIA.InventoryManager.Container> lSelectedContainers = new List<ZALDETIA.InventoryManager.Container>();
            for (int i = 0; i < lstContainer.SelectedItems.Count; i++)
            {
                lSelectedContainers.Add((ZALDETIA.InventoryManager.Container)m_oDataAccess.GetContainer(((ContainerViewTag)lstContainer.SelectedItems[i].Tag).ID));
            }

            if (lSelectedContainers.Count > 0)
            {
                // Compares each container's Internal flag with the first one. Flags true, true,
                // false give false, and the report item is disabled.
                return !lSelectedContainers.Any(x => x.Internal != lSelectedContainers[0].Internal);
            }
            return false;
        }
        private void cmContainer_Popup(object sender, System.EventArgs e)
        {
            // With rows selected, every row action is shown and edit and delete follow the stored
            // rights. Add, Sort, Clear Sort and Change View are not touched here, so they keep the
            // state set by SetSecurity and RefreshStatusBar.
            if (lstContainer.SelectedItems.Count > 0)
            {
                miDrillDown.Visible = true;
                // Drill-down opens one container, so it is disabled when more than one row is
                // selected.
                miDrillDown.Enabled = (lstContainer.SelectedItems.Count > 1) ? false : true;

                miEdit.Visible = m_bEdit;
                miDelete.Visible = m_bDelete;
                miJournal.Visible = true;
                menuItem7.Visible = true;
                miPrint.Visible = true;
                miReport.Visible = true;

                // The report item stays visible for mixed selections but is disabled, and its text
                // explains why.
                miReport.Enabled = CheckInternalExternalContainer();
                if (!miReport.Enabled)
                {
                    miReport.Text = "Print Report...(Can't print different container type)";
                }
                else
                {
                    miReport.Text = "Print Report...";
                }
            }
            else
            {
                // With no selection, the row actions and the separator before Print are hidden.
                miEdit.Visible = false;
                miDelete.Visible = false;
                miJournal.Visible = false;
                menuItem7.Visible = false;
                miPrint.Visible = false;
                miReport.Visible = false;
                miDrillDown.Visible = false;
            }
        }
        private void miAdd_Click(object sender, System.EventArgs e)
        {
            AddContainer();
        }
        private void miEdit_Click(object sender, System.EventArgs e)
        {
            EditContainer();
        }
        private void miDelete_Click(object sender, System.EventArgs e)
        {
            DeleteContainer();
        }
        private void miJournal_Click(object sender, System.EventArgs e)
        {
            ShowJournal();
        }
        /// <summary>
        /// A view the user picks here is flagged as manual, so the next search's LoadPreferences
        /// does not swap it back. The choice is then saved.
        /// </summary>
        private void miChangeView_Click(object sender, System.EventArgs e)
        {
            // Without MPDoNotExcludeDataViews the exclude flag passed is true, which limits the
            // list of Container views the dialog offers.
            bool bCanSelectOtherUserViews = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPDoNotExcludeDataViews");
            FormChangeView fcv = new FormChangeView(m_oDataAccess.GetAllViewsForSpecificViewTypeWithUserFiltering(ViewTypes.Container, m_oAppObject.User, !bCanSelectOtherUserViews), ViewTypes.Container);

            fcv.Text = "Change View";
            fcv.SelectedView = m_oView;
            fcv.ShowDialog(this);
            if (fcv.DialogResult == DialogResult.OK)
            {
                m_oView = fcv.SelectedView;
                UpdateUI();
                // The flag is set before the search starts. The worker's LoadPreferences call then
                // sees it and keeps this view instead of reloading the file.
                m_bManuallyChangedView = true;
                DoSearch();

                SavePreferences();
            }
        }

        /// <summary>
        /// One column per view field, in field order, with the field's name and width. Row values
        /// are built in the same order, so both must come from the same view.
        /// </summary>
        private void SetColumnListView()
        {
            //----- clear first
            lstContainer.Columns.Clear();

            ColumnHeader[] columns = new ColumnHeader[m_oView.Fields.Count];

            for (int i = 0; i < m_oView.Fields.Count; i++)
            {
                ViewField vfData = m_oView.Fields[i];
                ColumnHeader col = new ColumnHeader();
                col.Text = vfData.Name;
                col.Width = vfData.ColumnWidth;
                columns[i] = col;
            }

            lstContainer.Columns.AddRange(columns);
        }

        /// <summary>
        /// When called from another thread, it re-invokes itself on the UI thread and waits. The
        /// status bar is refreshed before the columns are rebuilt.
        /// </summary>
        private void UpdateUI()
        {
            if (this.InvokeRequired)
            {
                UpdateStatusBar LB = new UpdateStatusBar(this.UpdateUI);
                this.Invoke(LB);
            }
            else
            {

                RefreshStatusBar();
                SetColumnListView();
            }
        }
        /// <summary>
        /// Builds all three status bar panels from the current view. It must run on the UI thread,
        /// and BindData and UpdateUI both ensure that.
        /// </summary>
        private void RefreshStatusBar()
        {
            // Writes the view name, then the sort panel, then the filter panel, using only m_oView
            // and its fields.
            sbCurrentView.Text = "Current View : " + m_oView.Name;
            string sSortFields = string.Empty;
            bool bOverrideDefault = false;
            // m_oView must be a BaseView, because this cast throws for any other IView.
            BaseView baseView = (BaseView)m_oView;
            // Any sort column present means the default sort is overridden, and Clear Sort becomes
            // available. For fields F0, F1 and F2 with sorts on 2 then 0, the panel reads "Sort
            // [overridden] :" then the ToString text of F2 and F0, joined by a comma.
            if (baseView.ViewSortFields.Count > 0)
            {
                bOverrideDefault = true;
                miClearSort.Enabled = true;
                foreach (IComparer iComp in baseView.ViewSortFields)
                {
                    if (iComp is SortByViewColumn)
                    {
                        // A sort column index past the last field is skipped, because a saved sort
                        // can point at a field the current view no longer has.
                        if (((SortByViewColumn)iComp).SortField <= m_oView.Fields.Count - 1)
                        {
                            if (sSortFields != string.Empty)
                            {
                                sSortFields += ", " + m_oView.Fields[((SortByViewColumn)iComp).SortField].ToString();
                            }
                            else
                            {
                                sSortFields += m_oView.Fields[((SortByViewColumn)iComp).SortField].ToString();
                            }
                        }

                    }
                    else
                    {
                        // Any comparer that is not SortByViewColumn is cast to
                        // SortByViewColumnDesc. The same out-of-range check applies.
                        if (((SortByViewColumnDesc)iComp).SortField <= m_oView.Fields.Count - 1)
                        {
                            if (sSortFields != string.Empty)
                            {
                                sSortFields += ", " + m_oView.Fields[((SortByViewColumnDesc)iComp).SortField].ToString();
                            }
                            else
                            {
                                sSortFields += m_oView.Fields[((SortByViewColumnDesc)iComp).SortField].ToString();
                            }
                        }
                    }
                }
            }
            else
            {
                this.miClearSort.Enabled = false;
                // The default sort lists fields in DefaultSortIndex order. Fields with index 2 and
                // 0, named A and B, are shown as "B, A". Fields with a negative index are not part
                // of the default sort.
                if (baseView.DefaultSortFields.Count > 0)
                {
                    // The names and their DefaultSortIndex values are kept in two parallel arrays,
                    // filled in field order.
                    string[] sName = new string[baseView.DefaultSortFields.Count];
                    int[] iSequence = new int[baseView.DefaultSortFields.Count];
                    int iCount = 0;
                    foreach (ViewField vf in m_oView.Fields)
                    {
                        if (vf.DefaultSortIndex >= 0)
                        {
                            iSequence[iCount] = vf.DefaultSortIndex;
                            sName[iCount] = vf.Name;
                            iCount++;
                        }
                    }

                    //using bubble sort
                    for (int i = iSequence.Length - 1; i > 0; i--)
                    {
                        string sTemp = "";
                        int iTemp = 0;
                        // Each swap moves the index and its name together, so they stay paired.
                        // Indexes 2, 0, 1 with names A, B, C end as 0, 1, 2 and B, C, A.
                        for (int j = 0; j < i; j++)
                        {
                            if (iSequence[j] > iSequence[j + 1])
                            {
                                iTemp = iSequence[j + 1];
                                iSequence[j + 1] = iSequence[j];
                                iSequence[j] = iTemp;

                                sTemp = sName[j + 1];
                                sName[j + 1] = sName[j];
                                sName[j] = sTemp;
                            }
                        }
                    }

                    // The names are joined in ascending index order. That example shows "Sort : B,
                    // C, A".
                    for (int i = 0; i < sName.Length; i++)
                    {
                        if (sSortFields != string.Empty)
                        {
                            sSortFields += ", " + sName[i];
                        }
                        else
                        {
                            sSortFields += sName[i];
                        }
                    }
                }
                else
                {
                    sSortFields = "None";
                }

            }
            // sSortFields is always non-empty by this point ("None" at least), so the sort panel
            // is always rewritten.
            if (sSortFields != string.Empty)
            {
                if (bOverrideDefault)
                {
                    sbSort.Text = "Sort [overridden] : " + sSortFields;
                }
                else
                {
                    sbSort.Text = "Sort : " + sSortFields;
                }
            }

            // Fields with filters are joined with their operand in upper case. Two filtered fields
            // Code and Branch with operand And give "(Code x ) AND (Branch y )".
            string sFilter = string.Empty;
            foreach (ViewField vfField in m_oView.Fields)
            {
                if (vfField.Filters.Count > 0)
                {
                    if (sFilter.Length > 0)
                    {
                        sFilter += " " + vfField.FilterOperand.ToString().ToUpper() + " ";
                    }
                    sFilter += "(" + vfField.Name + " ";
                    foreach (string sParameter in vfField.Filters)
                    {
                        sFilter += sParameter.Trim() + " ";
                    }
                    sFilter += ")";
                }
            }


            if (sFilter != string.Empty)
            {
                sbFilter.Text = "Filter : " + sFilter;
            }
            else
            {
                sbFilter.Text = "Filter : None";
            }
        }

        /// <summary>
        /// FormSort gets the current view's sorter list and an empty starting selection.
        /// </summary>
        private void miSort_Click(object sender, System.EventArgs e)
        {
            FormSort formSort = new FormSort(alSorterObjects, new ArrayList());
            formSort.ShowDialog();

            if (formSort.DialogResult == DialogResult.OK)
            {
                // The dialog's ResultSet replaces all current sort columns. Cancelling leaves the
                // sort as it was.
                ViewUpdate(formSort.ResultSet);
            }

        }
        /// <summary>
        /// Clicking the same column again flips the direction. Clicking a new column always starts
        /// ascending. Any sort set through the Sort dialog is replaced by this single column.
        /// </summary>
        private void lstContainer_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            System.Collections.ArrayList alSortColumns = new System.Collections.ArrayList();

            // ASC - DESC sorting
            if (m_iLastColumnClicked == e.Column)
            {
                // Clicking column 3 twice gives ascending then descending. Clicking column 1 after
                // that starts ascending again.
                m_bAscending = !m_bAscending;
            }
            else
            {
                m_bAscending = true;
            }
            m_iLastColumnClicked = e.Column;

            // The direction and the column decide the comparer. Only this one comparer is passed
            // on, so earlier sort columns are dropped.
            m_oView.ClearSortColumns();
            IComparer iComp = m_oView.GetFieldIComparer(e.Column, m_bAscending);
            alSortColumns.Add(iComp);
            ViewUpdate(alSortColumns);
        }

        #region Sorting Mechanism
        /// <summary>
        /// An empty sort list returns the view to its default sort. LoadPreferences and
        /// PopulateView both use this.
        /// </summary>
        public void ViewUpdate()
        {
            ViewUpdate(new ArrayList());
        }
        /// <summary>
        /// Every sort change, including the one made on each search, is written to the preference
        /// file.
        /// </summary>
        public void ViewUpdate(ArrayList sortColumns)
        {
            // Clearing before adding keeps only the new list's columns. BindData can be reached
            // from any thread because it marshals itself.
            m_oView.ClearSortColumns();
            m_oView.AddSortColumns(sortColumns);
            BindData();
            SavePreferences();
        }
        /// <summary>
        /// Re-invokes itself through Invoke when called off the UI thread, so the list and the
        /// status bar are always changed on the UI thread.
        /// </summary>
        public void BindData()
        {
            if (this.InvokeRequired)
            {
                BindDataDelegate LB = new BindDataDelegate(this.BindData);
                this.Invoke(LB);
            }
            else
            {
                this.lstContainer.Items.Clear();
                // The virtual list holds no rows of its own. Setting the count makes it call
                // lstContainer_QueryItem for each visible index.
                this.lstContainer.SetItemCount(m_oView.ViewItems.Count);
                RefreshStatusBar();
            }
        }
        #endregion

        /// <summary>
        /// Same as the parameterless ViewUpdate. RefreshStatusBar enables this item only while a
        /// sort override exists.
        /// </summary>
        private void miClearSort_Click(object sender, System.EventArgs e)
        {
            ViewUpdate(new ArrayList());
        }
        #region Preference
        /// <summary>
        /// A double-click opens the editor for the first selected row.
        /// </summary>
        private void lstContainer_DoubleClick(object sender, System.EventArgs e)
        {
            EditContainer();
        }
        /// <summary>
        /// m_bManuallyChangedView stops the preference file from replacing a view the user picked
        /// in this session. LoadPreferences runs again on every search.
        /// </summary>
        private void LoadPreferences()
        {
            //--- in case user has not changed to other view, load user preference file
            if (!File.Exists(m_sPreferenceFile))
            {
                // With no file and no manual change, the default view is used. After a manual
                // change the current view stays. Both paths reach ViewUpdate below, and that
                // writes the file, so the next search finds it.
                if (!m_bManuallyChangedView)
                {
                    LoadDefaultPreferences();
                }
            }
            else
            {
                //-- if the view has already been changed by the user, do not disturb it.
                if (!m_bManuallyChangedView)
                {
                    XmlTextReader textReader = null;
                    try
                    {
                        textReader = new XmlTextReader(m_sPreferenceFile);
                        // With no resolver, the preference XML cannot pull in external entities or
                        // DTDs.
                        textReader.XmlResolver = null;
                        XmlDocument doc = new XmlDocument();

                        doc.Load(textReader);

                        // The file is expected to hold a root element with a "view" child that
                        // contains "id" and "name". With no "view" node, the current view is kept.
                        // A missing "id" or "name" throws and reaches the catch below.
                        XmlNode node = doc.DocumentElement.SelectSingleNode("view");

                        if (node != null)
                        {
                            // Only the stored view name is used to restore the view. The id is
                            // read but not applied.
                            string sID = node.SelectSingleNode("id").InnerText;
                            string sName = node.SelectSingleNode("name").InnerText;

                            SetViewByName(sName);
                        }

                        textReader.Close();
                    }
                    catch (Exception ex)
                    {
                        // Any failure while reading, such as malformed XML or a missing element,
                        // is written to the console, and the default view is used instead.
                        Console.WriteLine(ex.Message);
                        LoadDefaultPreferences();
                    }
                    finally
                    {
                        if (textReader != null)
                            textReader.Close();
                    }
                }
            }
            // Runs whichever branch was taken, so the view is rebound with its default sort and
            // saved again.
            ViewUpdate();
        }
        /// <summary>
        /// Replaces m_oView with a newly generated default view. Columns and status bar are not
        /// refreshed here.
        /// </summary>
        private void LoadDefaultPreferences()
        {
            m_oView = ContainerView.GenerateDefaultView();
        }
        /// <summary>
        /// The file is marked Hidden after writing. Opening a hidden file for create on Windows
        /// throws, so the old file is deleted first. Failures are only logged to the console.
        /// </summary>
        private void SavePreferences()
        {
            try
            {
                if (File.Exists(m_sPreferenceFile))
                {
                    File.Delete(m_sPreferenceFile);
                }

                // UTF8Encoding(false) writes the file without a byte order mark.
                XmlTextWriter textWriter = new XmlTextWriter(m_sPreferenceFile, new System.Text.UTF8Encoding(false));
                textWriter.Formatting = Formatting.Indented;

                textWriter.WriteStartDocument();
                // The element names written here (view, id, name) must stay in step with the ones
                // LoadPreferences reads. The root element name itself is not checked when reading.
                textWriter.WriteStartElement("MasterControlManufacturingPreferences");
                textWriter.WriteStartElement("view");

                textWriter.WriteElementString("id", m_oView.ID.ToString());
                textWriter.WriteElementString("name", m_oView.Name);

                textWriter.WriteEndElement();       //---- close view
                textWriter.WriteEndElement();       //--- close preferences
                textWriter.WriteEndDocument();

                textWriter.Close();

                File.SetAttributes(m_sPreferenceFile, FileAttributes.Hidden);
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.Message);
            }
        }
        /// <summary>
        /// Starts from the default view and replaces it only with a view of type Container. A
        /// user-owned view also requires the MPDoNotExcludeDataViews right. Otherwise the default
        /// view stays.
        /// </summary>
        private void SetViewByName(string ViewName)
        {
            //----- Remove all fields
            m_oView = ContainerView.GenerateDefaultView();
            //--- Use default for the default view
            if (ViewName != "Default")
            {
                // A stored name of "Default" never reaches the database and keeps the generated
                // default view. Any other name is looked up and must pass the type and ownership
                // checks below.
                bool bCanSelectOtherUserViews = BaseDataAccess.GetUserSecurity(m_oAppObject.User, "MPDoNotExcludeDataViews");
                // A null result, a view of another type, or a user view when the right is missing
                // all leave the default view in place.
                IView view = m_oDataAccess.GetViewByName(ViewName);
                if (view != null)
                {
                    if (view.ViewType != ViewTypes.Container || (!bCanSelectOtherUserViews && view.DataType == ViewDataType.User))
                    {
                        view = null;
                    }
                }
                if (view != null)
                {
                    m_oView = view;
                }
            }
            // The status bar and columns are updated at once, because the columns must match the
            // fields before data is bound.
            UpdateUI();
        }
        #endregion

        #region print
        /// <summary>
        /// Serialises every selected container with its items into one XML temp file named with a
        /// GUID in the assembly folder. The report chooser reads the file, and it is deleted once
        /// the chooser dialog closes.
        /// </summary>
        private void btnPrintLabels_Click(object sender, System.EventArgs e)
        {
            // Nothing happens when no row is selected. The XML is one root element with each
            // container's serialised fragment added in selection order.
            if (lstContainer.SelectedItems.Count > 0)
            {
                //----- Print Label
                string containerxml = "<Containers>";
                using (ViewPerformanceTimer vt = new ViewPerformanceTimer("btnPrintLabels_click", "Finished creating report Xml for container"))
                {
                    for (int i = 0; i < lstContainer.SelectedItems.Count; i++)
                    {
                        ContainerWithQuantity container = m_oDataAccess.GetContainer(((ContainerViewTag)lstContainer.SelectedItems[i].Tag).ID, true);
                        // Each fragment includes the items currently in that container, loaded
                        // again from the data layer.
                        containerxml += container.GetSerialization(m_oDataAccess.GetAllItemsForContainer(container.ContainerID), true);
                    }
                    containerxml += "</Containers>";
                }


                string sAssemblyPath = (typeof(FormMasterContainer)).Assembly.Location;
                sAssemblyPath = sAssemblyPath.Substring(0, sAssemblyPath.LastIndexOf(Path.DirectorySeparatorChar));

                // A new GUID names each temp file, so concurrent prints from the same folder do
                // not share a file.
                string sTempFileName = sAssemblyPath + Path.DirectorySeparatorChar + System.Guid.NewGuid().ToString() + ".xml";

                //write the xml to a temp doc
                using (StreamWriter sw = new StreamWriter(sTempFileName, false))
                {
                    sw.Write(containerxml);
                    sw.Flush();
                    sw.Close();
                }

                //create blank associatedfixedreports list ... not used
                ArrayList associatedfixedreports = new ArrayList();

                //create a user object needed to print a report
                clsUser oUser = GetUserOrCreateNewUserWithNameAndMachineID();

                //get the relevant reports
                ArrayList reports = m_oDataAccess.GetReports(SchedulerNET.SchedulerActiveReportTypes.ManageContainerStickers, oUser);
                //create the report object
                TransactionControl.Reporting r = new TransactionControl.Reporting(m_oDataAccess, sTempFileName, oUser);

                // The chooser's print and view events are served by the Reporting object, which
                // reads the temp file. ShowDialog blocks until the chooser closes.
                using (ReportChooser rc = new ReportChooser(reports))
                {
                    rc.PrintReports += new ReportChooser.OnPrintReportsHandler(r.PrintReports);
                    rc.ViewReport += new ReportChooser.OnViewReportHandler(r.ViewReport);
                    rc.ShowDialog(this);
                }

                // Deleted only after the chooser has closed, because the Reporting object reads
                // the file while the dialog is open.
                System.IO.File.Delete(sTempFileName);

            }
        }

        /// <summary>
        /// Prefers the application user when it has both a name and a machine ID, then the session
        /// user. If neither is complete, a new user is built from whichever name and machine ID
        /// exist, app first. Returns null when neither object has either value.
        /// </summary>
        private clsUser GetUserOrCreateNewUserWithNameAndMachineID()
        {
            // An app user with a name but a null MachineID, and a session user with both, returns
            // the session user. An app user with only a name and a session user with only a
            // machine ID give a new user that takes its name from the app and its machine ID from
            // the session.
            clsUser oUser = null;

            bool appUserNameExists = m_oAppObject != null && m_oAppObject.User != null && !String.IsNullOrWhiteSpace(m_oAppObject.User.UserName);
            bool appUserMachineIDExists = m_oAppObject != null && m_oAppObject.User != null && m_oAppObject.User.MachineID != null;

            bool sessionUserNameExists = m_oDataAccess != null && m_oDataAccess.User != null && !String.IsNullOrWhiteSpace(m_oDataAccess.User.UserName);
            bool sessionUserMachineIDExists = m_oDataAccess != null && m_oDataAccess.User != null && m_oDataAccess.User.MachineID != null;

            //take the update if theyre both correct
            if (appUserNameExists && appUserMachineIDExists)
            {
                oUser = m_oAppObject.User;
            }
            else if (sessionUserNameExists && sessionUserMachineIDExists)
            {
                oUser = m_oDataAccess.User;
            }
            //else just get whichever is correct and go for it
            else if (appUserNameExists || appUserMachineIDExists || sessionUserNameExists || sessionUserMachineIDExists)
            {
                oUser = new clsUser();
                // The name is taken from the application user first and from the session user
                // second. The machine ID below follows the same order.
                if (appUserNameExists)
                {
                    oUser.UserName = m_oAppObject.User.UserName;
                }
                else if (sessionUserNameExists)
                {
                    oUser.UserName = m_oDataAccess.User.UserName;
                }

                if (appUserMachineIDExists)
                {
                    oUser.MachineID = m_oAppObject.User.MachineID;
                }
                else if (sessionUserMachineIDExists)
                {
                    oUser.MachineID = m_oDataAccess.User.MachineID;
                }
            }

            return oUser;
        }

        /// <summary>
        /// The context menu path skips the single-row check, so labels print for every selected
        /// container.
        /// </summary>
        private void miPrint_Click(object sender, System.EventArgs e)
        {
            btnPrintLabels_Click(sender, e);
        }

        #endregion

        #region Virtual List View

        /// <summary>
        /// Rows are produced on demand from m_oView.ViewItems. An index past the current items (for
        /// example while a search is rebinding) or any error while reading values yields a
        /// "Searching..." placeholder row.
        /// </summary>
        private void lstContainer_QueryItem(int idx, out ListViewItem item)
        {
            // With no view, item stays null and the list gets no row.
            item = null;

            if (this.m_oView == null) return;

            ListViewItem ret = new ListViewItem("Searching...");
            try
            {
                if (idx < m_oView.ViewItems.Count)
                {
                    IViewItem viewItem = m_oView.ViewItems[idx];
                    // The view item's tag is the ContainerViewTag set in PopulateView. The
                    // selected-row handlers read the container ID back from it.
                    ret.Tag = viewItem.Tag;

                    // Field 0 becomes the item text and the rest become subitems, matching the
                    // column order set in SetColumnListView.
                    IViewValue value = viewItem.Fields[0];
                    ret.Text = value.Value;

                    for (int i = 1; i < viewItem.Fields.Count; i++)
                    {
                        value = viewItem.Fields[i];
                        ret.SubItems.Add(value.Value);
                    }

                    if (viewItem.Tag.Rework)
                    {
                        // Rework and rush rows get images 5 and 4 from the list's image lists.
                        ret.ImageIndex = 5;
                    }

                    if (viewItem.Tag.RushOrder)
                    {
                        ret.StateImageIndex = 4;
                    }
                }
            }
            catch
            {
            }
            item = ret;
        }
        #endregion

        #endregion

        #endregion

        /// <summary>
        /// Nothing happens with no selection. The root element here is "ContainerReport", and the
        /// report type follows the containers' Internal flag.
        /// </summary>
        private void miReport_Click(object sender, EventArgs e)
        {
            if (lstContainer.SelectedItems.Count > 0)
            {
                //----- Print Label
                string containerxml = "<ContainerReport>";
                // Ends up holding the Internal value of the last selected container. That is
                // enough because the popup only enables this item when all selected containers
                // agree.
                bool isInternal = false;
                using (ViewPerformanceTimer vt = new ViewPerformanceTimer("miReport_Click", "Finished creating report Xml for container"))
                {

                    for (int i = 0; i < lstContainer.SelectedItems.Count; i++)
                    {
                        // Unlike the label path, this calls GetContainer with the ID only.
                        ContainerWithQuantity container = m_oDataAccess.GetContainer(((ContainerViewTag)lstContainer.SelectedItems[i].Tag).ID);

                        isInternal = container.Internal;

                        containerxml += container.GetSerialization(m_oDataAccess.GetAllItemsForContainer(container.ContainerID), true);
                    }
                    containerxml += "</ContainerReport>";
                }


                string sAssemblyPath = (typeof(FormMasterContainer)).Assembly.Location;
                sAssemblyPath = sAssemblyPath.Substring(0, sAssemblyPath.LastIndexOf(Path.DirectorySeparatorChar));
                string sTempFileName = sAssemblyPath + Path.DirectorySeparatorChar + System.Guid.NewGuid().ToString() + ".xml";

                //write the xml to a temp doc
                using (StreamWriter sw = new StreamWriter(sTempFileName, false))
                {
                    sw.Write(containerxml);
                    sw.Flush();
                    sw.Close();
                }

                //create blank associatedfixedreports list ... not used
                ArrayList associatedfixedreports = new System.Collections.ArrayList();

                //create a user object needed to print a report
                clsUser oUser = GetUserOrCreateNewUserWithNameAndMachineID();

                //get the relevant reports
                ArrayList reports = new System.Collections.ArrayList();
                // All selected containers internal give InternalContainerReport. Otherwise
                // ExternalContainerReport is used.
                SchedulerNET.SchedulerActiveReportTypes reportType = isInternal
                                                                    ? SchedulerNET.SchedulerActiveReportTypes.InternalContainerReport
                                                                    : SchedulerNET.SchedulerActiveReportTypes.ExternalContainerReport;

                // Both the configured reports and the default reports for the chosen type are
                // offered.
                reports.AddRange(m_oDataAccess.GetReports(reportType, oUser));
                reports.AddRange(m_oDataAccess.GetDefaultReports(reportType, oUser));


                //create the report object
                TransactionControl.Reporting r = new TransactionControl.Reporting(m_oDataAccess, sTempFileName, oUser);

                // The temp file is handled as in btnPrintLabels_Click: it is read while the
                // chooser is open and deleted after it closes.
                using (ReportChooser rc = new ReportChooser(reports))
                {
                    rc.PrintReports += new ReportChooser.OnPrintReportsHandler(r.PrintReports);
                    rc.ViewReport += new ReportChooser.OnViewReportHandler(r.ViewReport);
                    rc.ShowDialog(this);
                }

                System.IO.File.Delete(sTempFileName);

            }
        }

        /// <summary>
        /// The toolbar Print button goes through here, so it prints labels for a single selection
        /// only. The context menu item prints labels for any number of containers.
        /// </summary>
        private void mnuPrintLabel_Click(object sender, EventArgs e)
        {
            if (lstContainer.SelectedItems.Count == 1)
            {
                btnPrintLabels_Click(sender, e);
            }
            else
            {
                ZALDETIABox.Show("Please choose a container", "Warning", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// The toolbar report path requires one container. The context menu allows several
        /// containers of the same Internal type.
        /// </summary>
        private void mnuPrintReport_Click(object sender, EventArgs e)
        {
            if (lstContainer.SelectedItems.Count == 1)
            {
                miReport_Click(sender, e);
            }
            else
            {
                ZALDETIABox.Show("Please choose a container", "Warning", MessageBoxButtons.OK);
            }
        }

        /// <summary>
        /// Opens a read-only view of the first selected container. The popup enables this item only
        /// when exactly one row is selected.
        /// </summary>
        private void miDrillDown_Click(object sender, EventArgs e)
        {
            FormViewContainer formViewContainer;

            // The dialog is disposed once it closes.
            formViewContainer = new FormViewContainer(((ContainerViewTag)lstContainer.SelectedItems[0].Tag).ID, m_oDataAccess);

            formViewContainer.ShowDialog(this);
            formViewContainer.Dispose();
        }

        /// <summary>
        /// Unloading needs exactly one selected container, and it must be active and hold at least
        /// one item. The list is searched again afterwards.
        /// </summary>
        private void miUnloadContainer_Click(object sender, EventArgs e)
        {
            // Each failed check shows its own message: a selection count other than one, an
            // inactive container, or an empty container.
            if (lstContainer.SelectedItems.Count == 1)
            {
                ContainerWithQuantity container = m_oDataAccess.GetContainer(((ContainerViewTag)lstContainer.SelectedItems[0].Tag).ID);
                if (container.IsActive)
                {
                    List<ItemContainer> iccParts = m_oDataAccess.GetAllItemsForContainer(container.ContainerID);
                    if (iccParts.Count > 0)
                    {
                        // FormContainer is used only to run the unload for the given parts. It is
                        // never shown here.
                        FormContainer frmContainer = new FormContainer(this.Icon, m_oDataAccess, m_oAppObject, m_oSchedulerConfig);
                        // Hands the container ID and its current item list to FormContainer for
                        // the unload. The list is then searched again so the quantities shown are
                        // current.
                        frmContainer.UnloadContainerByID(container.ContainerID, iccParts);
                        DoSearch();
                    }
                    else
                    {
                        ZALDETIABox.Show("Selected container is empty", "Information", MessageBoxButtons.OK);
                    }
                }
                else
                {
                    ZALDETIABox.Show("Selected container has been inactive", "Information", MessageBoxButtons.OK);
                }
            }
            else
            {
                ZALDETIABox.Show("Please choose a container", "Warning", MessageBoxButtons.OK);
            }
        }

    }
}
