using System;
using System.Collections.Generic;
using System.Collections;
using System.Data;
using System.Linq;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers, the base schedules module's capacity screen (MainCapacityControl, FormChangeStart) and release
    /// warnings (FormShowInventoryWarning).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>One purchased part the released assemblies use, as the release warnings' inventory grid binds it.</summary>
        public class InventoryReleaseWarningContent
        {
            public int ItemMasterId { get; set; }
            public string Code { get; set; }
            public double QtyUsed { get; set; }
            public double QtyAvailable { get; set; }
            public double QtyOnHand { get; set; }
            public double QtyOrdered { get; set; }
            public string OutstandingPurchaseOrderInfoString { get; set; }
        }

        #region Session values
        /// <summary>Stores the values under a new instance ID (each with the backend name that tells what they are) for the
        /// stored procedures that read them; the instance ID.</summary>
        public virtual Guid AddSessionSpecificValues(List<int> Values, string BackendName)
        {
            Guid instanceID = Guid.NewGuid();
            Execute("AddSessionSpecificValues", "@InstanceID", instanceID, "@BackendName", BackendName, "@Values", string.Join(",", Values));
            return instanceID;
        }

        /// <summary>Removes the values stored under the instance ID.</summary>
        public virtual void DeleteSessionSpecificValues(Guid InstanceID)
        {
            Execute("DeleteSessionSpecificValues", "@InstanceID", InstanceID);
        }
        #endregion

        #region Release warnings
        /// <summary>Stores the assembly instances of the session's assembly sequences on the master schedule under a new
        /// instance ID, which the two warning queries below read; the instance ID.</summary>
        public virtual Guid AddAssemblyInstancesToSessionForInventoryWarnings(Guid SessionID, int MasterScheduleID)
        {
            Guid instanceID = Guid.NewGuid();
            Execute("AddAssemblyInstancesToSessionForInventoryWarnings", "@SessionID", SessionID, "@InstanceID", instanceID, "@MasterScheduleID", MasterScheduleID);
            return instanceID;
        }

        /// <summary>The purchased parts the session's assemblies use more of than inventory has available.</summary>
        public virtual List<InventoryReleaseWarningContent> GetInventoryPartTotalsUsedFromAssemblySequences(Guid InstanceID, int MasterScheduleID)
        {
            return FillList<InventoryReleaseWarningContent>(Query("GetInventoryPartTotalsUsedFromAssemblySequences", "@InstanceID", InstanceID, "@MasterScheduleID", MasterScheduleID));
        }

        /// <summary>The special order parts of the session's assemblies not yet received (with their purchase order, if any).</summary>
        public virtual DataSet GetSpecialOrderPartsNotReceivedFromAssemblySequences(Guid InstanceID, int MasterScheduleID)
        {
            return QuerySet("GetSpecialOrderPartsNotReceivedFromAssemblySequences", "@InstanceID", InstanceID, "@MasterScheduleID", MasterScheduleID);
        }

        /// <summary>The purchase orders the part sequence is on.</summary>
        public virtual DataTable GetPurchaseOrderInfo(int PartSequenceID)
        {
            return Query("GetPurchaseOrderInfo", "@PartSequenceID", PartSequenceID);
        }
        #endregion

        #region Capacity
        /// <summary>The labor pools (those of the IDs, all when null; inactive ones only when asked).</summary>
        public virtual List<LaborPool> GetLaborPoolsList(List<int> LaborPoolIDs, bool IncludeInactive)
        {
            return FillList<LaborPool>(Query("GetLaborPoolsList", "@LaborPoolIDs", LaborPoolIDs == null ? null : string.Join(",", LaborPoolIDs), "@IncludeInactive", IncludeInactive));
        }

        /// <summary>Fills the capacity view with the assemblies of the labor pool (0: all pools) whose schedule start or work order
        /// completion date (DateType) falls in the range; each custom assembly instruction column is added to the view (once) and
        /// read from the column of its instruction name.</summary>
        public virtual void FillCapacityViewItems(IView View, DateTime StartDate, DateTime EndDate, CapacityReportDate DateType, int LaborPoolID, Dictionary<int, ViewField> AssemblyInstructions)
        {
            foreach (ViewField instruction in AssemblyInstructions.Values)
                if (!View.Fields.Cast<ViewField>().Any(f => f.FieldType == ViewFieldType.Instruction && f.BackendName == instruction.BackendName))
                    View.Fields.Add(instruction);
            FillViewItems(View, Query("FillCapacityViewItems", "@StartDate", StartDate.Date, "@EndDate", EndDate.Date, "@DateType", (int)DateType, "@LaborPoolID", LaborPoolID,
                "@AssemblyInstructions", string.Join(",", AssemblyInstructions.Values.Select(f => f.BackendName))), row => FillObject<AssemblyToScheduleViewTag>(row));
        }

        /// <summary>The company's shifts (ID and name).</summary>
        public virtual NameIntList GetAllCompanyShifts()
        {
            NameIntList shifts = new NameIntList();
            shifts.AddRange(FillList<NameInt>(Query("GetAllCompanyShifts")));
            return shifts;
        }

        /// <summary>The completion date of the work order (Type 1) or assembly sequence; MinValue when none is stored.</summary>
        public virtual DateTime GetCompletionDate(int ID, byte Type)
        {
            return DateOf(Scalar("GetCompletionDate", "@ID", ID, "@Type", Type));
        }

        /// <summary>The load date of the assembly sequence or work order (WorkOrderLoadType); MinValue when none is stored.</summary>
        public virtual DateTime GetLoadDate(int ID, byte Type)
        {
            return DateOf(Scalar("GetLoadDate", "@ID", ID, "@Type", Type));
        }

        private static DateTime DateOf(object value)
        {
            return value == null || value == DBNull.Value ? DateTime.MinValue : Convert.ToDateTime(value);
        }

        /// <summary>The purchased parts of the items (their sequence IDs, by view type).</summary>
        public virtual DataTable GetPurchaseParts(List<IViewTag> Items, ViewTypes ViewType)
        {
            return Query("GetPurchaseParts", "@SequenceIDs", string.Join(",", Items.Select(i => i.SequenceID)), "@ViewType", (int)ViewType);
        }

        /// <summary>The assembly sequences of the sales order number on the master schedule.</summary>
        public virtual List<TormeVex.Scheduling.AssemblySequence> GetAssemblySequence(string SalesOrderNumber, int MasterScheduleID)
        {
            return FillList<TormeVex.Scheduling.AssemblySequence>(Query("GetAssemblySequence", "@SalesOrderNumber", SalesOrderNumber, "@MasterScheduleID", MasterScheduleID));
        }

        /// <summary>The assembly sequences (of the status, on the schedule) of the sales orders the sequences belong to; SO is set to
        /// those sales order numbers.</summary>
        public virtual List<int> GetAssemblySequenceBySalesOrder(List<int> AssemblySequenceIDs, ref string SO, int ScheduleID, AssemblyStatus Status)
        {
            DataSet set = QuerySet("GetAssemblySequenceBySalesOrder", "@AssemblySequenceIDs", string.Join(",", AssemblySequenceIDs), "@MasterScheduleID", ScheduleID, "@Status", (int)Status);
            if (set.Tables.Count > 1)
                SO = string.Join(", ", set.Tables[1].Rows.Cast<DataRow>().Select(r => Convert.ToString(r[0])));
            return set.Tables.Count == 0 ? new List<int>() : set.Tables[0].Rows.Cast<DataRow>().Select(r => Convert.ToInt32(r[0])).ToList();
        }

        /// <summary>Releases the sequences of the schedule to complete; whether the server did.</summary>
        public virtual bool ReleaseScheduleToComplete(ArrayList SequenceIDs, Guid UserID, Guid MachineID, ScheduleTypes ScheduleType, int ScheduleID)
        {
            return Convert.ToBoolean(Scalar("ReleaseScheduleToComplete", "@SequenceIDs", string.Join(",", SequenceIDs.ToArray()), "@UserID", UserID, "@MachineID", MachineID,
                "@ScheduleType", (int)ScheduleType, "@MasterScheduleID", ScheduleID));
        }

        /// <summary>Marks the items' work orders (and their assemblies) as rush or not.</summary>
        public virtual void UpdateAssemblyViewItemRush(List<IViewTag> Items, ViewTypes ViewType, bool MarkAsRush)
        {
            Execute("UpdateAssemblyViewItemRush", "@SequenceIDs", string.Join(",", Items.Select(i => i.SequenceID)), "@ViewType", (int)ViewType, "@Rush", MarkAsRush);
        }

        /// <summary>Puts the items on hold with the comment, or takes them off it.</summary>
        public virtual void UpdateStatusToHold(List<IViewTag> Items, string Comment, bool Hold, Guid UserID, Guid MachineID)
        {
            Execute("UpdateStatusToHold", "@SequenceIDs", string.Join(",", Items.Select(i => i.SequenceID)), "@Comment", Comment, "@Hold", Hold, "@UserID", UserID, "@MachineID", MachineID);
        }

        /// <summary>Moves the items' start to the date and shift: the current schedule's sequences, with their child assemblies, or every
        /// assembly of the work orders by its own day count (DaysChangedByWO).</summary>
        public virtual void UpdateStartDate(List<IViewTag> Items, ViewTypes ViewType, SchedulerChangeStartDateOption Option, int ScheduleID, DateTime StartDate, int ShiftID,
            List<int> WorkOrderIDs, AssemblySequencesList ChildAssemblies, Dictionary<int, int> DaysChangedByWO, bool UseWorkCalendar)
        {
            Execute("UpdateStartDate", "@SequenceIDs", string.Join(",", Items.Select(i => i.SequenceID)), "@ViewType", (int)ViewType, "@Option", (int)Option,
                "@MasterScheduleID", ScheduleID, "@StartDate", StartDate, "@ShiftID", ShiftID, "@WorkOrderIDs", string.Join(",", WorkOrderIDs),
                "@ChildAssemblies", ChildAssemblies == null ? null : string.Join(",", ChildAssemblies.Select(a => a.AssemblySequenceID + ":" + a.MasterScheduleID)),
                "@DaysChangedByWO", string.Join(",", DaysChangedByWO.Select(d => d.Key + ":" + d.Value)), "@UseWorkCalendar", UseWorkCalendar);
        }
        /// <summary>The work orders whose plan ship date differs from the date (the capacity screen's plan ship date change).</summary>
        public virtual WorkOrderList GetWorkOrdersWithChangedShipDate(WorkOrderList WorkOrders, DateTime Date)
        {
            return GetWorkOrdersWithChangedShipDate(WorkOrders, Date, ShipDateCheckTypes.WorkOrderPlanShipDate);
        }

        /// <summary>As the four-argument one, with the notes that go with a communicated ship date change.</summary>
        public virtual void UpdateDateValueFromData(List<IViewTag> Items, ViewTypes ViewType, object Value, FilterTypeDateSchedule DateType, string CommunicationNotes)
        {
            Execute("UpdateDateValueFromData", "@IDs", string.Join(",", Items.Select(t => t.ID)), "@ViewType", (int)ViewType, "@Value", Value, "@DateType", (int)DateType,
                "@CommunicationNotes", CommunicationNotes);
        }
        #endregion

        #region Change start
        /// <summary>The master schedules related to the schedule (its child schedules).</summary>
        public virtual MasterScheduleList GetRelatedSchedulesCount(int MasterScheduleID)
        {
            MasterScheduleList schedules = new MasterScheduleList();
            foreach (DataRow row in Query("GetRelatedSchedules", "@MasterScheduleID", MasterScheduleID).Rows)
                schedules.Add(GetMasterSchedule(Convert.ToInt32(row["MasterScheduleID"])));
            return schedules;
        }

        /// <summary>The child assemblies (of the status) of the items on the related schedules.</summary>
        public virtual AssemblySequencesList GetAssemblySequenceForRelatedSchedule(AssemblyStatus Status, MasterScheduleList Schedules, List<IViewTag> Items)
        {
            AssemblySequencesList list = new AssemblySequencesList();
            list.AddRange(FillList<AssemblySequenceArray>(Query("GetAssemblySequenceForRelatedSchedule", "@Status", (int)Status,
                "@MasterScheduleIDs", string.Join(",", Schedules.Select(s => s.ScheduleID)), "@SequenceIDs", string.Join(",", Items.Select(i => i.SequenceID)))));
            return list;
        }

        /// <summary>The assembly sequence's start, duration and end on the master schedule (left as they are when none is stored).</summary>
        public virtual void GetAssemblyToScheduleStartInfo(int AssemblySequenceID, int MasterScheduleID, ref DateTime StartDate, ref int Duration, ref DateTime EndDate)
        {
            DataTable table = Query("GetAssemblyToScheduleStartInfo", "@AssemblySequenceID", AssemblySequenceID, "@MasterScheduleID", MasterScheduleID);
            if (table.Rows.Count == 0)
                return;
            DataRow row = table.Rows[0];
            StartDate = DateOf(row["StartDate"]);
            Duration = row.IsNull("Duration") ? 0 : Convert.ToInt32(row["Duration"]);
            EndDate = DateOf(row["EndDate"]);
        }

        /// <summary>The start dates of the work order's assemblies (MinValue for one without).</summary>
        public virtual List<DateTime> GetAssemblyStartDatesByWorkOrderID(int WorkOrderID)
        {
            return Query("GetAssemblyStartDatesByWorkOrderID", "@WorkOrderID", WorkOrderID).Rows.Cast<DataRow>().Select(r => DateOf(r[0])).ToList();
        }
        #endregion
    }
}
