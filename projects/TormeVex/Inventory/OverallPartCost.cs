using System;
using System.Collections.Generic;

namespace TormeVex.Inventory
{
    /// <summary>The costed parts of a bill of materials and their order and current totals.</summary>
    public class OverallPartCost
    {
        public DateTime OrderDate { get; set; }

        public DateTime TodaysDate { get; set; }

        public List<PartCost> Parts { get; } = new List<PartCost>();

        public decimal TotalOrderCost { get; set; }

        public decimal TotalCurrentCost { get; set; }
    }
}
