using System;

namespace TormeVex.Scheduling
{
    /// <summary>
    /// The work orders of one drop loaded together on a shipment, with the quantities planned,
    /// loaded and manufactured. TotalWindowCount, unless set, works it out from the orders as ZALDETIA.SchedulerNET.ShippingRevised's shipment editor
    /// does: a split group's orders' window counts added up, an unsplit line's count (per unit) times its quantity.
    /// </summary>
    public class WorkOrderGroup : BaseSerialization
    {
        public WorkOrderGroup()
        {
            WorkOrders = new WorkOrderList();
        }

        public Guid ID { get; set; }
        public Guid ClientID { get; set; }
        public string Comment { get; set; } = string.Empty;
        public string ContainerCode { get; set; } = string.Empty;
        public CalculatedDeliveryStatus DropStatus { get; set; }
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

        [Serialization(false)]
        public int TotalWindowCount
        {
            set { m_iTotalWindowCount = value; }
            get
            {
                if (m_iTotalWindowCount.HasValue)
                    return m_iTotalWindowCount.Value;
                int total = 0;
                foreach (WorkOrder order in WorkOrders)
                    total = order.SplitFlag ? total + order.WindowCount : order.WindowCount;
                return SplitFlag ? total : total * Convert.ToInt32(Quantity);
            }
        }

        // ZALDETIA.SchedulerNET.ShippingRevised's shipment editor sets the count it works out from the orders (a unit's count times the quantity).
        private int? m_iTotalWindowCount;

        public WorkOrderGroup CloneMe()
        {
            WorkOrderGroup clone = (WorkOrderGroup)MemberwiseClone();
            clone.WorkOrders = WorkOrders.CloneMe();
            return clone;
        }
    
        // What ZALDETIA.SchedulerNET.ShippingRevised's shipment editor (AddEditShipmentControl and the dialogs it opens) reads of a group.
        public int ShipmentID { get; set; }
        public int ShipmentNumber { get; set; }
        public string SalesOrderNumber { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public string LineNumber { get; set; } = string.Empty;
        public ScheduledStatus ManufacturingStatus { get; set; }
        public ConfiguratorTypes ConfiguratorTypes { get; set; }
        public bool SplitFlag { get; set; }
        public int DropNumber { get; set; }
        public DateTime DropTime { get; set; }
        public string ShippingMethod { get; set; } = string.Empty;
        public string ShippingZone2 { get; set; } = string.Empty;
        /// <summary>The drop's estimated arrival, as text (empty when none).</summary>
        public string ShippingETA { get; set; } = string.Empty;
        public string ShippingName { get; set; } = string.Empty;
        public string ShipAddress1 { get; set; } = string.Empty;
        public string ShipAddress2 { get; set; } = string.Empty;
        public string ShipAddress3 { get; set; } = string.Empty;
        public string ShippingCity { get; set; } = string.Empty;
        public string ShippingState { get; set; } = string.Empty;
        /// <summary>The packaging of one unit, when the group's work orders are not loaded.</summary>
        public double PackagingWeight { get; set; }
        public string PackagingName { get; set; } = string.Empty;
        public bool? HasHoldWorkOrders { get; set; }
        /// <summary>-1 when the group has no back order reason.</summary>
        public int BackOrderReasonID { get; set; } = -1;
        public string BackOrderComment { get; set; } = string.Empty;
        /// <summary>The group's place in its shipment's list.</summary>
        public int Ordering { get; set; }
        /// <summary>Set when the group's shipping values changed and it is to be saved.</summary>
        [Serialization(false)]
        public bool StatusUpdate { get; set; }
        /// <summary>Set when the group's shipment is finished planning (ZALDETIA.SchedulerNET.ShippingRevised's RemoveWorkOrders then asks for back order reasons).</summary>
        public bool IsFinishPlanning { get; set; }
}
}
