using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>Nomenclature mapping rules.</summary>
    public class NomenclatureMappingRuleList : System.Collections.Generic.List<NomenclatureMappingRule>
    {
    }
}
