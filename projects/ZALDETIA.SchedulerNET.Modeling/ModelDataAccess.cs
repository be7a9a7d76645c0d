// Written from its caller, ZALDETIA.SchedulerNET.Modeling's ModelCalenderControl: the modeling calendar's reads
// from the scheduler database. As the scheduler's data access (BaseDataAccess, whose connection
// and configuration it uses), each call runs the stored procedure of its name with its values
// as parameters; against no server it fails with the connection's SqlException.
using System;
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.Modeling
{
	public class ModelDataAccess : BaseDataAccess
	{
		/// <summary>The master schedules that hold the given assembly sequences.</summary>
		public MasterScheduleList GetMasterScheduleForAssemblies(List<int> SequenceIDs)
		{
			MasterScheduleList list = new MasterScheduleList();
			list.AddRange(FillList<MasterSchedule>(Query("GetMasterScheduleForAssemblies", "@SequenceIDs", string.Join(",", SequenceIDs))));
			return list;
		}

		/// <summary>Whether the plant works on the date (the work calendar's day).</summary>
		public bool ValidWorkDay(DateTime Date)
		{
			return Convert.ToInt32(Scalar("ValidWorkDay", "@Date", Date.Date) ?? 0) > 0;
		}

		/// <summary>The shift instances of the day, in the order they start.</summary>
		public List<ShiftInstanceData> GetShiftsForDay(DateTime Date)
		{
			return FillList<ShiftInstanceData>(Query("GetShiftsForDay", "@Date", Date.Date));
		}

		/// <summary>The capacity the selected assembly sequences of the schedule take on each workstation in the shift.</summary>
		public WorkstationList GetSelectedWorkCentersForSchedule(int MasterScheduleID, List<int> SequenceIDs, int ShiftID, DateTime Date)
		{
			return Workstations("GetSelectedWorkCentersForSchedule", "@MasterScheduleID", MasterScheduleID, "@SequenceIDs", string.Join(",", SequenceIDs), "@ShiftID", ShiftID, "@Date", Date.Date);
		}

		/// <summary>The capacity already scheduled on the schedule's workstations in the shift of the day.</summary>
		public WorkstationList GetScheduledWorkCentersForSchedule(int MasterScheduleID, DateTime Date, int ShiftID)
		{
			return Workstations("GetScheduledWorkCentersForSchedule", "@MasterScheduleID", MasterScheduleID, "@Date", Date.Date, "@ShiftID", ShiftID);
		}

		/// <summary>The capacity work in progress takes on the schedule's workstations in the shift.</summary>
		public WorkstationList GetWIPWorkCentersForSchedule(int MasterScheduleID, int ShiftID)
		{
			return Workstations("GetWIPWorkCentersForSchedule", "@MasterScheduleID", MasterScheduleID, "@ShiftID", ShiftID);
		}

		/// <summary>The capacity scheduled on every workstation in the shift of the day.</summary>
		public WorkstationList GetScheduledWorkCentersForShiftInstance(DateTime Date, int ShiftID)
		{
			return Workstations("GetScheduledWorkCentersForShiftInstance", "@Date", Date.Date, "@ShiftID", ShiftID);
		}

		/// <summary>The capacity work in progress takes on every workstation in the shift of the day.</summary>
		public WorkstationList GetWIPWorkCentersForShiftInstance(DateTime Date, int ShiftID)
		{
			return Workstations("GetWIPWorkCentersForShiftInstance", "@Date", Date.Date, "@ShiftID", ShiftID);
		}

		/// <summary>The selected assembly sequences of the schedule's work orders on the workstation in the shift.</summary>
		public List<AssemblySeqData> GetSelectedWorkCentersForWorkStation(int WorkStationID, int MasterScheduleID, List<int> WorkOrderIDs, int ShiftID, DateTime Date)
		{
			return FillList<AssemblySeqData>(Query("GetSelectedWorkCentersForWorkStation", "@WorkStationID", WorkStationID, "@MasterScheduleID", MasterScheduleID,
				"@WorkOrderIDs", string.Join(",", WorkOrderIDs), "@ShiftID", ShiftID, "@Date", Date.Date));
		}

		private WorkstationList Workstations(string procedure, params object[] parameters)
		{
			WorkstationList list = new WorkstationList();
			list.AddRange(FillList<Workstation>(Query(procedure, parameters)));
			return list;
		}
	}
}
