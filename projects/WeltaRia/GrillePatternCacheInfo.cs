using System.Reflection;

namespace WeltaRia
{
    /// <summary>A cached grille pattern class: its object, if one was made, and its assembly.</summary>
    public class GrillePatternCacheInfo : CachedObjectMRUAssembly
    {
        public AGrillePattern GrillePattern { get; set; }

        public GrillePatternCacheInfo(AGrillePattern oGrillePattern, Assembly oAssembly, int MRUNumber, int ID, int BrandID)
            : base(oAssembly, MRUNumber, ID, BrandID)
        {
            GrillePattern = oGrillePattern;
        }

        public GrillePatternCacheInfo(CachedObjectMRU oMRU)
            : base(oMRU)
        {
        }
    }
}
