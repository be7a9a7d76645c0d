using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>One bill-of-materials entry of a work order: a name ("Glass Type") and its value,
    /// with the manufacturing BOM items and instructions it carries.</summary>
    public class BOMItem
    {
        public BOMItem()
        {
            MBOM = new MBOMItemList();
            Instructions = new InstructionList();
        }

        public string BOMName { get; set; } = string.Empty;

        public string BOMValue { get; set; } = string.Empty;

        public MBOMItemList MBOM { get; set; }

        /// <summary>The configurator's instructions for the item (name and value).</summary>
        public InstructionList Instructions { get; set; }
    }
}
