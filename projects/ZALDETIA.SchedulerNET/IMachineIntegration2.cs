/*
 * Declares an integration that takes work orders plus schedule number and title, returns an int,
 * and passes an output file name by ref.
 */
using TormeVex.Scheduling;
using ZALDETIA.SchedulerNET;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    public interface IMachineIntegration2
    {
        int RunIntegration(WorkOrderList WorkOrders, MachineIntegrationParameters Params, ref string OutputFileName);
    }

    public struct MachineIntegrationParameters
    {
        public string ScheduleNumber;
        public string ScheduleTitle;
    }

    public enum MachineIntegrationResults
    {
        /// <summary>
        /// By default numbering, Failed is 0 and Success is 1.
        /// </summary>
        Failed
        ,Success
    }
}
