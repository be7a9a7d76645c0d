using System.Collections.Generic;

namespace TormeVex.PKConformanceRules
{
    public class PKConformanceRuleParameterList : List<PKConformanceRuleParameter>
    {
    }
}
