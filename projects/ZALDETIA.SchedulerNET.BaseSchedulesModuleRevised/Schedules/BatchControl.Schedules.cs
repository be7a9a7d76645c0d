// Written from its caller, 012's schedules screen (MainSchedulesControl, which subscribes it); in no part: 108's
// BatchControl, built, has no run machines event; 012's older copy declares it and raises it nowhere either.
namespace ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised
{
    public partial class BatchControl
    {
        public event RunMachinesEventHandler RunMachinesEvent;
    }
}
