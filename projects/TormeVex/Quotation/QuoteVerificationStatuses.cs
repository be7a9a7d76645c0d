namespace TormeVex.Quotation
{
    /// <summary>How far the verification of an order has gone; stored as an int.</summary>
    public enum QuoteVerificationStatuses
    {
        New,
        VerifiedComplete,


    }
}
