/*
 * Shows completed items in a BaseListViewControl that fills the control under a BaseToolBarControl
 * docked at the top, and passes most calls straight to that list. Initialize fixes the list's
 * status to Complete. It hands the list's ViewEditWorkOrder and the toolbar's report buttons on as
 * this control's events, and sends Refresh to the screen. It also moves the list's Views button
 * and progress label onto the toolbar. The screen asks GetViewPreference for a view, fills it and
 * hands it back through RefreshListView.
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
    /// Written from its caller, the schedules screen (MainSchedulesControl, its Complete tab), shaped as AllControl;
    /// the other CompleteControl is the older model's (ZALDETIA.SchedulerNET, string schedule IDs, an ArrayList list and the
    /// inventory application object) and stays out (README). The completed items: the schedule list (status Complete)
    /// under the tool bar, whose Refresh refreshes the screen and whose reports and list events are handed on.
    /// </summary>
    public class CompleteControl : UserControl
    {
        /// <summary>
        /// Internal, so code in the assembly can reach the list directly; the list's menu entries
        /// call the list's own m_oMainSchedulesControl, not this one.
        /// </summary>
        internal BaseListViewControl baseListViewControl1 = new BaseListViewControl { Dock = DockStyle.Fill, Name = "baseListViewControl1" };
        private readonly BaseToolBarControl baseToolBarControl1 = new BaseToolBarControl { Dock = DockStyle.Top, Name = "baseToolBarControl1" };
        /// <summary>
        /// Must be set before Refresh is clicked, since the refresh handler calls it without a null
        /// check.
        /// </summary>
        internal MainSchedulesControl m_oMainSchedulesControl;
        private ViewTypes m_eViewType;

        public event DisplayReportsEventHandler DisplayReports;
        public event ExportReportXmlEventHandler ExportReportXml;
        public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;

        public CompleteControl()
        {
            // The fill list is added before the top-docked toolbar, so the toolbar is docked first
            // and the list takes only the area left below it.
            Controls.Add(baseListViewControl1);
            Controls.Add(baseToolBarControl1);
        }

        /// <summary>
        /// Run once: each call subscribes the handlers again, so a second call would raise each
        /// forwarded event twice. editMode is not read.
        /// </summary>
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool editMode, ViewTypes viewType)
        {
            m_eViewType = viewType;
            baseListViewControl1.Initialize(ClsAppObject, oDataAccess, AssemblyStatus.Complete, viewType, oConfig);
            baseListViewControl1.ViewEditWorkOrder += tag => { if (ViewEditWorkOrder != null) ViewEditWorkOrder(tag); };
            baseToolBarControl1.Initialize(ClsAppObject);
            baseToolBarControl1.ReportXmlButtonClick += () => { if (ExportReportXml != null) ExportReportXml(); };
            baseToolBarControl1.ReportButtonClick += () => { if (DisplayReports != null) DisplayReports(); };
            baseToolBarControl1.RefreshClick += (s, e) => m_oMainSchedulesControl.OnRefresh(s, e);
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
