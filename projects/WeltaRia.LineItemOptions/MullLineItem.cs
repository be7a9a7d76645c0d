using System;

namespace WeltaRia.LineItemOptions
{
    /// <summary>A mull of the unit configuration and the line item (grouping) it belongs to.</summary>
    public class MullLineItem
    {
        public Guid LineItemID { get; set; }
        public Guid MullID { get; set; }
    }
}
