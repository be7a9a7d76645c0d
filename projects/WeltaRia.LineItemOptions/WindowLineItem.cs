using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>A window of the unit configuration and the line item (grouping) it belongs to.</summary>
    public class WindowLineItem
    {
        public Guid LineItemID { get; set; }
        public Guid WindowID { get; set; }
    }
}
