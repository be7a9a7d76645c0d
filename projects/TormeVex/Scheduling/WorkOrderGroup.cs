using System;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// The work orders of one drop loaded together on a shipment, with the quantities planned,
    /// loaded and manufactured. TotalWindowCount adds up the orders' window counts.
    /// </summary>
    public class WorkOrderGroup : BaseSerialization
    {
        public WorkOrderGroup()
        {
            WorkOrders = new WorkOrderList();
        }

        public int ID { get; set; }
        public Guid ClientID { get; set; }
        public string Comment { get; set; } = string.Empty;
        public string ContainerCode { get; set; } = string.Empty;
        public ScheduledStatus DropStatus { get; set; }
        public double Quantity { get; set; }
        public double QuantityLoaded { get; set; }
        public double QuantityManufactured { get; set; }
        public double ShippedQuantity { get; set; }
        public string WorkOrderGroupNumber { get; set; } = string.Empty;
        public bool ManifestPrinted { get; set; }
        public bool PackingSlipPrinted { get; set; }
        public int SkippedDeliveryBackOrderReasonID { get; set; }
        public string SkippedDeliveryComment { get; set; } = string.Empty;

        [Serialization(false)]
        public WorkOrderList WorkOrders { get; set; }

        public int TotalWindowCount
        {
            get
            {
                int total = 0;
                foreach (WorkOrder order in WorkOrders)
                    total += order.WindowCount;
                return total;
            }
        }

        public WorkOrderGroup CloneMe()
        {
            WorkOrderGroup clone = (WorkOrderGroup)MemberwiseClone();
            clone.WorkOrders = WorkOrders.CloneMe();
            return clone;
        }
    }
}
