using System.Collections.Generic;

namespace ZALDETIA.PartsConfigurator.Data
{
    /// <summary>The rows of a part search, across all parts databases.</summary>
    public class PartSearchResults : List<PartSearchResult>
    {
    }
}
