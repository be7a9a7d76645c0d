/*
 * Pending verification action; NoAction, the only value, is 0 and the default.
 */
namespace TormeVex
{
    public enum QuoteVerificationPendingActions
    {
        NoAction,

    }
}
