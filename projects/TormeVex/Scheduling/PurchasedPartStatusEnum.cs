namespace TormeVex.Scheduling
{
    public enum PurchasedPartStatusEnum
    {
        Accepted,
        Active,
        Approved,
        BackOrderedCancelledByVendor,
        Back_Ordered,
        Cancel,
        // 285 cancels a purchase order as Canceled and takes one as Cancelled: one state (the later values keep theirs; in
        // this order Mono prints each value under its own name).
        Cancelled = Cancel + 1,
        Canceled = Cancel + 1,
        CanceledCompleted,
        Closed = CanceledCompleted + 2,
        ClosedAutomaticallyReceived,
        Complete,
        CompletedUnderRecieved,
        CreditRequested,
        Entered,
        FINISHED,
        FullyReceived,
        InProgress,
        InitialStatus,
        New,
        NoApprovalNeeded,
        None,
        NotApproved,
        NotPurchased,
        NothingReceived,
        Open,
        Ordered,
        Outstanding,
        PARTIAL,
        Partial,
        PartialFillClosed,
        PartialReceipt,
        PartialReceived,
        PartiallyReceived,
        // 284's purchased part is partially received under both names (its order window sets PartiallyReceived, its
        // PurchaseLib merges ReceivePartial) and 283's receiving scan reads the stored state as PartiallyReceived: one state
        // (the later values keep theirs; in this order Mono prints it as PartiallyReceived).
        ReceivePartial = PartiallyReceived,
        PartiallyReceivedClosed = PartiallyReceived + 1,
        Pending,
        Received = Pending + 2,
        ReceivedClosed,
        Rejected,
        Requested,
        Reviewed,
        STARTED,
        UNRECEIVED,
        Void
    }
}
