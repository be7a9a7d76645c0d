/*
 * Result codes a caller can get back: Success, or a reason for credential, session, network or
 * system failure.
 */
namespace ZALDETIA.AutoloaderLib
{
    public enum AutoloaderReturnCode
    {
        BadUserNameOrPassword,
        NetworkProblems,
        InvalidSessionID,
        BadUserID,
        Success,
        SystemClosed,
        UserLocked,
        SystemError
    }

}
