using System.Collections.Generic;

namespace TormeVex.Scheduling
{
    /// <summary>One bill-of-materials entry of a work order: a name ("Glass Type") and its value,
    /// with the manufacturing BOM items it carries.</summary>
    public class BOMItem
    {
        public BOMItem()
        {
            MBOM = new List<MBOMItem>();
        }

        public string BOMName { get; set; } = string.Empty;

        public string BOMValue { get; set; } = string.Empty;

        public List<MBOMItem> MBOM { get; set; }
    }
}
