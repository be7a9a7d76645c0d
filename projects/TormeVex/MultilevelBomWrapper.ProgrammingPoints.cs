using System.Collections.Generic;

namespace TormeVex
{
    /// <summary>One line item's multi-level bill: the assemblies common to its windows and each window's own, in window order.</summary>
    public class MultilevelBomWrapper
    {
        /// <summary>The line item's ID as text (the LineItemBOM element's Value).</summary>
        public string LineItemID { get; set; }

        public MultilevelBomList CommonAssemblies { get; set; } = new MultilevelBomList();

        public List<MultilevelBomList> WindowAssemblies { get; set; } = new List<MultilevelBomList>();
    }
}
