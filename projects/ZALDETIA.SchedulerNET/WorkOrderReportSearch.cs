/*
 * Declares the work order report search class, which has no members or state.
 */
namespace ZALDETIA.SchedulerNET
{
    public class WorkOrderReportSearch
    {
    }
}
