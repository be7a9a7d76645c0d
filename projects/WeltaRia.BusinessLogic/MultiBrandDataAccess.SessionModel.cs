using System.Linq;
using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class MultiBrandDataAccess
    {
        /// <summary>Over one brand's data access, under its brand ID.</summary>
        public MultiBrandDataAccess(IAppDataAccess dataAccess)
            : this(new Dictionary<int, IAppDataAccess> { { dataAccess.CurrentBrandID, dataAccess } })
        {
        }

        /// <summary>The brands whose products a user may select: each brand's data access.</summary>
        public IEnumerable<IAppDataAccess> ProductSelectionBrands
        {
            get { return ActiveBrandIDs == null ? All.Values : ActiveBrandIDs.Where(All.ContainsKey).Select(id => All[id]); }
        }
    }
}
