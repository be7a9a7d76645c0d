/*
 * One price range with its bounds and its dealer and customer prices; Type says whether it is a
 * material or a labor range.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class InstallationRange
    {
        public InstallationRangeTypes Type { get; set; }
        public decimal MinimumBound { get; set; }
        public decimal MaximumBound { get; set; }
        public decimal DealerPrice { get; set; }
        public decimal CustomerPrice { get; set; }


    }
}
