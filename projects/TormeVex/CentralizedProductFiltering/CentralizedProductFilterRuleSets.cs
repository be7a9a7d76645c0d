using System;
using System.Collections.Generic;
namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSets
    {
        public List<TormeVex.CentralizedProductFiltering.CentralizedProductFilterRuleSet> Values { get; set; }

    }
}
