using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>The use records of one kind of PK object, for all brands.</summary>
    public class CachedObjectMRUList : List<CachedObjectMRU>
    {
        public List<CachedObjectMRU> GetListByBrand(int BrandID)
        {
            return FindAll(oMRU => oMRU.BrandID == BrandID);
        }
    }
}
