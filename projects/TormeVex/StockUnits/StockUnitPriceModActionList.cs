using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>The price mod actions of a stock unit price, in ModOrder order.</summary>
    public class StockUnitPriceModActionList : List<StockUnitPriceModAction>
    {
    }
}
