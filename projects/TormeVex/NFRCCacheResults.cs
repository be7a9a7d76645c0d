namespace TormeVex
{
    /// <summary>The outcome of looking up a unit's NFRC ratings in the cache.</summary>
    public enum NFRCCacheResults
    {
        Ambiguous,
        NotFound,
        Correlated,
        NotSupported
    }
}
