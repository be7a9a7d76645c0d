using System;
using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    public class PKConformanceRuleParameterList : Dictionary<string, decimal>
    {
        /// <summary>A rule's parameters by name: a parameter added twice keeps its last value.</summary>
        public void Add(PKConformanceRuleParameter parameter)
        {
            this[parameter.Name] = parameter.Value;
        }

    }
}
