// Measure stand-in (h582): only the members the list controls call of what h581 writes (012's MainSchedulesControl,
// the view cache of BaseDataAccess.SchedulesScreen.cs). The coordinator drops this folder at merge.
using System;
using System.Collections.Generic;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public enum CacheViewSource { Scheduler = 0 }

    public class CachedView
    {
        public DateTime LastUsedTime { get; set; }
    }

    public static class CachedViewStandIn
    {
        public static Dictionary<int, CachedView> GetCachedViewListBySourceModule(this BaseDataAccess DataAccess, CacheViewSource Source) { return new Dictionary<int, CachedView>(); }
        public static void DeleteRowFromLocalCacheDB(this BaseDataAccess DataAccess, int ViewID, string Column, List<string> IDs, CacheViewSource Source) { }
    }
}

namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    public class MainSchedulesControl : System.Windows.Forms.UserControl
    {
        internal void OnRefresh(object sender, EventArgs e) { }
        internal void SetRefreshFromServer() { }
        internal void OnReleaseToWIP(List<IViewTag> items) { }
        internal void OnReleaseToPending(List<IViewTag> items) { }
        internal void OnReleaseToComplete(List<IViewTag> items) { }
        internal void OnChangeStart(List<IViewTag> items, DateTime startDate, int shiftID) { }
        internal void OnChangeCompletion(List<IViewTag> items, DateTime completionDate) { }
        internal void OnChangePlanShipDate(List<IViewTag> items, DateTime oDateTime) { }
        internal void OnChangeLoadDate(List<IViewTag> items, DateTime loadDate) { }
        internal void OnSetBinLocation(List<IViewTag> items) { }
        internal void OnChangeToHold(List<IViewTag> items, bool bHold) { }
        internal void OnMarkViewItemsAsRushOrRemoveRush(List<IViewTag> items, bool MarkAsRush) { }
        internal void OnMoveItem(List<IViewTag> items) { }
        internal void OnRemoveItem(List<IViewTag> items) { }
        internal void OnSort() { }
        internal void OnRemoveOverridenSort() { }
        internal void OnChangeView(IView view) { }
    }
}
