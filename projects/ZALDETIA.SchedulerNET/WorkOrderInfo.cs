using System;
using TormeVex;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A work order of a shipment as the load-to-shipment scan reads it from the shipment's rows, which no part holds.</summary>
    public class WorkOrderInfo
    {
        public int WorkOrderID { get; set; }
        public Guid LineItemID { get; set; }
        public ConfiguratorTypes ConfiguratorType { get; set; }
        public bool IsLoaded { get; set; }
    }
}
