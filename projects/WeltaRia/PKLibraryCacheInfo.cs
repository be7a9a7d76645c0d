using System.Reflection;

namespace WeltaRia
{
    /// <summary>A cached PK library class: its object, if one was made, and its assembly.</summary>
    public class PKLibraryCacheInfo : CachedObjectMRUAssembly
    {
        public AVSAPKLibrary PKLibrary { get; set; }

        public PKLibraryCacheInfo(AVSAPKLibrary oPKLibrary, Assembly oAssembly, int MRUNumber, int ID, string ClassName, int BrandID)
            : base(oAssembly, MRUNumber, ID, BrandID)
        {
            PKLibrary = oPKLibrary;
            this.ClassName = ClassName;
        }

        public PKLibraryCacheInfo(CachedObjectMRU oMRU)
            : base(oMRU)
        {
        }
    }
}
