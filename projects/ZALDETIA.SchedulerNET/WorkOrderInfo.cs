using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// A work order as the scans and the split read it from the scheduler's rows, written from its
    /// callers: the model's work order (whether it is loaded on its
    /// shipment is the model's IsLoaded).
    /// </summary>
    public class WorkOrderInfo : WorkOrder
    {
    }

    /// <summary>The work orders a scan or a split reads.</summary>
    public class WorkOrderInfoList : List<WorkOrderInfo>
    {
    }
}
