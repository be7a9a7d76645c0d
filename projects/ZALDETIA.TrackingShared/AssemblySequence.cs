using System;
using TormeVex.Scheduling;

namespace ZALDETIA.TrackingShared
{
    /// <summary>(No part holds the tracking model.) One built instance of an assembly (an assembly sequence number), with its work order.</summary>
    public class AssemblySequence
    {
        public int AssemblySequenceID { get; set; }
        public int SequenceNumber { get; set; }
        public int WorkOrderID { get; set; }
        public string WorkOrderNumber { get; set; } = string.Empty;
        public Guid LineItemID { get; set; }
        public Assembly Assembly { get; set; }
    }
}
