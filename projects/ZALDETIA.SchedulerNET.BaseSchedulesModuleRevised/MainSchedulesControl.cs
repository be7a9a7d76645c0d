/*
 * Shows a tree of master schedules beside a set of status tabs (Pending, WIP, Batched, Completed,
 * All) and turns the tabs' menu actions into data-access calls, dialogs, printed reports and
 * machine files. Initialize stores the data access and configuration, connects each tab control's
 * events to the handlers here, fills the date filter and builds the tree. Choosing a schedule with
 * Find or a double click sets m_oCurrentMasterSchedule and calls DoSearch. DoSearch picks a view,
 * loads the first page on the UI thread, and can start a worker thread that loads the remaining
 * pages and pushes each one back with Invoke. Every dispatcher reads m_bShowAll first and then
 * m_eCurrentStatusView to decide which tab control it talks to. Release, move, remove and date
 * actions stop the paging thread, put the affected IDs in a filter session with
 * PopulateViewFilterIDs, call the data access, and then search again.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.BarCoding;
using ZALDETIA.SchedulerNET.Preference;
using ZALDETIA.SchedulerNET.Tracking;
using ZALDETIA.TrackingShared;
using ZALDETIA.View;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Every member runs on the UI thread except LoadDataInTheBackground, which runs on the paging
    /// thread. The loader reaches controls only through the Invoke branches of
    /// RefreshTabStripPanelProgressBar and RefreshTabStripPanel, and it reads the schedule, status
    /// and date fields directly while those fields can still change on the UI thread.
    /// </summary>
    public class MainSchedulesControl : System.Windows.Forms.UserControl
    {
        /// <summary>
        /// Values from 7 through 9 of FilterTypeDateSchedule are left out of the date filter combo
        /// box. Values after 9 shift down, so a combo index above 6 is not the same as the enum
        /// value.
        /// </summary>
        private const int FirstHiddenDateFilter = 7;
        private const int LastHiddenDateFilter = 9;

        /// <summary>
        /// OnDisplayReports and OnExportReportXml fill this list with the current selection.
        /// GetDataFromView reads it later, including when ReportChooser calls back through
        /// GetPathFile, so it must be filled before the chooser or the export dialog runs.
        /// </summary>
        private System.Collections.Generic.List<ZALDETIA.View.IViewTag> m_SelectedItemsWithArrayList;
        /// <summary>
        /// InitiateSearchLoadingDataInTheBackground builds this list with one entry per page. Only
        /// the paging thread reads or changes it after that, and each background search replaces it
        /// with a new list.
        /// </summary>
        private ZALDETIA.View.ListViewPagingList m_ListViewPagingList;
        /// <summary>
        /// This field identifies the only loader that may still publish pages. Each loader compares
        /// it with its own thread, AbortCurrentBackgroundPagingThread sets it to null, and the
        /// context menu handler checks whether it is alive. A null value means no background load
        /// has started since the last abort.
        /// </summary>
        private System.Threading.Thread m_oCurrentBackgroundPagingThread;
        /// <summary>
        /// The TabPreference setter assigns this field before SetTabPreferences applies it. The
        /// getter replaces it with a new object built from the current control values, so an object
        /// read earlier is not updated afterwards.
        /// </summary>
        private ZALDETIA.SchedulerNET.Preference.TabPreference m_TabPreference;
        /// <summary>
        /// The user in this object supplies the user ID, the machine ID and the security checks for
        /// every update call, so it must be set through Initialize before any menu action runs.
        /// </summary>
        private ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
        private BaseDataAccess m_oDataAccess;
        private SchedulerConfiguration m_oConfig;
        /// <summary>
        /// This value is only passed on to each tab control's Initialize. Nothing in this control
        /// reads it after that.
        /// </summary>
        private bool m_bEditMode;
        /// <summary>
        /// This holds the view currently shown. DoSearch, the tab change handler, OnChangeView and
        /// HandleClickApplyFilter replace it, and a schedule change sets it to null so that
        /// DoSearch chooses a view again. CreateViewWithSelectedItems clones it, and
        /// SetRefreshFromServer reads its ID, so both need it to be set.
        /// </summary>
        private ZALDETIA.View.IView m_oView;
        /// <summary>
        /// Whenever a schedule is chosen, this is the schedule's ScheduleType cast to ViewTypes.
        /// Both the foreground query and the background query use it to choose between the assembly
        /// query and the work order query.
        /// </summary>
        private ZALDETIA.View.ViewTypes m_eCurrentViewType;
        /// <summary>
        /// This is the schedule that searches and actions work on. Most handlers read its
        /// ScheduleID or ScheduleType without a null check, so they expect a schedule to have been
        /// chosen through the tree first.
        /// </summary>
        private MasterSchedule m_oCurrentMasterSchedule;
        /// <summary>
        /// InitializeScheduleList fills this cache on each tree rebuild. GetMasterSchedule searches
        /// it, and the move and copy dialogs list it, so schedules changed on the server appear
        /// here only after Refresh.
        /// </summary>
        private MasterScheduleList m_alMasterSchedules;
        /// <summary>
        /// This is true only for the length of the DoSearch calls made by OnChangeView and
        /// HandleClickApplyFilter. During those calls DoSearch leaves m_oView as the caller set it.
        /// </summary>
        private bool m_bOnChangeView;
        /// <summary>
        /// This status comes from the selected tab, and every per-tab switch in this control
        /// branches on it. The values that no switch handles, such as Batch, make those dispatchers
        /// do nothing or return null.
        /// </summary>
        private TormeVex.Scheduling.AssemblyStatus m_eCurrentStatusView;
        /// <summary>
        /// This is true only while the All tab is selected. Every dispatcher tests it before the
        /// status switch, so allControl1 wins even when m_eCurrentStatusView holds another status.
        /// </summary>
        private bool m_bShowAll;
        /// <summary>
        /// The combo index is cast to this value. Both queries receive it together with the two
        /// dates below.
        /// </summary>
        private FilterTypeDateSchedule m_eDateFilterType;
        /// <summary>
        /// The start and end dates are copied from the date pickers by their ValueChanged handlers,
        /// by the combo handler and by SetTabPreferences. They are sent to the queries unchanged,
        /// even when the filter type is index 0.
        /// </summary>
        private System.DateTime m_dtStartDate;
        private System.DateTime m_dtEndDate;
        /// <summary>
        /// This is the tree node shown with the blue, bold highlight. InitializeScheduleList finds
        /// it again by name after a rebuild, and ClearPreviousSelectedNode resets its look without
        /// clearing the reference.
        /// </summary>
        private System.Windows.Forms.TreeNode m_oSelectedNode;
        /// <summary>
        /// DoReleaseToWIPRelatedSchedules replaces this list for each schedule just before it
        /// writes machine files, and CreateOutputMachine passes it to the second-interface
        /// integrations. DoReleaseToWIPNew does not set it, so that path sees whatever the last
        /// related release stored.
        /// </summary>
        private System.Collections.Generic.List<string> AssBatchOrders;
        private PendingControl pendingControl1;
        private WIPControl wipControl1;
        private CompleteControl completeControl1;
        private System.Windows.Forms.DateTimePicker dtEndDate;
        private System.Windows.Forms.DateTimePicker dtStartDate;
        private AllControl allControl1;
        private System.Windows.Forms.ComboBox comboxBoxTypeDate;
        private BatchControl ctlBatch;
        private System.Windows.Forms.TabControl tabSchedules;
        private System.Windows.Forms.TabPage tpPending;
        private System.Windows.Forms.TabPage tpWIP;
        private System.Windows.Forms.TabPage tpBatched;
        private System.Windows.Forms.TabPage tpComplete;
        private System.Windows.Forms.TabPage tpAll;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.TreeView tvSchedules;
        private System.Windows.Forms.GroupBox grpSchedules;
        private System.Windows.Forms.GroupBox grpDateFilter;
        private System.Windows.Forms.Label lblTo;
        private System.Windows.Forms.Label lblFrom;
        private System.Windows.Forms.ToolStrip toolStripFilters;
        private System.Windows.Forms.ToolStripButton btnFind;
        private System.Windows.Forms.ToolStripButton btnRefresh;
        private System.Windows.Forms.SplitContainer splitScheduleLegend;
        private System.Windows.Forms.PictureBox picRush;
        private System.Windows.Forms.Label lblRush;
        private System.Windows.Forms.PictureBox picRework;
        private System.Windows.Forms.PictureBox picRushRework;
        private System.Windows.Forms.Label lblRework;
        private System.Windows.Forms.Label lblRushRework;
        private System.Windows.Forms.Label lblBlackExpl;
        private System.Windows.Forms.Label lblBlack;
        private System.Windows.Forms.Label lblBlueExplanation;
        private System.Windows.Forms.Label lblBlue;
        private System.Windows.Forms.Label lblYellow;
        private System.Windows.Forms.Label lblYellowExpl;
        private System.Windows.Forms.ToolStripButton btnLegend;
        /// <summary>
        /// This is nonzero only when SetTabPreferences found the control narrower than the saved
        /// splitter position. Initialize then applies the value once the configured tabs have been
        /// removed.
        /// </summary>
        private int m_iInitialSplitterSize;
        /// <summary>
        /// These four fields hold the state of the click-or-double-click detector. They are the
        /// rectangle around the first click, the 100 ms timer, the time elapsed since the first
        /// click, and the held first-click arguments, which are null when no click is pending.
        /// </summary>
        private System.Drawing.Rectangle doubleClickRectangle;
        private System.Windows.Forms.Timer doubleClickTimer;
        private int DoubleclickElapsedmilliseconds;
        private System.Windows.Forms.TreeNodeMouseClickEventArgs firstClickEvent;
        private System.Windows.Forms.GroupBox splitSchedulesLegendGroupBox;
        /// <summary>
        /// This is the batch number reserved by the most recent release dialog. CreateOutputMachine
        /// reads it for the batch-named integrations, so it must be set before OutputMachineFiles
        /// runs in a release.
        /// </summary>
        private string m_sBatchName = "";

        #region Public Events

        /// <summary>
        /// This is raised by OnViewEditFilter, which forwards the tab controls' edit-filter request
        /// to the host. The host can return 1 in the ref button argument to ask for a reload.
        /// </summary>
        public event ZALDETIA.View.OnViewEditFilterEventHandler ViewEditFilter;

        /// <summary>
        /// The host receives "Schedules - " followed by the schedule name whenever a schedule
        /// becomes current.
        /// </summary>
        public event UpdateMainTitleHandler UpdateTitle;

        /// <summary>
        /// The inventory warning form raises a purchase order request, and OnDisplayPurchaseOrder
        /// forwards it through this event. The host returns the edit form, or null when no handler
        /// is attached.
        /// </summary>
        public event DisplayPurchaseOrderHandler DisplayPurchaseOrder;

        #endregion Public Events

        /// <summary>
        /// The child tab controls exist only after InitializeComponent, so their back references
        /// must be set after it. ctlBatch gets no back reference.
        /// </summary>
        public MainSchedulesControl()
        {
            this.InitializeComponent();
            // Each tab control and its list view get a reference back to this control, so their
            // menus can call the handlers marked internal.
            this.completeControl1.m_oMainSchedulesControl = this;
            this.completeControl1.baseListViewControl1.m_oMainSchedulesControl = this;
            this.allControl1.m_oMainSchedulesControl = this;
            this.allControl1.baseListViewControl1.m_oMainSchedulesControl = this;
            this.pendingControl1.m_oMainSchedulesControl = this;
            this.pendingControl1.baseListViewControl1.m_oMainSchedulesControl = this;
            this.wipControl1.m_oMainSchedulesControl = this;
            this.wipControl1.baseListViewControl1.m_oMainSchedulesControl = this;
            // The timer is created here but started only by the first tree click. Its Tick handler
            // adds 100 ms per tick to DoubleclickElapsedmilliseconds.
            this.doubleClickTimer = new System.Windows.Forms.Timer();
            // The timer ticks every 100 ms and is compared with the system double-click time to
            // separate single clicks from double clicks.
            this.doubleClickTimer.Interval = 100;
            this.doubleClickTimer.Tick += new System.EventHandler(this.TvSchedules_TickDoubleClickTimer);
            this.doubleClickRectangle = default(System.Drawing.Rectangle);
            this.DoubleclickElapsedmilliseconds = 0;
            this.firstClickEvent = null;
            // The control starts on the Pending status and not in All mode, which matches the
            // first tab that InitializeComponent selects.
            this.m_bShowAll = false;
        }

        protected override void Dispose(bool disposing)
        {
            // The paging thread is stopped before the controls are disposed, so it cannot Invoke
            // onto a control that no longer has a handle.
            this.AbortCurrentBackgroundPagingThread();
            base.Dispose(disposing);
        }

        /// <summary>
        /// This must be called once after construction and before any search. It stores the
        /// dependencies, which IntializeControls passes straight to the tab controls. It then
        /// initializes the children, builds the schedule tree and removes the tabs that are turned
        /// off.
        /// </summary>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode)
        {
            this.m_clsAppObject = ClsAppObject;
            this.m_oDataAccess = oDataAccess;
            this.m_oConfig = oConfig;
            this.m_bEditMode = editMode;
            // Initialize always resets the status to Pending and the view type to Assembly.
            // InitializeScheduleList may change the view type again when it selects the first
            // schedule.
            this.m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.NotScheduled;
            this.m_eCurrentViewType = ZALDETIA.View.ViewTypes.Assembly;
            this.m_oCurrentMasterSchedule = null;
            // IntializeControls can raise UpdateTitle through InitializeScheduleList, so a host
            // that subscribes after Initialize misses the first title.
            this.IntializeControls();
            // Tabs that the configuration turns off are removed by key. This also removes the
            // matching cases from tab lookups, which go by caption.
            if (!this.m_oConfig.ShowTabCompleteOnSchedule)
            {
                this.tabSchedules.TabPages.RemoveByKey("tpComplete");
            }
            if (!this.m_oConfig.ShowTabAllOnSchedule)
            {
                this.tabSchedules.TabPages.RemoveByKey("tpAll");
            }
            if (!this.m_oConfig.BackgroundReleaseSchedules)
            {
                this.tabSchedules.TabPages.RemoveByKey("tpBatched");
            }
            // This applies a splitter distance that SetTabPreferences held back because the
            // control was too narrow at that point.
            if (this.m_iInitialSplitterSize != 0)
            {
                this.splitContainer1.SplitterDistance = this.m_iInitialSplitterSize;
            }
        }

        /// <summary>
        /// The host reloads the current tab the same way the Find button does. The selected tree
        /// node becomes current if it differs from the current schedule, and nothing happens when
        /// no node is selected.
        /// </summary>
        public void RefreshControl()
        {
            this.btnFind_Click(this, new System.EventArgs());
        }

        #region private methods

        /// <summary>
        /// Only Pending and WIP record LastUsedSchedule before searching.
        /// tabSchedules_SelectedIndexChanged compares that value with the current schedule to
        /// decide whether a tab needs a reload. The Batch status matches no case, so nothing runs
        /// for it.
        /// </summary>
        private void StartSearch()
        {
            if (this.m_bShowAll)
            {
                this.allControl1.StartSearch();
                return;
            }
            switch (this.m_eCurrentStatusView)
            {
                case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                    this.pendingControl1.LastUsedSchedule = this.m_oCurrentMasterSchedule;
                    this.pendingControl1.StartSearch();
                    break;

                case TormeVex.Scheduling.AssemblyStatus.InProduction:
                    this.wipControl1.LastUsedSchedule = this.m_oCurrentMasterSchedule;
                    this.wipControl1.StartSearch();
                    break;

                case TormeVex.Scheduling.AssemblyStatus.Complete:
                    this.completeControl1.StartSearch();
                    break;
            }
        }

        /// <summary>
        /// The active tab's control returns the user's saved view for the current schedule. This is
        /// null for a status with no case, and it needs m_oCurrentMasterSchedule to be set because
        /// it reads its ScheduleID.
        /// </summary>
        private ZALDETIA.View.IView GetViewPreference()
        {
            if (m_bShowAll)
            {
                return allControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
            }
            else
            {
                switch (m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        return pendingControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        return wipControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        return completeControl1.GetViewPreference(m_oCurrentMasterSchedule.ScheduleID, false);
                }
            }
            return null;
        }

        /// <summary>
        /// This returns the index of the "start date" field, matched without regard to case, or -1
        /// when the view has none.
        /// </summary>
        private static int GetFontColor(ZALDETIA.View.IView View)
        {
            int index = -1;
            for (int i = 0; i < View.Fields.Count; i++)
            {
                // The field's ToString text is lowercased and compared, so "Start Date" and "START
                // DATE" both match. The first matching field wins.
                if (View.Fields[i].ToString().ToLower() == "start date")
                {
                    index = i;
                    break;
                }
            }
            return index;
        }

        /// <summary>
        /// Each tab control receives the same data access, configuration, edit flag and view type,
        /// and then its events are connected. Pending connects the most events: location, purchased
        /// parts, reports, export, work order, add item, barcode, machines, load balance, back
        /// order and its context menu. Completed and All connect only reports, export and work
        /// order. ctlBatch has its own smaller Initialize and connects only reports and machines.
        /// </summary>
        private void IntializeControls()
        {
            this.pendingControl1.Initialize(this.m_clsAppObject, this.m_oDataAccess, this.m_oConfig, this.m_bEditMode, this.m_eCurrentViewType);
            this.pendingControl1.ChangeLocation += new ZALDETIA.View.ChangeLocationEventHandler(this.OnChangeLocation);
            this.pendingControl1.ViewPurchasedParts += new ZALDETIA.View.ViewPurchasedPartsEventHandler(this.OnViewPurchasedParts);
            this.pendingControl1.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
            this.pendingControl1.ExportReportXml += new ExportReportXmlEventHandler(this.OnExportReportXml);
            this.pendingControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(this.OnViewEditWorkOrder);
            this.pendingControl1.AddItem += new ZALDETIA.View.OnAddItemEventHandler(this.OnAddItem);
            this.pendingControl1.Barcoding += new System.EventHandler(this.OnScanBarcode);
            this.pendingControl1.RunMachinesEvent += new RunMachinesEventHandler(this.RunMachines);
            this.pendingControl1.LoadBalance += new ZALDETIA.View.LoadBalanceEventHandler(this.OnLoadBalance);
            this.pendingControl1.MarkAsBackOrder += new ZALDETIA.View.MarkAsBackOrderEventHandler(this.OnMarkAsBackOrder);
            this.pendingControl1.ContextMenuScriptOpen += new System.ComponentModel.CancelEventHandler(this.pendingControl1_ContextMenuScriptOpen);
            this.wipControl1.Initialize(this.m_clsAppObject, this.m_oDataAccess, this.m_oConfig, this.m_bEditMode, this.m_eCurrentViewType);
            this.wipControl1.ChangeLocation += new ZALDETIA.View.ChangeLocationEventHandler(this.OnChangeLocation);
            this.wipControl1.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
            this.wipControl1.ExportReportXml += new ExportReportXmlEventHandler(this.OnExportReportXml);
            this.wipControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(this.OnViewEditWorkOrder);
            this.wipControl1.MarkAsBackOrder += new ZALDETIA.View.MarkAsBackOrderEventHandler(this.OnMarkAsBackOrder);
            this.wipControl1.RunMachinesEvent += new RunMachinesEventHandler(this.RunMachines);
            this.completeControl1.Initialize(this.m_clsAppObject, this.m_oDataAccess, this.m_oConfig, this.m_bEditMode, this.m_eCurrentViewType);
            this.completeControl1.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
            this.completeControl1.ExportReportXml += new ExportReportXmlEventHandler(this.OnExportReportXml);
            this.completeControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(this.OnViewEditWorkOrder);
            this.ctlBatch.Initialize(this.m_oDataAccess, this.m_oConfig);
            this.ctlBatch.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
            this.ctlBatch.RunMachinesEvent += new RunMachinesEventHandler(this.RunMachines);
            this.allControl1.Initialize(this.m_clsAppObject, this.m_oDataAccess, this.m_oConfig, this.m_bEditMode, this.m_eCurrentViewType);
            this.allControl1.DisplayReports += new DisplayReportsEventHandler(this.OnDisplayReports);
            this.allControl1.ExportReportXml += new ExportReportXmlEventHandler(this.OnExportReportXml);
            this.allControl1.ViewEditWorkOrder += new ViewEditWorkOrderEventHandler(this.OnViewEditWorkOrder);
            // BeginUpdate and EndUpdate keep the combo from redrawing for each enum value it adds.
            this.comboxBoxTypeDate.BeginUpdate();
            this.comboxBoxTypeDate.Items.Clear();
            foreach (FilterTypeDateSchedule filterType in System.Enum.GetValues(typeof(FilterTypeDateSchedule)))
            {
                int filterValue = (int)filterType;
                // The hidden range is excluded here. Elsewhere the combo's SelectedIndex is cast
                // directly to FilterTypeDateSchedule, and that cast only gives the matching value
                // for indices below 7.
                if (filterValue < FirstHiddenDateFilter || filterValue > LastHiddenDateFilter)
                {
                    this.comboxBoxTypeDate.Items.Add(filterType);
                }
            }
            this.comboxBoxTypeDate.EndUpdate();
            if (this.comboxBoxTypeDate.Items.Count > 0)
            {
                // Setting SelectedIndex raises comboxBoxTypeDate_SelectedIndexChanged. For index 0
                // that handler disables both date pickers, so the pickers start disabled.
                this.comboxBoxTypeDate.SelectedIndex = 0;
                // SelectedIndex is 0 at this point, so the filter starts at the enum value 0.
                this.m_eDateFilterType = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedIndex;
            }
            // The tree is built last because it may pick the first schedule and raise UpdateTitle,
            // and it needs the tab controls to be initialized by then.
            this.InitializeScheduleList();
            // The legend panel starts hidden, and btnLegend_Click toggles it.
            this.splitScheduleLegend.Panel2Collapsed = true;
        }

        /// <summary>
        /// This is the designer layout. The left panel of splitContainer1 holds the toolbar, the
        /// date filter group and a second split with the schedule tree above the colour legend. The
        /// right panel holds the five tab pages. The tree sends both NodeMouseClick and
        /// NodeMouseDoubleClick to the same handler, which tells them apart itself.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MainSchedulesControl));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitScheduleLegend = new System.Windows.Forms.SplitContainer();
            this.grpSchedules = new System.Windows.Forms.GroupBox();
            this.tvSchedules = new System.Windows.Forms.TreeView();
            this.lblYellowExpl = new System.Windows.Forms.Label();
            this.lblYellow = new System.Windows.Forms.Label();
            this.lblBlackExpl = new System.Windows.Forms.Label();
            this.lblBlack = new System.Windows.Forms.Label();
            this.lblBlueExplanation = new System.Windows.Forms.Label();
            this.lblBlue = new System.Windows.Forms.Label();
            this.lblRushRework = new System.Windows.Forms.Label();
            this.lblRework = new System.Windows.Forms.Label();
            this.lblRush = new System.Windows.Forms.Label();
            this.picRushRework = new System.Windows.Forms.PictureBox();
            this.picRework = new System.Windows.Forms.PictureBox();
            this.picRush = new System.Windows.Forms.PictureBox();
            this.toolStripFilters = new System.Windows.Forms.ToolStrip();
            this.btnFind = new System.Windows.Forms.ToolStripButton();
            this.btnRefresh = new System.Windows.Forms.ToolStripButton();
            this.btnLegend = new System.Windows.Forms.ToolStripButton();
            this.grpDateFilter = new System.Windows.Forms.GroupBox();
            this.lblTo = new System.Windows.Forms.Label();
            this.lblFrom = new System.Windows.Forms.Label();
            this.dtEndDate = new System.Windows.Forms.DateTimePicker();
            this.comboxBoxTypeDate = new System.Windows.Forms.ComboBox();
            this.dtStartDate = new System.Windows.Forms.DateTimePicker();
            this.tabSchedules = new System.Windows.Forms.TabControl();
            this.tpPending = new System.Windows.Forms.TabPage();
            this.pendingControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.PendingControl();
            this.tpWIP = new System.Windows.Forms.TabPage();
            this.wipControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.WIPControl();
            this.tpBatched = new System.Windows.Forms.TabPage();
            this.ctlBatch = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.BatchControl();
            this.tpComplete = new System.Windows.Forms.TabPage();
            this.completeControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.CompleteControl();
            this.tpAll = new System.Windows.Forms.TabPage();
            this.splitSchedulesLegendGroupBox = new System.Windows.Forms.GroupBox();
            this.allControl1 = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.AllControl();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitScheduleLegend)).BeginInit();
            this.splitScheduleLegend.Panel1.SuspendLayout();
            this.splitScheduleLegend.Panel2.SuspendLayout();
            this.splitScheduleLegend.SuspendLayout();
            this.grpSchedules.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picRushRework)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRework)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRush)).BeginInit();
            this.toolStripFilters.SuspendLayout();
            this.grpDateFilter.SuspendLayout();
            this.tabSchedules.SuspendLayout();
            this.splitSchedulesLegendGroupBox.SuspendLayout();
            this.tpPending.SuspendLayout();
            this.tpWIP.SuspendLayout();
            this.tpBatched.SuspendLayout();
            this.tpComplete.SuspendLayout();
            this.tpAll.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.splitScheduleLegend);
            this.splitContainer1.Panel1.Controls.Add(this.toolStripFilters);
            this.splitContainer1.Panel1.Controls.Add(this.grpDateFilter);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.tabSchedules);
            // 
            // splitScheduleLegend
            // 
            resources.ApplyResources(this.splitScheduleLegend, "splitScheduleLegend");
            this.splitScheduleLegend.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.splitScheduleLegend.Name = "splitScheduleLegend";
            // 
            // splitScheduleLegend.Panel1
            // 
            this.splitScheduleLegend.Panel1.Controls.Add(this.grpSchedules);
            // 
            // splitScheduleLegend.Panel2
            // 
            this.splitScheduleLegend.Panel2.BackColor = System.Drawing.SystemColors.Window;
            this.splitScheduleLegend.Panel2.Controls.Add(this.splitSchedulesLegendGroupBox);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblYellowExpl);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblYellow);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblBlackExpl);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblBlack);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblBlueExplanation);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblBlue);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblRushRework);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblRework);
            this.splitScheduleLegend.Panel2.Controls.Add(this.lblRush);
            this.splitScheduleLegend.Panel2.Controls.Add(this.picRushRework);
            this.splitScheduleLegend.Panel2.Controls.Add(this.picRework);
            this.splitScheduleLegend.Panel2.Controls.Add(this.picRush);
            // 
            // grpSchedules
            // 
            this.grpSchedules.Controls.Add(this.tvSchedules);
            resources.ApplyResources(this.grpSchedules, "grpSchedules");
            this.grpSchedules.Name = "grpSchedules";
            this.grpSchedules.TabStop = false;
            // 
            // tvSchedules
            // 
            resources.ApplyResources(this.tvSchedules, "tvSchedules");
            this.tvSchedules.FullRowSelect = true;
            this.tvSchedules.HideSelection = false;
            this.tvSchedules.Name = "tvSchedules";
            this.tvSchedules.NodeMouseClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.TvSchedules_MouseClickAndDoubleClickEvent);
            this.tvSchedules.NodeMouseDoubleClick += new System.Windows.Forms.TreeNodeMouseClickEventHandler(this.TvSchedules_MouseClickAndDoubleClickEvent);
            // 
            // lblYellowExpl
            // 
            resources.ApplyResources(this.lblYellowExpl, "lblYellowExpl");
            this.lblYellowExpl.Name = "lblYellowExpl";
            // 
            // lblYellow
            // 
            this.lblYellow.BackColor = System.Drawing.Color.Yellow;
            resources.ApplyResources(this.lblYellow, "lblYellow");
            this.lblYellow.Name = "lblYellow";
            // 
            // lblBlackExpl
            // 
            resources.ApplyResources(this.lblBlackExpl, "lblBlackExpl");
            this.lblBlackExpl.Name = "lblBlackExpl";
            // 
            // lblBlack
            // 
            resources.ApplyResources(this.lblBlack, "lblBlack");
            this.lblBlack.Name = "lblBlack";
            // 
            // lblBlueExplanation
            // 
            resources.ApplyResources(this.lblBlueExplanation, "lblBlueExplanation");
            this.lblBlueExplanation.Name = "lblBlueExplanation";
            // 
            // lblBlue
            // 
            this.lblBlue.ForeColor = System.Drawing.Color.Blue;
            resources.ApplyResources(this.lblBlue, "lblBlue");
            this.lblBlue.Name = "lblBlue";
            // 
            // lblRushRework
            // 
            resources.ApplyResources(this.lblRushRework, "lblRushRework");
            this.lblRushRework.Name = "lblRushRework";
            // 
            // lblRework
            // 
            resources.ApplyResources(this.lblRework, "lblRework");
            this.lblRework.Name = "lblRework";
            // 
            // lblRush
            // 
            resources.ApplyResources(this.lblRush, "lblRush");
            this.lblRush.Name = "lblRush";
            // 
            // picRushRework
            // 
            this.picRushRework.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRushRework;
            resources.ApplyResources(this.picRushRework, "picRushRework");
            this.picRushRework.Name = "picRushRework";
            this.picRushRework.TabStop = false;
            // 
            // picRework
            // 
            this.picRework.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRework1;
            resources.ApplyResources(this.picRework, "picRework");
            this.picRework.Name = "picRework";
            this.picRework.TabStop = false;
            // 
            // picRush
            // 
            this.picRush.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRush;
            resources.ApplyResources(this.picRush, "picRush");
            this.picRush.Name = "picRush";
            this.picRush.TabStop = false;
            // 
            // toolStripFilters
            // 
            this.toolStripFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnFind,
            this.btnRefresh,
            this.btnLegend});
            resources.ApplyResources(this.toolStripFilters, "toolStripFilters");
            this.toolStripFilters.Name = "toolStripFilters";
            this.toolStripFilters.Stretch = true;
            // 
            // btnFind
            // 
            this.btnFind.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPSearch;
            resources.ApplyResources(this.btnFind, "btnFind");
            this.btnFind.Name = "btnFind";
            this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
            // 
            // btnRefresh
            // 
            this.btnRefresh.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPRefresh;
            resources.ApplyResources(this.btnRefresh, "btnRefresh");
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnLegend
            // 
            this.btnLegend.Image = global::ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.Properties.Resources.XPHelp;
            resources.ApplyResources(this.btnLegend, "btnLegend");
            this.btnLegend.Name = "btnLegend";
            this.btnLegend.Click += new System.EventHandler(this.btnLegend_Click);
            // 
            // grpDateFilter
            // 
            resources.ApplyResources(this.grpDateFilter, "grpDateFilter");
            this.grpDateFilter.Controls.Add(this.lblTo);
            this.grpDateFilter.Controls.Add(this.lblFrom);
            this.grpDateFilter.Controls.Add(this.dtEndDate);
            this.grpDateFilter.Controls.Add(this.comboxBoxTypeDate);
            this.grpDateFilter.Controls.Add(this.dtStartDate);
            this.grpDateFilter.Name = "grpDateFilter";
            this.grpDateFilter.TabStop = false;
            // 
            // lblTo
            // 
            resources.ApplyResources(this.lblTo, "lblTo");
            this.lblTo.Name = "lblTo";
            // 
            // lblFrom
            // 
            resources.ApplyResources(this.lblFrom, "lblFrom");
            this.lblFrom.Name = "lblFrom";
            // 
            // dtEndDate
            // 
            resources.ApplyResources(this.dtEndDate, "dtEndDate");
            this.dtEndDate.Name = "dtEndDate";
            this.dtEndDate.ValueChanged += new System.EventHandler(this.dtEndDate_ValueChanged);
            // 
            // comboxBoxTypeDate
            // 
            resources.ApplyResources(this.comboxBoxTypeDate, "comboxBoxTypeDate");
            this.comboxBoxTypeDate.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboxBoxTypeDate.Name = "comboxBoxTypeDate";
            this.comboxBoxTypeDate.SelectedIndexChanged += new System.EventHandler(this.comboxBoxTypeDate_SelectedIndexChanged);
            // 
            // dtStartDate
            // 
            resources.ApplyResources(this.dtStartDate, "dtStartDate");
            this.dtStartDate.Name = "dtStartDate";
            this.dtStartDate.ValueChanged += new System.EventHandler(this.dtStartDate_ValueChanged);
            // 
            // tabSchedules
            // 
            this.tabSchedules.Controls.Add(this.tpPending);
            this.tabSchedules.Controls.Add(this.tpWIP);
            this.tabSchedules.Controls.Add(this.tpBatched);
            this.tabSchedules.Controls.Add(this.tpComplete);
            this.tabSchedules.Controls.Add(this.tpAll);
            resources.ApplyResources(this.tabSchedules, "tabSchedules");
            this.tabSchedules.Name = "tabSchedules";
            this.tabSchedules.SelectedIndex = 0;
            this.tabSchedules.SelectedIndexChanged += new System.EventHandler(this.tabSchedules_SelectedIndexChanged);
            // 
            // tpPending
            // 
            this.tpPending.Controls.Add(this.pendingControl1);
            resources.ApplyResources(this.tpPending, "tpPending");
            this.tpPending.Name = "tpPending";
            this.tpPending.UseVisualStyleBackColor = true;
            // 
            // pendingControl1
            // 
            resources.ApplyResources(this.pendingControl1, "pendingControl1");
            this.pendingControl1.Name = "pendingControl1";
            this.pendingControl1.ViewType = ZALDETIA.View.ViewTypes.WorkOrder;
            // 
            // tpWIP
            // 
            this.tpWIP.Controls.Add(this.wipControl1);
            resources.ApplyResources(this.tpWIP, "tpWIP");
            this.tpWIP.Name = "tpWIP";
            this.tpWIP.UseVisualStyleBackColor = true;
            // 
            // wipControl1
            // 
            resources.ApplyResources(this.wipControl1, "wipControl1");
            this.wipControl1.Name = "wipControl1";
            this.wipControl1.ViewType = ZALDETIA.View.ViewTypes.WorkOrder;
            // 
            // tpBatched
            // 
            this.tpBatched.Controls.Add(this.ctlBatch);
            resources.ApplyResources(this.tpBatched, "tpBatched");
            this.tpBatched.Name = "tpBatched";
            this.tpBatched.UseVisualStyleBackColor = true;
            // 
            // ctlBatch
            // 
            resources.ApplyResources(this.ctlBatch, "ctlBatch");
            this.ctlBatch.Name = "ctlBatch";
            // 
            // tpComplete
            // 
            this.tpComplete.Controls.Add(this.completeControl1);
            resources.ApplyResources(this.tpComplete, "tpComplete");
            this.tpComplete.Name = "tpComplete";
            this.tpComplete.UseVisualStyleBackColor = true;
            // 
            // completeControl1
            // 
            resources.ApplyResources(this.completeControl1, "completeControl1");
            this.completeControl1.Name = "completeControl1";
            this.completeControl1.ViewType = ZALDETIA.View.ViewTypes.WorkOrder;
            // 
            // tpAll
            // 
            this.tpAll.Controls.Add(this.allControl1);
            resources.ApplyResources(this.tpAll, "tpAll");
            this.tpAll.Name = "tpAll";
            this.tpAll.UseVisualStyleBackColor = true;
            // 
            // splitSchedulesLegendGroupBox
            // 
            resources.ApplyResources(this.splitSchedulesLegendGroupBox, "splitSchedulesLegendGroupBox");
            this.splitSchedulesLegendGroupBox.CausesValidation = false;
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblYellowExpl);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblYellow);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblBlackExpl);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblBlack);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblBlueExplanation);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblBlue);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblRushRework);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblRework);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.lblRush);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.picRushRework);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.picRework);
            this.splitSchedulesLegendGroupBox.Controls.Add(this.picRush);
            this.splitSchedulesLegendGroupBox.Name = "splitSchedulesLegendGroupBox";
            this.splitSchedulesLegendGroupBox.TabStop = false;
            // 
            // allControl1
            // 
            resources.ApplyResources(this.allControl1, "allControl1");
            this.allControl1.Name = "allControl1";
            this.allControl1.ViewType = ZALDETIA.View.ViewTypes.WorkOrder;
            // 
            // MainSchedulesControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainer1);
            this.Name = "MainSchedulesControl";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel1.PerformLayout();
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.splitScheduleLegend.Panel1.ResumeLayout(false);
            this.splitScheduleLegend.Panel1.PerformLayout();
            this.splitScheduleLegend.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitScheduleLegend)).EndInit();
            this.splitScheduleLegend.ResumeLayout(false);
            this.grpSchedules.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picRushRework)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRework)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.picRush)).EndInit();
            this.toolStripFilters.ResumeLayout(false);
            this.toolStripFilters.PerformLayout();
            this.grpDateFilter.ResumeLayout(false);
            this.grpDateFilter.PerformLayout();
            this.tabSchedules.ResumeLayout(false);
            this.splitSchedulesLegendGroupBox.ResumeLayout(false);
            this.tpPending.ResumeLayout(false);
            this.tpWIP.ResumeLayout(false);
            this.tpBatched.ResumeLayout(false);
            this.tpComplete.ResumeLayout(false);
            this.tpAll.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Every selected tag is reduced to a work order ID, and one back-order reason and comment
        /// are applied to all of them. Assembly tags look up their work order through the sequence,
        /// work order tags already hold it in SequenceID, and any other tag gives 0.
        /// </summary>
        private void OnMarkAsBackOrder(System.Collections.Generic.List<ZALDETIA.View.IViewTag> viewItems)
        {
            FormBackOrderReason formBackOrderReason = new FormBackOrderReason();
            formBackOrderReason.Initialize(this.m_oDataAccess);
            if (formBackOrderReason.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                foreach (ZALDETIA.View.IViewTag current in viewItems)
                {
                    int num = 0;
                    if (current is ZALDETIA.View.AssemblyViewTag || current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                    {
                        num = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(current.SequenceID);
                    }
                    else if (current is ZALDETIA.View.WorkOrderViewTag || current is ZALDETIA.View.WorkOrderToScheduleViewTag || current is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
                    {
                        num = current.SequenceID;
                    }
                    // IDs of 0 or less are dropped. For example, three tags that give 12, 0 and 15
                    // send the list [12, 15]. If none give an ID, the empty list is still passed
                    // to AddBackOrderReasonToWorkOrders.
                    if (num > 0)
                    {
                        list.Add(num);
                    }
                }
                this.m_oDataAccess.AddBackOrderReasonToWorkOrders(list, formBackOrderReason.BackOrderReasonID, formBackOrderReason.BackOrderComment, 0);
            }
            // The dialog is disposed whether the user pressed OK or cancelled. The list is not
            // reloaded here.
            formBackOrderReason.Dispose();
        }

        /// <summary>
        /// FormShowInventoryWarning calls this when the user asks to open a purchase order. The
        /// request is passed to the host unchanged, and the host's form is returned.
        /// </summary>
        private FormEditPurchaseOrder OnDisplayPurchaseOrder(TormeVex.Purchasing.DisplayPurchaseOrderEventInfo purchaseOrderInfo)
        {
            if (this.DisplayPurchaseOrder != null)
            {
                return this.DisplayPurchaseOrder(purchaseOrderInfo);
            }
            return null;
        }

        /// <summary>
        /// This rebuilds the schedule tree. Related schedules appear as children of the first
        /// schedule that lists them, and they are removed from, or never added to, the top level.
        /// For example, if schedule 1 lists 2 and 3 as related, schedules 2 and 3 appear only under
        /// 1.
        /// </summary>
        private void InitializeScheduleList()
        {
            try
            {
                // The tree is redrawn once at EndUpdate instead of once for each node added during
                // the rebuild.
                this.tvSchedules.BeginUpdate();
                this.tvSchedules.Nodes.Clear();
                // The result is cached in m_alMasterSchedules, which GetMasterSchedule and the
                // move and copy dialogs use until the next rebuild.
                this.m_alMasterSchedules = this.m_oDataAccess.GetAllMasterSchedules(true, true, this.m_clsAppObject.User);
                // These are the IDs of schedules already placed as children. An entry that appears
                // later at the top level is skipped by its ID.
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                if (this.m_alMasterSchedules.Count > 0)
                {
                    foreach (MasterSchedule current in this.m_alMasterSchedules)
                    {
                        // Null entries in the returned list are skipped and produce no node.
                        if (current != null)
                        {
                            // A schedule that has already been placed as a child of an earlier
                            // schedule is skipped, so it does not also appear at the top level.
                            if (list.Contains(current.ScheduleID))
                            {
                                continue;
                            }
                            System.Windows.Forms.TreeNode treeNode = new System.Windows.Forms.TreeNode();
                            treeNode.Text = current.Name;
                            treeNode.Tag = current;
                            // Each node's Name holds the ScheduleID as text, for example "42". The
                            // ContainsKey, RemoveByKey and IndexOfKey calls then find schedules by
                            // ID, both here and when the selection is restored.
                            treeNode.Name = current.ScheduleID.ToString();
                            // The related list can include the schedule itself, and that entry is
                            // not turned into a child. A parent therefore gets children only for
                            // the other IDs in the list.
                            MasterScheduleList relatedSchedulesCount = this.m_oDataAccess.GetRelatedSchedulesCount(current.ScheduleID);
                            foreach (MasterSchedule relatedSchedule in relatedSchedulesCount)
                            {
                                if (relatedSchedule.ScheduleID != current.ScheduleID)
                                {
                                    System.Windows.Forms.TreeNode treeNode2 = new System.Windows.Forms.TreeNode();
                                    treeNode2.Text = relatedSchedule.Name;
                                    treeNode2.Tag = relatedSchedule;
                                    treeNode2.Name = relatedSchedule.ScheduleID.ToString();
                                    treeNode.Nodes.Add(treeNode2);
                                    list.Add(relatedSchedule.ScheduleID);
                                    // A related schedule that was already added at the top level
                                    // before its parent turned up is moved out of the top level.
                                    if (this.tvSchedules.Nodes.ContainsKey(treeNode2.Name))
                                    {
                                        this.tvSchedules.Nodes.RemoveByKey(treeNode2.Name);
                                    }
                                }
                            }
                            // Each parent is added after all of its children are built. For
                            // example, if schedule 2 is already at the top level and schedule 1
                            // then lists 2, the old node for 2 is removed and a new node for 2
                            // goes under 1.
                            this.tvSchedules.Nodes.Add(treeNode);
                        }
                    }
                }
                // After a refresh, the previously selected node is found again by its name, which
                // holds the ScheduleID. It is restored with the same highlight so the user keeps
                // their place.
                if (this.m_oSelectedNode != null)
                {
                    System.Windows.Forms.TreeNode treeNode3 = null;
                    if (this.m_oSelectedNode.Parent != null)
                    {
                        // The lookup assumes the saved node and its parent still exist. If
                        // IndexOfKey returns -1, the indexer throws and the outer catch shows the
                        // error.
                        System.Windows.Forms.TreeNode treeNode4 = this.tvSchedules.Nodes[this.tvSchedules.Nodes.IndexOfKey(this.m_oSelectedNode.Parent.Name)];
                        treeNode3 = treeNode4.Nodes[treeNode4.Nodes.IndexOfKey(this.m_oSelectedNode.Name)];
                    }
                    else
                    {
                        treeNode3 = this.tvSchedules.Nodes[this.tvSchedules.Nodes.IndexOfKey(this.m_oSelectedNode.Name)];
                    }
                    if (treeNode3 != null)
                    {
                        treeNode3.BackColor = System.Drawing.Color.LightBlue;
                        // The highlight is rebuilt here because the rebuilt tree has new node
                        // objects that carry none of the old formatting.
                        treeNode3.NodeFont = new System.Drawing.Font(this.tvSchedules.Font, System.Drawing.FontStyle.Bold);
                        this.m_oSelectedNode = treeNode3;
                        this.tvSchedules.SelectedNode = treeNode3;
                    }
                }
                else if (this.tvSchedules.Nodes != null && this.tvSchedules.Nodes.Count > 0)
                {
                    // With no earlier selection, the first node becomes the current schedule, and
                    // the window title and the Find button follow it.
                    this.tvSchedules.SelectedNode = this.tvSchedules.Nodes[0];
                    // ScheduleType is cast to ViewTypes by its number, so the view type follows
                    // the schedule's type.
                    this.m_oCurrentMasterSchedule = (MasterSchedule)this.tvSchedules.SelectedNode.Tag;
                    this.m_eCurrentViewType = (ZALDETIA.View.ViewTypes)this.m_oCurrentMasterSchedule.ScheduleType;
                    if (this.UpdateTitle != null)
                    {
                        this.UpdateTitle("Schedules - " + this.m_oCurrentMasterSchedule.Name);
                    }
                    this.btnFind.Enabled = true;
                }
                else
                {
                    this.btnFind.Enabled = false;
                }
                // The tree is sorted after the selection is made. SelectedNode keeps a reference
                // to the node, so sorting does not change which schedule is selected.
                this.tvSchedules.Sort();
                // This restores m_oSelectedNode only when nothing is selected after the sort. When
                // the restore branch above ran, SelectedNode is already set, so this does nothing.
                if (this.m_oSelectedNode != null && this.tvSchedules.SelectedNode == null)
                {
                    this.tvSchedules.SelectedNode = this.m_oSelectedNode;
                }
                this.tvSchedules.EndUpdate();
            }
            catch (System.Exception ex)
            {
                // Any failure while loading or restoring the tree is shown in the error dialog,
                // and the method returns with whatever nodes were built before the failure.
                ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                errorHandler.ShowDialog();
                errorHandler.Dispose();
            }
        }

        /// <summary>
        /// Machine files are written per batch. For Pending and WIP, the selected items are grouped
        /// by BatchID, and each group gets its own temporary filter session and output run. In
        /// Pending, items with BatchID 0 are skipped. In WIP, they form a group of their own under
        /// key 0.
        /// </summary>
        private void RunMachines(ScheduleControlSource source)
        {
            if (source == ScheduleControlSource.FromPending || source == ScheduleControlSource.FromWIP)
            {
                // The view of selected items is a clone of m_oView holding bare items that carry
                // only the selected tags. Only the tags are read from it below.
                ZALDETIA.View.IView iView = this.CreateViewWithSelectedItems();
                if (iView.ViewItems.Count > 0)
                {
                    FormSelectMachines formSelectMachines = new FormSelectMachines();
                    // The machine list is the one set up for the current schedule, and the dialog
                    // uses the parent form's icon, so a parent form must exist.
                    formSelectMachines.Initialize(this.m_oDataAccess.GetMachinesScheduleForMasterScheduleByScheduleID(this.m_oCurrentMasterSchedule.ScheduleID), this.m_oConfig.AlternateRowColor, base.ParentForm.Icon);
                    // No output runs unless the user presses OK and picks at least one machine.
                    if (formSelectMachines.ShowDialog() == System.Windows.Forms.DialogResult.OK && formSelectMachines.SelectedMachines.Count > 0)
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        // The two dictionaries share the same keys. For items with BatchIDs 5, 5
                        // and 7, itemsByBatch becomes {5: [a, b], 7: [c]} and sequenceIDsByBatch
                        // becomes {5: [s1, s2], 7: [s3]}.
                        System.Collections.Generic.Dictionary<int, ZALDETIA.View.ViewItemCollection> itemsByBatch = new System.Collections.Generic.Dictionary<int, ZALDETIA.View.ViewItemCollection>();
                        System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>> sequenceIDsByBatch = new System.Collections.Generic.Dictionary<int, System.Collections.Generic.List<int>>();
                        ZALDETIA.View.ViewItemCollection viewItemCollection = new ZALDETIA.View.ViewItemCollection();
                        System.Collections.Generic.List<int> sequenceIDs = new System.Collections.Generic.List<int>();
                        int sessionID = 0;
                        int batchID = 0;
                        // A single clone is reused for every batch. Its items are replaced for
                        // each group before output.
                        ZALDETIA.View.IView batchView = iView.CloneMe();
                        foreach (ZALDETIA.View.ViewItem viewItem in iView.ViewItems)
                        {
                            // The tag is cast to the ViewTag class, not to the interface, so a tag
                            // of any other class throws InvalidCastException here.
                            ZALDETIA.View.ViewTag viewTag = (ZALDETIA.View.ViewTag)viewItem.Tag;
                            batchID = viewTag.BatchID;
                            if (batchID > 0 || source == ScheduleControlSource.FromWIP)
                            {
                                if (itemsByBatch.ContainsKey(batchID))
                                {
                                    viewItemCollection = itemsByBatch[batchID];
                                    viewItemCollection.Add(viewItem);
                                    // The collections are reference types, so writing the entry
                                    // back stores the same object it already held. The same
                                    // applies to the sequence list below.
                                    itemsByBatch[batchID] = viewItemCollection;
                                    sequenceIDs = sequenceIDsByBatch[batchID];
                                    sequenceIDs.Add(viewTag.SequenceID);
                                    sequenceIDsByBatch[batchID] = sequenceIDs;
                                }
                                else
                                {
                                    viewItemCollection = new ZALDETIA.View.ViewItemCollection();
                                    viewItemCollection.Add(viewItem);
                                    itemsByBatch.Add(batchID, viewItemCollection);
                                    // Sequences
                                    sequenceIDs = new System.Collections.Generic.List<int>();
                                    sequenceIDs.Add(viewTag.SequenceID);
                                    sequenceIDsByBatch.Add(batchID, sequenceIDs);
                                }
                            }
                        }
                        foreach (int groupBatchID in itemsByBatch.Keys)
                        {
                            // Each batch's sequence IDs are written to a filter session. The
                            // session is purged right after output so the table does not keep rows
                            // from earlier batches.
                            sessionID = this.m_oDataAccess.PopulateViewFilterIDs(sequenceIDsByBatch[groupBatchID]);
                            // The shared clone gets this batch's items. OutputMachineFiles reads
                            // them for sequence IDs and may clear the clone's items if a machine
                            // view falls back to it.
                            batchView.ViewItems = itemsByBatch[groupBatchID];
                            // An empty counter is passed, so the file names get no numeric suffix.
                            // The batch key is passed as the BatchID, so the WIP items without a
                            // batch are written with BatchID 0.
                            this.OutputMachineFiles(batchView, formSelectMachines.SelectedMachines, groupBatchID, string.Empty, this.m_oCurrentMasterSchedule.ScheduleID, this.m_oCurrentMasterSchedule.ScheduleType, sessionID);
                            this.m_oDataAccess.PurgeViewFilterIDs(sessionID);
                        }
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                    }
                    formSelectMachines.Dispose();
                    formSelectMachines = null;
                }
            }
            else if (source == ScheduleControlSource.FromBatch)
            {
                // Batched items are queued for background release with the selected machines, one
                // queue entry per selected batch name. No files are written here.
                System.Collections.Generic.List<string> selectedItems = this.ctlBatch.GetSelectedItems(true).Cast<string>().ToList();
                if (selectedItems.Count > 0)
                {
                    FormSelectMachines formSelectMachines2 = new FormSelectMachines();
                    formSelectMachines2.Initialize(this.m_oDataAccess.GetMachinesScheduleForMasterScheduleByScheduleID(this.m_oCurrentMasterSchedule.ScheduleID), this.m_oConfig.AlternateRowColor, base.ParentForm.Icon);
                    if (formSelectMachines2.ShowDialog() == System.Windows.Forms.DialogResult.OK && formSelectMachines2.SelectedMachines.Count > 0)
                    {
                        // One ViewBatch object is shared by every queue entry made in this loop.
                        ZALDETIA.View.ViewBatch viewBatch = new ZALDETIA.View.ViewBatch();
                        // The queued batch gets the current time as both its start and completion
                        // dates.
                        viewBatch.StartDate = System.DateTime.Now;
                        viewBatch.CompletionDate = System.DateTime.Now;
                        foreach (string batchName in selectedItems)
                        {
                            // Every queue entry gets an empty sequence ID list and an empty report
                            // path list. Only the batch name differs between calls, and the
                            // selected machines are copied into a new ArrayList for each call.
                            this.m_oDataAccess.AddToScheduleReleaseQueue(new System.Collections.Generic.List<int>(), viewBatch, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, 0, this.m_oCurrentMasterSchedule.ScheduleType, null, this.m_oCurrentMasterSchedule.ScheduleID, new System.Collections.ArrayList(), new System.Collections.ArrayList(formSelectMachines2.SelectedMachines), false, null, batchName, -1, true, null);
                        }
                    }
                    formSelectMachines2.Dispose();
                    formSelectMachines2 = null;
                }
            }
        }

        /// <summary>
        /// The active tab's control stores the sort columns for its view. An empty list removes the
        /// override, which is how OnRemoveOverridenSort uses it. A status with no case saves
        /// nothing.
        /// </summary>
        private void SaveUserPreferences(System.Collections.ArrayList alColumns)
        {
            if (this.m_bShowAll)
            {
                this.allControl1.SaveUserPreferences(alColumns);
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        this.pendingControl1.SaveUserPreferences(alColumns);
                        return;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        this.wipControl1.SaveUserPreferences(alColumns);
                        return;

                    case TormeVex.Scheduling.AssemblyStatus.Complete:
                        this.completeControl1.SaveUserPreferences(alColumns);
                        return;
                }
            }
        }

        /// <summary>
        /// The assembly is loaded by name and the class is created by reflection. CreateInstance is
        /// called with ignoreCase true, so the class name matches without regard to case. The
        /// result is null when either name is empty or when no type of that name exists. A missing
        /// assembly makes Assembly.Load throw, and a type that does not implement IBinLogic makes
        /// the cast throw, so both reach the caller.
        /// </summary>
        private static IBinLogic CreateBinLogicObject(string assemblyName, string className)
        {
            IBinLogic result = null;
            if (assemblyName.Length == 0 || className.Length == 0)
            {
                TormeVex.ZALDETIABox.Show("BinLogic's assembly and/or class fields are not set; please setup the BinLogic and try again.", "Error", System.Windows.Forms.MessageBoxButtons.OK);
            }
            else
            {
                System.Reflection.Assembly assembly = System.Reflection.Assembly.Load(assemblyName);
                if (assembly != null)
                {
                    result = (IBinLogic)assembly.CreateInstance(className, true);
                }
                else
                {
                    TormeVex.ZALDETIABox.Show("Error occurred when attempting to create IBinLogic object " + assemblyName + "." + className, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                }
            }
            return result;
        }

        /// <summary>
        /// This uses the same loading steps as CreateBinLogicObject, but casts to the first machine
        /// interface. CreateOutputMachine uses it for every class outside the four names it lists,
        /// and OutputCNCMachineFiles uses it with fixed names.
        /// </summary>
        private static ICreateMachineIntegrationFile CreateMachineIntegrationObject(string assemblyName, string className)
        {
            ICreateMachineIntegrationFile result = null;
            if (assemblyName.Length == 0 || className.Length == 0)
            {
                TormeVex.ZALDETIABox.Show("Machine's assembly and/or class fields are not set; please setup the machine and try again.", "Error", System.Windows.Forms.MessageBoxButtons.OK);
            }
            else
            {
                System.Reflection.Assembly assembly = System.Reflection.Assembly.Load(assemblyName);
                if (assembly != null)
                {
                    result = (ICreateMachineIntegrationFile)assembly.CreateInstance(className, true);
                }
                else
                {
                    TormeVex.ZALDETIABox.Show("Error occurred when attempting to create ICreateMachineIntegrationFile object " + assemblyName + "." + className, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                }
            }
            return result;
        }

        /// <summary>
        /// This is the same loader, cast to the second machine interface. CreateOutputMachine uses
        /// it only for the four class names it compares.
        /// </summary>
        private static ICreateMachineIntegrationFile2 CreateMachineIntegrationObject2(string assemblyName, string className)
        {
            ICreateMachineIntegrationFile2 result = null;
            if (assemblyName.Length == 0 || className.Length == 0)
            {
                TormeVex.ZALDETIABox.Show("Machine's assembly and/or class fields are not set; please setup the machine and try again.", "Error", System.Windows.Forms.MessageBoxButtons.OK);
            }
            else
            {
                System.Reflection.Assembly assembly = System.Reflection.Assembly.Load(assemblyName);
                if (assembly != null)
                {
                    result = (ICreateMachineIntegrationFile2)assembly.CreateInstance(className, true);
                }
                else
                {
                    TormeVex.ZALDETIABox.Show("Error occurred when attempting to create ICreateMachineIntegrationFile object " + assemblyName + "." + className, "Error", System.Windows.Forms.MessageBoxButtons.OK);
                }
            }
            return result;
        }

        /// <summary>
        /// The method returns false only when path resolution or the integration's CreateOutputFile
        /// reports false. A machine with an empty assembly or class name is skipped and returns
        /// true, and so is a machine whose integration object could not be created. sCounter is
        /// forwarded to the path helper, where it becomes a file name suffix.
        /// </summary>
        private bool CreateOutputMachine(MachineSchedule oM, System.Collections.Generic.List<string> oID, int BatchID, string sCounter, int scheduleID)
        {
            bool flag = true;
            // The machine's assembly and class names must both be set, or nothing is written and
            // the result stays true.
            if (oM.Assembly.Length > 0 && oM.Class.Length > 0)
            {
                // The class names are compared without regard to case. These four integrations use
                // the second interface, which takes the batch orders list.
                if (oM.Class.ToUpper() == "ZALDETIA.SCHEDULERNET.WEGOMAINTEGRATION" || oM.Class.ToUpper() == "ZALDETIA.SCHEDULERNET.JOSEPHINTEGRATION" || oM.Class.ToUpper() == "ZALDETIA.SCHEDULERNET.DEMICHELE" || oM.Class.ToUpper() == "ZALDETIA.SCHEDULERNET.UrbanWelder".ToUpper())
                {
                    ICreateMachineIntegrationFile2 createMachineIntegrationFile = MainSchedulesControl.CreateMachineIntegrationObject2(oM.Assembly, oM.Class);
                    if (createMachineIntegrationFile != null)
                    {
                        createMachineIntegrationFile.DataAccess = this.m_oDataAccess;
                        // Both interfaces receive the loaded "MachineIntegrationParams"
                        // configuration section as their ConfigXML.
                        createMachineIntegrationFile.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                        // A machine view is used only when one is set and the schedule has no
                        // lineal optimization. OutputMachineFiles applies the same test to the IDs
                        // it passes in.
                        createMachineIntegrationFile.UseView = (oM.ViewID != 0 && !this.m_oCurrentMasterSchedule.HasLinealOptimization);
                        createMachineIntegrationFile.CurrentViewType = this.m_eCurrentViewType;
                        // The CNC integration is not written here. It is handled separately by
                        // OutputCNCMachineFiles during release.
                        if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            // The PMC glass integration is given the batch name.
                            // GetOutputFileMachineIntegration uses that name as the file
                            // extension.
                            if (oM.Assembly.ToLower().Equals("Scheduler.PMCGlassIntegration".ToLower()))
                            {
                                flag &= this.GetOutputFileMachineIntegration(ref createMachineIntegrationFile, oM, this.m_sBatchName, sCounter);
                            }
                            else
                            {
                                flag &= this.GetOutputFileMachineIntegration(ref createMachineIntegrationFile, oM, string.Empty, sCounter);
                            }
                        }
                        // Urban receives the batch name as its only order entry. The other
                        // second-interface machines receive AssBatchOrders, which
                        // DoReleaseToWIPRelatedSchedules fills.
                        if (oM.Assembly.ToLower().Equals("Scheduler.UrbanIntegration".ToLower()))
                        {
                            // The list has one element, the last batch name reserved by a release
                            // dialog, for example ["B100"] when the batch was named B100.
                            System.Collections.Generic.List<string> list = new System.Collections.Generic.List<string>
                            {
                                this.m_sBatchName
                            };
                            // ViewPerformanceTimer records the time spent inside the using block
                            // under the given name and message.
                            using (new ZALDETIA.View.ViewPerformanceTimer("CreateOutputMachine", "Outputting machine files for Urban completed", null))
                            {
                                flag &= createMachineIntegrationFile.CreateOutputFile(BatchID, oM.MachineID, list, oID);
                            }
                        }
                        else if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            using (new ZALDETIA.View.ViewPerformanceTimer("CreateOutputMachine", "Outputting machine files completed", null))
                            {
                                // oID holds the machine's sequence IDs as strings. They come
                                // either from the selected items or from the machine's requeried
                                // view.
                                flag &= createMachineIntegrationFile.CreateOutputFile(BatchID, oM.MachineID, this.AssBatchOrders, oID);
                            }
                        }
                    }
                }
                else
                {
                    // First-interface integrations get their file paths from the overload that
                    // honours the override extensions, and then they receive their inputs as one
                    // CreateOutputFileParameters object that also includes the schedule ID.
                    ICreateMachineIntegrationFile iCreateMachineIntegrationFile = MainSchedulesControl.CreateMachineIntegrationObject(oM.Assembly, oM.Class);
                    if (iCreateMachineIntegrationFile != null)
                    {
                        iCreateMachineIntegrationFile.DataAccess = this.m_oDataAccess;
                        iCreateMachineIntegrationFile.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                        iCreateMachineIntegrationFile.UseView = (oM.ViewID != 0 && !this.m_oCurrentMasterSchedule.HasLinealOptimization);
                        iCreateMachineIntegrationFile.CurrentViewType = this.m_eCurrentViewType;
                        if (!oM.Assembly.ToLower().Equals("Scheduler.CNCIntegration".ToLower()))
                        {
                            flag &= this.GetOutputFileMachineIntegration(ref iCreateMachineIntegrationFile, oM, string.Empty, sCounter);
                            using (new ZALDETIA.View.ViewPerformanceTimer("CreateOutputMachine", "Outputting machine files completed", null))
                            {
                                flag &= iCreateMachineIntegrationFile.CreateOutputFile(new CreateOutputFileParameters()
                                {
                                    BatchID = BatchID,
                                    MachineID = oM.MachineID,
                                    ViewData = oID,
                                    ScheduleID = scheduleID
                                });
                            }
                        }
                    }
                }
            }
            // The results of the path resolution and the file output are combined with AND, so one
            // failure makes the machine report false.
            return flag;
        }

        /// <summary>
        /// The sequence IDs of the view's items are collected once. Each selected machine then gets
        /// those IDs, or, when it has its own view, the IDs from a requery through that view, and
        /// then CreateOutputMachine runs for it. The method returns false if any machine returns
        /// false. Exceptions are shown and do not change the result.
        /// </summary>
        private bool OutputMachineFiles(ZALDETIA.View.IView view, System.Collections.Generic.List<MachineSchedule> alSelectedMachines, int BatchID, string sCounter, int ScheduleID, ScheduleTypes oScheduleTypes, int sessionID)
        {
            bool result = true;
            System.Collections.Generic.List<int> sequenceIDs = new System.Collections.Generic.List<int>();
            // Items without a tag add no ID, so a view of bare items still gives one ID for each
            // tagged item.
            for (int i = 0; i < view.ViewItems.Count; i++)
            {
                ZALDETIA.View.IViewItem viewItem = view.ViewItems[i];
                if (viewItem.Tag != null)
                {
                    sequenceIDs.Add(viewItem.Tag.SequenceID);
                }
            }
            for (int j = 0; j < alSelectedMachines.Count; j++)
            {
                // By default, each machine receives the sequence IDs of the view's items as
                // strings. When the machine has a view, the list is replaced by the IDs from a
                // requery through that view.
                System.Collections.Generic.List<string> machineSequenceIDs = sequenceIDs.ConvertAll<string>((int x) => x.ToString());
                MachineSchedule machineSchedule = alSelectedMachines[j];
                // The machine's own view is loaded and requeried with the release session. Its
                // item order and filtering then decide which IDs reach the integration.
                if (machineSchedule.ViewID != 0 && !this.m_oCurrentMasterSchedule.HasLinealOptimization)
                {
                    // The machine view is chosen in order: the view stored under the machine's
                    // ViewID, then the view passed in, then a generated default for the schedule
                    // type.
                    ZALDETIA.View.IView iView = null;
                    if (machineSchedule.ViewID != 0)
                    {
                        iView = this.m_oDataAccess.GetViewByID(machineSchedule.ViewID);
                    }
                    if (iView == null)
                    {
                        // When the machine's view cannot be loaded, the caller's own view is used.
                        // Its items are then cleared and replaced by the requery, which changes
                        // the view the caller passed in.
                        iView = view;
                    }
                    if (iView == null)
                    {
                        if (oScheduleTypes == ScheduleTypes.Assembly)
                        {
                            iView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                        }
                        else
                        {
                            iView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                        }
                    }
                    iView.ViewItems.Clear();
                    // The requery goes through the release filter session with no assembly
                    // instruction, so only the released sequences come back, filtered and ordered
                    // by the machine's view.
                    this.DoRefreshViewRelatedSchedule(iView, sequenceIDs, ScheduleID, string.Empty, oScheduleTypes, sessionID);
                    machineSequenceIDs.Clear();
                    for (int k = 0; k < iView.ViewItems.Count; k++)
                    {
                        ZALDETIA.View.IViewItem machineViewItem = iView.ViewItems[k];
                        if (machineViewItem.Tag != null)
                        {
                            machineSequenceIDs.Add(machineViewItem.Tag.SequenceID.ToString());
                        }
                    }
                    // This is an optional XML copy of the data source, written to the configured
                    // folder. The file is named schedule_machine_timestamp.xml with invalid
                    // characters removed. It is written from the view passed in, not from the
                    // machine's view.
                    if (machineSchedule.UseViewDataSourceOnly && !string.IsNullOrEmpty(this.m_oConfig.MachineIntegrationDataSourcePath))
                    {
                        string xml = view.GenerateReportXml();
                        string scheduleName = this.m_oDataAccess.GetScheduleName(ScheduleID);
                        // AddDataSourceInfo needs a Description element in the XML produced by
                        // GenerateReportXml, or InsertAfter fails and the error dialog below
                        // reports it for this machine.
                        this.AddDataSourceInfo(ref xml, scheduleName, machineSchedule.MachineName);
                        // The timestamp uses a 12-hour clock with an AM/PM suffix, for example
                        // 2020-01-02_03-04-05-PM. Two writes within the same second overwrite each
                        // other.
                        string path = $"{scheduleName}_{machineSchedule.MachineName}_{System.DateTime.Now.ToString("yyyy-MM-dd_hh-mm-ss-tt")}.xml";
                        // Invalid characters are removed separately from the folder and from the
                        // file name before Path.Combine joins them. The StreamWriter creates the
                        // file or overwrites one with the same name.
                        using (System.IO.StreamWriter streamWriter = new System.IO.StreamWriter(System.IO.Path.Combine(ReportingHelper.RemoveInvalidPathChars(this.m_oConfig.MachineIntegrationDataSourcePath), ReportingHelper.RemoveInvalidFileNameChars(path))))
                        {
                            streamWriter.Write(xml);
                        }
                    }
                }
                // An exception from one machine is shown to the user, and the loop goes on to the
                // next machine. Only a false return affects the result.
                try
                {
                    // The try covers only the integration call. An exception in the view requery
                    // or in the XML copy above leaves this method and reaches the caller.
                    result &= this.CreateOutputMachine(machineSchedule, machineSequenceIDs, BatchID, sCounter, ScheduleID);
                }
                catch (System.Exception e)
                {
                    ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(e);
                    errorHandler.ShowDialog();
                    errorHandler.Dispose();
                }
            }
            // The list is cleared only after every machine has built its own string copy from it.
            sequenceIDs.Clear();
            sequenceIDs = null;
            return result;
        }

        /// <summary>
        /// Each new element is inserted straight after Description, so the last one inserted ends
        /// up first. The final order is Description, ScheduleName, MachineName, UserName. The XML
        /// must contain a Description element, or InsertAfter gets a null reference node.
        /// </summary>
        void AddDataSourceInfo(ref string xml, string scheduleName, string machineName)
        {
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.LoadXml(xml);
            XmlElement docElement = xmlDoc.DocumentElement;
            // GetElementsByTagName finds a Description element at any depth. InsertAfter, however,
            // needs it to be a direct child of the document element.
            XmlNode descriptionNode = docElement.GetElementsByTagName("Description")[0];

            XmlElement userElem = xmlDoc.CreateElement("UserName");
            // The user name comes from the application object, so it names whoever ran the
            // release, not the owner of the schedule.
            userElem.InnerText = m_clsAppObject.User.UserName;
            docElement.InsertAfter(userElem, descriptionNode);

            XmlElement machineElem = xmlDoc.CreateElement("MachineName");
            machineElem.InnerText = machineName;
            docElement.InsertAfter(machineElem, descriptionNode);

            XmlElement scheduleElem = xmlDoc.CreateElement("ScheduleName");
            scheduleElem.InnerText = scheduleName;
            docElement.InsertAfter(scheduleElem, descriptionNode);

            xml = xmlDoc.InnerXml;
        }

        /// <summary>
        /// This works out the output paths for the first and second files of a first-interface
        /// machine. The setup can come from the machine record or from the integration's default
        /// file name in the form name.ext. If a piece is missing, the user is asked with a save
        /// dialog. Derived values are written back to the machine, and it is saved when anything
        /// was defaulted.
        /// </summary>
        private bool GetOutputFileMachineIntegration(ref ICreateMachineIntegrationFile oMachineIntegration, TormeVex.Scheduling.Machine oM, string sBatchName, string sCounter)
        {
            string fullFilePath = string.Empty;
            bool saveMachine = false;
            string fileName = string.Empty;
            string fileExtension = string.Empty;
            string defaultFilePath = string.Empty;
            // The separator is the dot. Name and extension are split at every dot, and only the
            // first two parts are used.
            char separator = System.Convert.ToChar(".");
            // A counter of "0" means the first schedule in a related release, and it adds no
            // suffix. Later counters are appended to the file name, for example name1.ext.
            if (sCounter == "0")
            {
                sCounter = string.Empty;
            }
            // A default file name of "cut.txt" splits into ["cut", "txt"], "cut" gives ["cut"],
            // and an empty string gives [""]. In the empty case the name fallback below takes an
            // empty string and still flags the machine to be saved.
            string[] defaultFileNameParts = oMachineIntegration.DefaultFileName1.Split(new char[]
            {
                separator
            });
            // A batch name takes the place of the extension. When the machine has no extension of
            // its own, the machine is flagged to be saved.
            if (sBatchName != string.Empty)
            {
                fileExtension = sBatchName.Trim();
                if (oM.FileExt1 == string.Empty)
                {
                    saveMachine = true;
                }
            }
            else if (oM.OverrideExt1 != string.Empty)
            {
                fileExtension = oM.OverrideExt1;
            }
            else if (oM.FileExt1 != string.Empty)
            {
                fileExtension = oM.FileExt1;
            }
            else if (defaultFileNameParts.Length > 1)
            {
                fileExtension = defaultFileNameParts[1].Trim();
                oM.FileExt1 = fileExtension;
                saveMachine = true;
            }
            // A name taken from the integration default is copied into FileName1 and the machine
            // is flagged, so the next run finds it stored.
            if (oM.FileName1 != string.Empty)
            {
                fileName = oM.FileName1;
            }
            else if (defaultFileNameParts.Length != 0)
            {
                fileName = defaultFileNameParts[0].Trim();
                oM.FileName1 = fileName;
                saveMachine = true;
            }
            // A stored folder that no longer exists leaves defaultFilePath empty. That forces the
            // save dialog below and flags the machine to be saved.
            if (oM.FilePath != string.Empty)
            {
                if (System.IO.Directory.Exists(oM.FilePath))
                {
                    defaultFilePath = oM.FilePath;
                    // A trailing backslash is added so the folder and the file name can simply be
                    // joined.
                    if (!defaultFilePath.EndsWith("\\"))
                    {
                        defaultFilePath = defaultFilePath.Trim() + "\\";
                    }
                }
                else
                {
                    saveMachine = true;
                }
            }
            else
            {
                saveMachine = true;
                // When the machine has no folder, the integration's OutputFilePath1 is used as the
                // folder if it names an existing directory. Later in this method OutputFilePath1
                // is overwritten with the full file path.
                if (oMachineIntegration.OutputFilePath1 != string.Empty && System.IO.Directory.Exists(oMachineIntegration.OutputFilePath1))
                {
                    defaultFilePath = oMachineIntegration.OutputFilePath1;
                    oM.FilePath = defaultFilePath;
                }
            }
            // The path is built without a dialog only when the folder, the name and an extension
            // are all known. The result is folder + name + counter + "." + extension, for example
            // C:\out\cut1.txt.
            if (defaultFilePath.Trim() != string.Empty && oM.FileName1.Trim() != string.Empty && (oM.FileExt1.Trim() != string.Empty || oM.OverrideExt1.Trim() != string.Empty))
            {
                // The test reads the machine's stored fields, not fileExtension. When the
                // extension came only from a batch name and the machine stores none, the dialog is
                // still shown. With folder C:\out\, name cut, counter 2 and extension txt, the
                // path is C:\out\cut2.txt.
                fullFilePath = defaultFilePath.Trim() + fileName.Trim() + sCounter.Trim() + "." + fileExtension;
            }
            else
            {
                System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();
                // For extension txt the filter becomes "txt Files(*.txt)|*.txt|All files
                // (*.*)|*.*". With no extension, only the All files filter is offered.
                if (fileExtension != string.Empty)
                {
                    saveFileDialog.DefaultExt = fileExtension;
                    saveFileDialog.Filter = string.Concat(new string[]
                    {
                        fileExtension,
                        " Files(*.",
                        fileExtension,
                        ")|*.",
                        fileExtension,
                        "|All files (*.*)|*.*"
                    });
                }
                else
                {
                    saveFileDialog.Filter = "All files (*.*)|*.*";
                }
                saveFileDialog.Title = "Save File As";
                // The proposed name is built in steps: the name and counter, then the extension
                // when one is known, then the folder in front. For example, "cut2" becomes
                // "cut2.txt" and then "C:\out\cut2.txt".
                saveFileDialog.FileName = fileName + sCounter.Trim();
                if (fileExtension.Trim() != string.Empty)
                {
                    saveFileDialog.FileName = fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                }
                if (defaultFilePath.Trim() != string.Empty)
                {
                    saveFileDialog.FileName = defaultFilePath + saveFileDialog.FileName;
                }
                // AddExtension appends DefaultExt when the user types a name without one, and
                // OverwritePrompt asks before an existing file is chosen. RestoreDirectory puts
                // the process's current directory back after the dialog closes.
                saveFileDialog.AddExtension = true;
                saveFileDialog.CreatePrompt = false;
                saveFileDialog.OverwritePrompt = true;
                saveFileDialog.RestoreDirectory = true;
                // Cancelling the dialog stops the output for this machine, and nothing further is
                // saved.
                if (saveFileDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return false;
                }
                fullFilePath = saveFileDialog.FileName;
                // The chosen path is split at the last backslash. The name is the part before the
                // first dot, and the extension is the part after it.
                defaultFilePath = fullFilePath.Substring(0, fullFilePath.LastIndexOf("\\") + 1);
                string[] chosenFileNameParts = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1).Split(new char[]
                {
                    separator
                });
                // A chosen name with no dot keeps the whole name and an empty extension.
                fileName = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1);
                fileExtension = string.Empty;
                if (chosenFileNameParts.Length > 1)
                {
                    fileName = chosenFileNameParts[0];
                    fileExtension = chosenFileNameParts[1];
                }
                // The name is cut to its first 100 characters.
                if (fileName.Length > 100)
                {
                    fileName = fileName.Substring(0, 100);
                }
                if (fileExtension.Length > 100)
                {
                    fileExtension = fileExtension.Substring(0, 5);
                }
            }
            // The integration writes to this exact path. fullFilePath stays empty only if neither
            // the direct build nor the dialog ran, which cannot happen because one of the two
            // always does.
            oMachineIntegration.OutputFilePath1 = fullFilePath;
            // Any existing file at the target path is deleted first, so the integration always
            // writes a new file.
            if (System.IO.File.Exists(fullFilePath))
            {
                System.IO.File.Delete(fullFilePath);
            }
            // A second output file is handled only when the integration or the machine defines
            // one. The resolution follows the same steps as the first file, using the fields
            // ending in 2.
            if (oMachineIntegration.DefaultFileName2 != string.Empty || oM.FileExt2 != string.Empty || oM.FileName2 != string.Empty || oM.FilePath2 != string.Empty)
            {
                // The locals are reset so that nothing from the first file's folder, name or
                // extension carries over into the second file.
                fileName = string.Empty;
                fileExtension = string.Empty;
                defaultFilePath = string.Empty;
                defaultFileNameParts = oMachineIntegration.DefaultFileName2.Split(new char[]
                {
                    separator
                });
                // The batch name replaces the second extension as well, so with a batch name both
                // files share the same extension.
                if (sBatchName != string.Empty)
                {
                    fileExtension = sBatchName.Trim();
                    if (oM.FileExt2 == string.Empty)
                    {
                        saveMachine = true;
                    }
                }
                else if (oM.OverrideExt2 != string.Empty)
                {
                    fileExtension = oM.OverrideExt2;
                }
                else if (oM.FileExt2 != string.Empty)
                {
                    fileExtension = oM.FileExt2;
                }
                else if (defaultFileNameParts.Length > 1)
                {
                    fileExtension = defaultFileNameParts[1].Trim();
                    oM.FileExt2 = fileExtension;
                    saveMachine = true;
                }
                if (oM.FileName2 != string.Empty)
                {
                    fileName = oM.FileName2;
                }
                else if (defaultFileNameParts.Length != 0)
                {
                    fileName = defaultFileNameParts[0].Trim();
                    oM.FileName2 = fileName;
                    saveMachine = true;
                }
                if (oM.FilePath2 != string.Empty)
                {
                    if (System.IO.Directory.Exists(oM.FilePath2))
                    {
                        defaultFilePath = oM.FilePath2;
                        if (!defaultFilePath.EndsWith("\\"))
                        {
                            defaultFilePath = defaultFilePath.Trim() + "\\";
                        }
                    }
                    else
                    {
                        saveMachine = true;
                    }
                }
                else
                {
                    // Unlike the first file, the second file has no fallback to the integration's
                    // folder. A machine without FilePath2 always reaches the save dialog for it.
                    saveMachine = true;
                }
                if (defaultFilePath.Trim() != string.Empty && oM.FileName2.Trim() != string.Empty && (oM.FileExt2.Trim() != string.Empty || oM.OverrideExt2 != string.Empty))
                {
                    fullFilePath = defaultFilePath.Trim() + fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                }
                else
                {
                    System.Windows.Forms.SaveFileDialog saveFileDialog2 = new System.Windows.Forms.SaveFileDialog();
                    if (fileExtension != string.Empty)
                    {
                        saveFileDialog2.DefaultExt = fileExtension;
                        saveFileDialog2.Filter = string.Concat(new string[]
                        {
                            fileExtension,
                            " Files(*.",
                            fileExtension,
                            ")|*.",
                            fileExtension,
                            "|All files (*.*)|*.*"
                        });
                    }
                    else
                    {
                        saveFileDialog2.Filter = "All files (*.*)|*.*";
                    }
                    saveFileDialog2.Title = "Save File As";
                    saveFileDialog2.FileName = fileName + sCounter.Trim();
                    if (fileExtension.Trim() != string.Empty)
                    {
                        saveFileDialog2.FileName = fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                    }
                    if (defaultFilePath.Trim() != string.Empty)
                    {
                        saveFileDialog2.FileName = defaultFilePath + saveFileDialog2.FileName;
                    }
                    saveFileDialog2.AddExtension = true;
                    saveFileDialog2.CreatePrompt = false;
                    saveFileDialog2.OverwritePrompt = true;
                    saveFileDialog2.RestoreDirectory = true;
                    // Cancelling the second dialog returns false after the first file path has
                    // already been set and any old first file has been deleted. The machine is not
                    // saved on this path.
                    if (saveFileDialog2.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    {
                        return false;
                    }
                    fullFilePath = saveFileDialog2.FileName;
                    defaultFilePath = fullFilePath.Substring(0, fullFilePath.LastIndexOf("\\") + 1);
                    string[] chosenFileNameParts = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1).Split(new char[]
                    {
                        separator
                    });
                    fileName = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1);
                    fileExtension = string.Empty;
                    if (chosenFileNameParts.Length > 1)
                    {
                        fileName = chosenFileNameParts[0];
                        fileExtension = chosenFileNameParts[1];
                    }
                    if (fileName.Length > 100)
                    {
                        fileName = fileName.Substring(0, 100);
                    }
                    if (fileExtension.Length > 100)
                    {
                        fileExtension = fileExtension.Substring(0, 5);
                    }
                }
                // The integration writes its second output to this path.
                oMachineIntegration.OutputFilePath2 = fullFilePath;
                if (System.IO.File.Exists(fullFilePath))
                {
                    System.IO.File.Delete(fullFilePath);
                }
            }
            // The machine is saved only when a default was applied, or when a configured folder
            // was missing. Otherwise the stored setup is left unchanged.
            if (saveMachine)
            {
                this.m_oDataAccess.SaveMachine(oM);
            }
            // True means both paths were resolved and any old files at those paths were deleted.
            return true;
        }

        /// <summary>
        /// This is the version for the second interface. Unlike the first version, it has no
        /// override extension, and it always writes the final folder, name and extension back to
        /// the machine before the save check.
        /// </summary>
        private bool GetOutputFileMachineIntegration(ref ICreateMachineIntegrationFile2 oMachineIntegration, TormeVex.Scheduling.Machine oM, string sBatchName, string sCounter)
        {
            string fullFilePath = string.Empty;
            bool saveMachine = false;
            string fileName = string.Empty;
            string fileExtension = string.Empty;
            string defaultFilePath = string.Empty;
            char separator = System.Convert.ToChar(".");
            // The counter works the same way as in the first version: "0" adds nothing, and "1"
            // gives name1.ext.
            if (sCounter == "0")
            {
                sCounter = string.Empty;
            }
            string[] defaultFileNameParts = oMachineIntegration.DefaultFileName1.Split(new char[]
            {
                separator
            });
            // The extension is taken in this order: the batch name, then FileExt1, then the
            // extension of the integration's default file name. There is no override extension in
            // this version.
            if (sBatchName != string.Empty)
            {
                fileExtension = sBatchName.Trim();
                if (oM.FileExt1 == string.Empty)
                {
                    saveMachine = true;
                }
            }
            else if (oM.FileExt1 != string.Empty)
            {
                fileExtension = oM.FileExt1;
            }
            else if (defaultFileNameParts.Length > 1)
            {
                // The default extension is not stored on the machine at this point. It reaches
                // FileExt1 only through the write-back after the path is resolved.
                fileExtension = defaultFileNameParts[1].Trim();
                saveMachine = true;
            }
            if (oM.FileName1 != string.Empty)
            {
                fileName = oM.FileName1;
            }
            else if (defaultFileNameParts.Length != 0)
            {
                fileName = defaultFileNameParts[0].Trim();
                saveMachine = true;
            }
            if (oM.FilePath != string.Empty)
            {
                if (System.IO.Directory.Exists(oM.FilePath))
                {
                    defaultFilePath = oM.FilePath;
                    if (!defaultFilePath.EndsWith("\\"))
                    {
                        defaultFilePath = defaultFilePath.Trim() + "\\";
                    }
                }
                else
                {
                    saveMachine = true;
                }
            }
            else
            {
                saveMachine = true;
                // The integration folder is used only for this run. It is stored as FilePath in
                // the write-back below.
                if (oMachineIntegration.OutputFilePath1 != string.Empty && System.IO.Directory.Exists(oMachineIntegration.OutputFilePath1))
                {
                    defaultFilePath = oMachineIntegration.OutputFilePath1;
                }
            }
            // Only the machine's stored extension counts here. A batch name on its own does not
            // avoid the save dialog.
            if (defaultFilePath.Trim() != string.Empty && oM.FileName1.Trim() != string.Empty && oM.FileExt1.Trim() != string.Empty)
            {
                // With folder D:\files\, name cut, counter 1 and stored extension txt, the path is
                // D:\files\cut1.txt.
                fullFilePath = defaultFilePath.Trim() + fileName.Trim() + sCounter.Trim() + "." + fileExtension;
            }
            else
            {
                System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();
                if (fileExtension != string.Empty)
                {
                    saveFileDialog.DefaultExt = fileExtension;
                    saveFileDialog.Filter = string.Concat(new string[]
                    {
                        fileExtension,
                        " Files(*.",
                        fileExtension,
                        ")|*.",
                        fileExtension,
                        "|All files (*.*)|*.*"
                    });
                }
                else
                {
                    saveFileDialog.Filter = "All files (*.*)|*.*";
                }
                saveFileDialog.Title = "Save File As";
                saveFileDialog.FileName = fileName + sCounter.Trim();
                if (fileExtension.Trim() != string.Empty)
                {
                    saveFileDialog.FileName = fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                }
                if (defaultFilePath.Trim() != string.Empty)
                {
                    saveFileDialog.FileName = defaultFilePath + saveFileDialog.FileName;
                }
                saveFileDialog.AddExtension = true;
                saveFileDialog.CreatePrompt = false;
                saveFileDialog.OverwritePrompt = true;
                saveFileDialog.RestoreDirectory = true;
                // Cancelling returns false before the write-back, so the machine keeps its old
                // fields and is not saved.
                if (saveFileDialog.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                {
                    return false;
                }
                fullFilePath = saveFileDialog.FileName;
                defaultFilePath = fullFilePath.Substring(0, fullFilePath.LastIndexOf("\\") + 1);
                string[] chosenFileNameParts = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1).Split(new char[]
                {
                    separator
                });
                fileName = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1);
                fileExtension = string.Empty;
                if (chosenFileNameParts.Length > 1)
                {
                    fileName = chosenFileNameParts[0];
                    fileExtension = chosenFileNameParts[1];
                }
                if (fileName.Length > 100)
                {
                    fileName = fileName.Substring(0, 100);
                }
                if (fileExtension.Length > 100)
                {
                    fileExtension = fileExtension.Substring(0, 5);
                }
            }
            // The folder, name and extension that were used are stored on the machine, so the next
            // run can build the path without a dialog if the machine is saved.
            oM.FilePath = defaultFilePath;
            oM.FileName1 = fileName;
            // When the extension came from a batch name, FileExt1 now holds that batch name, for
            // example B100. When the chosen file had no dot, FileExt1 becomes empty, and the next
            // run shows the dialog again.
            oM.FileExt1 = fileExtension;
            oMachineIntegration.OutputFilePath1 = fullFilePath;
            if (System.IO.File.Exists(fullFilePath))
            {
                System.IO.File.Delete(fullFilePath);
            }
            if (oMachineIntegration.DefaultFileName2 != string.Empty || oM.FileExt2 != string.Empty || oM.FileName2 != string.Empty || oM.FilePath2 != string.Empty)
            {
                fileName = string.Empty;
                fileExtension = string.Empty;
                defaultFilePath = string.Empty;
                defaultFileNameParts = oMachineIntegration.DefaultFileName2.Split(new char[]
                {
                    separator
                });
                // The second file follows the same order: the batch name, then FileExt2, then the
                // extension of the integration's second default name.
                if (sBatchName != string.Empty)
                {
                    fileExtension = sBatchName.Trim();
                    if (oM.FileExt2 == string.Empty)
                    {
                        saveMachine = true;
                    }
                }
                else if (oM.FileExt2 != string.Empty)
                {
                    fileExtension = oM.FileExt2;
                }
                else if (defaultFileNameParts.Length > 1)
                {
                    fileExtension = defaultFileNameParts[1].Trim();
                    saveMachine = true;
                }
                if (oM.FileName2 != string.Empty)
                {
                    fileName = oM.FileName2;
                }
                else if (defaultFileNameParts.Length != 0)
                {
                    fileName = defaultFileNameParts[0].Trim();
                    saveMachine = true;
                }
                if (oM.FilePath2 != string.Empty)
                {
                    if (System.IO.Directory.Exists(oM.FilePath2))
                    {
                        defaultFilePath = oM.FilePath2;
                        if (!defaultFilePath.EndsWith("\\"))
                        {
                            defaultFilePath = defaultFilePath.Trim() + "\\";
                        }
                    }
                    else
                    {
                        saveMachine = true;
                    }
                }
                else
                {
                    // No FilePath2 means the dialog is shown for the second file, and the chosen
                    // folder is stored in the write-back below.
                    saveMachine = true;
                }
                if (defaultFilePath.Trim() != string.Empty && oM.FileName2.Trim() != string.Empty && oM.FileExt2.Trim() != string.Empty)
                {
                    fullFilePath = defaultFilePath.Trim() + fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                }
                else
                {
                    System.Windows.Forms.SaveFileDialog saveFileDialog2 = new System.Windows.Forms.SaveFileDialog();
                    if (fileExtension != string.Empty)
                    {
                        saveFileDialog2.DefaultExt = fileExtension;
                        saveFileDialog2.Filter = string.Concat(new string[]
                        {
                            fileExtension,
                            " Files(*.",
                            fileExtension,
                            ")|*.",
                            fileExtension,
                            "|All files (*.*)|*.*"
                        });
                    }
                    else
                    {
                        saveFileDialog2.Filter = "All files (*.*)|*.*";
                    }
                    saveFileDialog2.Title = "Save File As";
                    saveFileDialog2.FileName = fileName + sCounter.Trim();
                    if (fileExtension.Trim() != string.Empty)
                    {
                        saveFileDialog2.FileName = fileName.Trim() + sCounter.Trim() + "." + fileExtension;
                    }
                    if (defaultFilePath.Trim() != string.Empty)
                    {
                        saveFileDialog2.FileName = defaultFilePath + saveFileDialog2.FileName;
                    }
                    saveFileDialog2.AddExtension = true;
                    saveFileDialog2.CreatePrompt = false;
                    saveFileDialog2.OverwritePrompt = true;
                    saveFileDialog2.RestoreDirectory = true;
                    if (saveFileDialog2.ShowDialog() != System.Windows.Forms.DialogResult.OK)
                    {
                        return false;
                    }
                    fullFilePath = saveFileDialog2.FileName;
                    defaultFilePath = fullFilePath.Substring(0, fullFilePath.LastIndexOf("\\") + 1);
                    string[] chosenFileNameParts = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1).Split(new char[]
                    {
                        separator
                    });
                    fileName = fullFilePath.Substring(fullFilePath.LastIndexOf("\\") + 1);
                    fileExtension = string.Empty;
                    if (chosenFileNameParts.Length > 1)
                    {
                        fileName = chosenFileNameParts[0];
                        fileExtension = chosenFileNameParts[1];
                    }
                    if (fileName.Length > 100)
                    {
                        fileName = fileName.Substring(0, 100);
                    }
                    if (fileExtension.Length > 100)
                    {
                        fileExtension = fileExtension.Substring(0, 5);
                    }
                }
                // The second file's folder, name and extension are stored on the machine in the
                // same way as the first file's.
                oM.FilePath2 = defaultFilePath;
                oM.FileName2 = fileName;
                oM.FileExt2 = fileExtension;
                oMachineIntegration.OutputFilePath2 = fullFilePath;
                if (System.IO.File.Exists(fullFilePath))
                {
                    System.IO.File.Delete(fullFilePath);
                }
            }
            // Even when saveMachine is false, the fields written back above stay changed on the
            // machine object in memory.
            if (saveMachine)
            {
                this.m_oDataAccess.SaveMachine(oM);
            }
            return true;
        }

        /// <summary>
        /// The cached list from the last tree rebuild is searched in order, and the first schedule
        /// with a matching ID is returned. Null is returned when no schedule matches, for example
        /// for a schedule created on the server after the last refresh.
        /// </summary>
        private MasterSchedule GetMasterSchedule(int scheduleID)
        {
            MasterSchedule result = null;
            for (int i = 0; i < this.m_alMasterSchedules.Count; i++)
            {
                MasterSchedule masterSchedule = this.m_alMasterSchedules[i];
                if (masterSchedule.ScheduleID == scheduleID)
                {
                    result = masterSchedule;
                    break;
                }
            }
            return result;
        }

        /// <summary>
        /// With no binning assembly or class on the schedule, there is nothing to bin, and the call
        /// counts as a success. An empty name also counts as a success after the setup message.
        /// </summary>
        private bool RunBinLogic(int scheduleID, System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            bool result = false;
            // The binning assembly and class names come from the cached schedule. BinsPerCart is
            // read again from the database below.
            MasterSchedule masterSchedule = GetMasterSchedule(scheduleID);
            if (masterSchedule != null && masterSchedule.BinningAssembly.Length > 0 && masterSchedule.BinningClass.Length > 0)
            {
                IBinLogic binLogic = MainSchedulesControl.CreateBinLogicObject(masterSchedule.BinningAssembly, masterSchedule.BinningClass);
                if (binLogic != null)
                {
                    // A cloned configuration is changed, so a per-schedule bins-per-cart value
                    // does not leak into the shared configuration.
                    SchedulerConfiguration oConfig = this.m_oConfig.Clone();
                    MasterSchedule masterSchedule2 = this.m_oDataAccess.GetMasterSchedule(scheduleID);
                    // The schedule is read again from the database to get the current BinsPerCart.
                    // Zero or less keeps the global setting.
                    if (masterSchedule2 != null && masterSchedule2.BinsPerCart > 0)
                    {
                        oConfig.BinsPerCart = masterSchedule2.BinsPerCart;
                    }
                    binLogic.Initialize(this.m_oDataAccess, oConfig);
                    // The result is whatever CreateBins reports for the selected tags.
                    result = binLogic.CreateBins(items);
                }
                else
                {
                    result = true;
                }
            }
            else
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// This follows the same steps as RunBinLogic, but it passes AssemblySequence objects to
        /// CreateBinsPMS. The related release uses it with sequences that have only their IDs set.
        /// </summary>
        private bool RunBinLogicPMS(int scheduleID, System.Collections.Generic.List<TormeVex.Scheduling.AssemblySequence> items)
        {
            bool result = false;
            MasterSchedule masterSchedule = GetMasterSchedule(scheduleID);
            if (masterSchedule != null && masterSchedule.BinningAssembly.Length > 0 && masterSchedule.BinningClass.Length > 0)
            {
                IBinLogic binLogic = MainSchedulesControl.CreateBinLogicObject(masterSchedule.BinningAssembly, masterSchedule.BinningClass);
                if (binLogic != null)
                {
                    SchedulerConfiguration oConfig = this.m_oConfig.Clone();
                    MasterSchedule masterSchedule2 = this.m_oDataAccess.GetMasterSchedule(scheduleID);
                    if (masterSchedule2 != null && masterSchedule2.BinsPerCart > 0)
                    {
                        oConfig.BinsPerCart = masterSchedule2.BinsPerCart;
                    }
                    binLogic.Initialize(this.m_oDataAccess, oConfig);
                    result = binLogic.CreateBinsPMS(items);
                }
                else
                {
                    result = true;
                }
            }
            else
            {
                result = true;
            }
            return result;
        }

        /// <summary>
        /// This releases the selected items to WIP for one schedule. Release reports and machine
        /// output run inline. When background release is on for an assembly schedule, the work is
        /// queued instead. Timings for each step are recorded against the batch.
        /// </summary>
        private bool DoReleaseToWIPNew(ZALDETIA.View.IView view, System.Collections.Generic.List<ZALDETIA.View.IViewTag> viewTagItems, int scheduleID, ScheduleTypes oScheduleTypes)
        {
            bool result = false;
            // This becomes true when any selected machine uses the CNC integration class. Only
            // then is the selection checked and reduced to CNC inputs.
            bool _saveData = false;
            // These receive the outputs of ValidationForCNCIntegration: a list of work order IDs,
            // or a semicolon-separated string of assembly sequence IDs.
            System.Collections.Generic.List<int> list = null;
            string empty = string.Empty;
            // This holds the filter session ID. It stays 0 unless the inline path fills a session,
            // and the finally block purges only a positive ID.
            int num = 0;
            try
            {
                // Five timing records are made. The search record covers preparing the dialog
                // data, release all covers everything after OK, and the next batch number record
                // times the binning step. The last two cover machine output and printing.
                PerformanceData performanceData = new PerformanceData(PerformanceDataType.Search);
                PerformanceData releaseAllPerformance = new PerformanceData(PerformanceDataType.ReleaseAll);
                PerformanceData nextBatchNumberPerformance = new PerformanceData(PerformanceDataType.NextbatchNumber);
                PerformanceData machineFilesPerformance = new PerformanceData(PerformanceDataType.ReleaseMachineFiles);
                PerformanceData paperworkPerformance = new PerformanceData(PerformanceDataType.ReleasePaperwork);
                // Each size is the count before any already-started items are removed, so a
                // partial release still reports the full selection size.
                performanceData.Size = viewTagItems.Count;
                releaseAllPerformance.Size = viewTagItems.Count;
                nextBatchNumberPerformance.Size = viewTagItems.Count;
                paperworkPerformance.Size = viewTagItems.Count;
                machineFilesPerformance.Size = viewTagItems.Count;
                performanceData.StartDate = System.DateTime.Now;
                ZALDETIA.View.ViewBatch viewBatch = new ZALDETIA.View.ViewBatch();
                // The batch number is reserved before the dialog so the form can show it. The same
                // name is used later to look up the batch ID.
                viewBatch.Name = this.m_oDataAccess.GetNextBatchNumber(this.m_oCurrentMasterSchedule.ScheduleID);
                // The batch name is kept for CreateOutputMachine, which passes it to some
                // integrations.
                this.m_sBatchName = viewBatch.Name;
                FormRelease formRelease = new FormRelease();
                System.Collections.Generic.List<LinkToReportListGroup> linkToReportListGroups = new System.Collections.Generic.List<LinkToReportListGroup>();
                // Link groups are loaded only when the configuration allows changes to schedule
                // link reports. Otherwise the form gets an empty list.
                if (m_oConfig.CanModifyScheduleLinkReport)
                {
                    linkToReportListGroups = this.m_oDataAccess.GetAllLinkToReportListGroupByScheduleLinkType(scheduleID);
                }
                System.Collections.Generic.List<SchedulerActiveReportTypes> reportTypes = new System.Collections.Generic.List<SchedulerActiveReportTypes>();
                reportTypes.Add(SchedulerActiveReportTypes.ShopFloorPaperwork);
                reportTypes.Add(SchedulerActiveReportTypes.Labels);
                reportTypes.Add(SchedulerActiveReportTypes.CutList);
                System.Collections.ArrayList scheduleReportsForMasterSchedule = this.m_oDataAccess.GetScheduleReportsForMasterSchedule(scheduleID, reportTypes);
                // One report list for the three types is split by FindDataAllReports into
                // paperwork, labels and cut list for the form.
                formRelease.Initialize(this.m_eCurrentViewType, this.m_oDataAccess.GetAllCompanyShifts(), ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.MyUtilities.FindDataAllReports(scheduleReportsForMasterSchedule, SchedulerActiveReportTypes.ShopFloorPaperwork, scheduleID), this.m_oDataAccess.GetMachinesScheduleForMasterScheduleByScheduleID(scheduleID), ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.MyUtilities.FindDataAllReports(scheduleReportsForMasterSchedule, SchedulerActiveReportTypes.Labels, scheduleID), ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.MyUtilities.FindDataAllReports(scheduleReportsForMasterSchedule, SchedulerActiveReportTypes.CutList, scheduleID), viewBatch.Name, linkToReportListGroups, m_oConfig);
                performanceData.EndDate = System.DateTime.Now;
                System.Windows.Forms.DialogResult dialogResult = formRelease.ShowDialog(this);
                System.Collections.ArrayList selectedPaperwork = formRelease.SelectedPaperwork;
                System.Collections.Generic.List<MachineSchedule> selectedMachines = formRelease.SelectedMachines;
                System.Collections.ArrayList selectedLabels = formRelease.SelectedLabels;
                System.Collections.ArrayList selectedCutList = formRelease.SelectedCutList;
                bool releasePaperwork = formRelease.ReleasePaperwork;
                bool releaseMachines = formRelease.ReleaseMachines;
                bool releaseLabels = formRelease.ReleaseLabels;
                bool releaseCutList = formRelease.ReleaseCutList;
                // A shift ID of 0 is passed when the user picks no shift.
                int shiftID = 0;
                if (formRelease.Shift != null)
                {
                    shiftID = formRelease.Shift.ID;
                }
                viewBatch.StartDate = formRelease.StartDate;
                viewBatch.CompletionDate = formRelease.StartDate;
                viewBatch.Notes = formRelease.Notes;
                // All the dialog's choices are copied into locals first, because the form is
                // disposed before they are used.
                formRelease.Close();
                formRelease.Dispose();
                formRelease = null;
                // Refresh repaints the control where the closed dialog was before the long release
                // work starts.
                this.Refresh();
                if (dialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    releaseAllPerformance.StartDate = System.DateTime.Now;
                    // The paging thread is stopped before the release, so no stale page can be
                    // pushed into the list while rows change status.
                    this.AbortCurrentBackgroundPagingThread();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    result = true;
                    // The sequence IDs come from all the tags, including tags that
                    // MultiSelectRelated added.
                    System.Collections.Generic.List<int> sequenceIDs = new System.Collections.Generic.List<int>();
                    for (int i = 0; i < viewTagItems.Count; i++)
                    {
                        ZALDETIA.View.IViewTag viewTag = viewTagItems[i];
                        sequenceIDs.Add(viewTag.SequenceID);
                    }
                    bool flag = true;
                    // Items already in WIP or a later status are reported. The user can drop them
                    // and go on, or cancel the whole release.
                    System.Collections.Generic.List<int> startedItemsToBeReleased = this.m_oDataAccess.GetStartedItemsToBeReleased(sequenceIDs, oScheduleTypes, this.m_oCurrentMasterSchedule);
                    if (startedItemsToBeReleased.Count > 0)
                    {
                        if (TormeVex.ZALDETIABox.Show("Some of the selected assemblies or work orders already have a status of WIP or beyond. Would you still like to release the remaining assemblies or work orders?", "Release To WIP", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                        {
                            foreach (int current in startedItemsToBeReleased)
                            {
                                sequenceIDs.Remove(current);
                            }
                        }
                        else
                        {
                            flag = false;
                        }
                    }
                    // If every selected item had already started, the list is now empty and
                    // nothing is released. The result still stays true, so the caller searches
                    // again.
                    if (flag && sequenceIDs.Count > 0)
                    {
                        // A background release writes no files here. The paperwork, cut list and
                        // label selections are merged into one list of report paths for the queue
                        // job.
                        if (this.m_oConfig.BackgroundReleaseSchedules && oScheduleTypes == ScheduleTypes.Assembly)
                        {
                            // add outside of transaction
                            System.Collections.ArrayList allReportPath = (System.Collections.ArrayList)selectedPaperwork.Clone();
                            allReportPath.AddRange((System.Collections.ArrayList)selectedCutList.Clone());
                            allReportPath.AddRange((System.Collections.ArrayList)selectedLabels.Clone());
                            MasterSchedule schedule = GetMasterSchedule(scheduleID);
                            // -1 is passed when the schedule is not in the cached list.
                            int binsPerCart = schedule == null ? -1 : schedule.BinsPerCart;
                            // The queued job gets the merged report paths, a copy of the selected
                            // machines, the target status InProduction and the bins-per-cart
                            // value. Binning, printing and machine files are not run in this path.
                            this.m_oDataAccess.AddToScheduleReleaseQueue(sequenceIDs, viewBatch, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, shiftID, oScheduleTypes, TormeVex.Scheduling.AssemblyStatus.InProduction, this.m_oCurrentMasterSchedule.ScheduleID, allReportPath, new System.Collections.ArrayList(selectedMachines), false, null, null, binsPerCart, false, null);
                        }
                        else
                        {
                            // The filter session must be filled before the release, printing and
                            // machine output, because all of them query through it. It is purged
                            // in the finally block.
                            num = this.m_oDataAccess.PopulateViewFilterIDs(sequenceIDs);
                            // viewBatch is passed by ref, so the release call can fill its ID
                            // before the reports and machine files use it.
                            this.m_oDataAccess.ReleaseScheduleToWIP(sequenceIDs, ref viewBatch, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, shiftID, oScheduleTypes, this.m_oCurrentMasterSchedule.ScheduleID);
                            nextBatchNumberPerformance.StartDate = System.DateTime.Now;
                            // Binning runs after the release to WIP, so the bins are created for
                            // items that now belong to the batch.
                            this.RunBinLogic(scheduleID, viewTagItems);
                            nextBatchNumberPerformance.EndDate = System.DateTime.Now;
                            // Reports are printed when any of the three kinds is selected.
                            // PrintReleaseReports queries through the same session, so it sees
                            // only the released IDs.
                            if (releasePaperwork || releaseLabels || releaseCutList)
                            {
                                paperworkPerformance.StartDate = System.DateTime.Now;
                                this.PrintReleaseReports(view, selectedPaperwork, selectedLabels, selectedCutList, sequenceIDs, viewBatch, this.m_oCurrentMasterSchedule.ScheduleID, oScheduleTypes, this.m_oCurrentMasterSchedule.Name, num);
                                paperworkPerformance.EndDate = System.DateTime.Now;
                            }
                            if (releaseMachines)
                            {
                                machineFilesPerformance.StartDate = System.DateTime.Now;
                                // The CNC check runs only when at least one machine was selected,
                                // and it decides whether ValidationForCNCIntegration is consulted.
                                if (selectedMachines.Count > 0)
                                {
                                    _saveData = MainSchedulesControl.IsRelatedToCNCIntegration(selectedMachines);
                                }
                                if (_saveData)
                                {
                                    MainSchedulesControl.ValidationForCNCIntegration(viewTagItems, out list, out empty);
                                }
                                // CNC files are written when the items are work orders, which
                                // gives a list of IDs. They are also written when the items are
                                // assemblies, which gives no list but a semicolon-separated string
                                // of IDs.
                                if ((list != null && list.Count > 0 && _saveData && empty.Equals(string.Empty)) || (list == null && _saveData && !empty.Equals(string.Empty)))
                                {
                                    if (!OutputCNCMachineFiles(list, empty))
                                    {
                                        TormeVex.ZALDETIABox.Show("Failed to create CNC file(s)\nContinue Releasing...", "Warning");
                                    }
                                }
                                // All selected machines go to OutputMachineFiles, including a CNC
                                // one. CreateOutputMachine skips the CNC assembly, so CNC files
                                // come only from OutputCNCMachineFiles.
                                this.OutputMachineFiles(view, selectedMachines, viewBatch.ID, string.Empty, this.m_oCurrentMasterSchedule.ScheduleID, oScheduleTypes, num);
                                machineFilesPerformance.EndDate = System.DateTime.Now;
                            }
                        }
                        releaseAllPerformance.EndDate = System.DateTime.Now;
                    }
                    // When the user cancels the warning about started items, the method still
                    // reaches this point and returns true.
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                }
                else
                {
                    result = false;
                }
                // The batch ID is found by name after the release. The table looked up depends on
                // whether the release ran inline or was queued.
                if (!this.m_oConfig.BackgroundReleaseSchedules)
                {
                    int? processedBatchId = this.m_oDataAccess.GetProcessedBatchId(scheduleID, viewBatch.Name);
                    if (processedBatchId.HasValue)
                    {
                        viewBatch.ID = processedBatchId.Value;
                    }
                }
                else
                {
                    int? processingBatchID = this.m_oDataAccess.GetProcessingBatchID(scheduleID, viewBatch.Name);
                    if (processingBatchID.HasValue)
                    {
                        viewBatch.ID = processingBatchID.Value;
                    }
                }
                // When the batch lookup finds no value, the identifiers use whatever ID the batch
                // already had. A queued or cancelled release can leave that ID at 0.
                performanceData.Identifier = viewBatch.ID.ToString();
                releaseAllPerformance.Identifier = viewBatch.ID.ToString();
                nextBatchNumberPerformance.Identifier = viewBatch.ID.ToString();
                machineFilesPerformance.Identifier = viewBatch.ID.ToString();
                paperworkPerformance.Identifier = viewBatch.ID.ToString();
                // save the performance data in one transaction
                System.Collections.Generic.List<PerformanceData> performanceDataList = new System.Collections.Generic.List<PerformanceData>();
                performanceDataList.Add(releaseAllPerformance);
                performanceDataList.Add(performanceData);
                performanceDataList.Add(nextBatchNumberPerformance);
                // Machine and print timings are recorded only if those steps started. A StartDate
                // of MinValue means the step did not run.
                if (machineFilesPerformance.StartDate != System.DateTime.MinValue)
                {
                    performanceDataList.Add(machineFilesPerformance);
                }
                if (paperworkPerformance.StartDate != System.DateTime.MinValue)
                {
                    performanceDataList.Add(paperworkPerformance);
                }
                // All the collected timings are saved in a single call.
                this.m_oDataAccess.SavePerformanceData(performanceDataList);
                selectedPaperwork = null;
                selectedMachines = null;
                selectedLabels = null;
                selectedCutList = null;
            }
            catch (System.Exception ex)
            {
                ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                errorHandler.ShowDialog();
                errorHandler.Dispose();
                result = false;
            }
            finally
            {
                // clean up
                if (!this.m_oConfig.BackgroundReleaseSchedules && num > 0)
                {
                    this.m_oDataAccess.PurgeViewFilterIDs(num);
                }
            }
            return result;
        }

        /// <summary>
        /// This releases one schedule together with its related schedules. The form returns the
        /// assemblies for each schedule. Each schedule gets its own selection of reports and
        /// machines, and its own filter session.
        /// </summary>
        private bool DoReleaseToWIPRelatedSchedules(MasterScheduleList RelatedSched, System.Collections.Generic.List<ZALDETIA.View.IViewTag> viewTagItems, int scheduleID)
        {
            bool result = false;
            int sessionID = 0;
            // This sums the assembly sequences of every schedule that has any. It sizes the search
            // and release-all timings once the loop ends.
            int num = 0; // counts for PerformanceData size
            try
            {
                PerformanceData performanceData = new PerformanceData(PerformanceDataType.Search);
                PerformanceData releaseAllPerformance = new PerformanceData(PerformanceDataType.ReleaseAll);
                // Each inline schedule adds three timing records. The search and release-all
                // records are added after the loop, and everything is saved in one call.
                System.Collections.Generic.List<PerformanceData> list = new System.Collections.Generic.List<PerformanceData>();
                performanceData.StartDate = System.DateTime.Now;
                ZALDETIA.View.ViewBatch viewBatch = new ZALDETIA.View.ViewBatch();
                // The batch number is reserved against the main schedule. The batch ID lookup at
                // the end also uses the main schedule and this name.
                viewBatch.Name = this.m_oDataAccess.GetNextBatchNumber(scheduleID);
                this.m_sBatchName = viewBatch.Name;
                FormReleaseRelatedSchedules releaseRelatedSchedulesForm = new FormReleaseRelatedSchedules();
                // The form receives the related schedules and the selected tags. From them it
                // builds the sequences of each schedule, its report and machine choices, and the
                // work order sort.
                releaseRelatedSchedulesForm.Initialize(this.m_oConfig, this.ParentForm.Icon, this.m_oDataAccess, RelatedSched, this.m_eCurrentViewType, this.m_oDataAccess.GetAllCompanyShifts(), viewBatch.Name, viewTagItems, this.m_clsAppObject);
                performanceData.EndDate = System.DateTime.Now;
                System.Windows.Forms.DialogResult dialogResult = releaseRelatedSchedulesForm.ShowDialog(this);
                // The form is only hidden, because its per-schedule selections are read inside the
                // loop below. It is closed and disposed only after the timings are saved.
                releaseRelatedSchedulesForm.Hide();
                this.Refresh();
                if (dialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    releaseAllPerformance.StartDate = System.DateTime.Now;
                    this.AbortCurrentBackgroundPagingThread();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    result = true;
                    // Each entry pairs one schedule with the assembly sequences to release from
                    // it.
                    MasterScheduleAssemblyList masterScheduleAssemblyList = releaseRelatedSchedulesForm.MasterScheduleAssemblyList;
                    System.Collections.Generic.List<ZALDETIA.SchedulerNET.WOSort.WOSort> WOSortList = releaseRelatedSchedulesForm.WOSortList;
                    bool flag = false;
                    string text = string.Empty; // Grouping Assembly Instruction
                    if (masterScheduleAssemblyList.Count > 0)
                    {
                        // The grouping instruction comes from the first schedule and is used in
                        // every schedule's query.
                        text = masterScheduleAssemblyList[0].MasterScheduleObj.GroupingAssemblyInstruction;
                    }
                    // This batch object carries the start date, completion date and notes from the
                    // dialog to the shared release call or to the queue.
                    ZALDETIA.View.ViewBatch viewBatch2 = new ZALDETIA.View.ViewBatch();
                    System.DateTime startDate = releaseRelatedSchedulesForm.StartDate;
                    int shiftID = 0;
                    if (releaseRelatedSchedulesForm.Shift != null)
                    {
                        shiftID = releaseRelatedSchedulesForm.Shift.ID;
                    }
                    viewBatch2.StartDate = startDate;
                    viewBatch2.CompletionDate = startDate;
                    viewBatch2.Notes = releaseRelatedSchedulesForm.Notes;
                    if (!this.m_oConfig.BackgroundReleaseSchedules)
                    {
                        // In an inline release, all schedules are released in one call before the
                        // loop. The loop then only does binning, printing and machine output for
                        // each schedule.
                        this.m_oDataAccess.ReleaseScheduleToWIP(masterScheduleAssemblyList, ref viewBatch2, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, shiftID, ScheduleTypes.Assembly, 0);
                    }
                    // The first queue call passes a null batch ID. After a nonzero job ID comes
                    // back at index 0, every later call passes that ID.
                    int? batchId = null;
                    for (int i = 0; i < masterScheduleAssemblyList.Count; i++)
                    {
                        MasterScheduleAssembly masterScheduleAssembly = masterScheduleAssemblyList[i];
                        MasterSchedule masterSchedule = masterScheduleAssembly.MasterScheduleObj;
                        // Whether the work order sort applies depends only on the first schedule
                        // in the list.
                        if (i == 0 && masterSchedule.ApplyWOSort)
                        {
                            flag = true;
                        }
                        // A schedule with no sequences gets no queue entry, no binning, no
                        // printing and no machine files.
                        if (masterScheduleAssembly.AssemblySequencesObj.Count > 0)
                        {
                            // The view query is restricted to this one schedule, even though the
                            // release covered them all.
                            System.Collections.Generic.List<int> releasedScheduleIDs = new System.Collections.Generic.List<int>();
                            releasedScheduleIDs.Add(masterSchedule.ScheduleID);
                            // The dialog's selections are read by the loop index, so index i must
                            // match the order of the list the form returned.
                            System.Collections.ArrayList alSelectedPaperwork = releaseRelatedSchedulesForm.SelectedPaperwork(i);
                            System.Collections.Generic.List<MachineSchedule> machinesForSchedule = releaseRelatedSchedulesForm.SelectedMachines(i);
                            System.Collections.ArrayList selectedLabels = releaseRelatedSchedulesForm.SelectedLabels(i);
                            System.Collections.ArrayList selectedCutList = releaseRelatedSchedulesForm.SelectedCutLists(i);
                            bool releasePaperwork = releaseRelatedSchedulesForm.ReleasePaperwork(i);
                            bool releaseMachines = releaseRelatedSchedulesForm.ReleaseMachines(i);
                            bool releaseLabels = releaseRelatedSchedulesForm.ReleaseLabels(i);
                            bool releaseCutList = releaseRelatedSchedulesForm.ReleaseCutLists(i);
                            // These sequence objects carry only their IDs. RunBinLogicPMS receives
                            // them, while the plain ID list feeds the session and the queue.
                            System.Collections.Generic.List<TormeVex.Scheduling.AssemblySequence> assemblySequences = new System.Collections.Generic.List<TormeVex.Scheduling.AssemblySequence>();
                            System.Collections.Generic.List<int> assemblySequenceIDs = new System.Collections.Generic.List<int>();
                            foreach (AssemblySequenceArray current in masterScheduleAssembly.AssemblySequencesObj)
                            {
                                TormeVex.Scheduling.AssemblySequence assemblySequence = new TormeVex.Scheduling.AssemblySequence();
                                assemblySequence.AssemblySequenceID = current.AssemblySequenceID;
                                assemblySequences.Add(assemblySequence);
                                assemblySequenceIDs.Add(current.AssemblySequenceID);
                            }
                            num += masterScheduleAssembly.AssemblySequencesObj.Count; // counter performanceData

                            if (this.m_oConfig.BackgroundReleaseSchedules)
                            {
                                // add outside of transaction
                                System.Collections.ArrayList allReportPaths = (System.Collections.ArrayList)alSelectedPaperwork.Clone();
                                allReportPaths.AddRange((System.Collections.ArrayList)selectedCutList.Clone());
                                allReportPaths.AddRange((System.Collections.ArrayList)selectedLabels.Clone());
                                // Each queued schedule uses its own type, ID and BinsPerCart,
                                // together with the shared batch, dates and user.
                                int jobId = this.m_oDataAccess.AddToScheduleReleaseQueue(assemblySequenceIDs, viewBatch2, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID,
                                    shiftID, masterSchedule.ScheduleType, TormeVex.Scheduling.AssemblyStatus.InProduction, masterSchedule.ScheduleID, allReportPaths,
                                    new System.Collections.ArrayList(machinesForSchedule), false, null, null, masterSchedule.BinsPerCart, false, batchId);
                                // it doesn't matter which assembly sequence we take batchID from
                                if (i == 0 && jobId != 0)
                                {
                                    batchId = jobId;
                                }
                            }
                            else
                            {
                                sessionID = this.m_oDataAccess.PopulateViewFilterIDs(assemblySequenceIDs);
                                // The batch for each schedule comes from the release result, not
                                // from the shared batch built for the dialog.
                                viewBatch2 = new ZALDETIA.View.ViewBatch();
                                if (masterScheduleAssembly.BatchObj != null)
                                {
                                    viewBatch2.ID = masterScheduleAssembly.BatchObj.ID;
                                    viewBatch2.Name = masterScheduleAssembly.BatchObj.Name;
                                    viewBatch2.StartDate = masterScheduleAssembly.BatchObj.StartDate;
                                    viewBatch2.Notes = masterScheduleAssembly.BatchObj.Notes;
                                }
                                // These records are added to the list before their steps run. A
                                // step that does not run is still saved, with its StartDate left
                                // unset.
                                PerformanceData nextBatchNumberPerformance = new PerformanceData(PerformanceDataType.NextbatchNumber);
                                PerformanceData machineFilesPerformance = new PerformanceData(PerformanceDataType.ReleaseMachineFiles);
                                PerformanceData paperworkPerformance = new PerformanceData(PerformanceDataType.ReleasePaperwork);
                                list.Add(nextBatchNumberPerformance);
                                list.Add(machineFilesPerformance);
                                list.Add(paperworkPerformance);
                                nextBatchNumberPerformance.Identifier = viewBatch2.ID.ToString();
                                machineFilesPerformance.Identifier = viewBatch2.ID.ToString();
                                paperworkPerformance.Identifier = viewBatch2.ID.ToString();
                                paperworkPerformance.Size = masterScheduleAssembly.AssemblySequencesObj.Count;
                                nextBatchNumberPerformance.Size = masterScheduleAssembly.AssemblySequencesObj.Count;
                                machineFilesPerformance.Size = masterScheduleAssembly.AssemblySequencesObj.Count;
                                nextBatchNumberPerformance.StartDate = System.DateTime.Now;
                                // Binning for this schedule runs before any view query, whether or
                                // not reports or machines were selected.
                                this.RunBinLogicPMS(masterSchedule.ScheduleID, assemblySequences);
                                nextBatchNumberPerformance.EndDate = System.DateTime.Now;
                                if (releasePaperwork || releaseLabels || releaseCutList || releaseMachines)
                                {
                                    ZALDETIA.View.ViewTypes _viewType = (ZALDETIA.View.ViewTypes)masterSchedule.ScheduleType;
                                    ZALDETIA.View.IView iView = null;
                                    // The view is chosen in this order: the user's saved view for
                                    // this schedule, then the schedule's default view, then a
                                    // generated Assembly or LineItem view.
                                    ZALDETIA.View.IView viewPreference = this.GetViewPreferenceRelatedSchedule(masterSchedule.ScheduleID);
                                    if (viewPreference != null && viewPreference.ID != 0)
                                    {
                                        iView = viewPreference;
                                    }
                                    else if (masterSchedule.DefaultViewID != 0)
                                    {
                                        iView = this.m_oDataAccess.GetViewByID(masterSchedule.DefaultViewID);
                                    }
                                    else if (_viewType.ToString() == "Assembly")
                                    {
                                        iView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                                    }
                                    else
                                    {
                                        iView = ZALDETIA.View.LineItemView.GenerateDefaultView();
                                    }

                                    // Filter columns are cleared when the work order sort applies.
                                    // Without this, the view could drop items that the sort needs
                                    // to place.
                                    if (flag)
                                    {
                                        iView.ClearFilterColumns();
                                    }
                                    // The view is filled through this schedule's session, with the
                                    // grouping instruction from the first schedule.
                                    this.m_oDataAccess.GetAssemblySequenceViewItemsWithPaging(iView, releasedScheduleIDs, assemblySequenceIDs, text, sessionID);
                                    if (flag && WOSortList.Count > 0)
                                    {
                                        // SortAssemblySequenceByWorkOrderID returns the sorted
                                        // view, and that view replaces iView for printing and
                                        // machine output.
                                        iView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(iView, WOSortList);
                                    }
                                    if (releasePaperwork || releaseLabels || releaseCutList)
                                    {
                                        paperworkPerformance.StartDate = System.DateTime.Now;
                                        this.PrintReleaseReportsRelatedSchedule(iView, alSelectedPaperwork, selectedLabels, selectedCutList, viewBatch2, assemblySequenceIDs, masterSchedule.ScheduleID, WOSortList, flag, text, ScheduleTypes.Assembly, masterSchedule.Name, sessionID);
                                        paperworkPerformance.EndDate = System.DateTime.Now;
                                    }
                                    if (releaseMachines)
                                    {
                                        machineFilesPerformance.StartDate = System.DateTime.Now;
                                        // The batch order column is found by field type. Each
                                        // entry in AssBatchOrders has the form "ID;value", for
                                        // example 123;4. "ID;None" is used when the view has no
                                        // batch order column.
                                        int indexBatchOrderField = -1;
                                        // The search stops at the first field of type Schedule
                                        // whose scheduler field type is BatchOrder.
                                        for (int j = 0; j < iView.Fields.Count; j++)
                                        {
                                            ZALDETIA.View.ViewField viewField = iView.Fields[j];
                                            if (viewField.FieldType == ZALDETIA.View.ViewFieldType.Schedule && viewField.SchedulerFieldType == ZALDETIA.View.SchedulerFieldType.BatchOrder)
                                            {
                                                indexBatchOrderField = j;
                                                break;
                                            }
                                        }
                                        this.AssBatchOrders = new System.Collections.Generic.List<string>();
                                        for (int k = 0; k < iView.ViewItems.Count; k++)
                                        {
                                            // Every item's tag is cast to
                                            // AssemblyToScheduleViewTag, so an item with another
                                            // tag type throws, and the outer catch reports it.
                                            ZALDETIA.View.AssemblyToScheduleViewTag assemblyToScheduleViewTag = (ZALDETIA.View.AssemblyToScheduleViewTag)iView.ViewItems[k].Tag;
                                            if (indexBatchOrderField != -1)
                                            {
                                                // The entry uses the tag's ID, not its SequenceID,
                                                // followed by the text of the batch order field.
                                                this.AssBatchOrders.Add(assemblyToScheduleViewTag.ID.ToString() + ";" + iView.ViewItems[k].Fields[indexBatchOrderField].Value.ToString());
                                            }
                                            else
                                            {
                                                this.AssBatchOrders.Add(assemblyToScheduleViewTag.ID.ToString() + ";None");
                                            }
                                        }
                                        // The loop index becomes the file counter, so each related
                                        // schedule writes a file with its own name. Index 0 adds
                                        // no suffix.
                                        this.OutputMachineFiles(iView, machinesForSchedule, viewBatch2.ID, i.ToString(), masterSchedule.ScheduleID, masterSchedule.ScheduleType, sessionID);
                                        machineFilesPerformance.EndDate = System.DateTime.Now;
                                    }
                                }
                                // The session is purged at the end of each schedule's pass. The
                                // finally block purges only the last session again.
                                if (sessionID > 0)
                                {
                                    this.m_oDataAccess.PurgeViewFilterIDs(sessionID);
                                }
                            }
                        }
                    }
                    releaseAllPerformance.EndDate = System.DateTime.Now;
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                }
                else
                {
                    result = false;
                }
                // The search and release timings are sized by the total number of assembly
                // sequences across all schedules.
                performanceData.Size = num;
                // Both totals count every sequence in the dialog's list, including the sequences
                // of queued schedules.
                releaseAllPerformance.Size = num;

                //
                // get batchID that was processed
                //
                if (!this.m_oConfig.BackgroundReleaseSchedules)
                {
                    // The batch ID is looked up by the name reserved for the main schedule. It
                    // only labels the search and release-all timings.
                    int? processedBatchID = this.m_oDataAccess.GetProcessedBatchId(scheduleID, viewBatch.Name);
                    if (processedBatchID.HasValue)
                    {
                        viewBatch.ID = processedBatchID.Value;
                    }
                }
                else
                {
                    int? processingBatchID = this.m_oDataAccess.GetProcessingBatchID(scheduleID, viewBatch.Name);
                    if (processingBatchID.HasValue)
                    {
                        viewBatch.ID = processingBatchID.Value;
                    }
                }
                releaseAllPerformance.Identifier = viewBatch.ID.ToString();
                performanceData.Identifier = viewBatch.ID.ToString();
                list.Add(releaseAllPerformance);
                list.Add(performanceData);
                this.m_oDataAccess.SavePerformanceData(list);
                releaseRelatedSchedulesForm.Close();
                releaseRelatedSchedulesForm.Dispose();
                releaseRelatedSchedulesForm = null;
            }
            catch (System.Exception ex)
            {
                ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex);
                errorHandler.ShowDialog();
                errorHandler.Dispose();
                result = false;
            }
            finally
            {
                if (sessionID > 0)
                {
                    this.m_oDataAccess.PurgeViewFilterIDs(sessionID);
                }
            }
            return result;
        }

        /// <summary>
        /// This returns the saved view for any schedule ID from the active tab's control, using the
        /// one-argument overload. A status with no case returns null.
        /// </summary>
        private ZALDETIA.View.IView GetViewPreferencePMS(int MasterScheduleID)
        {
            if (this.m_bShowAll)
            {
                return this.allControl1.GetViewPreference(MasterScheduleID);
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        return this.pendingControl1.GetViewPreference(MasterScheduleID);

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        return this.wipControl1.GetViewPreference(MasterScheduleID);

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        return this.completeControl1.GetViewPreference(MasterScheduleID);
                }
            }
            return null;
        }

        /// <summary>
        /// This matches GetViewPreferencePMS, except that Pending uses its related-schedule lookup.
        /// The related release calls it to choose the view for each schedule.
        /// </summary>
        private ZALDETIA.View.IView GetViewPreferenceRelatedSchedule(int MasterScheduleID)
        {
            if (this.m_bShowAll)
            {
                return this.allControl1.GetViewPreference(MasterScheduleID);
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        return this.pendingControl1.GetViewPreferenceRelatedSchedule(MasterScheduleID);

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        return this.wipControl1.GetViewPreference(MasterScheduleID);

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        return this.completeControl1.GetViewPreference(MasterScheduleID);
                }
            }
            return null;
        }

        /// <summary>
        /// The active tab's control puts focus back on its items, and DoSearch calls this after
        /// every search.
        /// </summary>
        private void SetFocusItems()
        {
            if (m_bShowAll)
            {
                this.allControl1.SetFocusItems();
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        this.pendingControl1.SetFocusItems();
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        this.wipControl1.SetFocusItems();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        this.completeControl1.SetFocusItems();
                        break;
                }
            }
        }

        /// <summary>
        /// The selected items are put on hold or taken off hold in one update call, and then the
        /// list is searched again. Only the five listed exception types are caught and shown, and
        /// anything else reaches the caller.
        /// </summary>
        internal void OnChangeToHold(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, bool bHold)
        {
            try
            {
                // The first non-blank hold comment among the assembly or work order tags is
                // offered as the default comment text.
                string hold = string.Empty;
                foreach (ZALDETIA.View.IViewTag current in items)
                {
                    if (current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.WorkOrderViewTag)
                    {
                        if (current.CommentHold.Trim().Length > 0)
                        {
                            hold = current.CommentHold;
                            break;
                        }
                    }
                }
                bool showCommentForm = false;
                // Putting items on hold needs a comment, and cancelling the dialog stops the
                // update. Taking items off hold goes ahead without asking.
                if (bHold)
                {
                    // The form opens with the first existing hold comment. The user's text is read
                    // back whether OK or Cancel was pressed, but it is used only after OK.
                    FormComment formComment = new FormComment(hold);
                    DialogResult dialogResult = formComment.ShowDialog(this);
                    hold = formComment.Comment;
                    formComment.Close();
                    formComment.Dispose();
                    // The cached view is marked stale before the result of the dialog is checked,
                    // so a cancel still forces a server reload at the next search.
                    SetRefreshFromServer();
                    Refresh();
                    showCommentForm = (dialogResult == DialogResult.OK);
                }
                else
                {
                    showCommentForm = true;
                }

                if (showCommentForm)
                {
                    AbortCurrentBackgroundPagingThread();
                    this.Cursor = Cursors.WaitCursor;
                    // The same comment is sent for every item. Taking items off hold sends the
                    // first existing hold comment, or an empty string.
                    m_oDataAccess.UpdateStatusToHold(items, hold, bHold, m_clsAppObject.User.UserID, m_clsAppObject.User.MachineID);
                    DoSearch();
                    this.Cursor = Cursors.Default;
                }
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        /// <summary>
        /// The returned list holds the WorkOrderID of every AssemblyToScheduleViewTag in the order
        /// given. Other tag types are skipped, so a selection of work order tags gives an empty
        /// list.
        /// </summary>
        private List<int> GetWorkOrderIdList(List<IViewTag> items)
        {
            DateTime completionDate = DateTime.MinValue;
            List<int> result = new List<int>();

            if (items.Count > 0)
            {
                int sequenceID = items[0].SequenceID;
                // Key reference 1 is passed to GetCompletionDate for every work order ID collected
                // here.
                byte storedProcedureKeyReference = 1;
                for (int i = 0; i < items.Count; i++)
                {
                    ZALDETIA.View.IViewTag viewTag = items[i];
                    if (viewTag is ZALDETIA.View.AssemblyToScheduleViewTag)
                    {
                        ZALDETIA.View.AssemblyToScheduleViewTag assemblyToScheduleViewTag = (ZALDETIA.View.AssemblyToScheduleViewTag)viewTag;
                        result.Add(assemblyToScheduleViewTag.WorkOrderID);
                        DateTime completionDate2 = this.m_oDataAccess.GetCompletionDate(assemblyToScheduleViewTag.WorkOrderID, storedProcedureKeyReference);
                        if (completionDate2 > completionDate)
                        {
                            completionDate = completionDate2;
                        }
                    }
                }
                if (completionDate == DateTime.MinValue)
                {
                    completionDate = this.m_oDataAccess.GetCompletionDate(sequenceID, storedProcedureKeyReference);
                }
            }
            return result;
        }

        /// <summary>
        /// The first item's current plan completion date opens the dialog. On OK, only the work
        /// orders whose ship date really changes are updated and, when configured, sent to the
        /// communication queue. Every exception is shown in the error dialog, and the cursor is
        /// reset in finally.
        /// </summary>
        internal void OnChangePlanShipDate(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, System.DateTime oDateTime)
        {
            try
            {
                System.DateTime completionDate = System.DateTime.MinValue;
                if (items.Count > 0)
                {
                    ZALDETIA.View.IViewTag viewTag = items[0];
                    int sequenceID = 0;
                    byte storedProcedureKeyReference = 1;
                    // Assembly tags use key reference 2, so the date lookup is keyed by the
                    // assembly sequence, not the work order.
                    if (viewTag is ZALDETIA.View.AssemblyToScheduleViewTag || viewTag is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                    {
                        storedProcedureKeyReference = 2;
                    }
                    sequenceID = viewTag.SequenceID;
                    completionDate = this.m_oDataAccess.GetDateValueFromData(sequenceID.ToString(), storedProcedureKeyReference, FilterTypeDateSchedule.PlanCompletionDate);
                }
                // The two flags passed in are true and the configuration's
                // SendShipDateCommunication setting.
                FormChangeCompletion formChangeCompletion = new FormChangeCompletion(base.ParentForm.Icon, completionDate, true, this.m_oConfig.SendShipDateCommunication, this.m_oDataAccess, this.m_oConfig);
                formChangeCompletion.UpdatePlannedShipDateOnClick = true;
                formChangeCompletion.AppOpbject = this.m_clsAppObject;
                // The form receives only the work order IDs of assembly-to-schedule tags, as
                // GetWorkOrderIdList collects them.
                formChangeCompletion.WorkOrderIdList = GetWorkOrderIdList(items);
                formChangeCompletion.SetText(ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormChangeCompletion.NewPlanShipDate, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormChangeCompletion.NewPlanShipDateLabel);
                if (formChangeCompletion.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    this.Refresh();
                    this.AbortCurrentBackgroundPagingThread();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    // The list holds work orders with only their IDs set.
                    // GetWorkOrdersWithChangedShipDate compares them with the chosen date.
                    WorkOrderList workOrderList = new TormeVex.Scheduling.WorkOrderList();
                    WorkOrder workOrder = null;
                    foreach (var tag in items)
                    {
                        workOrder = new WorkOrder();
                        workOrder.WorkOrderID = tag.WorkOrderID;
                        workOrderList.Add(workOrder);
                    }
                    // Only work orders whose ship date actually changes are updated. The
                    // communication queue is also told about them when that option is on.
                    WorkOrderList workOrdersWithChangedShipDate = m_oDataAccess.GetWorkOrdersWithChangedShipDate(workOrderList, formChangeCompletion.SelectedDate, ShipDateCheckTypes.WorkOrderPlanShipDate);
                    if (this.m_oConfig.SendShipDateCommunication)
                    {
                        m_oDataAccess.SendWorkOrdersToShipDateComQueue(workOrdersWithChangedShipDate, formChangeCompletion.CommunicationNotes);
                    }
                    // Dates are not written when nothing changed, or when the form reported
                    // production sequence errors.
                    if (workOrdersWithChangedShipDate.Count > 0 && !formChangeCompletion.HasProductionSequenceErrors)
                    {
                        this.m_oDataAccess.UpdateDateValueFromData(items, this.m_eCurrentViewType, formChangeCompletion.SelectedDate, FilterTypeDateSchedule.PlanCompletionDate, formChangeCompletion.CommunicationNotes, formChangeCompletion.SelectedReasonCodeID);
                    }
                    // The list is searched again after OK even when no date was written.
                    DoSearch();
                }
                formChangeCompletion.Close();
                formChangeCompletion.Dispose();
                formChangeCompletion = null;
            }
            catch (System.Exception ex)
            {
                using (ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex))
                {
                    errorHandler.ShowDialog();
                }
            }
            finally
            {
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// The items' location is changed for the current schedule. The using block disposes the
        /// form on every path.
        /// </summary>
        private void OnChangeLocation(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            using (FormChangeLocation formChangeLocation = new FormChangeLocation(this.m_oDataAccess))
            {
                if (formChangeLocation.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    this.AbortCurrentBackgroundPagingThread();
                    this.SetRefreshFromServer();
                    this.Refresh();
                    System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    int sessionID = 0;
                    // The list is cleared even though it was just created, so it holds only IDs
                    // from this selection.
                    list.Clear();
                    // On assembly schedules, sequence IDs are sent. On other schedules, work order
                    // IDs are sent. Tags of the other kind are skipped.
                    if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                    {
                        foreach (ZALDETIA.View.IViewTag current in items)
                        {
                            if (current is ZALDETIA.View.AssemblyViewTag || current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                            {
                                list.Add(current.SequenceID);
                            }
                        }
                    }
                    else
                    {
                        foreach (ZALDETIA.View.IViewTag current2 in items)
                        {
                            if (current2 is ZALDETIA.View.WorkOrderViewTag || current2 is ZALDETIA.View.WorkOrderToScheduleViewTag || current2 is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
                            {
                                list.Add(current2.WorkOrderID);
                            }
                        }
                    }
                    sessionID = this.m_oDataAccess.PopulateViewFilterIDs(list);
                    // The list is not searched again here. SetRefreshFromServer has already marked
                    // the cached view stale, so the next search fetches the new locations.
                    this.m_oDataAccess.UpdateAllLocation(this.m_oCurrentMasterSchedule.ScheduleType, formChangeLocation.SelectedLocation, sessionID, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID);
                }
            }
        }

        /// <summary>
        /// The first item's completion date opens the dialog. The form receives the work order IDs
        /// and does the change itself, and on OK this method only marks the cache stale and
        /// searches again. Every exception is shown, and the cursor is reset in finally.
        /// </summary>
        internal void OnChangeCompletion(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, System.DateTime completionDate)
        {
            try
            {
                System.DateTime oDate = System.DateTime.MinValue;
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                bool hasWorkOrder = false;
                if (items.Count > 0)
                {
                    ZALDETIA.View.IViewTag viewTag = items[0];
                    int sequenceID = 0;
                    // Key reference 2 is used for assembly tags and 1 for the others when the
                    // current completion date is read.
                    byte storedProcedureKeyReference = 1;
                    if (viewTag is ZALDETIA.View.AssemblyToWorkcenterViewTag || viewTag is ZALDETIA.View.AssemblyToScheduleViewTag)
                    {
                        storedProcedureKeyReference = 2;
                    }
                    sequenceID = viewTag.SequenceID;
                    for (int i = 0; i < items.Count; i++)
                    {
                        ZALDETIA.View.IViewTag viewTag2 = items[i];
                        // Work order tags carry the work order ID in SequenceID. Other tags carry
                        // it in WorkOrderID, so the list always holds work order IDs.
                        if (viewTag2 is ZALDETIA.View.WorkOrderViewTag)
                        {
                            list.Add(viewTag2.SequenceID);
                            // This becomes true when at least one plain work order tag is present.
                            // The form receives the flag.
                            hasWorkOrder = true;
                        }
                        else
                        {
                            list.Add(viewTag2.WorkOrderID);
                        }
                    }
                    oDate = this.m_oDataAccess.GetCompletionDate(sequenceID, storedProcedureKeyReference);
                }

                FormChangeCompletion formChangeCompletion = new FormChangeCompletion(this.ParentForm.Icon, oDate, this.m_oDataAccess, this.m_oConfig, this.m_clsAppObject, list, true, this.m_oCurrentMasterSchedule, hasWorkOrder);
                formChangeCompletion.SetText(ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormChangeCompletion.NewPlanCompletionDate, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormChangeCompletion.NewPlanCompletionDateLabel);
                if (formChangeCompletion.ShowDialog(this) == DialogResult.OK)
                {
                    Refresh();
                    AbortCurrentBackgroundPagingThread();
                    this.Cursor = Cursors.WaitCursor;
                    SetRefreshFromServer();
                    DoSearch();
                }
                formChangeCompletion.Close();
                formChangeCompletion.Dispose();
            }
            catch (Exception ex)
            {
                using (ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(ex))
                {
                    errorHandler.ShowDialog();
                }
            }
            finally
            {
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// The request is forwarded only when a host handler exists and at least one view was
        /// passed.
        /// </summary>
        internal void OnViewEditFilter(System.Collections.Generic.List<ZALDETIA.View.IView> oView, ref byte Button)
        {
            if (this.ViewEditFilter != null && oView.Count > 0)
            {
                this.ViewEditFilter(oView, ref Button);
                // A button result of 1 from the handler means the filter was changed and the list
                // should be reloaded.
                if (Button == 1)
                {
                    this.DoSearch();
                }
            }
        }

        /// <summary>
        /// The first item's load date opens the dialog. On OK, the chosen date is written as
        /// LoadDate for all the items, the cache is marked stale and the list is searched again.
        /// </summary>
        internal void OnChangeLoadDate(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, System.DateTime loadDate)
        {
            try
            {
                System.DateTime completionDate = System.DateTime.MinValue;
                if (items.Count > 0)
                {
                    ZALDETIA.View.IViewTag viewTag = items[0];
                    int sequenceID = 0;
                    byte storedProcedureKeyReference = 1;
                    if (viewTag is ZALDETIA.View.AssemblyToWorkcenterViewTag || viewTag is ZALDETIA.View.AssemblyToScheduleViewTag)
                    {
                        storedProcedureKeyReference = 2;
                    }
                    sequenceID = viewTag.SequenceID;
                    // Key reference 2 is used for assembly tags, so the current load date is read
                    // for the first item only.
                    completionDate = this.m_oDataAccess.GetLoadDate(sequenceID, storedProcedureKeyReference);
                }
                FormChangeCompletion formChangeCompletion = new FormChangeCompletion(base.ParentForm.Icon, completionDate, false, false, this.m_oDataAccess, this.m_oConfig);
                formChangeCompletion.SetText("Load Date", "Load Date");
                if (formChangeCompletion.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    this.Refresh();
                    this.AbortCurrentBackgroundPagingThread();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    // The same date is written for every selected item, using the current view
                    // type.
                    this.m_oDataAccess.UpdateDateValueFromData(items, this.m_eCurrentViewType, formChangeCompletion.SelectedDate, FilterTypeDateSchedule.LoadDate);
                    this.SetRefreshFromServer();
                    this.DoSearch();
                    this.Cursor = Cursors.Default;
                }
                formChangeCompletion.Close();
                formChangeCompletion.Dispose();
                formChangeCompletion = null;
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        /// <summary>
        /// The selection's start date and shift are changed through FormChangeStart. The form also
        /// receives the selected tags and their work order IDs, and on OK a single UpdateStartDate
        /// call applies its choices.
        /// </summary>
        internal void OnChangeStart(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, System.DateTime startDate, int shiftID)
        {
            try
            {
                DateTime dateTimeFromState = DateTime.MinValue;
                int shiftIDFromState = 0;
                List<int> sequenceIDs = new List<int>();

                if (items.Count > 0)
                {
                    // The first item's start date and shift are offered as the defaults for the
                    // whole selection.
                    var item = items[0];
                    dateTimeFromState = item.StartDate;
                    shiftIDFromState = item.ShiftID;

                    // Plain work order tags hold their ID in SequenceID. Other tags hold it in
                    // WorkOrderID, so the list holds work order IDs either way.
                    for (int i = 0; i < items.Count; i++)
                    {
                        var viewTag = items[i];
                        if (viewTag is WorkOrderViewTag)
                        {
                            sequenceIDs.Add(items[i].SequenceID);
                        }
                        else
                        {
                            sequenceIDs.Add(items[i].WorkOrderID);
                        }
                    }
                }
                var formChangeStart = new FormChangeStart();
                // Initialize may take a lot of time with large dataset that was released
                Cursor = Cursors.WaitCursor;
                formChangeStart.Initialize(this.m_oDataAccess.GetAllCompanyShifts(), dateTimeFromState, shiftIDFromState, m_oConfig, m_oDataAccess, ParentForm.Icon, m_clsAppObject, m_oCurrentMasterSchedule, items, sequenceIDs);
                DialogResult dialogResult = formChangeStart.ShowDialog(this);
                Cursor = Cursors.Default;

                if (dialogResult == System.Windows.Forms.DialogResult.OK)
                {
                    this.SetRefreshFromServer();
                    this.Refresh();
                    this.AbortCurrentBackgroundPagingThread();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    int shiftId = 0;
                    // A shift ID of 0 is sent when no shift was chosen.
                    if (formChangeStart.Shift != null)
                    {
                        shiftId = formChangeStart.Shift.ID;
                    }
                    // The call receives the form's start date option, date, shift, child
                    // assemblies and days changed for each work order, and the configuration's
                    // work calendar setting.
                    this.m_oDataAccess.UpdateStartDate(items, this.m_eCurrentViewType, formChangeStart.StartDateOption, this.m_oCurrentMasterSchedule.ScheduleID, formChangeStart.StartDate, shiftId, sequenceIDs, formChangeStart.ChildAssemblies, formChangeStart.DaysChangedByWO, m_oConfig.UseWorkCalendar);
                    this.DoSearch();
                }
                formChangeStart.Close();
                formChangeStart.Dispose();
                formChangeStart = null;
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            finally
            {
                // The wait cursor set for the slow Initialize is reset here on every path.
                Cursor = Cursors.Default;
            }
        }

        /// <summary>
        /// The shared prompt decides whether to go ahead. After confirmation, the rush flag is set
        /// or cleared on every item, the cache is marked stale and the list is searched again.
        /// </summary>
        internal void OnMarkViewItemsAsRushOrRemoveRush(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, bool MarkAsRush)
        {
            bool flag = ZALDETIA.TrackingShared.TrackingBusinessLogic.PromptForMarkAsRushOrRemoveRush(MarkAsRush);
            if (flag)
            {
                try
                {
                    this.AbortCurrentBackgroundPagingThread();
                    this.m_oDataAccess.UpdateAssemblyViewItemRush(items, this.m_eCurrentViewType, MarkAsRush);
                    this.SetRefreshFromServer();
                    this.DoSearch();
                }
                catch (ViewNotReadyException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (UserNotPermittedException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (LockViolationException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (NetworkException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (GeneralException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
            }
        }

        /// <summary>
        /// The purchased parts for the selected items are loaded with the current view type and
        /// shown in a modal form.
        /// </summary>
        private void OnViewPurchasedParts(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            try
            {
                ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormViewPurchasedParts formViewPurchasedParts = new ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.FormViewPurchasedParts(this.m_oDataAccess.GetPurchaseParts(items, this.m_eCurrentViewType));
                formViewPurchasedParts.ShowDialog(this);
                formViewPurchasedParts.Close();
                formViewPurchasedParts.Dispose();
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        /// <summary>
        /// The assembly sequence IDs of the selection are sent, and the data access returns every
        /// sequence on the same sales order, setting SO to the order number. For example, 2
        /// selected sequences on a sales order with 5 return true, and the 5 sequences become the
        /// active tab's selection.
        /// </summary>
        private bool GetAssemblySequenceBySalesOrder(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, ref string SO, int ScheduleId, TormeVex.Scheduling.AssemblyStatus oAssemblyStatus)
        {
            bool result = false;
            System.Collections.Generic.List<ZALDETIA.View.IViewTag> items2 = items;
            System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
            System.Collections.Generic.List<int> collection = new System.Collections.Generic.List<int>();
            for (int i = 0; i < items2.Count; i++)
            {
                ZALDETIA.View.IViewTag viewTag = items2[i];
                // Only assembly-level tags add an ID. The count comparison below still uses the
                // full items count.
                if (viewTag is ZALDETIA.View.AssemblyViewTag || viewTag is ZALDETIA.View.AssemblyToScheduleViewTag || viewTag is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                {
                    list.Add(viewTag.SequenceID);
                }
            }
            collection = this.m_oDataAccess.GetAssemblySequenceBySalesOrder(list, ref SO, ScheduleId, oAssemblyStatus);
            // A different count means the sales order brought in more sequences. Those become the
            // selection on the active tab, and the caller reads them back.
            if (items.Count != collection.Count)
            {
                result = true;
                if (this.m_bShowAll)
                {
                    this.allControl1.SetItems(collection);
                }
                else
                {
                    switch (this.m_eCurrentStatusView)
                    {
                        case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                            this.pendingControl1.SetItems(collection);
                            break;

                        case TormeVex.Scheduling.AssemblyStatus.InProduction:
                            this.wipControl1.SetItems(collection);
                            break;

                        case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                            this.completeControl1.SetItems(collection);
                            break;
                    }
                }
            }
            else
            {
                result = false;
            }
            return result;
        }

        /// <summary>
        /// The release selection is widened to the whole sales order when the configuration asks
        /// for it and the user agrees. On Yes, items is replaced by the new selection read back
        /// from the active tab.
        /// </summary>
        private void MultiSelectRelated(ref System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, int ScheduleId, TormeVex.Scheduling.AssemblyStatus oAssemblyStatus)
        {
            // When related release by sales order is on, the selection can be widened to every
            // work order on the same sales order. The widened selection is used only if the user
            // agrees.
            if (m_oConfig.ReleaseRelatedWOBySO)
            {
                string empty = "";
                // After the call, this string holds the sales order number that the data access
                // set. The question shows it.
                if (GetAssemblySequenceBySalesOrder(items, ref empty, ScheduleId, oAssemblyStatus))
                {
                    if (TormeVex.ZALDETIABox.Show(string.Format("Do you want to release all related WorkOrder for this Sales Order # : {0} ?", empty), "Warning", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
                    {
                        if (m_bShowAll)
                        {
                            items = this.allControl1.GetSelectedItems();
                        }
                        else
                        {
                            switch (this.m_eCurrentStatusView)
                            {
                                case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                                    items = this.pendingControl1.GetSelectedItems();
                                    break;

                                case TormeVex.Scheduling.AssemblyStatus.InProduction:
                                    items = this.wipControl1.GetSelectedItems();
                                    break;

                                case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                                    items = this.completeControl1.GetSelectedItems();
                                    break;
                            }
                        }
                    }
                    // The control is repainted even when the user answers No. By then SetItems has
                    // already changed the tab's selection, but items keeps the original tags.
                    Refresh();
                }
            }
        }

        internal void OnReleaseToWIP(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            try
            {
                Cursor = Cursors.WaitCursor;
                if (m_oConfig.ShowReleaseWarnings)
                {
                    // If the user declines on the inventory warning dialog, the release is
                    // stopped. The finally block restores the cursor.
                    bool proceedRelease = ShowInventoryWarnings(items, m_oCurrentMasterSchedule.ScheduleID);
                    if (!proceedRelease)
                    {
                        return;
                    }
                }
                // The view is built from the selection before MultiSelectRelated widens it. Only
                // the list of tags includes the added sales order items.
                var viewWithSelectedItems = this.CreateViewWithSelectedItems();
                MultiSelectRelated(ref items, m_oCurrentMasterSchedule.ScheduleID, TormeVex.Scheduling.AssemblyStatus.NotScheduled);
                bool reloadFromPending = false;
                // Work order schedules always use the single-schedule release. A schedule of any
                // other type, such as PMS, matches neither branch and releases nothing.
                if (m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.WorkOrder)
                {
                    reloadFromPending = DoReleaseToWIPNew(viewWithSelectedItems, items, this.m_oCurrentMasterSchedule.ScheduleID, ScheduleTypes.WorkOrder);
                }
                else if (m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                {
                    MasterScheduleList relatedSchedulesCount = this.m_oDataAccess.GetRelatedSchedulesCount(this.m_oCurrentMasterSchedule.ScheduleID);
                    // An assembly schedule with any number of related schedules other than exactly
                    // one goes through the related release path.
                    if (relatedSchedulesCount.Count != 1)
                    {
                        // For example, a related list holding only this schedule has a count of 1
                        // and goes to DoReleaseToWIPNew, while a list of 3 schedules goes here.
                        reloadFromPending = DoReleaseToWIPRelatedSchedules(relatedSchedulesCount, items, this.m_oCurrentMasterSchedule.ScheduleID);
                    }
                    else
                    {
                        reloadFromPending = DoReleaseToWIPNew(viewWithSelectedItems, items, this.m_oCurrentMasterSchedule.ScheduleID, ScheduleTypes.Assembly);
                    }
                }
                // Both release paths return true after OK, and then the tab is searched again. A
                // cancelled dialog returns false and leaves the list as it is.
                if (reloadFromPending)
                {
                    DoSearch();
                }
                Cursor = Cursors.Default;
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            finally
            {
                this.Cursor = System.Windows.Forms.Cursors.Default;
            }
        }

        /// <summary>
        /// The return is true when the selection is empty, when no warnings are found, when the
        /// warning form is closed with OK, or when the check throws. A non-OK close returns false
        /// and stops the release.
        /// </summary>
        private bool ShowInventoryWarnings(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, int MasterScheduleID)
        {
            System.Windows.Forms.DialogResult dialogResult = System.Windows.Forms.DialogResult.OK;
            if (items.Count > 0)
            {
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                foreach (ZALDETIA.View.IViewTag current in items)
                {
                    // On a work order view, each work order is expanded to its assembly sequences,
                    // so the warning check always works on assembly sequence IDs.
                    if (this.m_eCurrentViewType == ZALDETIA.View.ViewTypes.WorkOrder)
                    {
                        // On a work order view, the work order's Number and the schedule are sent
                        // to the lookup, and every sequence that comes back is added.
                        System.Collections.Generic.List<TormeVex.Scheduling.AssemblySequence> assemblySequence = this.m_oDataAccess.GetAssemblySequence(current.Number, MasterScheduleID);
                        foreach (TormeVex.Scheduling.AssemblySequence current2 in assemblySequence)
                        {
                            list.Add(System.Convert.ToInt32(current2.AssemblySequenceID));
                        }
                    }
                    else
                    {
                        list.Add(System.Convert.ToInt32(current.SequenceID));
                    }
                }
                if (list.Count > 0)
                {
                    System.Guid instanceId = System.Guid.Empty;
                    try
                    {
                        string item = "AssemblyInstanceID";

                        // The IDs are passed to the warning form through a session table keyed by
                        // a GUID. The finally block deletes the rows even when the form fails.
                        instanceId = this.m_oDataAccess.AddSessionSpecificValues(list, item);

                        FormShowInventoryWarning formShowInventoryWarning = new FormShowInventoryWarning();
                        // The purchase order request from the form is routed through
                        // OnDisplayPurchaseOrder to the host.
                        formShowInventoryWarning.DisplayPurchaseOrder += this.OnDisplayPurchaseOrder;
                        formShowInventoryWarning.Initialize(instanceId, this.m_oConfig, this.m_oDataAccess, MasterScheduleID, this.m_clsAppObject);
                        formShowInventoryWarning.AppObject = this.m_clsAppObject;
                        formShowInventoryWarning.Icon = this.ParentForm.Icon;
                        // The dialog is shown only when warnings exist. With no warnings, the
                        // result stays OK and the release goes on.
                        if (formShowInventoryWarning.WarningsFound)
                        {
                            formShowInventoryWarning.ShowDialog();
                            // The result is read from the form's DialogResult after ShowDialog
                            // returns. An exception before this point leaves the result as OK.
                            dialogResult = formShowInventoryWarning.DialogResult;
                            formShowInventoryWarning.Dispose();
                        }
                    }
                    catch (System.Exception e)
                    {
                        ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(e);
                        errorHandler.ShowDialog();
                        errorHandler.Dispose();
                    }
                    finally
                    {
                        this.m_oDataAccess.DeleteSessionSpecificValues(instanceId);
                    }
                }
            }
            return dialogResult == System.Windows.Forms.DialogResult.OK;
        }

        internal void OnReleaseToPending(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            try
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                // ReleaseToPending searches again itself when the data access reports success.
                this.ReleaseToPending(items, this.m_oCurrentMasterSchedule.ScheduleType);
                this.Cursor = System.Windows.Forms.Cursors.Default;
                this.DoSearch();
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        /// <summary>
        /// All tags send their SequenceID, whatever their type, together with the current schedule
        /// ID and user.
        /// </summary>
        private void ReleaseToPending(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items, ScheduleTypes oScheduleTypes)
        {
            System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
            for (int i = 0; i < items.Count; i++)
            {
                ZALDETIA.View.IViewTag viewTag = items[i];
                list.Add(viewTag.SequenceID);
            }
            if (this.m_oDataAccess.ReleaseScheduleBackToPending(list, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, oScheduleTypes, this.m_oCurrentMasterSchedule.ScheduleID))
            {
                this.DoSearch();
            }
        }

        /// <summary>
        /// The sequences are set to Complete for one schedule. Passing RefreshOnSuccess false lets
        /// a caller complete several schedules before it searches.
        /// </summary>
        private bool ReleaseToComplete(System.Collections.Generic.List<int> SequenceIDs, ScheduleTypes oScheduleTypes, int ScheduleID, bool RefreshOnSuccess)
        {
            bool flag = this.m_oDataAccess.ReleaseScheduleToComplete(SequenceIDs, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, oScheduleTypes, ScheduleID);
            if (flag && RefreshOnSuccess)
            {
                DoSearch();
            }
            return flag;
        }

        internal void OnReleaseToComplete(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            try
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                // The schedule type defaults to PMS when no schedule is current. The call just
                // below, however, reads the schedule's ID without a check.
                ScheduleTypes scheduleTypes = ScheduleTypes.PMS;
                if (this.m_oCurrentMasterSchedule != null)
                {
                    scheduleTypes = this.m_oCurrentMasterSchedule.ScheduleType;
                }
                MasterScheduleList relatedSchedulesCount = this.m_oDataAccess.GetRelatedSchedulesCount(this.m_oCurrentMasterSchedule.ScheduleID);
                // The answer defaults to No, which completes only the selected items on the
                // current schedule.
                DialogResult dialogResult = DialogResult.No;
                // The child schedule option applies only when the schedule has related schedules.
                // The configured behaviour decides whether to ask, to include them, or to leave
                // them out.
                if (relatedSchedulesCount.Count > 1)
                {
                    if (this.m_oConfig.RelatedChildScheduleCompletionBehavior == RelatedChildScheduleCompletionBehaviors.PromptUser)
                    {
                        dialogResult = MessageBox.Show("Would you like to complete all assemblies on related child schedules?", "Complete Child Schedule Assemblies", MessageBoxButtons.YesNo);
                    }
                    else if (this.m_oConfig.RelatedChildScheduleCompletionBehavior == RelatedChildScheduleCompletionBehaviors.CompleteChildAssemblies)
                    {
                        dialogResult = DialogResult.Yes;
                    }
                }
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                foreach (ZALDETIA.View.IViewTag current in items)
                {
                    list.Add(current.SequenceID);
                }

                // This batch, with the current time and the next batch number, is sent only to the
                // queued path.
                var viewBatch2 = new ZALDETIA.View.ViewBatch();
                viewBatch2.StartDate = System.DateTime.Now;
                viewBatch2.CompletionDate = System.DateTime.Now;
                viewBatch2.Name = this.m_oDataAccess.GetNextBatchNumber(this.m_oCurrentMasterSchedule.ScheduleID);
                // An assembly release with background processing is queued. The child schedule
                // choice is passed along as a flag.
                if (this.m_oConfig.BackgroundReleaseSchedules && scheduleTypes == ScheduleTypes.Assembly)
                {
                    // The queue gets the target status Complete and the child schedule choice as a
                    // flag. It gets no reports or machines, and -1 for bins per cart.
                    this.m_oDataAccess.AddToScheduleReleaseQueue(list, viewBatch2, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID, 0, scheduleTypes, TormeVex.Scheduling.AssemblyStatus.Complete, this.m_oCurrentMasterSchedule.ScheduleID, null, null, dialogResult == System.Windows.Forms.DialogResult.Yes, null, null, -1, false, null);
                }
                else
                {
                    if (dialogResult == System.Windows.Forms.DialogResult.Yes)
                    {
                        // The InProduction sequences of the related schedules that are linked to
                        // the selected items are loaded once, then split by schedule below.
                        AssemblySequencesList assemblySequencesList = this.m_oDataAccess.GetAssemblySequenceForRelatedSchedule(TormeVex.Scheduling.AssemblyStatus.InProduction, relatedSchedulesCount, items);
                        AssemblySequencesList scheduleSequences = null;
                        System.Collections.Generic.List<int> relatedSequenceIDs = new System.Collections.Generic.List<int>();
                        bool allReleased = false;
                        foreach (MasterSchedule relatedSchedule in relatedSchedulesCount)
                        {
                            // FindDataAllAssemblySequenceForRelatedSchedule takes the sequences of
                            // one schedule from the combined list. A schedule with none is
                            // skipped.
                            scheduleSequences = ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised.MyUtilities.FindDataAllAssemblySequenceForRelatedSchedule(assemblySequencesList, relatedSchedule.ScheduleID);
                            relatedSequenceIDs.Clear();
                            if (scheduleSequences.Count > 0)
                            {
                                foreach (AssemblySequenceArray assemblySequence in scheduleSequences)
                                {
                                    relatedSequenceIDs.Add(assemblySequence.AssemblySequenceID);
                                }
                                allReleased &= this.ReleaseToComplete(relatedSequenceIDs, scheduleTypes, relatedSchedule.ScheduleID, false);
                            }
                        }
                        if (allReleased)
                        {
                            this.DoSearch();
                        }
                    }
                    else
                    {
                        System.Collections.Generic.List<int> sequenceIDs = new System.Collections.Generic.List<int>();
                        foreach (ZALDETIA.View.IViewTag viewTag in items)
                        {
                            sequenceIDs.Add(viewTag.SequenceID);
                        }
                        // Only the selected items on the current schedule are completed here, and
                        // a successful call searches again.
                        this.ReleaseToComplete(sequenceIDs, scheduleTypes, this.m_oCurrentMasterSchedule.ScheduleID, true);
                    }
                }
                if (scheduleTypes == ScheduleTypes.Assembly)
                {
                    // This reads a Report.txt file next to the data access assembly. It is shown
                    // when it is not empty and the reorder point option is on, and it is deleted
                    // either way.
                    string text = typeof(BaseDataAccess).Assembly.Location.Substring(0, typeof(BaseDataAccess).Assembly.Location.LastIndexOf(System.IO.Path.DirectorySeparatorChar)) + System.IO.Path.DirectorySeparatorChar + "Report.txt";
                    if (this.m_oConfig.ShowReportOnBelowReorderPoint && System.IO.File.Exists(text))
                    {
                        // The file is opened only to check its length. The form reads it by path
                        // afterwards.
                        System.IO.FileStream fileStream = new System.IO.FileStream(text, System.IO.FileMode.Open);
                        if (fileStream.Length > 0L)
                        {
                            fileStream.Close();
                            ZALDETIA.SchedulerNET.BarCoding.FormReportBelowReorderPoint formReportBelowReorderPoint = new ZALDETIA.SchedulerNET.BarCoding.FormReportBelowReorderPoint();
                            formReportBelowReorderPoint.Initialize(text, this.m_oDataAccess);
                            formReportBelowReorderPoint.ShowDialog(this);
                            formReportBelowReorderPoint.Close();
                            formReportBelowReorderPoint.Dispose();
                        }
                        else
                        {
                            fileStream.Close();
                        }
                        System.IO.File.Delete(text);
                    }
                }
                this.Cursor = System.Windows.Forms.Cursors.Default;
                // A final search runs after every completion path, in addition to any search made
                // inside ReleaseToComplete.
                this.DoSearch();
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        /// <summary>
        /// A bin and cart location is applied to one item. The dialog opens with empty values, and
        /// on OK only the first selected tag is updated before the list is searched again.
        /// </summary>
        internal void OnSetBinLocation(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            try
            {
                string binLocation = "";
                string cartLocation = "";
                var dlg = new FormSetBinLocation();
                dlg.Initialize(binLocation, cartLocation);
                dlg.Icon = this.ParentForm.Icon;
                if (dlg.ShowDialog(this) == DialogResult.OK)
                {
                    this.AbortCurrentBackgroundPagingThread();
                    var viewTags = new System.Collections.Generic.List<IViewTag>();
                    // Only the first selected item is updated. The user is warned when more than
                    // one item was selected.
                    viewTags.Add(items[0]);
                    m_oDataAccess.UpdateAssemblyViewItem(viewTags, dlg.BinLocation, dlg.CartLocation);
                    // The caller's first entry is set to the tag left in the wrapper list after
                    // the update.
                    items[0] = viewTags[0];
                    if (items.Count > 1)
                    {
                        TormeVex.ZALDETIABox.Show("Cart and Bin location can be only applied to one item. The first item has been set.", "Warning");
                    }
                    DoSearch();
                }
            }
            catch (ViewNotReadyException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (UserNotPermittedException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (LockViolationException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (NetworkException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
            catch (GeneralException ex)
            {
                ExceptionHandler.ShowException(ex);
            }
        }

        internal void OnChangeView(ZALDETIA.View.IView view)
        {
            this.m_oView = view;
            // The flag stops DoSearch from reloading the saved view over the one the caller chose.
            // It is cleared once the search returns.
            this.m_bOnChangeView = true;
            this.DoSearch();
            this.m_bOnChangeView = false;
        }

        /// <summary>
        /// The user edits the current view's sort. On OK, the chosen columns are saved as the
        /// user's override for the active tab, and the first page is searched again.
        /// </summary>
        internal void OnSort()
        {
            // FormSort receives the view's sorter structures and its current sort fields, and
            // m_oView must be set.
            FormSort formSort = new FormSort(this.m_oView.GenerateSorterStructs(), this.m_oView.ViewSortFields);
            System.Collections.ArrayList alColumns = null;
            System.Windows.Forms.DialogResult dialogResult = formSort.ShowDialog(this);
            if (dialogResult == System.Windows.Forms.DialogResult.OK)
            {
                alColumns = formSort.ResultSet;
            }
            formSort.Close();
            formSort.Dispose();
            formSort = null;
            if (dialogResult == System.Windows.Forms.DialogResult.OK)
            {
                this.SaveUserPreferences(alColumns);
                // A new sort goes back to the first page, so the user does not land on a page that
                // no longer lines up.
                this.m_oView.Paging.PageNo = 1;
                this.DoSearch();
            }
        }

        internal void OnRemoveOverridenSort()
        {
            // Saving an empty column list removes the user's sort override.
            System.Collections.ArrayList alColumns = new System.Collections.ArrayList();
            this.SaveUserPreferences(alColumns);
            this.DoSearch();
        }

        #region Display Reports

        /// <summary>
        /// The current selection and the schedule's list view reports open the report chooser. The
        /// chooser's print and view actions call back through GetPathFile for the data, which reads
        /// the selection stored here.
        /// </summary>
        private void OnDisplayReports()
        {
            this.m_SelectedItemsWithArrayList = this.CreateViewWithSelectedItemsWithArrayList();
            if (this.m_SelectedItemsWithArrayList.Count == 0)
            {
                TormeVex.ZALDETIABox.Show("Please select at least one item !", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
                return;
            }
            System.Collections.ArrayList arrayList = new System.Collections.ArrayList();

            // The schedule check comes after the selection check, so an empty selection is
            // reported first.
            if (this.m_oCurrentMasterSchedule == null)
            {
                TormeVex.ZALDETIABox.Show("Please choose a schedule.", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
                return;
            }
            System.Collections.Generic.List<SchedulerActiveReportTypes> list = new System.Collections.Generic.List<SchedulerActiveReportTypes>();
            // Only reports of type ListView are offered here.
            list.Add(SchedulerActiveReportTypes.ListView);
            arrayList = this.m_oDataAccess.GetScheduleReportsForMasterSchedule(this.m_oCurrentMasterSchedule.ScheduleID, list);
            var logic = new ViewReportingLogic(m_oDataAccess, m_oConfig, m_clsAppObject);
            logic.ViewReportingLogicGetPathFile += this.GetPathFile;
            // The report chooser asks for data files through GetPathFile, which reads the
            // selection saved in m_SelectedItemsWithArrayList.
            var chooser = new ReportChooser(arrayList);
            logic.IsPrintedFromSchedules = true;
            // The chooser's print and view actions are handled by the reporting logic, which gets
            // its data file from GetPathFile instead of building the data itself.
            chooser.PrintReports += logic.PrintReportsWithoutCreatingData;
            chooser.ViewReportObject += logic.ViewReportWithoutCreatingData;
            chooser.ShowDialog(this);
            chooser.Close();
            chooser.Dispose();
            // The temporary XML files created while the chooser was open are deleted here.
            logic.DeleteDataSourceFiles();
            logic = null;
        }

        /// <summary>
        /// This writes the selected items' report data to a temporary XML file named with a GUID
        /// next to the assembly, and returns its path. An empty string is returned when there is no
        /// data or an error occurred.
        /// </summary>
        private string GetDataFromView(int Type, TormeVex.IActiveReport report, ZALDETIA.View.IView oIView)
        {
            // A report without a view, or a null report, gives view ID 0, and then the generated
            // default for the schedule type is used.
            int num = (report == null) ? 0 : report.ViewID;
            int sessionID = 0;
            string result = "";
            // The selection saved by OnDisplayReports or OnExportReportXml is read here. Only its
            // SequenceIDs are used.
            System.Collections.Generic.List<ZALDETIA.View.IViewTag> viewTagItems = this.m_SelectedItemsWithArrayList;
            ZALDETIA.View.IView iView = null;
            try
            {
                if (oIView == null)
                {
                    iView = this.m_oDataAccess.GetViewByID(num);
                    if (iView == null)
                    {
                        if (this.m_oCurrentMasterSchedule != null && this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                        {
                            iView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                        }
                        else
                        {
                            iView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                        }
                    }
                }
                else
                {
                    iView = oIView;
                    // A view of type AssembliesWithCutList always takes the cut list query,
                    // whatever Type the caller passed.
                    if (iView.ViewType == ViewTypes.AssembliesWithCutList)
                    {
                        Type = (int)SchedulerActiveReportTypes.CutList;
                    }
                }
                result = typeof(MainSchedulesControl).Assembly.Location;
                // For an assembly at C:\app\Module.dll the file path is C:\app\ followed by a new
                // GUID and ".xml". The folder is split at the last backslash.
                result = result.Substring(0, result.LastIndexOf("\\")) + "\\" + System.Guid.NewGuid().ToString() + ".xml";
                int scheduleID = 0;
                if (this.m_oCurrentMasterSchedule != null)
                {
                    scheduleID = this.m_oCurrentMasterSchedule.ScheduleID;
                }
                System.Collections.Generic.List<int> viewFilterIDs = new System.Collections.Generic.List<int>();
                foreach (ZALDETIA.View.IViewTag current in viewTagItems)
                {
                    if (current != null)
                    {
                        viewFilterIDs.Add(current.SequenceID);
                    }
                }
                // The Batched tab reads by batch and does not use a filter session.
                if (this.m_eCurrentStatusView != CommonLibrary.Scheduling.AssemblyStatus.Batch)
                {
                    sessionID = this.m_oDataAccess.PopulateViewFilterIDs(viewFilterIDs);
                }
                // The query is chosen by schedule type, report type and tab. Batched reads by
                // batch, the other tabs read through the session, and PMS is used when no schedule
                // is current.
                if (this.m_oCurrentMasterSchedule != null)
                {
                    if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                    {
                        if (Type == (int)SchedulerActiveReportTypes.CutList)
                        {
                            if (this.m_eCurrentStatusView == CommonLibrary.Scheduling.AssemblyStatus.Batch)
                            {
                                // On the Batched tab the IDs come from batch selections and are
                                // passed directly, with no session.
                                this.m_oDataAccess.GetAssemblySequenceCutListViewItemsFromBatch(iView, viewFilterIDs, "", false);
                            }
                            else
                            {
                                this.DoRefreshViewRelatedScheduleCutList(iView, viewFilterIDs, scheduleID, string.Empty, sessionID);
                            }
                        }
                        else if (this.m_eCurrentStatusView == CommonLibrary.Scheduling.AssemblyStatus.Batch)
                        {
                            this.m_oDataAccess.GetAssemblySequenceViewItemsFromBatch(iView, viewFilterIDs, "", false);
                        }
                        else
                        {
                            this.DoRefreshViewRelatedSchedule(iView, viewFilterIDs, scheduleID, string.Empty, ScheduleTypes.Assembly, sessionID);
                        }
                    }
                    else
                    {
                        if (this.m_eCurrentStatusView == CommonLibrary.Scheduling.AssemblyStatus.Batch)
                        {
                            this.m_oDataAccess.GetWorkOrderViewItemsFromBatch(iView, viewFilterIDs, false);
                        }
                        else
                        {
                            this.DoRefreshViewRelatedSchedule(iView, viewFilterIDs, scheduleID, string.Empty, ScheduleTypes.WorkOrder, sessionID);
                        }
                    }
                }
                else
                {
                    this.DoRefreshViewRelatedSchedule(iView, viewFilterIDs, scheduleID, string.Empty, ScheduleTypes.PMS, sessionID);
                }

                // For QuoteHeader #, we want to secondary sort by our custom sort
                bool sortByDefaultSortIndex = false;
                // A QuoteHeader field with a default sort index makes the items sort in code after
                // loading.
                foreach (ViewField viewField in iView.Fields)
                {
                    if (viewField.DefaultSortIndex >= 0 && viewField.DBColumnName.Equals("QuoteHeader", StringComparison.OrdinalIgnoreCase))
                    {
                        sortByDefaultSortIndex = true;
                        break;
                    }
                }

                if (sortByDefaultSortIndex)
                {
                    // SortMe orders the loaded items in code, using the view's sort settings.
                    iView.SortMe();
                }

                string reportXml = "";
                if (iView.ViewItems.Count > 0)
                {
                    try
                    {
                        using (new ViewPerformanceTimer("GetDataFromView", "Finished generating report XML", iView))
                        {
                            // The XML uses column names or the usual field naming, depending on
                            // the ViewTagUseColumnName setting.
                            reportXml = iView.GenerateReportXml(null, this.m_oConfig.ViewTagUseColumnName);
                        }
                    }
                    catch (OutOfMemoryException)
                    {
                        // Running out of memory shows a message and leaves the XML empty, so the
                        // method returns an empty path.
                        MessageBox.Show(this, "You have run out of sufficient memory to view this report. Try making the report smaller or free up some resources on the computer and try again.", "Schedules", MessageBoxButtons.OK, MessageBoxIcon.Hand);
                        reportXml = "";
                    }
                }
                // An existing file with the same GUID name is deleted before the new file is
                // written.
                if (System.IO.File.Exists(result))
                {
                    System.IO.File.Delete(result);
                }
                if (reportXml.Length > 0)
                {
                    var schedulerReport = report as SchedulerActiveReport;
                    if (schedulerReport != null && schedulerReport.GenerateDataSourceOnly)
                    {
                        // Reports that only produce a data source get extra information added to
                        // the XML before it is written.
                        ReportingHelper.AddDataSourceInfo(ref reportXml, schedulerReport, m_clsAppObject.User, m_oDataAccess);
                    }
                    // CreateText creates a new file, or overwrites one, at the GUID path.
                    System.IO.StreamWriter streamWriter = System.IO.File.CreateText(result);
                    streamWriter.Write(reportXml);
                    streamWriter.Flush();
                    streamWriter.Close();
                }
                else
                {
                    result = "";
                }
            }
            catch (System.Exception e)
            {
                ZALDETIA.Errorhandler.ErrorHandler errorHandler = new ZALDETIA.Errorhandler.ErrorHandler(e);
                errorHandler.ShowDialog();
                errorHandler.Dispose();
                result = "";
            }
            finally
            {
                // The session is purged on every path, including after an error, and the Batched
                // tab never creates one.
                if (sessionID > 0)
                {
                    this.m_oDataAccess.PurgeViewFilterIDs(sessionID);
                }
            }
            return result;
        }

        /// <summary>
        /// This is the ViewReportingLogicGetPathFile handler. It builds the data file from the
        /// saved selection, using the report's own view.
        /// </summary>
        private string GetPathFile(int Type, TormeVex.IActiveReport oIActiveReport)
        {
            return this.GetDataFromView(Type, oIActiveReport, null);
        }

        /// <summary>
        /// The tags selected on the active tab are returned. The Batched tab has no case, so it
        /// gives an empty list.
        /// </summary>
        private System.Collections.Generic.List<ZALDETIA.View.IViewTag> GetSelectedItems()
        {
            System.Collections.Generic.List<ZALDETIA.View.IViewTag> result = new System.Collections.Generic.List<ZALDETIA.View.IViewTag>();
            if (this.m_bShowAll)
            {
                result = this.allControl1.GetSelectedItems();
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        result = this.pendingControl1.GetSelectedItems();
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        result = this.wipControl1.GetSelectedItems();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        result = this.completeControl1.GetSelectedItems();
                        break;
                }
            }
            return result;
        }

        /// <summary>
        /// This returns the same selection as GetSelectedItems, and it also handles the Batched tab
        /// by turning the selected batch strings into tags.
        /// </summary>
        private System.Collections.Generic.List<ZALDETIA.View.IViewTag> CreateViewWithSelectedItemsWithArrayList()
        {
            System.Collections.Generic.List<ZALDETIA.View.IViewTag> result = new System.Collections.Generic.List<ZALDETIA.View.IViewTag>();
            if (this.m_bShowAll)
            {
                result = this.allControl1.GetSelectedItems();
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case CommonLibrary.Scheduling.AssemblyStatus.NotScheduled:
                        result = this.pendingControl1.GetSelectedItems();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.InProduction:
                        result = this.wipControl1.GetSelectedItems();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.Batch:
                        // Batched selections arrive as strings of IDs and are wrapped in bare tags
                        // that carry only SequenceID.
                        result = (from x in ctlBatch.GetSelectedItems(true).Cast<string>() select new ViewTag() { SequenceID = Convert.ToInt32(x) }).ToList<ZALDETIA.View.IViewTag>();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        result = this.completeControl1.GetSelectedItems();
                        break;
                }
            }
            return result;
        }

        private ZALDETIA.View.IView CreateViewWithSelectedItems()
        {
            // A clone of the current view is used, so adding the selected tags does not change the
            // list that is shown.
            ZALDETIA.View.IView iView = this.m_oView.CloneMe();
            iView.ViewItems.Clear();
            System.Collections.Generic.List<ZALDETIA.View.IViewTag> list = new System.Collections.Generic.List<ZALDETIA.View.IViewTag>();
            if (this.m_bShowAll)
            {
                list = this.allControl1.GetSelectedItems();
            }
            else
            {
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        list = this.pendingControl1.GetSelectedItems();
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        list = this.wipControl1.GetSelectedItems();
                        break;

                    case CommonLibrary.Scheduling.AssemblyStatus.Complete:
                        list = this.completeControl1.GetSelectedItems();
                        break;
                }
            }
            // Each selected tag becomes a new item with no field values, so later steps can read
            // only the tags from this view. The Batched tab has no case and gives a view with no
            // items.
            for (int i = 0; i < list.Count; i++)
            {
                ZALDETIA.View.IViewTag viewTag = list[i];
                ZALDETIA.View.IViewItem viewItem = new ZALDETIA.View.ViewItem();
                viewItem.Tag = viewTag;
                iView.ViewItems.Add(viewItem);
            }
            return iView;
        }

        /// <summary>
        /// The current selection is exported as report XML through a view the user chooses. The
        /// data is written to a temporary file, copied to the path the user picks, and the
        /// temporary file is then deleted.
        /// </summary>
        private void OnExportReportXml()
        {

            this.m_SelectedItemsWithArrayList = this.CreateViewWithSelectedItemsWithArrayList();
            if (this.m_SelectedItemsWithArrayList.Count == 0)
            {
                TormeVex.ZALDETIABox.Show("Please select at least one item !", "Warning", System.Windows.Forms.MessageBoxButtons.OK);
                return;
            }
            System.Collections.Generic.List<ZALDETIA.View.IView> allViewsWithUserFiltering = this.m_oDataAccess.GetAllViewsWithUserFiltering(this.m_clsAppObject.User, false);
            FormChangeView formChangeView = new FormChangeView(allViewsWithUserFiltering, this.m_eCurrentViewType);
            formChangeView.Text = "Choose View";
            // The dialog opens with the current view preselected. The chosen view is passed to
            // GetDataFromView with report type 0.
            formChangeView.SelectedView = this.m_oView;
            formChangeView.ShowDialog(this);
            if (formChangeView.DialogResult == System.Windows.Forms.DialogResult.OK)
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                string dataFromView = this.GetDataFromView(0, null, formChangeView.SelectedView);
                if (dataFromView.Length > 0)
                {
                    // The current directory is saved and restored around the save dialog and the
                    // file work.
                    string currentDirectory = System.IO.Directory.GetCurrentDirectory();
                    System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();
                    saveFileDialog.DefaultExt = "xml";
                    saveFileDialog.Filter = "XML Files(*.xml)|*.xml|All files (*.*)|*.*";
                    saveFileDialog.Title = "Save File As";
                    saveFileDialog.AddExtension = true;
                    saveFileDialog.CreatePrompt = false;
                    saveFileDialog.RestoreDirectory = true;
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                    if (saveFileDialog.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                    {
                        this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                        // An existing file at the chosen path is deleted first, because File.Copy
                        // without overwrite throws when the target exists.
                        if (System.IO.File.Exists(saveFileDialog.FileName))
                        {
                            System.IO.File.Delete(saveFileDialog.FileName);
                        }
                        // The temporary data file is copied to the chosen path and then deleted,
                        // whether or not the user saved it.
                        System.IO.File.Copy(dataFromView, saveFileDialog.FileName);
                        this.Cursor = System.Windows.Forms.Cursors.Default;
                    }
                    saveFileDialog.Dispose();
                    saveFileDialog = null;
                    if (System.IO.File.Exists(dataFromView))
                    {
                        System.IO.File.Delete(dataFromView);
                    }
                    System.IO.Directory.SetCurrentDirectory(currentDirectory);
                }
                else
                {
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                    System.Windows.Forms.MessageBox.Show("The selected view contains no data for this schedule.");
                }
            }
        }

        #endregion Display Reports

        /// <summary>
        /// The selected items move from the current schedule to one the user picks. Items already
        /// on the target are reported in one warning.
        /// </summary>
        internal void OnMoveItem(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            using (FormListSchedules formListSchedules = new FormListSchedules(this.ParentForm.Icon, this.m_alMasterSchedules, this.m_oCurrentMasterSchedule.ScheduleID))
            {
                if (formListSchedules.ShowDialog(this) == System.Windows.Forms.DialogResult.OK)
                {
                    this.AbortCurrentBackgroundPagingThread();
                    this.SetRefreshFromServer();
                    this.Refresh();
                    System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                    bool statusTwoOrMore = false;

                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    int sessionID = 0;
                    list.Clear();
                    // Assembly schedules send the SequenceIDs of assembly tags. Other schedules
                    // send the WorkOrderIDs of work order tags, and mismatched tags are dropped.
                    if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                    {
                        foreach (ZALDETIA.View.IViewTag current in items)
                        {
                            if (current is ZALDETIA.View.AssemblyViewTag || current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                            {
                                list.Add(current.SequenceID);
                            }
                        }
                    }
                    else
                    {
                        foreach (ZALDETIA.View.IViewTag current2 in items)
                        {
                            if (current2 is ZALDETIA.View.WorkOrderViewTag || current2 is ZALDETIA.View.WorkOrderToScheduleViewTag || current2 is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
                            {
                                list.Add(current2.WorkOrderID);
                            }
                        }
                    }
                    sessionID = this.m_oDataAccess.PopulateViewFilterIDs(list);
                    // The move runs for the IDs in the filter session. The returned table lists
                    // the items that the target schedule already held.
                    System.Data.DataTable dataTable = this.m_oDataAccess.MoveAssemblyAndWorkOrderToSchedule(this.m_oCurrentMasterSchedule.ScheduleType, this.m_oCurrentMasterSchedule.ScheduleID, formListSchedules.SelectedSchedule.ScheduleID, sessionID, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID);
                    this.Cursor = System.Windows.Forms.Cursors.Default;

                    // The rows returned are items that already existed in the target schedule.
                    // Their captions are joined with commas into one warning.
                    if (dataTable.Rows.Count > 0)
                    {
                        string message = "";
                        if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                        {
                            message = " Sequence Number(s): ";
                        }
                        else
                        {
                            message = " WorkOrder Number(s): ";
                        }
                        string message2 = "";
                        foreach (System.Data.DataRow dataRow in dataTable.Rows)
                        {
                            if (dataRow["Caption"] != System.DBNull.Value)
                            {
                                if (!string.IsNullOrEmpty(message2))
                                {
                                    message2 += ",";
                                }
                                // For example, captions A1 and A2 on an assembly schedule give "
                                // Sequence Number(s): A1,A2 already exists in master schedule : "
                                // followed by the target's name.
                                message2 = message2 + dataRow["Caption"].ToString();
                            }
                        }
                        message = message + message2;
                        TormeVex.ZALDETIABox.Show(message + " already exists in master schedule : " + formListSchedules.SelectedSchedule.Name, "Warning", System.Windows.Forms.MessageBoxButtons.OK);
                    }
                    if (!statusTwoOrMore)
                    {
                        this.DoSearch();
                    }
                }
            }
        }

        /// <summary>
        /// The selected items are deleted from the current schedule after a Yes to the
        /// confirmation. The IDs go through a filter session, the cache is marked stale, and the
        /// list is searched again.
        /// </summary>
        internal void OnRemoveItem(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            if (System.Windows.Forms.MessageBox.Show(this, "Are you sure you want to remove these items?", "Delete", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes)
            {
                this.AbortCurrentBackgroundPagingThread();
                System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                int sessionID = 0;
                list.Clear();
                if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                {
                    foreach (ZALDETIA.View.IViewTag current in items)
                    {
                        if (current is ZALDETIA.View.AssemblyViewTag || current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                        {
                            list.Add(current.SequenceID);
                        }
                    }
                }
                else
                {
                    foreach (ZALDETIA.View.IViewTag current2 in items)
                    {
                        if (current2 is ZALDETIA.View.WorkOrderViewTag || current2 is ZALDETIA.View.WorkOrderToScheduleViewTag || current2 is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
                        {
                            list.Add(current2.WorkOrderID);
                        }
                    }
                }
                // The session holds SequenceIDs for assembly schedules and WorkOrderIDs otherwise,
                // as in OnMoveItem.
                sessionID = this.m_oDataAccess.PopulateViewFilterIDs(list);
                this.m_oDataAccess.DeleteAssembliesAndWorkOrdersFromMasterSchedules(this.m_oCurrentMasterSchedule.ScheduleType, sessionID, this.m_oCurrentMasterSchedule.ScheduleID, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID);
                this.SetRefreshFromServer();
                this.DoSearch();
            }
        }

        //
        // copy to other schedules
        //
        private void OnAddItem(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            using (FormListSchedules formListSchedules = new FormListSchedules(this.ParentForm.Icon, this.m_alMasterSchedules, this.m_oCurrentMasterSchedule.ScheduleID))
            {
                if (formListSchedules.ShowDialog(this) == System.Windows.Forms.DialogResult.OK) // Destination SchedulesForm
                {
                    this.AbortCurrentBackgroundPagingThread();
                    this.SetRefreshFromServer();
                    this.Refresh();
                    System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    int sessionID = 0;
                    list.Clear();
                    if (this.m_oCurrentMasterSchedule.ScheduleType == ScheduleTypes.Assembly)
                    {
                        foreach (ZALDETIA.View.IViewTag current in items)
                        {
                            if (current is ZALDETIA.View.AssemblyViewTag || current is ZALDETIA.View.AssemblyToScheduleViewTag || current is ZALDETIA.View.AssemblyToWorkcenterViewTag)
                            {
                                list.Add(current.SequenceID);
                            }
                        }
                    }
                    else
                    {
                        foreach (ZALDETIA.View.IViewTag current2 in items)
                        {
                            if (current2 is ZALDETIA.View.WorkOrderViewTag || current2 is ZALDETIA.View.WorkOrderToScheduleViewTag || current2 is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
                            {
                                list.Add(current2.WorkOrderID);
                            }
                        }
                    }
                    sessionID = this.m_oDataAccess.PopulateViewFilterIDs(list);
                    this.m_oDataAccess.AddAssemblyToMasterSchedule(this.m_oCurrentMasterSchedule.ScheduleType, this.m_oCurrentMasterSchedule.ScheduleID, formListSchedules.SelectedSchedule.ScheduleID, sessionID, this.m_clsAppObject.User.UserID, this.m_clsAppObject.User.MachineID);
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                }
            }
        }

        /// <summary>
        /// The tag is resolved to a work order ID and number, and the tracking form opens for that
        /// number. A null tag shows a message and then ends without opening anything, and an
        /// unsupported tag type shows a message and returns.
        /// </summary>
        private void OnViewEditWorkOrder(ZALDETIA.View.IViewTag Tag)
        {
            int num = 0;
            string workOrderNumber = "";
            if (Tag is ZALDETIA.View.AssemblyViewTag || Tag is ZALDETIA.View.AssemblyToScheduleViewTag || Tag is ZALDETIA.View.AssemblyToWorkcenterViewTag)
            {
                // Assembly tags look up both the work order ID and the number from the sequence.
                // Work order tags carry them in SequenceID and Number.
                num = this.m_oDataAccess.GetWorkOrderIDForAssemblySequence(Tag.SequenceID);
                workOrderNumber = this.m_oDataAccess.GetWorkOrderNumber(Tag.SequenceID);
            }
            else if (Tag is ZALDETIA.View.WorkOrderViewTag || Tag is ZALDETIA.View.WorkOrderToScheduleViewTag || Tag is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
            {
                num = Tag.SequenceID;
                workOrderNumber = Tag.Number;
            }
            else if (Tag == null)
            {
                TormeVex.ZALDETIABox.Show("Tag is null.", "Error", System.Windows.Forms.MessageBoxButtons.OK);
            }
            else
            {
                TormeVex.ZALDETIABox.Show("Tag of type " + Tag.GetType().ToString() + " not supported.", "Error", System.Windows.Forms.MessageBoxButtons.OK);
                return;
            }
            this.Refresh();
            if (num != 0)
            {
                this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                var form = new CompleteTrackingForm();
                form.Initialize(m_oDataAccess, m_oConfig, ParentForm.Icon, m_clsAppObject);
                form.SelectTrackingDisplay(1, workOrderNumber);
                // The tracking form is shown without blocking, and this method does not dispose
                // it.
                form.Show();
                this.Cursor = System.Windows.Forms.Cursors.Default;
                return;
            }
            if (Tag != null)
            {
                // This message appears when a supported tag resolves to work order ID 0.
                TormeVex.ZALDETIABox.Show("Couldn't find work order: ID=" + Tag.ID.ToString() + ",SeqID=" + Tag.SequenceID.ToString(), "Error", System.Windows.Forms.MessageBoxButtons.OK);
            }
        }

        private void btnFind_Click(object sender, System.EventArgs e)
        {
            System.Windows.Forms.TreeNode selectedNode = this.tvSchedules.SelectedNode;
            if (selectedNode != null)
            {
                object tag = selectedNode.Tag;
                // The node's Tag must be a MasterSchedule. Every node that InitializeScheduleList
                // builds stores one there.
                MasterSchedule masterSchedule = (MasterSchedule)tag;
                // The highlight and view type change only when the schedule itself changes.
                // Clicking Find again on the same schedule just runs the search once more.
                if (this.m_oCurrentMasterSchedule == null || (this.m_oCurrentMasterSchedule != null && masterSchedule.ScheduleID != this.m_oCurrentMasterSchedule.ScheduleID))
                {
                    this.m_oCurrentMasterSchedule = masterSchedule;
                    this.m_oView = null;
                    this.m_eCurrentViewType = (ZALDETIA.View.ViewTypes)this.m_oCurrentMasterSchedule.ScheduleType;
                    this.SetViewType();
                    this.tvSchedules.BeginUpdate();
                    if (this.m_oSelectedNode != null)
                    {
                        // The old node's highlight is cleared here only when the schedule changes.
                        this.m_oSelectedNode.BackColor = this.tvSchedules.BackColor;
                        this.m_oSelectedNode.NodeFont = new System.Drawing.Font(this.tvSchedules.Font, System.Drawing.FontStyle.Regular);
                    }
                    selectedNode.BackColor = System.Drawing.Color.LightBlue;
                    selectedNode.NodeFont = new System.Drawing.Font(this.tvSchedules.Font, System.Drawing.FontStyle.Bold);
                    this.m_oSelectedNode = selectedNode;
                    this.tvSchedules.EndUpdate();
                }
                // The tab is identified by its caption. Renaming the "Batched" tab through
                // resources would send the search to the wrong path.
                if (tabSchedules.SelectedTab.Text == "Batched")
                {
                    this.ctlBatch.CurrentSchedule = (MasterSchedule)tvSchedules.SelectedNode.Tag;
                    if (tabSchedules.SelectedIndex == 1)
                    {
                        ctlBatch.RefreshControl();
                    }
                }
                else
                {
                    this.DoSearch();
                }
                // The title is raised on every Find, including for the Batched tab.
                if (this.UpdateTitle != null)
                {
                    this.UpdateTitle("Schedules - " + this.m_oCurrentMasterSchedule.Name);
                }
            }
        }

        /// <summary>
        /// This method sets m_bRefreshFromServer in order to force the reloading of
        /// the view regardless of the cache
        /// </summary>
        internal void SetRefreshFromServer()
        {
            // Only the Pending and WIP tabs use cached views, and they use different module
            // caches. Other tabs leave the cache alone.
            if (this.m_eCurrentStatusView == TormeVex.Scheduling.AssemblyStatus.NotScheduled)
            {
                if (this.m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.mod_Schedules).Keys.Contains(this.m_oView.ID))
                {
                    this.m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.mod_Schedules)[this.m_oView.ID].RefreshFromServer = true;
                }
            }
            else if (this.m_eCurrentStatusView == TormeVex.Scheduling.AssemblyStatus.InProduction)
            {
                if (this.m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.mod_Tracking).Keys.Contains(this.m_oView.ID))
                {
                    this.m_oDataAccess.GetCachedViewListBySourceModule(CacheViewSource.mod_Tracking)[this.m_oView.ID].RefreshFromServer = true;
                }
            }
        }

        /// <summary>
        /// This is a public entry point for the tab controls' refresh menu. It searches again with
        /// the current view.
        /// </summary>
        internal void OnRefresh(object sender, System.EventArgs e)
        {
            this.DoSearch();
        }

        /// <summary>
        /// The barcode status form opens as a modal dialog. The list is not searched again after it
        /// closes.
        /// </summary>
        private void OnScanBarcode(object sender, System.EventArgs e)
        {
            using (ZALDETIA.SchedulerNET.BarCoding.FormUpdateAssemblyStatusRevised formUpdateAssemblyStatusRevised = new ZALDETIA.SchedulerNET.BarCoding.FormUpdateAssemblyStatusRevised())
            {
                formUpdateAssemblyStatusRevised.Initialize(this.m_oDataAccess, this.m_oConfig, this.m_clsAppObject);
                formUpdateAssemblyStatusRevised.ShowDialog(this);
                formUpdateAssemblyStatusRevised.Close();
                formUpdateAssemblyStatusRevised.Dispose();
            }
        }

        /// <summary>
        /// The quote numbers of the selected items are joined with commas and passed to a load
        /// balance form for its first search. For quotes Q1 and Q2 the text is "Q1,Q2", and a quote
        /// shared by two items appears twice.
        /// </summary>
        private void OnLoadBalance(System.Collections.Generic.List<ZALDETIA.View.IViewTag> items)
        {
            FormLoadBalance formLoadBalance = new FormLoadBalance();
            formLoadBalance.SearchFor = "Line Items";
            System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder();
            bool flag = true;

            // The foreach casts each tag to AssemblyToScheduleViewTag. Any other tag type throws
            // InvalidCastException.
            foreach (ZALDETIA.View.AssemblyToScheduleViewTag item in items)
            {
                if (flag)
                {
                    flag = false;
                }
                else
                {
                    stringBuilder.Append(",");
                }
                string quoteNumber = m_oDataAccess.GetQuoteNumberByQuoteID(item.QuoteID);
                stringBuilder.Append(quoteNumber);
            }
            formLoadBalance.QuoteNumberForInitialSearch = stringBuilder.ToString();
            formLoadBalance.Initialize(this.m_oDataAccess, this.m_clsAppObject, ParentForm.Icon);
            // The form is shown without blocking and is not disposed here.
            formLoadBalance.Show();
        }

        /// <summary>
        /// The CNC integration is created from fixed assembly and class names and given the same
        /// data access and configuration as other machines. It returns false after the first failed
        /// file.
        /// </summary>
        private bool OutputCNCMachineFiles(System.Collections.Generic.List<int> alSelectedWorkOrderID, string assemblySequenceIDs)
        {
            bool result = true;
            ICreateMachineIntegrationFile createMachineIntegrationFile = MainSchedulesControl.CreateMachineIntegrationObject("Scheduler.CNCIntegration", "ZALDETIA.SchedulerNET.CNCIntegration");
            if (createMachineIntegrationFile != null)
            {
                createMachineIntegrationFile.DataAccess = this.m_oDataAccess;
                createMachineIntegrationFile.ConfigXML = this.m_oConfig.GetLoadedXML("MachineIntegrationParams");
                // Work order IDs produce one CNC file each, and the loop stops at the first
                // failure. Without a list, a single call covers the assembly sequence string.
                if (alSelectedWorkOrderID != null)
                {
                    for (int i = 0; i < alSelectedWorkOrderID.Count; i++)
                    {
                        using (new ZALDETIA.View.ViewPerformanceTimer("OutputCNCMachineFiles", "Outputting CNC machine files by work order completed", null))
                        {
                            // In this path the string argument is the empty string returned by the
                            // validation, because a work order ID list and an assembly string are
                            // never both filled.
                            result &= createMachineIntegrationFile.CreateOutputFile(alSelectedWorkOrderID[i], assemblySequenceIDs);
                        }
                        if (!result)
                        {
                            break;
                        }
                    }
                }
                else
                {
                    using (new ZALDETIA.View.ViewPerformanceTimer("OutputCNCMachineFiles", "Outputting CNC machine files by assembly sequence completed", null))
                    {
                        result &= createMachineIntegrationFile.CreateOutputFile(0, assemblySequenceIDs);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// The loop does not stop at the first match, but the result is the same either way.
        /// </summary>
        private static bool IsRelatedToCNCIntegration(System.Collections.Generic.List<MachineSchedule> alSelectedMachines)
        {
            bool result = false;
            for (int i = 0; i < alSelectedMachines.Count; i++)
            {
                // The result is true if any selected machine uses the CNC integration class.
                if (alSelectedMachines[i].Class.ToLower().Equals("ZALDETIA.SchedulerNET.CNCIntegration".ToLower()))
                {
                    result = true;
                }
            }
            return result;
        }

        /// <summary>
        /// The selection is turned into CNC inputs based on the first tag's type. Work orders give
        /// a list of IDs, and assemblies give a string of IDs. An empty list makes the index throw.
        /// For any other tag type both outputs stay empty, so the caller's condition skips the CNC
        /// output.
        /// </summary>
        private static bool ValidationForCNCIntegration(System.Collections.Generic.List<ZALDETIA.View.IViewTag> viewTagItems, out System.Collections.Generic.List<int> alSelectedWorkOrderID, out string selectedAssemblySequenceIDs)
        {
            bool result = true;
            alSelectedWorkOrderID = null;
            selectedAssemblySequenceIDs = string.Empty;
            // The first tag decides whether the whole selection is handled as work orders or as
            // assemblies.
            ZALDETIA.View.IViewTag viewTag = viewTagItems[0];
            if (viewTag is ZALDETIA.View.WorkOrderViewTag || viewTag is ZALDETIA.View.WorkOrderToScheduleViewTag || viewTag is ZALDETIA.View.WorkOrderToWorkcenterViewTag)
            {
                if (viewTagItems.Count > 0)
                {
                    alSelectedWorkOrderID = new System.Collections.Generic.List<int>();
                }
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    viewTag = viewTagItems[i];
                    // Work order tags hold the work order ID in SequenceID, so that value is what
                    // goes into the list.
                    alSelectedWorkOrderID.Add(viewTag.SequenceID);
                }
            }
            else if (viewTag is ZALDETIA.View.AssemblyViewTag || viewTag is ZALDETIA.View.AssemblyToScheduleViewTag || viewTag is ZALDETIA.View.AssemblyToWorkcenterViewTag)
            {
                for (int i = 0; i < viewTagItems.Count; i++)
                {
                    viewTag = viewTagItems[i];
                    if (i == 0)
                    {
                        selectedAssemblySequenceIDs = viewTag.SequenceID.ToString();
                    }
                    else
                    {
                        // The sequence IDs are joined with semicolons, for example "12;15;20".
                        selectedAssemblySequenceIDs = selectedAssemblySequenceIDs + ";" + viewTag.SequenceID.ToString();
                    }
                }
            }
            else
            {
                TormeVex.ZALDETIABox.Show("CNC Integration only use WorkOrder or Assembly Level Schedule ", "Information");
                result = false;
            }
            return result;
        }

        /// <summary>
        /// The saved splitter position, date filter index and dates are applied. Any parse or range
        /// error is swallowed, so the values applied before the error stay in place.
        /// </summary>
        private void SetTabPreferences()
        {
            try
            {
                if (this.m_TabPreference != null)
                {
                    if (this.m_TabPreference.Size1.Width > 0)
                    {
                        // When the control is still narrower than the saved splitter position, the
                        // value is kept and applied in Initialize after layout, because
                        // SplitContainer rejects a distance beyond its width.
                        if (this.Size.Width < this.m_TabPreference.Size1.Width)
                        {
                            this.m_iInitialSplitterSize = this.m_TabPreference.Size1.Width;
                        }
                        else
                        {
                            this.splitContainer1.SplitterDistance = this.m_TabPreference.Size1.Width;
                        }
                    }
                    if (this.m_TabPreference.String.Trim().Length > 0 && this.comboxBoxTypeDate.Items.Count > 0)
                    {
                        // The saved preference holds the combo index as text. A value that does
                        // not parse, or is out of range, throws and is ignored by the empty catch.
                        this.comboxBoxTypeDate.SelectedIndex = System.Convert.ToInt32(this.m_TabPreference.String);
                        this.m_eDateFilterType = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedIndex;
                    }
                    if (this.m_TabPreference.String1.Trim().Length > 0)
                    {
                        // Setting the picker's Value also raises its ValueChanged handler, which
                        // copies the same date into the field.
                        this.dtStartDate.Value = System.Convert.ToDateTime(this.m_TabPreference.String1);
                        this.m_dtStartDate = this.dtStartDate.Value;
                    }
                    if (this.m_TabPreference.String2.Trim().Length > 0)
                    {
                        this.dtEndDate.Value = System.Convert.ToDateTime(this.m_TabPreference.String2);
                        this.m_dtEndDate = this.dtEndDate.Value;
                    }
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// A new preference is built from the current splitter position, combo index and picker
        /// dates. Errors are swallowed, so a partly filled object can be returned.
        /// </summary>
        private void GetTabPreferences()
        {
            try
            {
                this.m_TabPreference = new ZALDETIA.SchedulerNET.Preference.TabPreference();
                // Preferences are saved under tabTracking, even though this control shows
                // schedules.
                this.m_TabPreference.CurrentTab = CurrentTab.tabTracking;
                // Only the width of Size1 carries data, namely the splitter distance.
                // SetTabPreferences reads only the width.
                this.m_TabPreference.Size1 = new System.Drawing.Size(this.splitContainer1.SplitterDistance, 1);
                if (this.comboxBoxTypeDate.SelectedItem != null)
                {
                    this.m_TabPreference.String = this.comboxBoxTypeDate.SelectedIndex.ToString();
                }
                // The dates are stored as short date strings. SetTabPreferences reads them back
                // with Convert.ToDateTime, which uses the same culture, so they round-trip only on
                // machines with the same date format.
                this.m_TabPreference.String1 = this.dtStartDate.Value.ToShortDateString();
                this.m_TabPreference.String2 = this.dtEndDate.Value.ToShortDateString();
            }
            catch
            {
            }
        }

        private void DoSearch()
        {
            using (new ZALDETIA.View.ViewPerformanceTimer("DoSearch", "Finished loading Schedules data to the UI", this.m_oView))
            {
                // With no schedule node selected there is nothing to search, and the timer is
                // disposed through the using block without doing any work.
                if (this.tvSchedules.SelectedNode == null)
                {
                    return;
                }
                // The "Searching data" text goes to the active tab's progress bar before any query
                // runs.
                this.RefreshTabStripPanelProgressBar("Searching data  ...", false, null);
                try
                {
                    this.Refresh();
                    this.Cursor = System.Windows.Forms.Cursors.WaitCursor;
                    // Any running loader is stopped before a new search, so its pages cannot mix
                    // with the new results.
                    this.AbortCurrentBackgroundPagingThread();
                    // The active tab's control is given the current view type before StartSearch,
                    // so it prepares for the right kind of rows.
                    this.SetViewType();
                    this.StartSearch();
                    // The menus of all four list tabs are enabled again, not only the active one.
                    this.wipControl1.EnableMenuDisplay();
                    this.completeControl1.EnableMenuDisplay();
                    this.pendingControl1.EnableMenuDisplay();
                    this.allControl1.EnableMenuDisplay();
                    // ReleaseLocked on the current schedule turns the release buttons on or off
                    // again on every search, so the buttons follow the lock as it changes on the
                    // server.
                    this.pendingControl1.EnabledButton(this.m_oCurrentMasterSchedule.ReleaseLocked);
                    this.wipControl1.EnabledButton(this.m_oCurrentMasterSchedule.ReleaseLocked);
                    // While a view change or filter change is in progress, m_oView has already
                    // been set by the caller, so the saved preference is not reloaded over it.
                    if (!this.m_bOnChangeView)
                    {
                        ZALDETIA.View.IView viewPreference = this.GetViewPreference();
                        // The view is chosen in this order: the user's saved preference with a
                        // nonzero ID, then the schedule's default view, then whatever view is
                        // already current, and finally a generated default view for the view type.
                        if (viewPreference != null && viewPreference.ID != 0)
                        {
                            this.m_oView = viewPreference;
                        }
                        else if (this.m_oCurrentMasterSchedule.DefaultViewID != 0)
                        {
                            this.m_oView = this.m_oDataAccess.GetViewByID(this.m_oCurrentMasterSchedule.DefaultViewID);
                        }
                        else if (this.m_oView == null)
                        {
                            this.m_oView = viewPreference;
                        }
                        if (this.m_oView == null)
                        {
                            if (this.m_eCurrentViewType.ToString() == "Assembly")
                            {
                                this.m_oView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                            }
                            else
                            {
                                this.m_oView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                            }
                        }
                        // A built-in default view of the wrong type is replaced with one that
                        // matches the schedule. This happens when the user switches between an
                        // assembly schedule and a work order schedule.
                        if (this.m_oView.Default && this.m_oView.ViewType != this.m_eCurrentViewType)
                        {
                            if (this.m_eCurrentViewType.ToString() == "Assembly")
                            {
                                this.m_oView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                            }
                            else
                            {
                                this.m_oView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                            }
                        }
                    }
                    // A page size of -1 makes the query return every row in the foreground. Any
                    // other value loads one page here and leaves the rest to
                    // InitiateSearchLoadingDataInTheBackground.
                    this.m_oView.Paging.PageSize = this.m_oConfig.SchedulesModuleLoadsDataInForeground ? -1 : this.m_oConfig.SchedulesModuleRowsPerPage;
                    // The foreground query asks for both data and the total row count. The
                    // background page queries ask only for data.
                    this.m_oView.Paging.GetData = true;
                    this.m_oView.Paging.GetRecordCount = true;
                    this.m_oView.Paging.ResultsSortedInCode = true;
                    if (this.m_eCurrentViewType == ZALDETIA.View.ViewTypes.Assembly)
                    {
                        this.m_oDataAccess.GetAssemblySequenceViewItemsWithPaging(this.m_oView, this.m_oCurrentMasterSchedule.ScheduleID, this.m_eCurrentStatusView, this.m_bShowAll, this.m_dtStartDate, this.m_dtEndDate, this.m_eDateFilterType);
                    }
                    else
                    {
                        this.m_oDataAccess.GetWorkOrderViewItemsWithPaging(this.m_oView, this.m_oCurrentMasterSchedule.ScheduleID, this.m_eCurrentStatusView, this.m_bShowAll, this.m_dtStartDate, this.m_dtEndDate, this.m_eDateFilterType);
                    }
                    // Page 1 is pushed from the UI thread with a null view and thread, so
                    // RefreshTabStripPanel uses m_oView.
                    this.RefreshTabStripPanel(1, null, false, null);
                    if (!this.m_oConfig.SchedulesModuleLoadsDataInForeground)
                    {
                        this.InitiateSearchLoadingDataInTheBackground(this.m_oView);
                    }
                }
                catch (ViewNotReadyException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (UserNotPermittedException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (LockViolationException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (NetworkException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                catch (GeneralException ex)
                {
                    ExceptionHandler.ShowException(ex);
                }
                finally
                {
                    this.Cursor = System.Windows.Forms.Cursors.Default;
                }
                // Focus is restored after the finally block, so it runs even when one of the
                // listed exceptions was shown to the user.
                this.SetFocusItems();
            }
        }

        /// <summary>
        /// The active tab's control is given the current view type. A status with no case changes
        /// nothing.
        /// </summary>
        private void SetViewType()
        {
            if (this.m_bShowAll)
            {
                this.allControl1.ViewType = this.m_eCurrentViewType;
                return;
            }
            switch (this.m_eCurrentStatusView)
            {
                case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                    this.pendingControl1.ViewType = this.m_eCurrentViewType;
                    break;

                case TormeVex.Scheduling.AssemblyStatus.InProduction:
                    this.wipControl1.ViewType = this.m_eCurrentViewType;
                    break;

                case TormeVex.Scheduling.AssemblyStatus.Complete:
                    this.completeControl1.ViewType = this.m_eCurrentViewType;
                    break;
            }
        }

        private void InitiateSearchLoadingDataInTheBackground(ZALDETIA.View.IView iView)
        {
            // An empty result starts no thread. With a page size of -1 this method is not called
            // at all.
            if (iView.Paging.ItemCount > 0)
            {
                // The page count always adds one, so an item count that divides evenly gets one
                // extra page. For example, 200 items at 50 per page give 200 / 50 + 1 = 5 pages,
                // and 210 items give 4 + 1 = 5 pages. Page 1 is marked Loaded because the
                // foreground search has already filled it. Every other page starts as NotLoaded
                // and is left for the background thread.
                int pageCount = iView.Paging.ItemCount / iView.Paging.PageSize + 1;
                // The new list replaces the old one. DoSearch has already stopped the previous
                // loader, so no thread still reads the old list.
                this.m_ListViewPagingList = new ZALDETIA.View.ListViewPagingList();
                for (int i = 0; i < pageCount; i++)
                {
                    ZALDETIA.View.ListViewPaging listViewPaging = new ZALDETIA.View.ListViewPaging();
                    // Every page entry refers to the same view object. Each background page clears
                    // that view and refills it before it is pushed to the list.
                    listViewPaging.IView = iView;
                    listViewPaging.Status = (i == 0) ? ZALDETIA.View.ListViewPagingStatus.Complete : ZALDETIA.View.ListViewPagingStatus.NotStarted;
                    this.m_ListViewPagingList.Add(listViewPaging);
                }
                // The thread is stored in a field before it starts. The loader compares this field
                // with its own thread to find out whether a later search has replaced it.
                this.m_oCurrentBackgroundPagingThread = new System.Threading.Thread(new System.Threading.ThreadStart(this.LoadDataInTheBackground));
                this.m_oCurrentBackgroundPagingThread.Start();
            }
        }

        private void LoadDataInTheBackground()
        {
            System.Threading.Thread currentThread = System.Threading.Thread.CurrentThread;
            // The count is taken once. The marking loop covers only the pages that existed when
            // the thread started.
            int count = this.m_ListViewPagingList.Count;
            for (int i = 0; i < count; i++)
            {
                // Pages are marked Queued first, before any of them load. This lets a page's
                // status show whether the current thread has claimed it.
                if (this.m_ListViewPagingList[i] != null && this.m_ListViewPagingList[i].Status == ZALDETIA.View.ListViewPagingStatus.NotStarted)
                {
                    this.m_ListViewPagingList[i].Status = ZALDETIA.View.ListViewPagingStatus.Schedule;
                }
            }
            for (int j = 0; j < this.m_ListViewPagingList.Count; j++)
            {
                // The loader stops once AbortCurrentBackgroundPagingThread or a newer search has
                // replaced the thread field. This check runs again before and after each database
                // call, so a superseded thread never pushes a page into the list view.
                if (this.m_oCurrentBackgroundPagingThread != currentThread)
                {
                    break;
                }
                if (this.m_ListViewPagingList[j] != null && this.m_ListViewPagingList[j].Status == ZALDETIA.View.ListViewPagingStatus.Schedule)
                {
                    ZALDETIA.View.IView pageView = this.m_ListViewPagingList[j].IView;
                    try
                    {
                        // The shared view is emptied before each page query, so only the rows of
                        // the page being loaded are pushed.
                        pageView.ViewItems.Clear();
                        pageView.Paging.GetData = true;
                        pageView.Paging.GetRecordCount = false;
                        pageView.Paging.ResultsSortedInCode = true;
                        // Page numbers start at 1. Page 1 was marked complete, so the first page
                        // this loop queries is page 2.
                        pageView.Paging.PageNo = j + 1;
                        this.RefreshTabStripPanelProgressBar("Searching data page " + (j + 1).ToString() + " ...", true, currentThread);
                        if (this.m_oCurrentBackgroundPagingThread != currentThread)
                        {
                            break;
                        }
                        // The page query holds a lock on this control. Two loaders that overlap
                        // briefly then cannot run their queries against the shared data access at
                        // the same time.
                        lock (this)
                        {
                            if (this.m_eCurrentViewType == ZALDETIA.View.ViewTypes.Assembly)
                            {
                                this.m_oDataAccess.GetAssemblySequenceViewItemsWithPaging(pageView, this.m_oCurrentMasterSchedule.ScheduleID, this.m_eCurrentStatusView, this.m_bShowAll, this.m_dtStartDate, this.m_dtEndDate, this.m_eDateFilterType);
                            }
                            else
                            {
                                this.m_oDataAccess.GetWorkOrderViewItemsWithPaging(this.m_oView, this.m_oCurrentMasterSchedule.ScheduleID, this.m_eCurrentStatusView, this.m_bShowAll, this.m_dtStartDate, this.m_dtEndDate, this.m_eDateFilterType);
                            }
                        }
                        if (this.m_oCurrentBackgroundPagingThread != currentThread)
                        {
                            break;
                        }
                        // The loaded page is marshalled to the UI thread and added by the active
                        // tab's control.
                        this.RefreshTabStripPanel(j + 1, pageView, true, currentThread);
                    }
                    catch
                    {
                    }
                    if (this.m_oCurrentBackgroundPagingThread != currentThread)
                    {
                        break;
                    }
                    // The page is marked complete even when its query failed and the error was
                    // swallowed.
                    this.m_ListViewPagingList[j].Status = ZALDETIA.View.ListViewPagingStatus.Complete;
                    // The loader waits half a second between pages so the UI thread can handle the
                    // Invoke calls and user input while the rest of the pages load.
                    System.Threading.Thread.Sleep(500);
                }
            }
        }

        private void AbortCurrentBackgroundPagingThread()
        {
            try
            {
                if (this.m_oCurrentBackgroundPagingThread != null)
                {
                    if (this.m_oCurrentBackgroundPagingThread.IsAlive)
                    {
                        // Thread.Abort is used, so the loader can be stopped partway through a
                        // database call. On .NET Framework 4.8 this raises ThreadAbortException
                        // inside the loader.
                        this.m_oCurrentBackgroundPagingThread.Abort();
                    }
                    // Setting the field to null makes the stopped loader's identity checks fail,
                    // even if it keeps running briefly.
                    this.m_oCurrentBackgroundPagingThread = null;
                }
            }
            catch (System.Exception e)
            {
                // Any failure while stopping the thread is re-thrown with the tag
                // "AbortThreadAll", so callers see it as a single kind of error.
                throw new System.Exception("AbortThreadAll", e);
            }
        }

        #endregion private methods

        #region public properties

        public int SplitterDistance
        {
            get
            {
                return this.splitContainer1.SplitterDistance;
            }
            set
            {
                // A value outside the range from 1 to the current width is ignored instead of
                // being passed to SplitContainer, which throws for it.
                if (value > 0 && value < this.splitContainer1.Width)
                {
                    this.splitContainer1.SplitterDistance = value;
                }
            }
        }

        /// <summary>
        /// The getter rebuilds the preference from the controls on every read. The setter stores
        /// the value and applies it to the controls straight away.
        /// </summary>
        public ZALDETIA.SchedulerNET.Preference.TabPreference TabPreference
        {
            get
            {
                this.GetTabPreferences();
                return this.m_TabPreference;
            }
            set
            {
                this.m_TabPreference = value;
                this.SetTabPreferences();
            }
        }

        #endregion public properties

        #region public methods

        public void RefreshTabStripPanelProgressBar(string Value, bool InBackground, System.Threading.Thread BackgroundThread)
        {
            // Calls from a thread that is no longer the current paging thread are dropped, so a
            // stale search cannot overwrite the progress text.
            if (BackgroundThread == null || BackgroundThread == this.m_oCurrentBackgroundPagingThread)
            {
                if (InBackground)
                {
                    // When the call comes from the background thread, it is marshalled onto the UI
                    // thread with InBackground set to false. The call then re-enters this method
                    // and reaches the branch that touches the controls.
                    this.Invoke(new RefreshTabStripPanelProgressBar2Delegate(this.RefreshTabStripPanelProgressBar), new object[] { Value, false, BackgroundThread });
                    return;
                }
                // The Batched tab has no case, so it shows no progress text.
                if (this.m_bShowAll)
                {
                    this.allControl1.ProgressBar(Value);
                    return;
                }
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        this.pendingControl1.ProgressBar(Value);
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        this.wipControl1.ProgressBar(Value);
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.Complete:
                        this.completeControl1.ProgressBar(Value);
                        break;
                }
            }
        }

        public void RefreshTabStripPanel(int PageNumber, ZALDETIA.View.IView iView, bool InBackground, System.Threading.Thread BackgroundThread)
        {
            // A null thread means the call came from the UI thread during a foreground search. In
            // that case a null view falls back to the current view.
            bool isForeground = BackgroundThread == null;
            if (BackgroundThread == null || BackgroundThread == this.m_oCurrentBackgroundPagingThread)
            {
                if (InBackground)
                {
                    // The re-entered call from the UI thread passes the same thread and view. It
                    // still checks the thread field again before the list is touched.
                    this.Invoke(new RefreshTabStripPanel2Delegate(this.RefreshTabStripPanel), new object[] { PageNumber, iView, false, BackgroundThread });
                    return;
                }
                ZALDETIA.View.IView view = null;
                if (isForeground && iView == null)
                {
                    view = this.m_oView;
                }
                else
                {
                    view = iView;
                }
                if (view == null)
                {
                    return;
                }
                // For example, a default view on a schedule with DefaultViewID 7 is sent as view
                // 7, while a saved view with ID 12 is sent as 12.
                int scheduleID = this.m_oCurrentMasterSchedule.ScheduleID;
                // Default views are stored under the schedule's DefaultViewID, not under their own
                // ID. The list view is given that ID so it can find its preferences.
                int viewID = view.Default ? this.m_oCurrentMasterSchedule.DefaultViewID : view.ID;
                if (this.m_bShowAll)
                {
                    this.allControl1.RefreshListView(view, this.m_eCurrentViewType, scheduleID, viewID, isForeground, PageNumber);
                    return;
                }
                switch (this.m_eCurrentStatusView)
                {
                    case TormeVex.Scheduling.AssemblyStatus.NotScheduled:
                        this.pendingControl1.RefreshListView(view, this.m_eCurrentViewType, scheduleID, viewID, isForeground, PageNumber);
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.InProduction:
                        this.wipControl1.RefreshListView(view, this.m_eCurrentViewType, scheduleID, viewID, isForeground, PageNumber);
                        break;

                    case TormeVex.Scheduling.AssemblyStatus.Complete:
                        this.completeControl1.RefreshListView(view, this.m_eCurrentViewType, scheduleID, viewID, isForeground, PageNumber);
                        break;
                }
            }
        }

        /// <summary>
        /// The user edits a filter on the current view. The result is saved under tabTracking, the
        /// view is switched, and the list is searched again with that exact view. On OK, the view
        /// counts as filtered only if a field still has a filter. When the filter is cleared, the
        /// unfiltered copy replaces the current view.
        /// </summary>
        internal void HandleClickApplyFilter(System.Windows.Forms.ToolStripMenuItem menuItemSearchFilter, ref ZALDETIA.View.IView CurrentView, ref ZALDETIA.View.IView ViewClone)
        {
            // When the filter is off, a copy of the view is saved first, so clearing the filter
            // later can go back to the unfiltered view.
            if (menuItemSearchFilter.Checked == false)
                m_oDataAccess.CloneViewNotSame(CurrentView, ref ViewClone);

            // The stored filter text for this view is loaded. An empty result means no filter has
            // been saved yet.
            var filter = m_oDataAccess.LoadSearchFilter(CurrentView.ID, CurrentTab.tabTracking);

            IView CurrentView2 = null;

            // CreateNewView rebuilds CurrentView from the stored filter text before the dialog
            // shows it.
            m_oDataAccess.CreateNewView(ref CurrentView, ref CurrentView2, filter);
            // Both views go back to page 1, so a filtered result does not open on a page that no
            // longer exists.
            CurrentView.Paging.PageNo = 1;
            ViewClone.Paging.PageNo = 1;

            bool resultOk;
            using (FormSetupViewFilter viewFilter = new FormSetupViewFilter(CurrentView, m_oDataAccess))
            {
                viewFilter.Text = "Apply Filter - " + CurrentView.Name;
                resultOk = viewFilter.ShowDialog(this) == DialogResult.OK;
            }

            if (resultOk)
            {
                CurrentView.SearchFilter = false;
                // The view counts as filtered only if at least one field still has a filter after
                // the dialog.
                for (int i = 0; i < CurrentView.Fields.Count; i++)
                {
                    if (CurrentView.Fields[i].Filters.Count > 0)
                    {
                        CurrentView.SearchFilter = true;
                        break;
                    }
                }
            }
            Refresh();

            // The result is saved when the view had no stored filter, or when the user confirmed
            // the dialog.
            if (string.IsNullOrEmpty(filter) || resultOk)
            {
                menuItemSearchFilter.Checked = CurrentView.SearchFilter;

                if (CurrentView.SearchFilter)
                {
                    // The filtered view is serialized and saved as this view's search filter.
                    var serialization = CurrentView.GetSerialization();
                    m_oDataAccess.SaveSearchFilter(serialization, CurrentView.ID, false, CurrentTab.tabTracking);
                }
                else
                {
                    // ViewClone must be a clone without filter - version of the current view
                    ViewClone.GetSerialization();
                    m_oDataAccess.SaveSearchFilter(String.Empty, CurrentView.ID, true, CurrentTab.tabTracking);
                    // Clearing the filter switches to the unfiltered copy taken earlier.
                    CurrentView = ViewClone;
                }

                // A non-null result becomes the current view, and DoSearch uses it without
                // reloading the saved preference.
                if (CurrentView != null) m_oView = CurrentView;

                m_bOnChangeView = true;
                DoSearch();
                m_bOnChangeView = false;
                menuItemSearchFilter.Checked = CurrentView.SearchFilter;
            }
        }

        /// <summary>
        /// The view is filled for a single schedule. Assembly schedules use the assembly query with
        /// the instruction, PMS uses the PMS work order query, and other types use the work order
        /// query. The two work order queries ignore the instruction.
        /// </summary>
        private void DoRefreshViewRelatedSchedule(ZALDETIA.View.IView view, System.Collections.Generic.List<int> AssemblySequenceIDList, int ScheduleID, string AssemblyInstruction, ScheduleTypes oScheduleTypes, int sessionID)
        {
            System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
            list.Add(ScheduleID);
            if (oScheduleTypes == ScheduleTypes.Assembly)
            {
                this.m_oDataAccess.GetAssemblySequenceViewItemsWithPaging(view, list, AssemblySequenceIDList, AssemblyInstruction, sessionID);
            }
            else if (oScheduleTypes == ScheduleTypes.PMS)
            {
                this.m_oDataAccess.GetWorkOrderForSchedulePMSWithPaging(view, list, AssemblySequenceIDList, sessionID);
            }
            else
            {
                this.m_oDataAccess.GetWorkOrderViewItemsWithPaging(view, list, AssemblySequenceIDList, sessionID);
            }
        }

        /// <summary>
        /// The cut list rows are loaded for one schedule, through the session and with the assembly
        /// instruction.
        /// </summary>
        private void DoRefreshViewRelatedScheduleCutList(ZALDETIA.View.IView view, System.Collections.Generic.List<int> AssemblySequenceIDList, int ScheduleID, string AssemblyInstruction, int sessionID)
        {
            System.Collections.Generic.List<int> list = new System.Collections.Generic.List<int>();
            list.Add(ScheduleID);
            this.m_oDataAccess.GetAssemblySequenceCutListViewItemsWithPaging(view, list, AssemblySequenceIDList, AssemblyInstruction, sessionID);
        }

        /// <summary>
        /// Each selected paperwork, cut list and label report is requeried through its own view,
        /// sorted by work order when asked, and printed with the batch. A message appears when
        /// reports were selected but none printed.
        /// </summary>
        private void PrintReleaseReportsRelatedSchedule(ZALDETIA.View.IView view, System.Collections.ArrayList alSelectedPaperwork, System.Collections.ArrayList alSelectedLabels, System.Collections.ArrayList alSelectedCutList, ZALDETIA.View.ViewBatch oBatch, System.Collections.Generic.List<int> AssemblySequenceIDList, int ScheduleID, System.Collections.Generic.List<ZALDETIA.SchedulerNET.WOSort.WOSort> oWOSortList, bool ApplyWOSort, string AssemblyInstruction, ScheduleTypes oScheduleTypes, string scheduleName, int sessionID)
        {
            bool flag = false;
            // Paperwork, cut lists and labels are each requeried through their own view. A report
            // with no view uses the view passed in. A report whose view returns no rows is
            // skipped.
            for (int i = 0; i < alSelectedPaperwork.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport = (SchedulerActiveReport)alSelectedPaperwork[i];
                ZALDETIA.View.IView iView = null;
                if (schedulerActiveReport.ViewID != 0)
                {
                    iView = this.m_oDataAccess.GetViewByID(schedulerActiveReport.ViewID);
                }
                // When a report's view cannot be loaded, the view passed in is used. That view is
                // then cleared and refilled for each such report.
                if (iView == null)
                {
                    iView = view;
                }
                if (iView == null)
                {
                    if (oScheduleTypes == ScheduleTypes.Assembly)
                    {
                        iView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                    }
                    else
                    {
                        iView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                    }
                }
                iView.ViewItems.Clear();
                // Clearing the filter columns before the query keeps items that the work order
                // sort needs. The sort then reorders what the query returned.
                if (ApplyWOSort)
                {
                    iView.ClearFilterColumns();
                }
                this.DoRefreshViewRelatedSchedule(iView, AssemblySequenceIDList, ScheduleID, AssemblyInstruction, oScheduleTypes, sessionID);
                if (ApplyWOSort)
                {
                    iView = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(iView, oWOSortList);
                }
                if (iView.ViewItems.Count > 0)
                {
                    // ViewReporting prints the report from the requeried view with the release
                    // batch, user and configuration.
                    new ViewReporting(this.m_oDataAccess, iView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport);
                    flag = true;
                }
            }
            for (int i = 0; i < alSelectedCutList.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport2 = (SchedulerActiveReport)alSelectedCutList[i];
                ZALDETIA.View.IView iView2 = null;
                if (schedulerActiveReport2.ViewID != 0)
                {
                    iView2 = this.m_oDataAccess.GetViewByID(schedulerActiveReport2.ViewID);
                }
                if (iView2 == null)
                {
                    iView2 = view;
                }
                if (iView2 == null)
                {
                    // A cut list with no view falls back to the generated assembly view, whatever
                    // the schedule type.
                    iView2 = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                }
                iView2.ViewItems.Clear();
                if (ApplyWOSort)
                {
                    iView2.ClearFilterColumns();
                }
                this.DoRefreshViewRelatedScheduleCutList(iView2, AssemblySequenceIDList, ScheduleID, AssemblyInstruction, sessionID);
                if (ApplyWOSort)
                {
                    iView2 = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(iView2, oWOSortList);
                }
                if (iView2.ViewItems.Count > 0)
                {
                    new ViewReporting(this.m_oDataAccess, iView2, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport2);
                    flag = true;
                }
            }
            for (int i = 0; i < alSelectedLabels.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport3 = (SchedulerActiveReport)alSelectedLabels[i];
                ZALDETIA.View.IView iView3 = null;
                if (schedulerActiveReport3.ViewID != 0)
                {
                    iView3 = this.m_oDataAccess.GetViewByID(schedulerActiveReport3.ViewID);
                }
                if (iView3 == null)
                {
                    iView3 = view;
                }
                if (iView3 == null)
                {
                    if (oScheduleTypes == ScheduleTypes.Assembly)
                    {
                        iView3 = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                    }
                    else
                    {
                        iView3 = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                    }
                }
                iView3.ViewItems.Clear();
                if (ApplyWOSort)
                {
                    iView3.ClearFilterColumns();
                }
                this.DoRefreshViewRelatedSchedule(iView3, AssemblySequenceIDList, ScheduleID, AssemblyInstruction, oScheduleTypes, sessionID);
                if (ApplyWOSort)
                {
                    iView3 = this.m_oDataAccess.SortAssemblySequenceByWorkOrderID(iView3, oWOSortList);
                }
                if (iView3.ViewItems.Count > 0)
                {
                    new ViewReporting(this.m_oDataAccess, iView3, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport3);
                    flag = true;
                }
            }
            // The user is told only when reports were selected and none of them printed, which
            // usually means the view's filters removed every row.
            if (!flag)
            {
                if ((alSelectedCutList.Count > 0) || (alSelectedLabels.Count > 0) || (alSelectedPaperwork.Count > 0))
                {
                    System.Windows.Forms.MessageBox.Show(String.Format("No reports were printed for the \"{0}\" schedule. It is possible that the report's view has filtered out all of the records.", scheduleName), String.Format("Schedule: {0}", scheduleName), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                }
            }
        }

        /// <summary>
        /// This matches PrintReleaseReportsRelatedSchedule but applies no work order sort and uses
        /// no assembly instruction. It prints paperwork, then cut lists, then labels for the IDs in
        /// the session.
        /// </summary>
        private void PrintReleaseReports(ZALDETIA.View.IView view, System.Collections.ArrayList alSelectedPaperwork, System.Collections.ArrayList alSelectedLabels, System.Collections.ArrayList alSelectedCutList,
            System.Collections.Generic.List<int> AssemblySequenceIDList, ZALDETIA.View.ViewBatch oBatch, int ScheduleID, ScheduleTypes oScheduleTypes, string scheduleName,
            int sessionID)
        {
            bool flag = false;
            for (int i = 0; i < alSelectedPaperwork.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport = (SchedulerActiveReport)alSelectedPaperwork[i];
                ZALDETIA.View.IView iView = null;
                if (schedulerActiveReport.ViewID != 0)
                {
                    iView = this.m_oDataAccess.GetViewByID(schedulerActiveReport.ViewID);
                }
                if (iView == null)
                {
                    iView = view;
                }
                if (iView == null)
                {
                    if (oScheduleTypes == ScheduleTypes.Assembly)
                    {
                        iView = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                    }
                    else
                    {
                        iView = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                    }
                }
                iView.ViewItems.Clear();
                DoRefreshViewRelatedSchedule(iView, AssemblySequenceIDList, ScheduleID, string.Empty, oScheduleTypes, sessionID);
                if (iView.ViewItems.Count > 0)
                {
                    new ViewReporting(this.m_oDataAccess, iView, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport);
                    flag = true;
                }
            }
            for (int i = 0; i < alSelectedCutList.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport2 = (SchedulerActiveReport)alSelectedCutList[i];
                ZALDETIA.View.IView iView2 = null;
                if (schedulerActiveReport2.ViewID != 0)
                {
                    iView2 = this.m_oDataAccess.GetViewByID(schedulerActiveReport2.ViewID);
                }
                if (iView2 == null)
                {
                    iView2 = view;
                }
                if (iView2 == null)
                {
                    iView2 = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                }
                iView2.ViewItems.Clear();
                DoRefreshViewRelatedScheduleCutList(iView2, AssemblySequenceIDList, ScheduleID, string.Empty, sessionID);
                if (iView2.ViewItems.Count > 0)
                {
                    new ViewReporting(this.m_oDataAccess, iView2, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport2);
                    flag = true;
                }
            }
            for (int i = 0; i < alSelectedLabels.Count; i++)
            {
                SchedulerActiveReport schedulerActiveReport3 = (SchedulerActiveReport)alSelectedLabels[i];
                ZALDETIA.View.IView iView3 = null;
                if (schedulerActiveReport3.ViewID != 0)
                {
                    iView3 = this.m_oDataAccess.GetViewByID(schedulerActiveReport3.ViewID);
                }
                if (iView3 == null)
                {
                    iView3 = view;
                }
                if (iView3 == null)
                {
                    if (oScheduleTypes == ScheduleTypes.Assembly)
                    {
                        iView3 = ZALDETIA.View.AssemblyView.GenerateDefaultView();
                    }
                    else
                    {
                        iView3 = ZALDETIA.View.WorkOrderView.GenerateDefaultView();
                    }
                }
                iView3.ViewItems.Clear();
                DoRefreshViewRelatedSchedule(iView3, AssemblySequenceIDList, ScheduleID, string.Empty, oScheduleTypes, sessionID);
                if (iView3.ViewItems.Count > 0)
                {
                    new ViewReporting(this.m_oDataAccess, iView3, oBatch, m_oConfig.ViewTagUseColumnName, m_oConfig, m_clsAppObject.User).PrintReport(schedulerActiveReport3);
                    flag = true;
                }
            }
            if (!flag)
            {
                if ((alSelectedCutList.Count > 0) || (alSelectedLabels.Count > 0) || (alSelectedPaperwork.Count > 0))
                {
                    System.Windows.Forms.MessageBox.Show(String.Format("No reports were printed for the \"{0}\" schedule. It is possible that the report's view has filtered out all of the records.", scheduleName), String.Format("Schedule: {0}", scheduleName), System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk);
                }
            }
        }

        #endregion public methods

        private void tabSchedules_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Tabs are identified by their captions. Captions that do not match leave the state
            // unchanged.
            var tab = tabSchedules.TabPages[tabSchedules.SelectedIndex];
            if (tab.Text == "Pending")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.NotScheduled;
                // The tab's own list view supplies the view, and SetCurrentView selects it by name
                // in that tab's control.
                m_oView = pendingControl1.baseListViewControl1.View;
                pendingControl1.SetCurrentView(m_oView.Name);
            }
            else if (tab.Text == "Batched")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.Batch;
                this.ctlBatch.CurrentSchedule = this.m_oCurrentMasterSchedule;
                // The Batched tab loads its control straight away, with the current schedule, and
                // skips the reload check below.
                this.ctlBatch.RefreshControl();
            }
            else if (tab.Text == "WIP")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.InProduction;
                m_oView = wipControl1.baseListViewControl1.View;
                wipControl1.SetCurrentView(m_oView.Name);
            }
            else if (tab.Text == "Completed")
            {
                m_bShowAll = false;
                m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.Complete;
                m_oView = completeControl1.baseListViewControl1.View;
                completeControl1.SetCurrentView(m_oView.Name);
            }
            else if (tab.Text == "All")
            {
                m_bShowAll = true;
                m_eCurrentStatusView = TormeVex.Scheduling.AssemblyStatus.ALL;
                m_oView = allControl1.baseListViewControl1.View;
                allControl1.SetCurrentView(m_oView.Name);
            }

            // The data access is told which status tab is active.
            this.m_oDataAccess.SchedulesModuleStatus = this.m_eCurrentStatusView;

            if (tab.Text != "Batched")
            {
                // The Completed and All tabs keep hasData and lastUsedSchedule true, so switching
                // to them never triggers a search.
                bool hasData = true;
                bool lastUsedSchedule = true;
                if (m_eCurrentStatusView == TormeVex.Scheduling.AssemblyStatus.NotScheduled)
                {
                    hasData = this.pendingControl1.HasData();
                    lastUsedSchedule = (m_oCurrentMasterSchedule == pendingControl1.LastUsedSchedule);
                }
                else if (m_eCurrentStatusView == TormeVex.Scheduling.AssemblyStatus.InProduction)
                {
                    hasData = this.wipControl1.HasData();
                    lastUsedSchedule = (m_oCurrentMasterSchedule == wipControl1.LastUsedSchedule);
                }
                if (m_oCurrentMasterSchedule != null)
                {
                    // A tab is reloaded only when it has no data or it last searched a different
                    // schedule. Otherwise, switching back to it keeps its rows.
                    if (!hasData || !lastUsedSchedule)
                    {
                        DoSearch();
                    }
                }
            }
        }

        /// <summary>
        /// Changing the filter type only updates the fields. The new filter applies at the next
        /// search.
        /// </summary>
        private void comboxBoxTypeDate_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Index 0 is the filter option with no dates, so the date pickers are enabled only for
            // later options. Their current values are copied at that point because ValueChanged
            // will not fire until the user edits a date.
            if (this.comboxBoxTypeDate.SelectedIndex > 0)
            {
                this.dtStartDate.Enabled = true;
                this.dtEndDate.Enabled = true;
                this.m_dtStartDate = this.dtStartDate.Value;
                this.m_dtEndDate = this.dtEndDate.Value;
            }
            else
            {
                this.dtStartDate.Enabled = false;
                this.dtEndDate.Enabled = false;
            }
            // The index is cast straight to the enum. This depends on the combo listing the enum
            // in order, as IntializeControls fills it.
            this.m_eDateFilterType = (FilterTypeDateSchedule)this.comboxBoxTypeDate.SelectedIndex;
        }

        /// <summary>
        /// These two handlers keep the date fields equal to the pickers. The values are used at the
        /// next search.
        /// </summary>
        private void dtStartDate_ValueChanged(object sender, System.EventArgs e)
        {
            this.m_dtStartDate = this.dtStartDate.Value;
        }

        private void dtEndDate_ValueChanged(object sender, System.EventArgs e)
        {
            this.m_dtEndDate = this.dtEndDate.Value;
        }

        /// <summary>
        /// The tree is rebuilt from the server and the highlighted schedule is kept, but the tab
        /// list is not searched again.
        /// </summary>
        private void btnRefresh_Click(object sender, System.EventArgs e)
        {
            InitializeScheduleList();
        }

        /// <summary>
        /// A single click and a double click both come here. The first click is held for up to the
        /// system double-click time. A second click inside the double-click rectangle before the
        /// time runs out is treated as a double click, which selects the schedule.
        /// </summary>
        private void TvSchedules_MouseClickAndDoubleClickEvent(object sender, TreeNodeMouseClickEventArgs e)
        {
            if (firstClickEvent == null)
            {
                // The rectangle is centred on the first click and has the system DoubleClickSize.
                // A second click outside it counts as a new single click.
                doubleClickRectangle = new Rectangle(e.X - (System.Windows.Forms.SystemInformation.DoubleClickSize.Width / 2), e.Y - (System.Windows.Forms.SystemInformation.DoubleClickSize.Height / 2), System.Windows.Forms.SystemInformation.DoubleClickSize.Width, System.Windows.Forms.SystemInformation.DoubleClickSize.Height);
                // Invalidate asks this control to repaint. It does not change the tree's
                // highlight.
                this.Invalidate();
                firstClickEvent = e;
                doubleClickTimer.Start();
            }
            else if (doubleClickRectangle.Contains(e.Location) && DoubleclickElapsedmilliseconds < System.Windows.Forms.SystemInformation.DoubleClickTime)
            {
                TvSchedules_DoMouseDoubleClick(sender, firstClickEvent);
                // The timer is left running after a double click. When it expires, firstClickEvent
                // is null and nothing is raised.
                firstClickEvent = null;
            }
            // This runs on every click, so the highlight on the last selected schedule is cleared
            // even when the click does not end in a selection. TvSchedules_DoMouseDoubleClick sets
            // the highlight again on the new node.
            ClearPreviousSelectedNode();
        }

        private void TvSchedules_TickDoubleClickTimer(object sender, EventArgs e)
        {
            // The timer ticks every 100 ms, so the elapsed time grows in steps of 100. With a 500
            // ms double-click time, the fifth tick ends the wait.
            DoubleclickElapsedmilliseconds += 100;
            if (DoubleclickElapsedmilliseconds < System.Windows.Forms.SystemInformation.DoubleClickTime)
            {
                return;
            }
            doubleClickTimer.Stop();
            DoubleclickElapsedmilliseconds = 0;

            // When no second click arrives in time, the held first click is raised as an ordinary
            // mouse click on this control.
            TvSchedules_DoBaseMouseFirstClickEvent();
            firstClickEvent = null;
        }

        /// <summary>
        /// The held first click is raised as this control's own MouseClick event. A single click
        /// does not select a schedule.
        /// </summary>
        private void TvSchedules_DoBaseMouseFirstClickEvent()
        {
            if (firstClickEvent == null)
                return;
            base.OnMouseClick(firstClickEvent);
        }

        /// <summary>
        /// The node comes from the held first click. The Batched branch below reads
        /// tvSchedules.SelectedNode instead.
        /// </summary>
        private void TvSchedules_DoMouseDoubleClick(object sender, System.Windows.Forms.TreeNodeMouseClickEventArgs e)
        {
            System.Windows.Forms.TreeNode selectedNode = e.Node;
            if (selectedNode != null)
            {
                object tag = selectedNode.Tag;
                MasterSchedule masterSchedule = (MasterSchedule)tag;
                // Changing the schedule resets the view. DoSearch then picks the view that fits
                // the new schedule type, not a view from the previous schedule.
                if (this.m_oCurrentMasterSchedule == null || (this.m_oCurrentMasterSchedule != null && masterSchedule.ScheduleID != this.m_oCurrentMasterSchedule.ScheduleID))
                {
                    this.m_oCurrentMasterSchedule = masterSchedule;
                    this.m_oView = null;
                    this.m_eCurrentViewType = (ZALDETIA.View.ViewTypes)this.m_oCurrentMasterSchedule.ScheduleType;
                    this.SetViewType();
                    this.tvSchedules.BeginUpdate();
                    selectedNode.BackColor = System.Drawing.Color.LightBlue;
                    selectedNode.NodeFont = new System.Drawing.Font(this.tvSchedules.Font, System.Drawing.FontStyle.Bold);
                    this.m_oSelectedNode = selectedNode;
                    this.tvSchedules.EndUpdate();
                }
                // The Batched tab has its own control and loads it directly, not through DoSearch.
                if (tabSchedules.SelectedTab.Text == "Batched")
                {
                    // The batch control is given the tree's selected node and reloaded straight
                    // away.
                    this.ctlBatch.CurrentSchedule = (MasterSchedule)tvSchedules.SelectedNode.Tag;
                    this.ctlBatch.RefreshControl();
                }
                else
                {
                    this.DoSearch();
                }
                if (this.UpdateTitle != null)
                {
                    this.UpdateTitle("Schedules - " + this.m_oCurrentMasterSchedule.Name);
                }
            }
        }

        /// <summary>
        /// clears set BGColor and SetForeColor while doing dbl click since there is a separate event when at all its multiple click
        /// </summary>
        private void ClearPreviousSelectedNode()
        {
            if (this.m_oSelectedNode != null)
            {
                // The node goes back to the tree's background colour and a regular font.
                // m_oSelectedNode keeps the reference, so a tree rebuild can still restore the
                // selection.
                this.m_oSelectedNode.BackColor = this.tvSchedules.BackColor;
                this.m_oSelectedNode.NodeFont = new System.Drawing.Font(this.tvSchedules.Font, System.Drawing.FontStyle.Regular);
            }
        }

        /// <summary>
        /// The legend panel is shown or hidden, and the button shows as checked while the legend is
        /// visible.
        /// </summary>
        private void btnLegend_Click(object sender, System.EventArgs e)
        {
            splitScheduleLegend.Panel2Collapsed = !(splitScheduleLegend.Panel2Collapsed);
            btnLegend.Checked = !(splitScheduleLegend.Panel2Collapsed);
        }

        private void pendingControl1_ContextMenuScriptOpen(object sender, CancelEventArgs e)
        {
            // While a background load is running, the filter items on the context menu are
            // disabled for users who may use them. The items are enabled again once the loader
            // finishes.
            if (m_oCurrentBackgroundPagingThread != null)
            {
                if (sender != null && sender is System.Windows.Forms.ContextMenuStrip)
                {
                    bool MPViewApplyFilter = false;
                    bool MPViewEdit = false;
                    if (this.m_clsAppObject != null)
                    {
                        MPViewApplyFilter = BaseDataAccess.GetUserSecurity(this.m_clsAppObject.User, "MPViewApplyFilter");
                        // The built-in Default view cannot be edited, whatever the user's rights.
                        MPViewEdit = BaseDataAccess.GetUserSecurity(this.m_clsAppObject.User, "MPViewEdit") &&
                            pendingControl1.baseListViewControl1.View.Name.ToString().ToLower() != "Default".ToLower();
                    }
                    var cmenu = sender as System.Windows.Forms.ContextMenuStrip;
                    // The items are found by name, and a missing item is skipped. A user without
                    // the matching right leaves that item's Enabled value unchanged.
                    if (cmenu.Items["menuItemSearchFilter"] != null)
                    {
                        if (MPViewApplyFilter)
                        {
                            // While the loader is alive the item is disabled, and once the loader
                            // has finished it is enabled, even though the thread field is still
                            // set.
                            cmenu.Items["menuItemSearchFilter"].Enabled = !m_oCurrentBackgroundPagingThread.IsAlive;
                        }
                    }
                    if (cmenu.Items["menuItemEditFilter"] != null)
                    {
                        if (MPViewEdit)
                        {
                            cmenu.Items["menuItemEditFilter"].Enabled = !m_oCurrentBackgroundPagingThread.IsAlive;
                        }
                    }
                }
            }
        }
    }
}
