using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>Nomenclature versions.</summary>
    public class NomenclatureVersionList : System.Collections.Generic.List<NomenclatureVersion>
    {
    }
}
