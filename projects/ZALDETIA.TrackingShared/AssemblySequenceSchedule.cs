using System;
using System.Collections.Generic;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET's assembly view, ZALDETIA.TrackingShared's ScheduleAssemblyControl): an assembly
    /// sequence on a master schedule, its status there, who scanned it last and when, and its history (read on demand).</summary>
    public class AssemblySequenceSchedule
    {
        public AssemblySequence AssemblySequence { get; set; }
        public MasterSchedule Schedule { get; set; }
        public TormeVex.Scheduling.AssemblyStatus Status { get; set; }
        public string UserName { get; set; } = string.Empty;
        public DateTime ScanTime { get; set; }
        public List<TrackingHistory> History { get; set; }
    }
}
