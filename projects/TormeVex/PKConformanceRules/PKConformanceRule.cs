using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>A conformance rule's definition: its numeric parameters by name.</summary>
    public partial class PKConformanceRule
    {
        public PKConformanceRuleParameterList Parameters { get; set; } = new PKConformanceRuleParameterList();
    }
}
