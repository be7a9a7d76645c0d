using System;
using System.Collections.Generic;

namespace TormeVex.Inventory
{
    /// <summary>The assemblies of one window's bill, flattened in depth-first order.</summary>
    public class MultiLevelBOMFlat
    {
        public MultiLevelBOMFlat(Guid WindowID)
        {
            this.WindowID = WindowID;
        }

        public Guid WindowID { get; private set; }

        public List<MultilevelBomWithCost> MultilevelBoms { get; } = new List<MultilevelBomWithCost>();
    }
}
