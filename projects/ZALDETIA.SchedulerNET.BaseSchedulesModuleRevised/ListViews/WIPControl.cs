/*
 * Shows work in progress in a BaseListViewControl with status InProduction under a
 * BaseToolBarControl, passing most calls to the list. Initialize hands the list's ChangeLocation,
 * ViewEditWorkOrder and MarkAsBackOrder, and the toolbar's report and machine buttons, on as this
 * control's events. It sends Refresh and Complete to the screen held in m_oMainSchedulesControl.
 * The screen reads GetViewPreference, fills the view and returns it through RefreshListView.
 * Complete acts on the list's selection at the moment of the click, and the server refresh button
 * is shown only when the configuration's WIP background view count is above zero.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    /// <summary>
    /// Written from its caller, the schedules screen (MainSchedulesControl, its WIP tab), shaped as
    /// PendingControl beside it. The work in progress list: the schedule list (status InProduction) under the tool bar,
    /// whose Complete releases the selected items to complete through the screen, Refresh (from the server once when
    /// asked) refreshes the screen, and whose other buttons and list events are handed on to the screen.
    /// </summary>
    public class WIPControl : UserControl
    {
        internal BaseListViewControl baseListViewControl1 = new BaseListViewControl { Dock = DockStyle.Fill, Name = "baseListViewControl1" };
        private readonly BaseToolBarControl baseToolBarControl1 = new BaseToolBarControl { Dock = DockStyle.Top, Name = "baseToolBarControl1" };
        /// <summary>
        /// Must be set before Refresh or Complete is clicked; both handlers call it without a null
        /// check.
        /// </summary>
        internal MainSchedulesControl m_oMainSchedulesControl;
        /// <summary>
        /// Kept from Initialize and read only there, for the server refresh setting.
        /// </summary>
        private SchedulerConfiguration m_oConfig;
        private ViewTypes m_eViewType;

        public event ChangeLocationEventHandler ChangeLocation;
        public event DisplayReportsEventHandler DisplayReports;
        public event ExportReportXmlEventHandler ExportReportXml;
        public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;
        public event MarkAsBackOrderEventHandler MarkAsBackOrder;
        public event RunMachinesEventHandler RunMachinesEvent;

        public WIPControl()
        {
            // The fill list is added before the top-docked toolbar, so the toolbar is docked first
            // and the list takes only the area left below it.
            Controls.Add(baseListViewControl1);
            Controls.Add(baseToolBarControl1);
        }

        /// <summary>
        /// Run once: each call subscribes every handler again, so a second call would raise each
        /// event twice and release the selection twice on Complete. oConfig must not be null,
        /// because its WIP background view count is read below; editMode is not read.
        /// </summary>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, ViewTypes viewType)
        {
            m_oConfig = oConfig;
            m_eViewType = viewType;
            baseListViewControl1.Initialize(ClsAppObject, oDataAccess, AssemblyStatus.InProduction, viewType, oConfig);
            baseListViewControl1.ChangeLocation += items => { if (ChangeLocation != null) ChangeLocation(items); };
            baseListViewControl1.ViewEditWorkOrder += tag => { if (ViewEditWorkOrder != null) ViewEditWorkOrder(tag); };
            baseListViewControl1.MarkAsBackOrder += items => { if (MarkAsBackOrder != null) MarkAsBackOrder(items); };
            baseToolBarControl1.Initialize(ClsAppObject);
            baseToolBarControl1.ReportXmlButtonClick += () => { if (ExportReportXml != null) ExportReportXml(); };
            baseToolBarControl1.ReportButtonClick += () => { if (DisplayReports != null) DisplayReports(); };
            // The toolbar's source argument is dropped, and this control always passes FromWIP.
            baseToolBarControl1.RunMachinesEvent += source => { if (RunMachinesEvent != null) RunMachinesEvent(ScheduleControlSource.FromWIP); };
            baseToolBarControl1.RefreshClick += OnRefresh;
            baseToolBarControl1.CompleteClick += OnCompleteClick;
            baseToolBarControl1.SetMachinesVisibility(true);
            baseToolBarControl1.SetCompleteVisibility(true);
            // Only a count above zero shows the server refresh button; otherwise its visibility is
            // left as the toolbar sets it.
            if (m_oConfig.MaxNumberOfBackgroundViewsSchedulesWIP > 0)
                baseToolBarControl1.SetServerRefreshVisibility(true);
            // The Views button gets its entries only when the list first loads its stored views,
            // on the first GetViewPreference or SetCurrentView.
            baseToolBarControl1.AddItems(baseListViewControl1.GetToolStripItems());
        }

        public ViewTypes ViewType
        {
            get { return m_eViewType; }
            // When the type changes, the list's setter drops its loaded views and current view, so
            // the next GetViewPreference reloads the stored views of the new type.
            set { m_eViewType = value; baseListViewControl1.ViewType = value; }
        }

        /// <summary>
        /// Held for the screen; nothing in this class reads or sets it.
        /// </summary>
        public MasterSchedule LastUsedSchedule { get; set; }

        /// <summary>True once the list holds a view, even one with no rows.</summary>
        public bool HasData() { return baseListViewControl1.View != null; }

        /// <summary>A schedule whose release is locked (true) completes nothing.</summary>
        public void EnabledButton(bool enabled) { baseToolBarControl1.SetCompleteEnabled(!enabled); }

        private void OnRefresh(object sender, EventArgs e)
        {
            // The flag goes to the screen before OnRefresh, so the screen already has it when that
            // refresh runs. Clearing it afterwards makes the next click a normal refresh unless
            // the user asks again.
            if (baseToolBarControl1.RefreshFromServer)
            {
                m_oMainSchedulesControl.SetRefreshFromServer();
                baseToolBarControl1.RefreshFromServer = false;
            }
            m_oMainSchedulesControl.OnRefresh(sender, e);
        }

        private void OnCompleteClick(object sender, EventArgs e)
        {
            // GetSelectedItems skips rows whose tag is not an IViewTag, so a selection made only
            // of such rows also counts as empty.
            List<IViewTag> items = baseListViewControl1.GetSelectedItems();
            if (items.Count == 0)
            {
                TormeVex.ZALDETIABox.Show("Please select at least one item !", "Warning", MessageBoxButtons.OK);
                return;
            }
            // Hands the whole selection to the screen in one call, the same call the list's
            // Release to Complete menu entry makes.
            m_oMainSchedulesControl.OnReleaseToComplete(items);
        }

        public void StartSearch() { baseListViewControl1.StartSearch(); }
        /// <summary>
        /// Passes true for Status; the list reads neither the schedule ID nor Status, so both
        /// overloads return the same view.
        /// </summary>
        public IView GetViewPreference(int gScheduleID) { return baseListViewControl1.GetViewPreference(gScheduleID, true); }
        public IView GetViewPreference(int gScheduleID, bool Status) { return baseListViewControl1.GetViewPreference(gScheduleID, Status); }
        public void SaveUserPreferences(ArrayList alColumns) { baseListViewControl1.SaveUserPreferences(alColumns); }
        public void SetFocusItems() { baseListViewControl1.SetFocusItems(); }
        public void SetItems(List<int> ItemID) { baseListViewControl1.SetItems(ItemID); }
        public List<IViewTag> GetSelectedItems() { return baseListViewControl1.GetSelectedItems(); }
        public void EnableMenuDisplay() { baseListViewControl1.EnableMenu(); }
        public void ProgressBar(string Value) { baseListViewControl1.ProgressBar(Value); }
        public void SetCurrentView(string currentView) { baseListViewControl1.SetCurrentView(currentView); }

        public void RefreshListView(IView oIView, ViewTypes viewType, int scheduleID, int scheduleViewID, bool CreateDummy, int PageNumber)
        {
            // Keeps this control's type in step with the view handed back; the list takes viewType
            // too, which resets its stored views if it differs.
            m_eViewType = viewType;
            baseListViewControl1.RefreshListView(oIView, viewType, scheduleID, scheduleViewID, CreateDummy, PageNumber);
        }
    }
}
