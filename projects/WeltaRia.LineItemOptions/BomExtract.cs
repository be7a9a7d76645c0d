using System.Collections.Generic;

namespace WeltaRia.LineItemOptions
{
    /// <summary>The BOM assembly IDs saved for one line item.</summary>
    public class BomExtract
    {
        public List<long> AssemblyIDs { get; set; }
    }
}
