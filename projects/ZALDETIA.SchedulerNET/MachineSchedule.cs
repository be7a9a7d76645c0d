using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (AddSchedule and ScheduleMachinesControl, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's release); in no
    /// part: a machine as a master schedule outputs to it, with the view its file is written from.
    /// </summary>
    public class MachineSchedule : Machine
    {
        public int ViewID { get; set; }
        public string ViewName { get; set; } = string.Empty;
    }
}
