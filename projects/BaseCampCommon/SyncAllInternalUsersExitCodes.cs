namespace BaseCampCommon
{
    /// <summary>Exit code of the client's "SyncInternalUsers" run.</summary>
    public enum SyncAllInternalUsersExitCodes
    {
        Success = 0,
        ErrorOccurred = 1
    }
}
