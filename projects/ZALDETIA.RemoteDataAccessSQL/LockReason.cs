namespace ZALDETIA.IDataAccess
{
    /// <summary>
    /// Why a quote can or cannot be changed by the user, as the server tells it. The older names
    /// that ZALDETIA.Reporting and RemoteDataAccessSQL's project save test stand for the values the server's lock checks give:
    /// NotLocked and Unknown (no holder) for Available, CheckedOut for ForMe.
    /// </summary>
    public enum LockReason
    {
        NotLocked,
        /// <summary>The user keeps quotes only locally, so the server holds no lock for it.</summary>
        ExternalUserAlwaysSaveQuotesLocalOnly,
        Archived,
        Personal,
        NoAccess,
        ServerProcessing,
        ForMe,
        Locked,
        ForOrderProcess,
        Verified = Locked,
        BeingProcessed = ServerProcessing,
        Available = NotLocked,
        Unknown = NotLocked,
        CheckedOut = ForMe,
    }
}
