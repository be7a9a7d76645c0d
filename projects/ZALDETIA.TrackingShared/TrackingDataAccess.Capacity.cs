using System.Collections.Generic;
using System.Data;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller, ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's FormChangeStart (the change start dialog's assembly chart).</summary>
    public partial class TrackingDataAccess
    {
        /// <summary>The start date details the assembly chart (CtlWorkOrderAssembliesChart) draws, for each assembly sequence on the
        /// master schedule at the same index (the IDs handed on comma separated, in that order).</summary>
        public virtual DataSet GetAssemblyStartDateDetails(List<int> AssemblySequenceIDs, List<int> MasterScheduleIDs)
        {
            return QuerySet("GetAssemblyStartDateDetails", "@AssemblySequenceIDs", string.Join(",", AssemblySequenceIDs),
                "@MasterScheduleIDs", string.Join(",", MasterScheduleIDs));
        }

        /// <summary>The same details for every assembly of the work orders.</summary>
        public virtual DataSet GetAssemblyStartDateDetailsForMultipleWorkOrders(List<int> WorkOrderIDs)
        {
            return QuerySet("GetAssemblyStartDateDetailsForMultipleWorkOrders", "@WorkOrderIDs", string.Join(",", WorkOrderIDs));
        }
    }
}
