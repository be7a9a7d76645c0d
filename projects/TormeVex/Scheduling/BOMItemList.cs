using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>A work order's bill-of-materials entries.</summary>
    public class BOMItemList : List<BOMItem>
    {
        /// <summary>A new list holding the same items.</summary>
        public BOMItemList CloneMe()
        {
            BOMItemList clone = new BOMItemList();
            clone.AddRange(this);
            return clone;
        }
    }

    /// <summary>A BOM item's manufacturing BOM quantities.</summary>
    public class MBOMItemList : List<MBOMItem>
    {
    }

    /// <summary>A BOM item's instructions.</summary>
    public class InstructionList : List<Instruction>
    {
    }
}
