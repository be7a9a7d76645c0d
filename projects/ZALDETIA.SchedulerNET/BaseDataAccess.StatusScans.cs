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
    /// <summary>The scheduler data access's calls of the work order status and label scans and of the reports they print.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The size of the work order pictures the scans ask for.</summary>
        public int ResolutionWidth { get; set; }
        public int ResolutionHeight { get; set; }

        /// <summary>The master schedules the user may see.</summary>
        public virtual MasterScheduleList GetAllMasterSchedules(clsUser User)
        {
            MasterScheduleList schedules = new MasterScheduleList();
            schedules.AddRange(FillList<MasterSchedule>(Query("GetAllMasterSchedules", "@UserID", User == null ? Guid.Empty : User.UserID)));
            return schedules;
        }

        /// <summary>The locations of a kind, as ID and Name.</summary>
        public virtual List<NameInt> GetAllBranchesForLocationType(LocationType Type)
        {
            return FillList<NameInt>(Query("GetAllBranchesForLocationType", "@LocationType", (byte)Type));
        }

        /// <summary>The label and cut list reports the label scan offers, as rows of ReportID, Name and ReportType.</summary>
        public virtual DataTable GetSchedulerActiveReportsForScanPrintLabel()
        {
            return Query("GetSchedulerActiveReportsForScanPrintLabel");
        }

        /// <summary>The reports of the types routed to the master schedule.</summary>
        public virtual ArrayList GetScheduleReportsForMasterSchedule(int ScheduleID, List<SchedulerActiveReportTypes> Types)
        {
            return FillReports(Query("GetScheduleReportsForMasterSchedule", "@ScheduleID", ScheduleID, "@ReportTypes", string.Join(",", Types.Select(t => (int)t))));
        }

        public virtual ArrayList GetAllActiveReportsIncludingSubReports()
        {
            return FillReports(Query("GetAllActiveReportsIncludingSubReports"));
        }

        /// <summary>The next number of the named sequence (a scan session's lock, a transfer number).</summary>
        public virtual int GetNextSequenceNumber(string Name)
        {
            return Convert.ToInt32(Scalar("GetNextSequenceNumber", "@IndexKey", Name));
        }

        /// <summary>Whether the work order of the number is made or picked to stock; its ID in WorkOrderID.</summary>
        public virtual bool IsMTSorPTS(string WorkOrderNumber, ref int WorkOrderID)
        {
            object id = Scalar("IsMTSorPTS", "@WorkOrderNumber", WorkOrderNumber);
            WorkOrderID = id == null || id == DBNull.Value ? 0 : Convert.ToInt32(id);
            return WorkOrderID > 0;
        }

        public virtual WorkOrder GetWorkOrderByWorkOrderID(int WorkOrderID)
        {
            return FillList<WorkOrder>(Query("GetWorkOrderByWorkOrderID", "@WorkOrderID", WorkOrderID)).FirstOrDefault();
        }

        /// <summary>The work orders of the line item, with their bill of materials and routings when asked.</summary>
        public virtual WorkOrderList GetWorkOrder(Guid LineItemID, bool WithBOM, bool WithRoutings)
        {
            WorkOrderList orders = new WorkOrderList();
            orders.AddRange(FillList<WorkOrder>(Query("GetWorkOrder", "@LineItemID", LineItemID, "@WithBOM", WithBOM, "@WithRoutings", WithRoutings)));
            return orders;
        }

        /// <summary>The line item of the work order number; Guid.Empty when there is none.</summary>
        public virtual Guid GetLineItemIDByWorkOrderNumber(string WorkOrderNumber)
        {
            object id = Scalar("GetLineItemIDByWorkOrderNumber", "@WorkOrderNumber", WorkOrderNumber.Trim());
            return id == null || id == DBNull.Value ? Guid.Empty : new Guid(id.ToString());
        }

        /// <summary>The sales order's quote (table "Quote") and, when asked, its line items (table "LineItems").</summary>
        public virtual DataSet GetQuoteInfoByQuoteNumber(string QuoteNumber, bool WithLineItems)
        {
            DataSet quote = QuerySet("GetQuoteInfoByQuoteNumber", "@QuoteNumber", QuoteNumber, "@WithLineItems", WithLineItems);
            for (int i = 0; i < quote.Tables.Count && i < 2; i++)
                quote.Tables[i].TableName = i == 0 ? "Quote" : "LineItems";
            return quote;
        }

        /// <summary>Moves the work order or assembly sequence of the number (Type, a LineItemType) to the location; false when none moved.</summary>
        public virtual bool UpdateAllLocation(string Number, byte Type, string Location, string SubLocation)
        {
            return Execute("UpdateAllLocation", "@Number", Number, "@Type", Type, "@Location", Location, "@SubLocation", SubLocation) > 0;
        }

        /// <summary>
        /// Scans the assembly sequence of the number (in the schedule, 0 for any) to the status at the
        /// location, under the scan session's lock, with its child assemblies as the mode says, and
        /// completes its work order on its last assembly when asked; the sequences it changed.
        /// </summary>
        public virtual AssemblySequenceList ScanAssemblyInSchedule(int LockID, Guid UserID, Guid MachineID, int ScheduleID, int Quantity, string SequenceNumber,
            string Location, string SubLocation, AssemblyStatus Status, ScanAssemblyInScheduleRecursionMode Mode, bool UpdateStatus, bool FromShipping, bool FromQueue,
            bool CompleteWorkOrder, string ShipmentNumber, bool Report)
        {
            AssemblySequenceList sequences = new AssemblySequenceList();
            sequences.AddRange(FillList<AssemblySequence>(Query("ScanAssemblyInSchedule", "@LockID", LockID, "@UserID", UserID, "@MachineID", MachineID,
                "@ScheduleID", ScheduleID, "@Quantity", Quantity, "@SequenceNumber", SequenceNumber, "@Location", Location, "@SubLocation", SubLocation,
                "@Status", (int)Status, "@RecursionMode", (int)Mode, "@UpdateStatus", UpdateStatus, "@FromShipping", FromShipping, "@FromQueue", FromQueue,
                "@CompleteWorkOrder", CompleteWorkOrder, "@ShipmentNumber", ShipmentNumber, "@Report", Report)));
            return sequences;
        }

        /// <summary>Releases the scan session's lock on the assemblies it scanned.</summary>
        public virtual void ClearScanSessionForAssemblyInSchedule(int LockID, Guid UserID, Guid MachineID)
        {
            Execute("ClearScanSessionForAssemblyInSchedule", "@LockID", LockID, "@UserID", UserID, "@MachineID", MachineID);
        }

        /// <summary>The assembly sequence of the number; one with ID 0 when there is none.</summary>
        public virtual AssemblySequence GetAssemblySequenceBySequenceNumber(int SequenceNumber)
        {
            return FillList<AssemblySequence>(Query("GetAssemblySequenceBySequenceNumber", "@SequenceNumber", SequenceNumber)).FirstOrDefault() ?? new AssemblySequence();
        }

        /// <summary>Stores the IDs for the view queries that follow; the stored set's ID, which PurgeViewFilterIDs removes.</summary>
        public virtual int PopulateViewFilterIDs(List<int> IDs)
        {
            return Convert.ToInt32(Scalar("PopulateViewFilterIDs", "@IDs", string.Join(",", IDs)));
        }

        public virtual void PurgeViewFilterIDs(int ViewFilterID)
        {
            Execute("PurgeViewFilterIDs", "@ViewFilterID", ViewFilterID);
        }

        private static IViewTag WorkOrderTag(DataRow Row)
        {
            return new WorkOrderViewTag { WorkOrderNumber = Convert.ToString(Row["WorkOrderNumber"]), Number = Convert.ToString(Row["WorkOrderNumber"]) };
        }

        private static IViewTag AssemblyTag(DataRow Row)
        {
            return new AssemblyToScheduleViewTag { Number = Convert.ToString(Row["SequenceNumber"]) };
        }

        /// <summary>Fills the view with the work orders of the number (a "%" matches any text).</summary>
        public virtual void GetWOViewItems(IView View, string WorkOrderNumber)
        {
            FillViewItems(View, Query("GetWOViewItems", "@WorkOrderNumber", WorkOrderNumber), WorkOrderTag);
        }

        public virtual void GetWOViewItems(IView View, WorkOrderInfoList WorkOrders)
        {
            FillViewItems(View, Query("GetWOViewItemsForWorkOrders", "@WorkOrderNumbers", string.Join(",", WorkOrders.Select(w => w.WorkOrderNumber))), WorkOrderTag);
        }

        /// <summary>Fills the view with the work orders of the scanned work order's window.</summary>
        public virtual void GetWOViewItemsByWindowID(IView View, string WorkOrderNumber)
        {
            FillViewItems(View, Query("GetWOViewItemsByWindowID", "@WorkOrderNumber", WorkOrderNumber), WorkOrderTag);
        }

        /// <summary>Fills the view with the work orders of the selected items.</summary>
        public virtual void GetOrdersWithStatus(IView View, List<IViewTag> Items)
        {
            FillViewItems(View, Query("GetOrdersWithStatus", "@Numbers", string.Join(",", Items.Select(t => t.Number))), WorkOrderTag);
        }

        /// <summary>Fills the view with the assembly sequence of the number (in the schedule when one is given), with its child assemblies when asked.</summary>
        public virtual void GetAssemblyViewItemsForPrintLabel(IView View, string SequenceNumber, bool WithChildAssemblies, int? ScheduleID)
        {
            FillViewItems(View, Query("GetAssemblyViewItemsForPrintLabel", "@SequenceNumber", SequenceNumber, "@WithChildAssemblies", WithChildAssemblies,
                "@ScheduleID", ScheduleID), AssemblyTag);
        }

        /// <summary>Fills the view with the cut list of the assembly sequences (stored under ViewFilterID) in the schedules, of the assembly instruction when one is given.</summary>
        public virtual void GetAssemblySequenceCutListViewItemsWithPaging(IView View, List<int> ScheduleIDs, List<int> AssemblySequenceIDs, string AssemblyInstruction, int ViewFilterID)
        {
            FillViewItems(View, Query("GetAssemblySequenceCutListViewItemsWithPaging", "@ScheduleIDs", string.Join(",", ScheduleIDs),
                "@AssemblySequenceIDs", string.Join(",", AssemblySequenceIDs), "@AssemblyInstruction", AssemblyInstruction, "@ViewFilterID", ViewFilterID), AssemblyTag);
        }
    }
}
