using System.Collections.Generic;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public static partial class BusinessLogicProductLists
    {
        /// <summary>The product lists of every brand.</summary>
        public static List<ProductListInfo> GetProductLists(MultiBrandDataAccess allDataAccess)
        {
            var lists = new List<ProductListInfo>();
            foreach (IAppDataAccess dataAccess in allDataAccess.All.Values)
            {
                lists.AddRange(dataAccess.GetProductLists());
            }
            return lists;
        }
    }
}
