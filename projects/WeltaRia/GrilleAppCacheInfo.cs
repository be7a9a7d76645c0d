using System.Reflection;

namespace WeltaRia
{
    /// <summary>A cached grille application class: its object, if one was made, and its assembly.</summary>
    public class GrilleAppCacheInfo : CachedObjectMRUAssembly
    {
        public AGrilleApp GrilleApp { get; set; }

        public GrilleAppCacheInfo(AGrilleApp oGrilleApp, Assembly oAssembly, int MRUNumber, int ID, int BrandID)
            : base(oAssembly, MRUNumber, ID, BrandID)
        {
            GrilleApp = oGrilleApp;
        }

        public GrilleAppCacheInfo(CachedObjectMRU oMRU)
            : base(oMRU)
        {
        }
    }
}
