using System;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its callers (the history list of ZALDETIA.TrackingShared's ScheduleAssemblyControl and ZALDETIA.SchedulerNET's assembly view):
    /// one scan of an assembly sequence on a schedule, as the schedule grid shows the last one.</summary>
    public class TrackingHistory
    {
        public DateTime ScanTime { get; set; }
        public TormeVex.Scheduling.AssemblyStatus Status { get; set; }
        public string UserName { get; set; } = string.Empty;
        public string Location { get; set; } = string.Empty;
    }
}
