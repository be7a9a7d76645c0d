namespace WeltaRia
{
    /// <summary>
    /// The base of every PK library class in a PK library DLL; the class factory caches the classes
    /// that derive from it directly.
    /// </summary>
    public abstract class AVSAPKLibrary
    {
        /// <summary>The PK library object whose data access and settings the class reads.</summary>
        public AVSALibrary LibraryObject { get; set; }
    }
}
