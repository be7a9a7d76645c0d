namespace WeltaRia
{
    /// <summary>
    /// The base of every PK library class in a PK library DLL; the class factory caches the classes
    /// that derive from it directly.
    /// </summary>
    public abstract class AVSAPKLibrary
    {
    }
}
