using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class MultiBrandDataAccess
    {
        /// <summary>The brands' data access, the products of the active brands selectable in the order given.</summary>
        public MultiBrandDataAccess(Dictionary<int, IAppDataAccess> dataAccessByBrand, List<int> activeBrands)
            : this(dataAccessByBrand)
        {
            ActiveBrandIDs = activeBrands;
        }

        /// <summary>The brands a user may select products of, in order (null: all of them).</summary>
        public List<int> ActiveBrandIDs { get; }
    }
}
