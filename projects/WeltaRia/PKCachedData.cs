/*
 * Holds one brand's cache as separate collections, filled by PKCacheExtensions and PKDataCache.
 * The four MRU-tracked class caches can hold entries before their object is made, while window
 * set, wrapping and parametric objects are stored bare. Every collection is created with the
 * object, so outside code can change only its contents.
 */
using System.Collections.Generic;
using System.Reflection;

namespace WeltaRia
{
    /// <summary>
    /// One brand's PK cache: windows, grille applications, grille patterns and PK libraries by ID;
    /// wrapping, window set and parametric assemblies by base DLL name; and the single common,
    /// library, grille engine and window group assemblies.
    /// </summary>
    public partial class PKCachedData
    {
        public PKCachedData()
        {
            WindowCacheClass = new Dictionary<int, WindowCacheInfo>();
            GrilleAppCacheClass = new Dictionary<int, GrilleAppCacheInfo>();
            GrillePatternCacheClass = new Dictionary<int, GrillePatternCacheInfo>();
            PKLibraryCacheClass = new Dictionary<int, PKLibraryCacheInfoList>();
            WrappingCacheAssembly = new Dictionary<string, Assembly>();
            WindowsetCacheAssembly = new Dictionary<string, Assembly>();
            ParametricCacheAssembly = new Dictionary<string, Assembly>();
        }

        /// <summary>
        /// Entries here are the same objects as in PKDataCache's cross-brand lists, so eviction
        /// removes one here only while it is still that same object.
        /// </summary>
        public Dictionary<int, WindowCacheInfo> WindowCacheClass { get; private set; }
        /// <summary>
        /// Window sets and wrappings are stored as made objects under their ID, with no MRU record,
        /// so no limit evicts them.
        /// </summary>
        public Dictionary<int, AWindowset> WindowSetCacheClass { get; } = new Dictionary<int, AWindowset>();
        public Dictionary<int, AVSAWrapping> WrappingCacheClass { get; } = new Dictionary<int, AVSAWrapping>();
        public Dictionary<string, AParametric> ParametricCacheClass { get; } = new Dictionary<string, AParametric>();
        public Dictionary<int, GrilleAppCacheInfo> GrilleAppCacheClass { get; private set; }
        public Dictionary<int, GrillePatternCacheInfo> GrillePatternCacheClass { get; private set; }
        public Dictionary<int, PKLibraryCacheInfoList> PKLibraryCacheClass { get; private set; }
        public Dictionary<string, Assembly> WrappingCacheAssembly { get; private set; }
        public Dictionary<string, Assembly> WindowsetCacheAssembly { get; private set; }
        public Dictionary<string, Assembly> ParametricCacheAssembly { get; private set; }
        /// <summary>
        /// These four stay null until loaded; GetAssemblyCacheCount counts each as 0 or 1 from
        /// that.
        /// </summary>
        public Assembly CommonAssembly { get; set; }
        public Assembly LibraryAssembly { get; set; }
        public Assembly GrilleEngineAssembly { get; set; }
        public Assembly WindowGroupAssembly { get; set; }
    }
}
