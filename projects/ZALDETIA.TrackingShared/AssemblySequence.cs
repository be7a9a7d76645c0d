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
        // Where the sequence is and how it is flagged, as 283's and 290's assembly grids show it.
        public string Location { get; set; } = string.Empty;
        public string SubLocation { get; set; } = string.Empty;
        public DateTime StartDate { get; set; }
        public bool Rush { get; set; }
        public bool Rework { get; set; }
        public bool Reject { get; set; }
    }
}
