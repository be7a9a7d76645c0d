using System.Reflection;

namespace WeltaRia
{
    /// <summary>A cached window class: its object, if one was made, and its assembly.</summary>
    public class WindowCacheInfo : CachedObjectMRUAssembly
    {
        public AWindow Window { get; set; }

        public WindowCacheInfo(AWindow oWindow, Assembly oAssembly, int MRUNumber, int ID, int BrandID)
            : base(oAssembly, MRUNumber, ID, BrandID)
        {
            Window = oWindow;
        }

        public WindowCacheInfo(CachedObjectMRU oMRU)
            : base(oMRU)
        {
        }
    }
}
