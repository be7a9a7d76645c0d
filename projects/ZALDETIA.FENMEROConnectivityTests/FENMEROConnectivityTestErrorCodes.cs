namespace ZALDETIA.FENMEROConnectivityTests
{
    /// <summary>
    /// The code each connectivity test reports. Failures run from 9000 to 9999, the range that is
    /// logged and handed to the metrics callback; each names a sheet of the resolutions file.
    /// </summary>
    public enum FENMEROConnectivityTestErrorCodes
    {
        NoErrors = 0,
        DNSLookupFailed = 9001,
        UnableToContactWebService = 9002,
        ValidUsernameFailure = 9003,
        ConnectToRemoteDatabase = 9004,
        AutoLoadNotUpdated = 9005,
        ProcessRunning = 9006,
        UnableToLocateAliveProcesses = 9007,
    }
}
