using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET.ToUser;
using ZALDETIA.User;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers, ZALDETIA.SchedulerNET's schedule set-up (AddSchedule and the controls it hosts).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>Every stored view.</summary>
        public virtual List<IView> GetAllViews()
        {
            return ViewsOf(Query("GetAllViews"));
        }

        /// <summary>Every stored view, as ZALDETIA.SchedulerNET's machines tab asks for them (a view is always read from its definition).</summary>
        public virtual List<IView> GetAllViews(bool WithDefinition)
        {
            return GetAllViews();
        }

        /// <summary>The master schedule's reports of the types (every type when none is given); ZALDETIA.SchedulerNET's set-up hands no user.</summary>
        public virtual ArrayList GetScheduleReportsForMasterSchedule(int ScheduleID, List<SchedulerActiveReportTypes> Types, clsUser User)
        {
            return GetScheduleReportsForMasterSchedule(ScheduleID, Types);
        }

        public virtual List<Workstation> GetAllWorkstations()
        {
            return FillList<Workstation>(Query("GetAllWorkstations"));
        }

        public virtual List<Workstation> GetAllWorkstationsForSchedule(int ScheduleID)
        {
            return FillList<Workstation>(Query("GetAllWorkstationsForSchedule", "@MasterScheduleID", ScheduleID));
        }

        /// <summary>The schedules related to the master schedule.</summary>
        public virtual List<Schedule> GetAllRelatedSchedulesForSchedule(int ScheduleID)
        {
            return FillList<Schedule>(Query("GetAllRelatedSchedulesForSchedule", "@MasterScheduleID", ScheduleID));
        }

        /// <summary>The schedules the master schedule may be related to (every other one).</summary>
        public virtual List<Schedule> GetAllAvailableSchedules(int ScheduleID)
        {
            return FillList<Schedule>(Query("GetAllAvailableSchedules", "@MasterScheduleID", ScheduleID));
        }

        public virtual List<MachineSchedule> GetAllMachinesSchedule()
        {
            return FillList<MachineSchedule>(Query("GetAllMachinesSchedule"));
        }

        /// <summary>The machines the master schedule outputs to, each with its view and release default.</summary>
        public virtual List<MachineSchedule> GetMachinesScheduleForMasterScheduleByScheduleID(int ScheduleID)
        {
            return FillList<MachineSchedule>(Query("GetMachinesScheduleForMasterScheduleByScheduleID", "@MasterScheduleID", ScheduleID));
        }

        /// <summary>Saves the master schedule (a new one gets its ID) and the users it is shared with.</summary>
        public virtual void SaveMasterSchedule(MasterSchedule Schedule, ItemsToUserList Users)
        {
            Schedule.ScheduleID = Convert.ToInt32(Scalar("SaveMasterSchedule", "@MasterScheduleID", Schedule.ScheduleID, "@Name", Schedule.Name,
                "@LeadTime", Schedule.LeadTime, "@LeadTimeSetInWorkcenters", Schedule.LeadTimeSetInWorkcenters, "@ScheduleType", (int)Schedule.ScheduleType,
                "@Sequence", Schedule.Sequence, "@BinningAssembly", Schedule.BinningAssembly, "@BinningClass", Schedule.BinningClass,
                "@BinsPerCart", Schedule.BinsPerCart, "@DefaultViewID", Schedule.DefaultViewID, "@HasLinealOptimization", Schedule.HasLinealOptimization,
                "@ApplyWOSort", Schedule.ApplyWOSort, "@GroupingAssemblyInstruction", Schedule.GroupingAssemblyInstruction, "@Invisible", Schedule.Invisible,
                "@ReleaseLocked", Schedule.ReleaseLocked, "@ReleaseChildAssembliesByWorkOrder", Schedule.ReleaseChildAssembliesByWorkOrder,
                "@IncludeUnscheduledItems", Schedule.IncludeUnscheduledItems, "@SecuritySettings", Schedule.SecuritySettings));
            SaveItemsToUsers(Schedule.ScheduleID, ItemType.MasterSchedule, Users);
        }

        public virtual void DeleteWorkCenterEntries(int ScheduleID)
        {
            Execute("DeleteWorkCenterEntries", "@MasterScheduleID", ScheduleID);
        }

        public virtual void AddMasterScheduleWorkCenter(int ScheduleID, List<Workstation> Workstations)
        {
            foreach (Workstation workstation in Workstations)
                Execute("AddMasterScheduleWorkCenter", "@MasterScheduleID", ScheduleID, "@WorkstationID", workstation.ID);
        }

        /// <summary>The master schedule's machines become these, each with its view and release default.</summary>
        public virtual void AddMasterScheduleMachines(int ScheduleID, List<MachineSchedule> Machines)
        {
            Execute("DeleteMasterScheduleMachines", "@MasterScheduleID", ScheduleID);
            foreach (MachineSchedule machine in Machines)
                Execute("AddMasterScheduleMachine", "@MasterScheduleID", ScheduleID, "@MachineID", machine.MachineID, "@ViewID", machine.ViewID,
                    "@ReleaseDefault", machine.ReleaseDefault);
        }

        /// <summary>Adds the reports to the master schedule, each with its view, copies, printer and release default; first takes its others off when ReplaceExisting.</summary>
        public virtual void AddMasterScheduleReports(int ScheduleID, ArrayList Reports, bool ReplaceExisting)
        {
            if (ReplaceExisting)
                Execute("DeleteMasterScheduleReports", "@MasterScheduleID", ScheduleID);
            foreach (SchedulerActiveReport report in Reports)
                Execute("AddMasterScheduleReport", "@MasterScheduleID", ScheduleID, "@ReportID", report.ID, "@ViewID", report.ViewID,
                    "@QuantityToPrint", report.QuantityToPrint, "@PrinterName", report.PrinterName, "@DefaultPrinter", report.DefaultPrinter,
                    "@ReleaseDefault", report.ReleaseDefault);
        }

        public virtual void DeletePartOptimizationForSchedule(int ScheduleID)
        {
            Execute("DeletePartOptimizationForSchedule", "@ScheduleID", ScheduleID);
        }

        public virtual void SavePartOptimization(List<PartOptimization> Optimizations)
        {
            foreach (PartOptimization optimization in Optimizations)
                Execute("SavePartOptimization", "@ScheduleID", optimization.ScheduleID, "@MachineID", optimization.MachineID,
                    "@FixtureGroup", optimization.FixtureGroup, "@PartNumber", optimization.PartNumber, "@Length", optimization.Length);
        }

        /// <summary>The master schedule's part optimizations.</summary>
        public virtual List<PartOptimization> GetPartOptimizationForSchedule(int ScheduleID)
        {
            return PartOptimizationsOf(Query("GetPartOptimizationForSchedule", "@ScheduleID", ScheduleID));
        }

        /// <summary>The part optimizations of the rows (their IDs, part number, length and fixture group are fields, which FillList leaves unset: GetAllPartOptimization gave parts of no number, and the machine output threw on them).</summary>
        private static List<PartOptimization> PartOptimizationsOf(DataTable Table)
        {
            List<PartOptimization> optimizations = new List<PartOptimization>();
            foreach (DataRow row in Table.Rows)
            {
                PartOptimization optimization = FillObject<PartOptimization>(row);
                optimization.ID = Convert.ToInt32(row["ID"]);
                optimization.ScheduleID = Convert.ToInt32(row["ScheduleID"]);
                optimization.MachineID = Convert.ToInt32(row["MachineID"]);
                optimization.FixtureGroup = Convert.ToString(row["FixtureGroup"]);
                optimization.PartNumber = Convert.ToString(row["PartNumber"]);
                optimization.Length = Convert.ToDouble(row["Length"]);
                optimizations.Add(optimization);
            }
            return optimizations;
        }

        /// <summary>The master schedule's related schedules become these.</summary>
        public virtual void AddRelatedSchedulesToMasterSchedule(int ScheduleID, List<Schedule> Schedules)
        {
            Execute("DeleteRelatedSchedulesForMasterSchedule", "@MasterScheduleID", ScheduleID);
            foreach (Schedule schedule in Schedules)
                Execute("AddRelatedScheduleToMasterSchedule", "@MasterScheduleID", ScheduleID, "@RelatedMasterScheduleID", schedule.MasterScheduleID);
        }
    }
}
