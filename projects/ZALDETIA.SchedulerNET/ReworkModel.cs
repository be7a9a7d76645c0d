using System.Collections.Generic;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>A rework code (no given file holds it): its ID, name and description, shown as its name.</summary>
    public class ReworkCode
    {
        public int ID { get; set; }
        public string Name { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>A back-order reason, shown as its text.</summary>
    public class BackOrderReason
    {
        public int BackOrderReasonID { get; set; }
        public string Reason { get; set; } = string.Empty;

        public override string ToString()
        {
            return Reason;
        }
    }

    /// <summary>A part of an assembly sequence that a rework may reuse.</summary>
    public class ReworkPartInfo
    {
        public int PartSequenceID { get; set; }
        public int SequenceNumber { get; set; }
        public string Code { get; set; } = string.Empty;
        public string Description { get; set; } = string.Empty;
        public string PurchaseDescription { get; set; } = string.Empty;
        public bool SpecialOrder { get; set; }
    }

    /// <summary>The part sequences of one assembly instance (assembly sequence).</summary>
    public class ReworkAssemblyParts
    {
        public int AssemblyInstanceID { get; set; }
        public List<int> PartSequenceIDs { get; } = new List<int>();
    }
}
