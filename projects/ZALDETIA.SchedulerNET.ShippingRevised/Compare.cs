// Written from its caller (frmShipmentComplete): the equality of the assembly
// sequences read for a shipment, by which the rows the query repeats are dropped.
using System.Collections.Generic;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>Two assembly sequences are the same when they have the same ID.</summary>
    public class Compare : IEqualityComparer<AssemblySequence>
    {
        public bool Equals(AssemblySequence x, AssemblySequence y)
        {
            return x.AssemblySequenceID == y.AssemblySequenceID;
        }

        public int GetHashCode(AssemblySequence obj)
        {
            return obj.AssemblySequenceID.GetHashCode();
        }
    }
}
