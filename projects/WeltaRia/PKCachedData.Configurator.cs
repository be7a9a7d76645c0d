/*
 * Reports how large a brand's cache is for one PK DLL kind by reading the matching PKCachedData
 * collection.
 */
using TormeVex;

namespace WeltaRia
{
    public partial class PKCachedData
    {
        /// <summary>How many objects of that kind the brand's cache holds (the single assemblies count one when loaded).</summary>
        public int GetAssemblyCacheCount(PKDLLTypes DLLType)
        {
            switch (DLLType)
            {
                // The four class caches count IDs, so a PK library ID that lists several classes
                // counts once.
                case PKDLLTypes.Window: return WindowCacheClass.Count;
                case PKDLLTypes.GrilleApp: return GrilleAppCacheClass.Count;
                case PKDLLTypes.GrillePattern: return GrillePatternCacheClass.Count;
                case PKDLLTypes.PKLibrary: return PKLibraryCacheClass.Count;
                // These three count assemblies by name, not objects made from them;
                // WrappingCacheClass and ParametricCacheClass are not counted.
                case PKDLLTypes.Wrap: return WrappingCacheAssembly.Count;
                case PKDLLTypes.WindowSet: return WindowsetCacheAssembly.Count;
                case PKDLLTypes.Parametric: return ParametricCacheAssembly.Count;
                case PKDLLTypes.Common: return CommonAssembly == null ? 0 : 1;
                case PKDLLTypes.Library: return LibraryAssembly == null ? 0 : 1;
                case PKDLLTypes.GrilleEngine: return GrilleEngineAssembly == null ? 0 : 1;
                case PKDLLTypes.WindowGroup: return WindowGroupAssembly == null ? 0 : 1;
                // Any kind not listed above gives 0.
                default: return 0;
            }
        }
    }
}
