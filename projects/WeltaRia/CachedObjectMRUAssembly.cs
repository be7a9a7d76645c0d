using System.Reflection;

namespace WeltaRia
{
    /// <summary>A cached PK object's use record and the assembly it is created from.</summary>
    public class CachedObjectMRUAssembly : CachedObjectMRU
    {
        public Assembly Assembly { get; set; }

        protected CachedObjectMRUAssembly(Assembly oAssembly, int MRUNumber, int ID, int BrandID)
        {
            Assembly = oAssembly;
            this.MRUNumber = MRUNumber;
            this.ID = ID;
            this.BrandID = BrandID;
        }

        /// <summary>An entry for the object of a use record, whose assembly is still to load.</summary>
        protected CachedObjectMRUAssembly(CachedObjectMRU oMRU)
            : this(null, oMRU.MRUNumber, oMRU.ID, oMRU.BrandID)
        {
            ClassName = oMRU.ClassName;
        }
    }
}
