using System;
using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>The hash codes of a stock unit.</summary>
    public class StockUnitHashCodeList : List<StockUnitHashCode>
    {
        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }

        public StockUnitHashCodeList()
        {
        }

        public StockUnitHashCodeList(int Capacity) : base(Capacity)
        {
        }
    }
}
