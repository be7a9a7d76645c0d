using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia
{
    /// <summary>
    /// The PK cache of every brand (BrandCache, by brand ID; 0 for the unbranded set), with the
    /// windows, grille applications, grille patterns and PK library classes kept across brands,
    /// each list limited to its most recently used entries (a limit of 0: no limit).
    /// </summary>
    public partial class PKDataCache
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

        /// <summary>Hits and misses of the cache, by kind of object, as the data access counts them.</summary>
        public int WindowHits { get; set; }
        public int WindowMisses { get; set; }
        public int GrilleAppHits { get; set; }
        public int GrilleAppMisses { get; set; }
        public int GrillePatternHits { get; set; }
        public int GrillePatternMisses { get; set; }

        /// <summary>The kinds of PK object kept out of the cache.</summary>
        public List<TormeVex.PKDLLTypes> PKCacheUsedExclusions { get; set; } = new List<TormeVex.PKDLLTypes>();
        public int CurrentGrilleAppMRUNumber { get; set; }
        public int CurrentGrillePatternMRUNumber { get; set; }
        public int CurrentPKLibraryMRUNumber { get; set; }

        public List<WindowCacheInfo> AllCachedWindows { get; private set; }
        public List<GrilleAppCacheInfo> AllCachedGrilleApps { get; private set; }
        public List<GrillePatternCacheInfo> AllCachedGrillePatterns { get; private set; }
        public List<PKLibraryCacheInfo> AllCachedPKLibraries { get; private set; }

        public void EvictLeastRecentlyUsedWindows()
        {
            EvictFromBrands(AllCachedWindows, WindowLimit, oBrand => oBrand.WindowCacheClass);
        }

        public void EvictLeastRecentlyUsedGrilleApps()
        {
            EvictFromBrands(AllCachedGrilleApps, GrilleAppLimit, oBrand => oBrand.GrilleAppCacheClass);
        }

        public void EvictLeastRecentlyUsedGrillePatterns()
        {
            EvictFromBrands(AllCachedGrillePatterns, GrillePatternLimit, oBrand => oBrand.GrillePatternCacheClass);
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
            PreLoad(AllCachedWindows, oBrand => oBrand.WindowCacheClass);
        }

        public void CreateGrilleAppsForPreLoad()
        {
            PreLoad(AllCachedGrilleApps, oBrand => oBrand.GrilleAppCacheClass);
        }

        public void CreateGrillePatternsForPreLoad()
        {
            PreLoad(AllCachedGrillePatterns, oBrand => oBrand.GrillePatternCacheClass);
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

        /// <summary>Evicts from the list beyond its limit, and takes each evicted entry out of its brand's cache where it is still the one cached.</summary>
        private void EvictFromBrands<T>(List<T> lstAll, int Limit, Func<PKCachedData, Dictionary<int, T>> BrandClasses) where T : CachedObjectMRU
        {
            foreach (T oInfo in Evict(lstAll, Limit))
            {
                PKCachedData oBrand;
                T oCached;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && BrandClasses(oBrand).TryGetValue(oInfo.ID, out oCached) && oCached == oInfo)
                {
                    BrandClasses(oBrand).Remove(oInfo.ID);
                }
            }
        }

        /// <summary>Gives each brand's cache the entries of the list it lacks.</summary>
        private void PreLoad<T>(List<T> lstAll, Func<PKCachedData, Dictionary<int, T>> BrandClasses) where T : CachedObjectMRU
        {
            foreach (T oInfo in lstAll)
            {
                PKCachedData oBrand;
                if (BrandCache.TryGetValue(oInfo.BrandID, out oBrand) && !BrandClasses(oBrand).ContainsKey(oInfo.ID))
                {
                    BrandClasses(oBrand).Add(oInfo.ID, oInfo);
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
