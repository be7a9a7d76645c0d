namespace ZALDETIA.IDataAccess
{
    /// <summary>Why a quote can or cannot be changed by the user, as the server tells it.</summary>
    public enum LockReason
    {
        NotLocked,
        /// <summary>The user keeps quotes only locally, so the server holds no lock for it.</summary>
        ExternalUserAlwaysSaveQuotesLocalOnly,
        Archived,
        Unknown,
        CheckedOut,
        Personal,
        NoAccess,
        ServerProcessing,
        ForMe,
        Locked,
        Available,
        ForOrderProcess,
        Verified = Locked,
        BeingProcessed = ServerProcessing,
    }
}
