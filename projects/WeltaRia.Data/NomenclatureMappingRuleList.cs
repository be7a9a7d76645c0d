using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>Nomenclature mapping rules.</summary>
    public class NomenclatureMappingRuleList : System.Collections.Generic.List<NomenclatureMappingRule>
    {
    }
}
