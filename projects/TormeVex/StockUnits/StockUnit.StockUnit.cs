using System;

namespace TormeVex.StockUnits
{
    public partial class StockUnit : ICloneable
    {
        /// <summary>A copy of the unit, which the stock unit update compares with the unit after the configurator ran.</summary>
        public object Clone() => MemberwiseClone();
    }
}
