using System.Collections.Generic;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its callers (ZALDETIA.TrackingShared's ScheduleAssemblyControl, ZALDETIA.SchedulerNET's assembly view): a master
    /// schedule as tracking shows it, with the assembly sequences scheduled on it.</summary>
    public class MasterSchedule
    {
        public int MasterScheduleID { get; set; }
        public string MasterScheduleName { get; set; } = string.Empty;
        public List<AssemblySequenceSchedule> AssemblySequences { get; set; } = new List<AssemblySequenceSchedule>();
    }
}
