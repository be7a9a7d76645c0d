// Measure stand-in (h581): the list controls h582 writes, only the members MainSchedulesControl calls, with
// the signatures 012's PendingControl and AllControl declare. The coordinator drops this folder at merge.
using System.Collections;
using System.Collections.Generic;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    public delegate void ViewEditWorkOrderEventHandler(IViewTag Tag);

    public class BaseListViewControl : System.Windows.Forms.UserControl
    {
        internal System.Windows.Forms.UserControl m_oMainSchedulesControl; // MainSchedulesControl in h582's
        public IView View { get; set; }
    }

    public class ListControlStandIn : System.Windows.Forms.UserControl
    {
        internal BaseListViewControl baseListViewControl1 = new BaseListViewControl();
        internal System.Windows.Forms.UserControl m_oMainSchedulesControl; // MainSchedulesControl in h582's
        public event ChangeLocationEventHandler ChangeLocation;
        public event ViewPurchasedPartsEventHandler ViewPurchasedParts;
        public event ExportReportXmlEventHandler ExportReportXml;
        public event DisplayReportsEventHandler DisplayReports;
        public event ViewEditWorkOrderEventHandler ViewEditWorkOrder;
        public event OnAddItemEventHandler AddItem;
        public event System.EventHandler Barcoding;
        public event LoadBalanceEventHandler LoadBalance;
        public event MarkAsBackOrderEventHandler MarkAsBackOrder;
        public event RunMachinesEventHandler RunMachinesEvent;
        public event System.ComponentModel.CancelEventHandler ContextMenuScriptOpen;
        public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess oDataAccess, SchedulerConfiguration oConfig, bool bEditMode, ViewTypes viewType) { }
        public ViewTypes ViewType { get; set; }
        public MasterSchedule LastUsedSchedule { get; set; }
        public bool HasData() { return false; }
        public void SetFocusItems() { }
        public IView GetViewPreference(int gScheduleID) { return null; }
        public IView GetViewPreferenceRelatedSchedule(int gScheduleID) { return null; }
        public IView GetViewPreference(int gScheduleID, bool Status) { return null; }
        public void EnableMenuDisplay() { }
        public void EnabledButton(bool enabled) { }
        public void RefreshListView(IView oIView, ViewTypes viewType, int scheduleID, int scheduleViewID, bool CreateDummy, int PageNumber) { }
        public void StartSearch() { }
        public List<IViewTag> GetSelectedItems() { return new List<IViewTag>(); }
        public void SetCurrentView(string currentView) { }
        public void SaveUserPreferences(ArrayList alColumns) { }
        public void SetItems(List<int> ItemID) { }
        public void ProgressBar(string Value) { }
    }

    public class WIPControl : ListControlStandIn { }
    public class CompleteControl : ListControlStandIn { }
    public class AllControl : ListControlStandIn { }
    public class PendingControl : ListControlStandIn { }
}
