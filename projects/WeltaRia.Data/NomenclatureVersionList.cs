using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>Nomenclature versions.</summary>
    public class NomenclatureVersionList : System.Collections.Generic.List<NomenclatureVersion>
    {
    }
}
