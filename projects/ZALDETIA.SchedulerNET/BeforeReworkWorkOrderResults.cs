/*
 * Flags returned by BeforeReworkWorkOrder; the base hook leaves both false.
 */
namespace ZALDETIA.SchedulerNET
{
    public class BeforeReworkWorkOrderResults
    {
        public bool CancelRework { get; set; }
        public bool SkipInfoClear { get; set; }
    }
}
