using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia.Data
{
    /// <summary>The results of a nomenclature search.</summary>
    public class NomenclatureSearchResultList : List<NomenclatureSearchResult>
    {
    }
}
