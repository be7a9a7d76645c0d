using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSet
    {
        public int BrandId { get; set; }

    }
}
