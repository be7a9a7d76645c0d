using System;
using System.Collections.Generic;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's tracking window, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules and release): the
    /// scheduler data access's calls of the tracking window's paperwork and work order comments.</summary>
    public partial class BaseDataAccess
    {
        /// <summary>Set while the tracking window prints an assembly's paperwork: the assembly view items are read
        /// whatever the work order's manufacturing status.</summary>
        public bool IgnoreWorkOrderMfgStatusForSchedulesPaperwork { get; set; }

        /// <summary>Fills the view with the assembly sequences (stored under ViewFilterID) in the schedules, of the assembly instruction when one is given.</summary>
        public virtual void GetAssemblySequenceViewItemsWithPaging(IView View, List<int> ScheduleIDs, List<int> AssemblySequenceIDs, string AssemblyInstruction, int ViewFilterID)
        {
            FillViewItems(View, Query("GetAssemblySequenceViewItemsWithPaging", "@ScheduleIDs", string.Join(",", ScheduleIDs),
                "@AssemblySequenceIDs", string.Join(",", AssemblySequenceIDs), "@AssemblyInstruction", AssemblyInstruction, "@ViewFilterID", ViewFilterID,
                "@IgnoreWorkOrderMfgStatus", IgnoreWorkOrderMfgStatusForSchedulesPaperwork), AssemblyTag);
        }

        public virtual string GetWorkOrderComment(int WorkOrderID)
        {
            return Convert.ToString(Scalar("GetWorkOrderComment", "@WorkOrderID", WorkOrderID));
        }

        public virtual void SaveWorkOrderComment(int WorkOrderID, string Comment)
        {
            Execute("SaveWorkOrderComment", "@WorkOrderID", WorkOrderID, "@Comment", Comment);
        }
    }
}
