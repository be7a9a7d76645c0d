namespace TormeVex.Quotation
{
    /// <summary>The state of a quote in its life; stored as an int.</summary>
    public enum QuoteStatus
    {
        Nothing,
        RetailSale,
        NotSpecified,
        Revision,
        Cancelled,
        Parked,
        Processing,
        Open,
        Working,
        Accepted,
        Opportunity,
        Engineer,
        eCreated,
        eDeleted,
        Deleted,
        NotSet,
        Closed,
        PendingVerification,
        OrderVerificationComplete,
        CanceledAfterBeingPlacedInAPO,
        ReadyForRelease,
        DELETED,
        TEMPLATE,
        Quote,
        New_quote,
        Unknown,
        Inactive
    }
}
