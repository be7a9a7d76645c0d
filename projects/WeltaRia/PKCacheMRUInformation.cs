/*
 * Holds four use-record lists, for windows, grille applications, grille patterns and PK libraries,
 * which the constructor creates empty so LoadBinarySerializationFromFile can append to them; the
 * private setters keep each list the same object.
 */
namespace WeltaRia
{
    /// <summary>The use records from which a limited PK cache chooses what to preload.</summary>
    public partial class PKCacheMRUInformation
    {
        public PKCacheMRUInformation()
        {
            WindowMRUInfo = new CachedObjectMRUList();
            GrilleAppMRUInfo = new CachedObjectMRUList();
            GrillePatternMRUInfo = new CachedObjectMRUList();
            PKLibraryMRUInfo = new CachedObjectMRUList();
        }

        public CachedObjectMRUList WindowMRUInfo { get; private set; }
        public CachedObjectMRUList GrilleAppMRUInfo { get; private set; }
        public CachedObjectMRUList GrillePatternMRUInfo { get; private set; }
        public CachedObjectMRUList PKLibraryMRUInfo { get; private set; }
    }
}
