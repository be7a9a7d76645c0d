using System;
using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>
    /// A rule's parameters: their values by name for the rules that look a value up, and, to a
    /// foreach, the parameters themselves, as the editor's data access saves them.
    /// </summary>
    public class PKConformanceRuleParameterList : Dictionary<string, decimal>
    {
        private readonly Dictionary<string, PKConformanceRuleParameter> m_oParameters = new Dictionary<string, PKConformanceRuleParameter>();

        public void Add(PKConformanceRuleParameter parameter)
        {
            this[parameter.Name] = parameter.Value;
            m_oParameters[parameter.Name] = parameter;
        }

        /// <summary>Each name's parameter, the one added under it or one made from the name, holding the value set last.</summary>
        public new IEnumerator<PKConformanceRuleParameter> GetEnumerator()
        {
            foreach (KeyValuePair<string, decimal> entry in (Dictionary<string, decimal>)this)
            {
                PKConformanceRuleParameter parameter;
                if (!m_oParameters.TryGetValue(entry.Key, out parameter))
                    parameter = new PKConformanceRuleParameter { Name = entry.Key };
                parameter.Value = entry.Value;
                yield return parameter;
            }
        }
    }
}
