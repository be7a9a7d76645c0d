namespace WeltaRia
{
    /// <summary>
    /// The base of the PK library's script classes (CSSharedFunctions, the question filters,
    /// pricing, bills of materials...); the program creates one when it runs without PK DLLs.
    /// </summary>
    public class VSAPKLibrary : AVSAPKLibrary
    {
    }
}
