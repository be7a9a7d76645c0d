using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSet
    {
        public int VersionNumber { get; set; }

        public int BrandId { get; set; }

    }
}
