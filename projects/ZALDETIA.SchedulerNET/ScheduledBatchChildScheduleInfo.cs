/*
 * Keeps machines keyed by MachineID and reports keyed by report ID. Constructors and the list
 * methods pass every item through AddMachine or AddReport, which skip an ID already present, so
 * the first item added for an ID wins. Reports may arrive as SchedulerActiveReport or
 * ActiveReport; an ActiveReport is copied into a new SchedulerActiveReport carrying only its ID
 * and name. GetMachines and GetReports return the dictionaries' live value collections.
 */
using System.Collections;
using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Contains a machine list and a report list.  These are stored off and ran when a batch has a 
    /// work order that is routed to a specific machine.
    /// </summary>
    public class ScheduledBatchChildScheduleInfo
    {
        /// <summary>
        /// Because the keys are MachineID and report ID, removals and lookups accept either the
        /// object or its bare ID.
        /// </summary>
        private Dictionary<int, CommonLibrary.Scheduling.Machine> Machines = null;
        private Dictionary<string, SchedulerActiveReport> Reports = null;

        public ScheduledBatchChildScheduleInfo()
        {
            Machines = new Dictionary<int, CommonLibrary.Scheduling.Machine>();
            Reports = new Dictionary<string, SchedulerActiveReport>();
        }

        /// <summary>
        /// Load the list of Machines and reports
        /// </summary>
        /// <param name="Machines"></param>
        /// <param name="Reports"></param>
        public ScheduledBatchChildScheduleInfo(ICollection<CommonLibrary.Scheduling.Machine> Machines, ArrayList Reports)
            : this()
        {
            // Machines are loaded before reports, and both go through the adders that skip
            // duplicate IDs.
            AddMachineList(Machines);
            AddReportList(Reports);
        }

        /// <summary>
        /// A List argument binds to this overload rather than the ICollection one, and both do the
        /// same work.
        /// </summary>
        public ScheduledBatchChildScheduleInfo(List<CommonLibrary.Scheduling.Machine> Machines, ArrayList Reports)
            : this()
        {
            AddMachineList(Machines);
            AddReportList(Reports);
        }

        public void AddReportList(ICollection<SchedulerActiveReport> Reports)
        {
            foreach (SchedulerActiveReport report in Reports)
            {
                AddReport(report);
            }
        }

        public void AddReportList(ArrayList Reports)
        {
            foreach (object report in Reports)
            {
                // The exact runtime type is compared, so subclasses of either type and any other
                // objects are skipped. A null entry makes GetType throw.
                if (typeof(SchedulerActiveReport) == report.GetType())
                {
                    AddReport((SchedulerActiveReport)report);
                }
                else if (typeof(ActiveReport) == report.GetType())
                {
                    AddReport((ActiveReport)report);
                }
            }
        }

        public void AddMachineList(ICollection<CommonLibrary.Scheduling.Machine> Machines)
        {
            foreach (CommonLibrary.Scheduling.Machine machine in Machines)
            {
                AddMachine(machine);
            }
        }

        public void AddMachineList(List<CommonLibrary.Scheduling.Machine> Machines)
        {
            foreach (CommonLibrary.Scheduling.Machine machine in Machines)
            {
                AddMachine(machine);
            }
        }

        /// <summary>
        /// Add a machine to the list of machines
        /// </summary>
        /// <param name="oMachine"></param>
        public void AddMachine(CommonLibrary.Scheduling.Machine oMachine)
        {
            // A later machine with an existing ID is ignored rather than replacing the first.
            // Without this check Dictionary.Add would throw on the duplicate key.
            if (Machines.ContainsKey(oMachine.MachineID) == false)
            {
                Machines.Add(oMachine.MachineID, oMachine);
            }
        }

        public void AddReport(SchedulerActiveReport oReport)
        {
            if (Reports.ContainsKey(oReport.ID) == false)
            {
                Reports.Add(oReport.ID, oReport);
            }
        }

        public void AddReport(ActiveReport oReport)
        {
            // Only ID and Name are carried over, and other fields keep the SchedulerActiveReport
            // defaults. If that ID is already stored, the existing entry stays unchanged.
            SchedulerActiveReport sReport = new SchedulerActiveReport();
            sReport.ID = oReport.ID;
            sReport.Name = oReport.Name;
            AddReport(sReport);
        }

        public void RemoveMachine(CommonLibrary.Scheduling.Machine machine)
        {
            RemoveMachine(machine.MachineID);
        }

        public void RemoveMachine(int MachineID)
        {
            // Removing an ID that is not present does nothing.
            if (Machines.ContainsKey(MachineID))
            {
                Machines.Remove(MachineID);
            }
        }

        public void RemoveReport(SchedulerActiveReport report)
        {
            RemoveReport(report.ID);
        }

        public void RemoveReport(ActiveReport report)
        {
            RemoveReport(report.ID);
        }

        public void RemoveReport(string ReportID)
        {
            if (Reports.ContainsKey(ReportID))
            {
                Reports.Remove(ReportID);
            }
        }

        public ICollection<SchedulerActiveReport> GetReports()
        {
            // The Values view is live: later adds and removes show through, and changing the
            // dictionary while a caller enumerates the view throws.
            return Reports.Values;
        }

        public ICollection<CommonLibrary.Scheduling.Machine> GetMachines()
        {
            return Machines.Values;
        }

        public bool ContainsMachine(CommonLibrary.Scheduling.Machine machine)
        {
            return ContainsMachine(machine.MachineID);
        }

        public bool ContainsMachine(int MachineID)
        {
            return Machines.ContainsKey(MachineID);
        }

        public bool ContainsReport(SchedulerActiveReport report)
        {
            return ContainsReport(report.ID);
        }

        public bool ContainsReport(ActiveReport report)
        {
            return ContainsReport(report.ID);
        }

        public bool ContainsReport(string ReportID)
        {
            return Reports.ContainsKey(ReportID);
        }
    }
}
