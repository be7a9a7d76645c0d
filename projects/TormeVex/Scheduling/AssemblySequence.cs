using System;

namespace TormeVex.Scheduling
{
    /// <summary>One scheduled assembly of a work order (a sequence number in a run), with its
    /// order, line and delivery data.</summary>
    public class AssemblySequence
    {
        public int AssemblySequenceID { get; set; }
        public int SequenceNumber { get; set; }
        public string AssemblyName { get; set; } = string.Empty;
        public string AssemblyDescription { get; set; } = string.Empty;
        public string ExtraData1 { get; set; } = string.Empty;
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; } = string.Empty;
        public string SalesOrderNumber { get; set; } = string.Empty;
        public string ClientName { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public int LineItemMasterNumber { get; set; }
        public int LineItemNumber { get; set; }
        public bool IsLoaded { get; set; }
        public ScheduledStatus DeliveryStatus { get; set; }
        public int SkippedDeliveryBackOrderReasonID { get; set; }
        public string SkippedDeliveryComment { get; set; } = string.Empty;
    
        // What ZALDETIA.SchedulerNET.ShippingRevised's split of a work order into assemblies reads and sets.
        public int AssemblyID { get; set; }
        public int ParentAssemblyID { get; set; }
        public AssemblyStatus Status { get; set; }
        public Guid WorkOrderGroupID { get; set; }
        public int CurrentShipmentID { get; set; }
        public string CurrentShipmentNumber { get; set; } = string.Empty;
        public string CurrentShipmentName { get; set; } = string.Empty;
        /// <summary>Set when the sequence goes to the shipment AddToNewShipmentID.</summary>
        public bool AddToNewShipment { get; set; }
        public int AddToNewShipmentID { get; set; }
        // The back order reason and comment ZALDETIA.SchedulerNET.ShippingRevised's shipment completion gives an assembly left off the shipment.
        public int AssemblyInstanceBackOrderReasonID { get; set; }
        public string AssemblyInstanceBackOrderComment { get; set; } = string.Empty;
        // What tracking shows of a sequence (ZALDETIA.SchedulerNET's tracking window and assembly view, ZALDETIA.TrackingShared's ScheduleAssemblyControl):
        // its order, its assembly, where it is and how it is flagged.
        public Guid QuoteID { get; set; }
        public Assembly Assembly { get; set; }
        public string Location { get; set; } = string.Empty;
        public string SubLocation { get; set; } = string.Empty;
        public DateTime StartDate { get; set; }
        public bool Rush { get; set; }
        public bool Rework { get; set; }
        public bool Reject { get; set; }
}
}
