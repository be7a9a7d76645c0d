using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The configurator's data access of each active brand, by brand ID.</summary>
    public partial class MultiBrandDataAccess
    {
        public MultiBrandDataAccess(Dictionary<int, IAppDataAccess> dataAccessByBrand)
        {
            All = dataAccessByBrand;
        }

        public Dictionary<int, IAppDataAccess> All { get; }
    }
}
