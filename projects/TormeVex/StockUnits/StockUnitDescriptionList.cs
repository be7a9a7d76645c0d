using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>A list of stock unit descriptions.</summary>
    public partial class StockUnitDescriptionList : List<StockUnitDescription>
    {
    }
}
