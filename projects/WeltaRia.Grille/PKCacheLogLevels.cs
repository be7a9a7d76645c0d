namespace WeltaRia
{
    /// <summary>What the PK cache logs (LogPKCacheUsage, stored as its number).</summary>
    public enum PKCacheLogLevels
    {
        None = 0,
        AssemblyLoading = 1,
        MRULoading = 2,
        PKCacheHit = 4,
        PKCacheMiss = 8,
        ClassesAddedToTheCache = 16,
        Disabled = None,
        IndividualClasses = 32
    }
}
