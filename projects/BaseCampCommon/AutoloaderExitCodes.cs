namespace BaseCampCommon
{
    /// <summary>
    /// Outcome of an Autoloader run as written to the history and recent logs. The values up to 5 are the
    /// Autoloader's own exit codes; a manual run (download requested from the client) is the same code + 100.
    /// </summary>
    public enum AutoloaderExitCodes
    {
        CacheUpdatedAndSuccess = 0,
        ErrorOccurred = 1,
        AutoloaderUpdateNeeded = 2,
        CacheUpdatedAndAutoloaderRunning = 3,
        NoUpdatesNeeded = 5,
        AutoloaderHeartbeatStale = 6,
        BaseCampThrottlingDenial = 7,
        CannotConnectToServer = 8,

        ManualRunCacheUpdatedAndSuccess = 100,
        ManualRunErrorOccurred = 101,
        ManualRunAutoloaderUpdateNeeded = 102,
        ManualRunCacheUpdatedAndAutoloaderRunning = 103,
        ManualRunNoUpdatesNeeded = 105,
        ManualRunAutoloaderHeartbeatStale = 106
    }
}
