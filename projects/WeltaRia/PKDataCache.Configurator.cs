using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    public partial class PKDataCache
    {
        /// <summary>Takes out the use records whose object the cache build never loaded (no assembly).</summary>
        public void PurgeUnUsedMRURecords()
        {
            AllCachedWindows.RemoveAll(oInfo => oInfo.Assembly == null);
            AllCachedGrilleApps.RemoveAll(oInfo => oInfo.Assembly == null);
            AllCachedGrillePatterns.RemoveAll(oInfo => oInfo.Assembly == null);
            AllCachedPKLibraries.RemoveAll(oInfo => oInfo.Assembly == null);
            foreach (PKCachedData oBrand in BrandCache.Values)
            {
                foreach (int id in oBrand.WindowCacheClass.Where(o => o.Value.Assembly == null).Select(o => o.Key).ToList()) oBrand.WindowCacheClass.Remove(id);
                foreach (int id in oBrand.GrilleAppCacheClass.Where(o => o.Value.Assembly == null).Select(o => o.Key).ToList()) oBrand.GrilleAppCacheClass.Remove(id);
                foreach (int id in oBrand.GrillePatternCacheClass.Where(o => o.Value.Assembly == null).Select(o => o.Key).ToList()) oBrand.GrillePatternCacheClass.Remove(id);
            }
        }

        /// <summary>Each kind's current MRU number follows the highest one its records hold, so an object used from now on is the most recent.</summary>
        public void CalculateMRUNumbers()
        {
            CurrentWindowMRUNumber = NextMRUNumber(AllCachedWindows);
            CurrentGrilleAppMRUNumber = NextMRUNumber(AllCachedGrilleApps);
            CurrentGrillePatternMRUNumber = NextMRUNumber(AllCachedGrillePatterns);
            CurrentPKLibraryMRUNumber = NextMRUNumber(AllCachedPKLibraries);
        }

        /// <summary>Resets the hit and miss counts the data access keeps while the cache is used.</summary>
        public void ClearClassVariables()
        {
            WindowHits = WindowMisses = 0;
            GrilleAppHits = GrilleAppMisses = 0;
            GrillePatternHits = GrillePatternMisses = 0;
        }

        private static int NextMRUNumber<T>(List<T> lstAll) where T : CachedObjectMRU
        {
            return lstAll.Count == 0 ? 0 : lstAll.Max(oInfo => oInfo.MRUNumber) + 1;
        }
    }
}
