namespace TormeVex
{
    public enum QuoteVerificationPendingActions
    {
    }
}
