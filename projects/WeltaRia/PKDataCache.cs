using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>
    /// The PK cache of every brand (BrandCache, by brand ID; 0 for the unbranded set), with the
    /// windows, grille applications, grille patterns and PK library classes kept across brands,
    /// each list limited to its most recently used entries (a limit of 0: no limit).
    /// </summary>
    public class PKDataCache
    {
        public PKDataCache(PKCacheLogLevels LogLevels)
        {
            this.LogLevels = LogLevels;
            BrandCache = new Dictionary<int, PKCachedData>();
            AllCachedWindows = new List<WindowCacheInfo>();
            AllCachedGrilleApps = new List<GrilleAppCacheInfo>();
            AllCachedGrillePatterns = new List<GrillePatternCacheInfo>();
            AllCachedPKLibraries = new List<PKLibraryCacheInfo>();
        }

        public PKCacheLogLevels LogLevels { get; private set; }
        public Dictionary<int, PKCachedData> BrandCache { get; private set; }

        public int WindowLimit { get; set; }
        public int GrilleAppLimit { get; set; }
        public int GrillePatternLimit { get; set; }
        public int PKLibraryLimit { get; set; }

        /// <summary>The MRU number that an entry used now gets.</summary>
        public int CurrentWindowMRUNumber { get; set; }
        public int CurrentGrilleAppMRUNumber { get; set; }
        public int CurrentGrillePatternMRUNumber { get; set; }
        public int CurrentPKLibraryMRUNumber { get; set; }

        public List<WindowCacheInfo> AllCachedWindows { get; private set; }
        public List<GrilleAppCacheInfo> AllCachedGrilleApps { get; private set; }
        public List<GrillePatternCacheInfo> AllCachedGrillePatterns { get; private set; }
        public List<PKLibraryCacheInfo> AllCachedPKLibraries { get; private set; }

        public void EvictLeastRecentlyUsedWindows()
        {
            foreach (WindowCacheInfo oInfo in Evict(AllCachedWindows, WindowLimit))
            {
                PKCachedData oBrand;
                WindowCacheInfo oCached;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && oBrand.WindowCacheClass.TryGetValue(oInfo.ID, out oCached) && oCached == oInfo)
                {
                    oBrand.WindowCacheClass.Remove(oInfo.ID);
                }
            }
        }

        public void EvictLeastRecentlyUsedGrilleApps()
        {
            foreach (GrilleAppCacheInfo oInfo in Evict(AllCachedGrilleApps, GrilleAppLimit))
            {
                PKCachedData oBrand;
                GrilleAppCacheInfo oCached;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && oBrand.GrilleAppCacheClass.TryGetValue(oInfo.ID, out oCached) && oCached == oInfo)
                {
                    oBrand.GrilleAppCacheClass.Remove(oInfo.ID);
                }
            }
        }

        public void EvictLeastRecentlyUsedGrillePatterns()
        {
            foreach (GrillePatternCacheInfo oInfo in Evict(AllCachedGrillePatterns, GrillePatternLimit))
            {
                PKCachedData oBrand;
                GrillePatternCacheInfo oCached;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && oBrand.GrillePatternCacheClass.TryGetValue(oInfo.ID, out oCached) && oCached == oInfo)
                {
                    oBrand.GrillePatternCacheClass.Remove(oInfo.ID);
                }
            }
        }

        public void EvictLeastRecentlyUsedPKLibraries()
        {
            foreach (PKLibraryCacheInfo oInfo in Evict(AllCachedPKLibraries, PKLibraryLimit))
            {
                PKCachedData oBrand;
                PKLibraryCacheInfoList lstClasses;
                PKLibraryCacheInfo oCached;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && oBrand.PKLibraryCacheClass.TryGetValue(oInfo.ID, out lstClasses)
                    && lstClasses.TryGetValue(oInfo.ClassName, out oCached) && oCached == oInfo)
                {
                    lstClasses.Remove(oInfo.ClassName);
                }
            }
        }

        /// <summary>Gives each brand's cache an entry, still without assembly, for each window kept.</summary>
        public void CreateWindowsForPreLoad()
        {
            foreach (WindowCacheInfo oInfo in AllCachedWindows)
            {
                PKCachedData oBrand;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && !oBrand.WindowCacheClass.ContainsKey(oInfo.ID))
                {
                    oBrand.WindowCacheClass.Add(oInfo.ID, oInfo);
                }
            }
        }

        public void CreateGrilleAppsForPreLoad()
        {
            foreach (GrilleAppCacheInfo oInfo in AllCachedGrilleApps)
            {
                PKCachedData oBrand;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && !oBrand.GrilleAppCacheClass.ContainsKey(oInfo.ID))
                {
                    oBrand.GrilleAppCacheClass.Add(oInfo.ID, oInfo);
                }
            }
        }

        public void CreateGrillePatternsForPreLoad()
        {
            foreach (GrillePatternCacheInfo oInfo in AllCachedGrillePatterns)
            {
                PKCachedData oBrand;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && !oBrand.GrillePatternCacheClass.ContainsKey(oInfo.ID))
                {
                    oBrand.GrillePatternCacheClass.Add(oInfo.ID, oInfo);
                }
            }
        }

        public void CreatePKLibrariesForPreLoad()
        {
            foreach (PKLibraryCacheInfo oInfo in AllCachedPKLibraries)
            {
                PKCachedData oBrand;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand))
                {
                    if (!oBrand.PKLibraryCacheClass.ContainsKey(oInfo.ID))
                    {
                        oBrand.PKLibraryCacheClass.Add(oInfo.ID, new PKLibraryCacheInfoList(null));
                    }
                    if (!oBrand.PKLibraryCacheClass[oInfo.ID].ContainsKey(oInfo.ClassName))
                    {
                        oBrand.PKLibraryCacheClass[oInfo.ID].Add(oInfo.ClassName, oInfo);
                    }
                }
            }
        }

        /// <summary>
        /// Keeps the Limit entries with the highest MRU numbers (the earlier of equal ones) and
        /// returns those taken out. A limit of 0 keeps all.
        /// </summary>
        private static List<T> Evict<T>(List<T> lstAll, int Limit) where T : CachedObjectMRU
        {
            List<T> lstEvicted = new List<T>();
            if (Limit > 0 && lstAll.Count > Limit)
            {
                // OrderByDescending is stable: equal MRU numbers keep their order.
                List<T> lstByRecency = lstAll.OrderByDescending(oEntry => oEntry.MRUNumber).ToList();
                lstEvicted = lstByRecency.GetRange(Limit, lstByRecency.Count - Limit);
                lstAll.RemoveAll(oEntry => lstEvicted.Contains(oEntry));
            }
            return lstEvicted;
        }
    }
}
