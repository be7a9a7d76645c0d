using System.Collections;
using System.Data;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedule and capacity screens (BaseSchedulesModuleRevised).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>The master schedule's release batches still in the release queue, as ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's processing tab lists them.</summary>
        public virtual DataTable GetBatchesProcessing(int ScheduleID)
        {
            return Query("GetBatchesProcessing", "@MasterScheduleID", ScheduleID);
        }

        /// <summary>The master schedule's processed batches, as ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's processed tab lists them.</summary>
        public virtual DataTable GetBatchesProcessed(int ScheduleID)
        {
            return Query("GetBatchesProcessed", "@MasterScheduleID", ScheduleID);
        }

        /// <summary>The errors of the batches (their IDs handed on comma separated, as ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's reprocess does), with ID, ErrorDate, ErrorMsg and ErrorStack.</summary>
        public virtual DataTable GetBatchErrors(ArrayList BatchIDs)
        {
            return Query("GetBatchErrors", "@BatchIDs", string.Join(",", BatchIDs.ToArray()));
        }
    }
}
