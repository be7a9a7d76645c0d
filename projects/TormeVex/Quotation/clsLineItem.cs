using System.Collections.Generic;

namespace TormeVex.Quotation
{
    /// <summary>A line item under a line item master, with the sub-lines under it.</summary>
    public class clsLineItem
    {
        public bool Backordered { get; set; }

        public List<clsLineItem> LineItems { get; } = new List<clsLineItem>();
    }
}
