using System.Collections.Generic;

namespace WeltaRia.Data
{
    /// <summary>The results of a nomenclature search.</summary>
    public class NomenclatureSearchResultList : List<NomenclatureSearchResult>
    {
    }
}
