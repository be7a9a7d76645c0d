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
        // ZALDETIA.RemoteDataAccessSQL deletes a quote as eDeleted and leaves deleted quotes out as Deleted and DELETED: one state (the later values keep
        // theirs; in this order Mono prints each value under its first name).
        Deleted = eDeleted,
        DELETED = eDeleted,
        NotSet = eDeleted + 2,
        Closed,
        PendingVerification,
        OrderVerificationComplete,
        CanceledAfterBeingPlacedInAPO,
        ReadyForRelease,
        TEMPLATE = ReadyForRelease + 2,
        Quote,
        New_quote,
        Unknown,
        Inactive,
        Planning,
        Rush,
        CreatedAsPO,
        POSent,
        WorkingWithEngineering,
        Work = Working,
        Ordered = WorkingWithEngineering + 1,
        Saved,
        FilteredOut,
        OrderChangeRequested,
        PendingClientOrder,
        New,
        Dissected,
        Submitted,
        // ZALDETIA.SchedulerNET's internal requisition quote is saved so until its lines are in.
        Suspended = 40,
    }
}
