using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>
    /// The PK cache's lookups and additions by brand as the data access makes them: an object is
    /// cached with its assembly and most-recently-used number, under its ID (and class name, for
    /// PK libraries), in its brand's PKCachedData, which is made on first use.
    /// </summary>
    public static class PKCacheExtensions
    {
        public static bool ContainsClass(this Dictionary<int, GrilleAppCacheInfo> cache, int id)
        {
            GrilleAppCacheInfo info;
            return cache.TryGetValue(id, out info) && info.GrilleApp != null;
        }

        public static bool ContainsClass(this Dictionary<int, GrillePatternCacheInfo> cache, int id)
        {
            GrillePatternCacheInfo info;
            return cache.TryGetValue(id, out info) && info.GrillePattern != null;
        }

        public static bool ContainsClass(this Dictionary<int, WindowCacheInfo> cache, int id)
        {
            WindowCacheInfo info;
            return cache.TryGetValue(id, out info) && info.Window != null;
        }

        /// <summary>Whether the ID and class name are listed (the class factory lists a PK library's classes before the data access makes them).</summary>
        public static bool ContainsKeyPair(this Dictionary<int, PKLibraryCacheInfoList> cache, int id, string className)
        {
            PKLibraryCacheInfoList list;
            return cache.TryGetValue(id, out list) && list.ContainsKey(className);
        }

        public static void AddWindowClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, int mruNumber, AWindow window)
        {
            Fill(Brand(brandCache, brandID).WindowCacheClass, id, mruNumber, window, () => new WindowCacheInfo(window, window.GetType().Assembly, mruNumber, id, brandID)).Window = window;
        }

        public static void AddGrilleAppClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, int mruNumber, AGrilleApp grilleApp)
        {
            Fill(Brand(brandCache, brandID).GrilleAppCacheClass, id, mruNumber, grilleApp, () => new GrilleAppCacheInfo(grilleApp, grilleApp.GetType().Assembly, mruNumber, id, brandID)).GrilleApp = grilleApp;
        }

        public static void AddGrillePatternClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, int mruNumber, AGrillePattern grillePattern)
        {
            Fill(Brand(brandCache, brandID).GrillePatternCacheClass, id, mruNumber, grillePattern, () => new GrillePatternCacheInfo(grillePattern, grillePattern.GetType().Assembly, mruNumber, id, brandID)).GrillePattern = grillePattern;
        }

        public static void AddPKLibraryClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, string className, int mruNumber, AVSAPKLibrary library)
        {
            PKCachedData data = Brand(brandCache, brandID);
            PKLibraryCacheInfoList list;
            if (!data.PKLibraryCacheClass.TryGetValue(id, out list))
            {
                list = new PKLibraryCacheInfoList(library.GetType().Assembly);
                data.PKLibraryCacheClass[id] = list;
            }
            // A listed class is filled in place: replacing the entry would change the list the data access's cache pass walks; it keeps its MRU number when handed -1, as Fill does.
            PKLibraryCacheInfo info;
            if (list.TryGetValue(className, out info))
            {
                info.PKLibrary = library;
                info.Assembly = library.GetType().Assembly;
                if (mruNumber != -1)
                    info.MRUNumber = mruNumber;
            }
            else
                list[className] = new PKLibraryCacheInfo(library, library.GetType().Assembly, mruNumber, id, className, brandID);
        }

        public static void AddWindowsetClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, AWindowset windowset)
        {
            Brand(brandCache, brandID).WindowSetCacheClass[id] = windowset;
        }

        public static void AddWrappingClass(this Dictionary<int, PKCachedData> brandCache, int brandID, int id, AVSAWrapping wrapping)
        {
            Brand(brandCache, brandID).WrappingCacheClass[id] = wrapping;
        }

        /// <summary>
        /// The entry of the ID: one listed already (the class factory's, from the use records the harness
        /// saves) is filled in place and keeps its MRU number when handed -1, as the data access's cache
        /// pass hands it, so the records stay the entries a hit stamps and an eviction removes; else a new one.
        /// </summary>
        private static T Fill<T>(Dictionary<int, T> classes, int id, int mruNumber, object cached, System.Func<T> create) where T : CachedObjectMRUAssembly
        {
            T info;
            if (!classes.TryGetValue(id, out info))
                return classes[id] = create();
            info.Assembly = cached.GetType().Assembly;
            if (mruNumber != -1)
                info.MRUNumber = mruNumber;
            return info;
        }

        private static PKCachedData Brand(Dictionary<int, PKCachedData> brandCache, int brandID)
        {
            PKCachedData data;
            if (!brandCache.TryGetValue(brandID, out data))
            {
                data = new PKCachedData();
                brandCache[brandID] = data;
            }
            return data;
        }
    }
}
