using System;
using System.Collections.Generic;

namespace TormeVex.StockUnits
{
    /// <summary>The hash codes of a stock unit.</summary>
    public partial class StockUnitHashCodeList : List<StockUnitHashCode>
    {
        /// <summary>The hash code made by that method; null when there is none.</summary>
        public StockUnitHashCode FindByHashingMethod(StockUnitHashMethods method)
        {
            return Find(hashCode => hashCode.HashMethod == method);
        }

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
