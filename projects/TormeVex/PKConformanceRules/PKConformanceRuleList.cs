using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    /// <summary>The conformance rules to run, or the results they gave, in order.</summary>
    public partial class PKConformanceRuleList : List<PKConformanceRule>
    {
    }
}
