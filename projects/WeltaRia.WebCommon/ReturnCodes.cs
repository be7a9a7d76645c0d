namespace WeltaRia.WebCommon
{
    /// <summary>
    /// Outcome of a call to the web services. The names are those of the services' generated
    /// proxies (AutoloaderLib's sAutoloader.ReturnCodes); a key exchange that succeeds answers Success,
    /// which its callers also name KeyExchangeSuccess.
    /// </summary>
    public enum ReturnCodes
    {
        BadUserNameOrPassword,
        NetworkProblems,
        InvalidSessionID,
        BadUserID,
        Success,
        SystemClosed,
        UserLocked,
        SystemError,
        QuoteExpired,
        QuoteInvalid,
        ServerError,
        DataConcurrencyError,
        DBNull,
        AccessServerDatabaseError,
        InvalidDirectory,
        InvalidFile,
        QuoteLocked,
        UserNotFound,
        Canceled,
        SupportIssue,
        ReturnCodesComplete,
        DataFailure,
        NoRecordsFound,
        ConcurrencyViolation,
        ItemNotFound,
        Success_QueryFound,
        Unknown,
        Exception,
        InvalidSession,
        QuoteNotFound,
        QuoteAlreadyLocked,
        ServerCouldNotProccessRequest,
        KeyExchangeSuccess = Success,
        SUCCESSFUL = Success,
        Succeeded = Success,
        // BrataTec's service order form's name of a successful hash code check.
        Satisfactory = Success,
    }
}
