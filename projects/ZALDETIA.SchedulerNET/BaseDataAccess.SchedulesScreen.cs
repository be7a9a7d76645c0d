// Written from its caller, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen (MainSchedulesControl): its data access calls, each the stored
// procedure of its name, and the view cache it marks.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex.Scheduling;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The module whose cached views a refresh marks (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen and PendingControl).</summary>
    public enum CacheViewSource
    {
        Scheduler = 0,
        mod_Schedules = 1,
        mod_Tracking = 2,
    }

    /// <summary>A view kept by this data access between searches: when it was last used and whether its next search reads the server again.</summary>
    public class CachedView
    {
        public IView View { get; set; }
        public DateTime LastUsedTime { get; set; }
        public bool RefreshFromServer { get; set; }
    }

    /// <summary>Written from its callers, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen (MainSchedulesControl). Each call is the
    /// stored procedure of its name.</summary>
    public partial class BaseDataAccess
    {
        private readonly Dictionary<CacheViewSource, Dictionary<int, CachedView>> m_oCachedViews = new Dictionary<CacheViewSource, Dictionary<int, CachedView>>();

        /// <summary>The status of the schedules screen's current tab (set as the screen shows it).</summary>
        public AssemblyStatus SchedulesModuleStatus { get; set; }

        /// <summary>The views cached for the module, by view ID.</summary>
        public Dictionary<int, CachedView> GetCachedViewListBySourceModule(CacheViewSource Source)
        {
            Dictionary<int, CachedView> views;
            if (!m_oCachedViews.TryGetValue(Source, out views))
                m_oCachedViews[Source] = views = new Dictionary<int, CachedView>();
            return views;
        }

        /// <summary>Drops from the cached copy of a view the rows whose value in Column is one of IDs (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's pending release: the released rows).</summary>
        public virtual void DeleteRowFromLocalCacheDB(int ViewID, string Column, List<string> IDs, CacheViewSource Source)
        {
            CachedView cached;
            if (!GetCachedViewListBySourceModule(Source).TryGetValue(ViewID, out cached) || cached.View == null)
                return;
            int index = cached.View.Fields.FindIndex(f => f.DBColumnName == Column);
            if (index >= 0)
                cached.View.ViewItems.RemoveAll(item => IDs.Contains(item.Fields[index].Value));
        }

        /// <summary>ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen: the date written with the notes and the reason chosen for the change.</summary>
        public virtual void UpdateDateValueFromData(List<IViewTag> Items, ViewTypes ViewType, object Value, FilterTypeDateSchedule DateType, string CommunicationNotes, int ReasonCodeID)
        {
            Execute("UpdateDateValueFromData", "@IDs", string.Join(",", Items.Select(t => t.ID)), "@ViewType", (int)ViewType, "@Value", Value, "@DateType", (int)DateType,
                "@CommunicationNotes", CommunicationNotes, "@ReasonCodeID", ReasonCodeID);
        }

        private static string Ids(IEnumerable ids)
        {
            return ids == null ? string.Empty : string.Join(",", ids.Cast<object>());
        }

        private static int? NullableInt(object value)
        {
            return value == null || value == DBNull.Value ? (int?)null : Convert.ToInt32(value);
        }

        #region Schedule view items
        /// <summary>Fills the view's current page with the master schedule's assembly sequences of the status (all when ShowAll) whose date of the filter type lies in the range.</summary>
        public virtual void GetAssemblySequenceViewItemsWithPaging(IView View, int ScheduleID, AssemblyStatus Status, bool ShowAll, DateTime StartDate, DateTime EndDate, FilterTypeDateSchedule DateFilterType)
        {
            FillPage(View, "GetAssemblySequenceViewItemsWithPaging", ScheduleAssemblyTag, ScheduleID, Status, ShowAll, StartDate, EndDate, DateFilterType);
        }

        /// <summary>Fills the view's current page with the master schedule's work orders, as the assembly call above.</summary>
        public virtual void GetWorkOrderViewItemsWithPaging(IView View, int ScheduleID, AssemblyStatus Status, bool ShowAll, DateTime StartDate, DateTime EndDate, FilterTypeDateSchedule DateFilterType)
        {
            FillPage(View, "GetWorkOrderViewItemsWithPaging", ScheduleWorkOrderTag, ScheduleID, Status, ShowAll, StartDate, EndDate, DateFilterType);
        }

        /// <summary>A schedule row's work order: its ID is the sequence the screen selects, changes and releases by (and the batch it is in).</summary>
        private static IViewTag ScheduleWorkOrderTag(DataRow Row)
        {
            int id = RowInt(Row, "WorkOrderID");
            return new WorkOrderViewTag { ID = id.ToString(), SequenceID = id, WorkOrderID = id, BatchID = RowInt(Row, "BatchID"),
                WorkOrderNumber = Convert.ToString(Row["WorkOrderNumber"]), Number = Convert.ToString(Row["WorkOrderNumber"]) };
        }

        /// <summary>A schedule row's assembly sequence, with its work order (and the batch it is in).</summary>
        private static IViewTag ScheduleAssemblyTag(DataRow Row)
        {
            int id = RowInt(Row, "AssemblySequenceID");
            return new AssemblyToScheduleViewTag { ID = id.ToString(), SequenceID = id, WorkOrderID = RowInt(Row, "WorkOrderID"), BatchID = RowInt(Row, "BatchID"),
                Number = Convert.ToString(Row["SequenceNumber"]) };
        }

        private static int RowInt(DataRow Row, string Column)
        {
            return Row.Table.Columns.Contains(Column) ? NullableInt(Row[Column]) ?? 0 : 0;
        }

        private void FillPage(IView View, string Procedure, Func<DataRow, IViewTag> Tag, int ScheduleID, AssemblyStatus Status, bool ShowAll, DateTime StartDate, DateTime EndDate, FilterTypeDateSchedule DateFilterType)
        {
            var paging = View.Paging;
            DataSet set = QuerySet(Procedure, "@ViewID", View.ID, "@ScheduleID", ScheduleID, "@Status", (int)Status, "@ShowAll", ShowAll,
                "@StartDate", StartDate, "@EndDate", EndDate, "@DateFilterType", (int)DateFilterType,
                "@PageNo", paging.PageNo, "@PageSize", paging.PageSize, "@GetRecordCount", paging.GetRecordCount);
            FillViewItems(View, set.Tables.Count > 0 ? set.Tables[0] : new DataTable(), Tag);
            // The record count comes as a second result set when it is asked for.
            if (paging.GetRecordCount && set.Tables.Count > 1 && set.Tables[1].Rows.Count > 0)
                paging.ItemCount = Convert.ToInt32(set.Tables[1].Rows[0][0]);
        }

        /// <summary>Fills the view with the production (PMS) schedule's work orders of the sequences stored under the session.</summary>
        public virtual void GetWorkOrderForSchedulePMSWithPaging(IView View, List<int> ScheduleIDs, List<int> AssemblySequenceIDs, int SessionID)
        {
            FillViewItems(View, Query("GetWorkOrderForSchedulePMSWithPaging", "@ScheduleIDs", Ids(ScheduleIDs), "@AssemblySequenceIDs", Ids(AssemblySequenceIDs), "@ViewFilterID", SessionID), ScheduleWorkOrderTag);
        }

        /// <summary>Fills the view with the work orders of the schedules' sequences stored under the session.</summary>
        public virtual void GetWorkOrderViewItemsWithPaging(IView View, List<int> ScheduleIDs, List<int> AssemblySequenceIDs, int SessionID)
        {
            FillViewItems(View, Query("GetWorkOrderViewItemsWithPaging", "@ScheduleIDs", Ids(ScheduleIDs), "@AssemblySequenceIDs", Ids(AssemblySequenceIDs), "@ViewFilterID", SessionID), ScheduleWorkOrderTag);
        }

        /// <summary>Fills the view with the assembly sequences of the batches.</summary>
        public virtual void GetAssemblySequenceViewItemsFromBatch(IView View, List<int> ViewFilterIDs, string AssemblyInstruction, bool Paging)
        {
            FillViewItems(View, Query("GetAssemblySequenceViewItemsFromBatch", "@ViewFilterIDs", Ids(ViewFilterIDs), "@AssemblyInstruction", AssemblyInstruction, "@Paging", Paging), ScheduleAssemblyTag);
        }

        /// <summary>Fills the view with the cut list lines of the batches' assembly sequences.</summary>
        public virtual void GetAssemblySequenceCutListViewItemsFromBatch(IView View, List<int> ViewFilterIDs, string AssemblyInstruction, bool Paging)
        {
            FillViewItems(View, Query("GetAssemblySequenceCutListViewItemsFromBatch", "@ViewFilterIDs", Ids(ViewFilterIDs), "@AssemblyInstruction", AssemblyInstruction, "@Paging", Paging), ScheduleAssemblyTag);
        }

        /// <summary>Fills the view with the work orders of the batches.</summary>
        public virtual void GetWorkOrderViewItemsFromBatch(IView View, List<int> ViewFilterIDs, bool Paging)
        {
            FillViewItems(View, Query("GetWorkOrderViewItemsFromBatch", "@ViewFilterIDs", Ids(ViewFilterIDs), "@Paging", Paging), ScheduleWorkOrderTag);
        }

        /// <summary>The view's items reordered by their work orders' sort order (items of work orders not listed keep their order, after the others).</summary>
        public virtual IView SortAssemblySequenceByWorkOrderID(IView View, List<WOSort.WOSort> WOSortList)
        {
            Dictionary<int, int> order = new Dictionary<int, int>();
            foreach (WOSort.WOSort sort in WOSortList)
                order[sort.WorkOrderID] = sort.SortOrder;
            List<IViewItem> items = View.ViewItems.Cast<IViewItem>().ToList();
            List<IViewItem> sorted = items.Select((item, index) => new { item, index })
                .OrderBy(x => order.TryGetValue(x.item.Tag.WorkOrderID, out int place) ? place : int.MaxValue).ThenBy(x => x.index)
                .Select(x => x.item).ToList();
            View.ViewItems.Clear();
            foreach (IViewItem item in sorted)
                View.ViewItems.Add(item);
            return View;
        }
        #endregion

        #region Release
        /// <summary>The next free batch name of the master schedule.</summary>
        public virtual string GetNextBatchNumber(int ScheduleID)
        {
            return Convert.ToString(Scalar("GetNextBatchNumber", "@ScheduleID", ScheduleID));
        }

        /// <summary>The sequences among those given that were started before their release (the release asks before moving them).</summary>
        public virtual List<int> GetStartedItemsToBeReleased(List<int> SequenceIDs, ScheduleTypes ScheduleType, MasterSchedule Schedule)
        {
            return Query("GetStartedItemsToBeReleased", "@SequenceIDs", Ids(SequenceIDs), "@ScheduleType", (int)ScheduleType, "@ScheduleID", Schedule.ScheduleID)
                .Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToList();
        }

        /// <summary>Queues the sequences' release (or a batch's machine files alone) for the background release; the queue entry's ID.</summary>
        public virtual int AddToScheduleReleaseQueue(List<int> SequenceIDs, ViewBatch Batch, Guid UserID, Guid MachineID, int ShiftID, ScheduleTypes ScheduleType,
            AssemblyStatus? Status, int ScheduleID, ArrayList ReportPaths, ArrayList Machines, bool ReleaseChildSchedules, string AssemblyInstruction,
            string BatchName, int BinsPerCart, bool MachinesOnly, int? BatchID)
        {
            return Convert.ToInt32(Scalar("AddToScheduleReleaseQueue", "@SequenceIDs", Ids(SequenceIDs), "@Batch", Batch.GetSerialization(), "@UserID", UserID,
                "@MachineID", MachineID, "@ShiftID", ShiftID, "@ScheduleType", (int)ScheduleType, "@Status", Status.HasValue ? (object)(int)Status.Value : DBNull.Value,
                "@ScheduleID", ScheduleID, "@ReportPaths", Ids(ReportPaths), "@Machines", Ids(Machines?.Cast<Machine>().Select(m => m.MachineID)),
                "@ReleaseChildSchedules", ReleaseChildSchedules, "@AssemblyInstruction", (object)AssemblyInstruction ?? DBNull.Value,
                "@BatchName", (object)BatchName ?? DBNull.Value, "@BinsPerCart", BinsPerCart, "@MachinesOnly", MachinesOnly,
                "@BatchID", BatchID.HasValue ? (object)BatchID.Value : DBNull.Value) ?? 0);
        }

        /// <summary>Releases the sequences to WIP under a new batch; the batch comes back with its ID.</summary>
        public virtual bool ReleaseScheduleToWIP(List<int> SequenceIDs, ref ViewBatch Batch, Guid UserID, Guid MachineID, int ShiftID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            return Release("ReleaseScheduleToWIP", Ids(SequenceIDs), ref Batch, UserID, MachineID, ShiftID, ScheduleType, ScheduleID);
        }

        /// <summary>Releases the related schedules' assemblies to WIP under one batch.</summary>
        public virtual bool ReleaseScheduleToWIP(MasterScheduleAssemblyList Assemblies, ref ViewBatch Batch, Guid UserID, Guid MachineID, int ShiftID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            return Release("ReleaseRelatedSchedulesToWIP", Assemblies.GetSerialization(), ref Batch, UserID, MachineID, ShiftID, ScheduleType, ScheduleID);
        }

        private bool Release(string Procedure, string Items, ref ViewBatch Batch, Guid UserID, Guid MachineID, int ShiftID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            int? batchID = NullableInt(Scalar(Procedure, "@Items", Items, "@Batch", Batch.GetSerialization(), "@UserID", UserID, "@MachineID", MachineID,
                "@ShiftID", ShiftID, "@ScheduleType", (int)ScheduleType, "@ScheduleID", ScheduleID));
            if (batchID.HasValue)
                Batch.ID = batchID.Value;
            return batchID.HasValue;
        }

        /// <summary>Moves the sequences from WIP back to pending.</summary>
        public virtual bool ReleaseScheduleBackToPending(List<int> SequenceIDs, Guid UserID, Guid MachineID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            return Convert.ToBoolean(Scalar("ReleaseScheduleBackToPending", "@SequenceIDs", Ids(SequenceIDs), "@UserID", UserID, "@MachineID", MachineID,
                "@ScheduleType", (int)ScheduleType, "@ScheduleID", ScheduleID) ?? false);
        }

        public virtual bool ReleaseScheduleToComplete(List<int> SequenceIDs, Guid UserID, Guid MachineID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            return ReleaseScheduleToComplete(new ArrayList(SequenceIDs), UserID, MachineID, ScheduleType, ScheduleID);
        }

        /// <summary>The ID of the batch of that name the release has processed (null when there is none).</summary>
        public virtual int? GetProcessedBatchId(int ScheduleID, string BatchName)
        {
            return NullableInt(Scalar("GetProcessedBatchId", "@ScheduleID", ScheduleID, "@BatchName", BatchName));
        }

        /// <summary>The ID of the batch of that name still in the release queue (null when there is none).</summary>
        public virtual int? GetProcessingBatchID(int ScheduleID, string BatchName)
        {
            return NullableInt(Scalar("GetProcessingBatchID", "@ScheduleID", ScheduleID, "@BatchName", BatchName));
        }

        /// <summary>The schedule's link groups: for each link type, the reports tied to it.</summary>
        public virtual List<LinkToReportListGroup> GetAllLinkToReportListGroupByScheduleLinkType(int ScheduleID)
        {
            return FillList<LinkToReportListGroup>(Query("GetAllLinkToReportListGroupByScheduleLinkType", "@MasterScheduleID", ScheduleID));
        }

        public virtual void SavePerformanceData(List<PerformanceData> Data)
        {
            foreach (PerformanceData data in Data)
                Execute("SavePerformanceData", "@Type", (int)data.Type, "@Identifier", data.Identifier, "@StartDate", data.StartDate, "@EndDate", data.EndDate,
                    "@Size", data.Size, "@InfoXml", data.InfoXml);
        }

        /// <summary>Stores the machine's output folders, file names and extensions (set from its plug-in's defaults).</summary>
        public virtual void SaveMachine(Machine Machine)
        {
            Execute("SaveMachine", "@MachineID", Machine.MachineID, "@FilePath", Machine.FilePath, "@FilePath2", Machine.FilePath2, "@FileName1", Machine.FileName1,
                "@FileName2", Machine.FileName2, "@FileExt1", Machine.FileExt1, "@FileExt2", Machine.FileExt2);
        }
        #endregion

        #region Master schedules
        /// <summary>The master schedules the user may see (with the invisible ones and the locked ones, as asked).</summary>
        public virtual MasterScheduleList GetAllMasterSchedules(bool IncludeInvisible, bool IncludeLocked, clsUser User)
        {
            MasterScheduleList schedules = new MasterScheduleList();
            schedules.AddRange(FillList<MasterSchedule>(Query("GetAllMasterSchedules", "@UserID", User == null ? Guid.Empty : User.UserID,
                "@IncludeInvisible", IncludeInvisible, "@IncludeLocked", IncludeLocked)));
            return schedules;
        }

        /// <summary>Moves the assemblies and work orders stored under the session to the other schedule; the rows already there.</summary>
        public virtual DataTable MoveAssemblyAndWorkOrderToSchedule(ScheduleTypes ScheduleType, int FromScheduleID, int ToScheduleID, int SessionID, Guid UserID, Guid MachineID)
        {
            return Query("MoveAssemblyAndWorkOrderToSchedule", "@ScheduleType", (int)ScheduleType, "@FromScheduleID", FromScheduleID, "@ToScheduleID", ToScheduleID,
                "@ViewFilterID", SessionID, "@UserID", UserID, "@MachineID", MachineID);
        }

        /// <summary>Copies the assemblies and work orders stored under the session to the other schedule.</summary>
        public virtual void AddAssemblyToMasterSchedule(ScheduleTypes ScheduleType, int FromScheduleID, int ToScheduleID, int SessionID, Guid UserID, Guid MachineID)
        {
            Execute("AddAssemblyToMasterSchedule", "@ScheduleType", (int)ScheduleType, "@FromScheduleID", FromScheduleID, "@ToScheduleID", ToScheduleID,
                "@ViewFilterID", SessionID, "@UserID", UserID, "@MachineID", MachineID);
        }

        /// <summary>Removes the assemblies and work orders stored under the session from the schedule.</summary>
        public virtual void DeleteAssembliesAndWorkOrdersFromMasterSchedules(ScheduleTypes ScheduleType, int SessionID, int ScheduleID, Guid UserID, Guid MachineID)
        {
            Execute("DeleteAssembliesAndWorkOrdersFromMasterSchedules", "@ScheduleType", (int)ScheduleType, "@ViewFilterID", SessionID, "@ScheduleID", ScheduleID,
                "@UserID", UserID, "@MachineID", MachineID);
        }
        #endregion

        #region Look-ups
        /// <summary>Moves the items stored under the session to the location.</summary>
        public virtual void UpdateAllLocation(ScheduleTypes ScheduleType, string Location, int SessionID, Guid UserID, Guid MachineID)
        {
            Execute("UpdateAllLocationBySession", "@ScheduleType", (int)ScheduleType, "@Location", Location, "@ViewFilterID", SessionID, "@UserID", UserID, "@MachineID", MachineID);
        }

        public virtual int GetWorkOrderIDForAssemblySequence(int SequenceID)
        {
            return Convert.ToInt32(Scalar("GetWorkOrderIDForAssemblySequence", "@AssemblySequenceID", SequenceID) ?? 0);
        }

        public virtual string GetWorkOrderNumber(int SequenceID)
        {
            return Convert.ToString(Scalar("GetWorkOrderNumber", "@AssemblySequenceID", SequenceID));
        }

        public virtual string GetQuoteNumberByQuoteID(string QuoteID)
        {
            return Convert.ToString(Scalar("GetQuoteNumberByQuoteID", "@QuoteID", QuoteID));
        }
        #endregion
    }
}
