using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>A window set of the unit configuration and the line item (grouping) it belongs to.</summary>
    public class WindowSetLineItem
    {
        public Guid LineItemID { get; set; }
        public Guid WindowSetID { get; set; }
    }
}
