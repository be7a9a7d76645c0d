using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>The prices of a stock unit.</summary>
    public class StockUnitPriceList : List<StockUnitPrice>
    {
        /// <summary>The price with this ID, or null.</summary>
        public StockUnitPrice FindByID(int ID)
        {
            return Find(oPrice => oPrice.ID == ID);
        }
    }
}
