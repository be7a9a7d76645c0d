using System;

namespace TormeVex
{
    /// <summary>A line item's history snapshot within its line item master's.</summary>
    public class LineItemHistory
    {
        public Guid LineItemID { get; set; }
        public int LineNumber { get; set; }
        public bool Canceled { get; set; }
        public HistoryGroups History { get; } = new HistoryGroups();
    }
}
