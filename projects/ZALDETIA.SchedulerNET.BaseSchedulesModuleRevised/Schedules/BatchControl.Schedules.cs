// Written from its caller, the schedules screen (MainSchedulesControl, which subscribes it): the
// BatchControl built has no run machines event; its older copy declares it and raises it nowhere either.
namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    public partial class BatchControl
    {
        public event RunMachinesEventHandler RunMachinesEvent;
    }
}
