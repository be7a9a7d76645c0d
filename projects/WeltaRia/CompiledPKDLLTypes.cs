namespace WeltaRia
{
    /// <summary>How the PK DLLs were compiled; the class factory loads only VB.NET-compiled packages.</summary>
    public enum CompiledPKDLLTypes
    {
        None,
        Debug,
        Release,
        VBNET
    }
}
