namespace TormeVex.Scheduling
{
    public enum PurchasedPartStatusEnum
    {
        // ZALDETIA.SchedulerNET saves a purchased part's state as its number and its views read PurchasedParts' and PartSequences' STATUS as
        // 0 (none purchased), 1 (ordered), 2 (received) or 4 (partially received); the other names keep theirs or follow Void.
        Accepted = Void + 1,
        Active,
        Approved,
        BackOrderedCancelledByVendor,
        Back_Ordered,
        Cancel = 5,
        // ZALDETIA.SchedulerNET cancels a purchase order as Canceled and takes one as Cancelled: one state (the later values keep theirs; in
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
        NotPurchased = 0,
        NothingReceived = NotApproved + 2,
        Open,
        Ordered = 1,
        Outstanding = NothingReceived + 3,
        PARTIAL,
        Partial,
        PartialFillClosed,
        PartialReceipt,
        PartialReceived,
        PartiallyReceived = 4,
        // ZALDETIA.SchedulerNET's purchased part is partially received under both names (its order window sets PartiallyReceived, its
        // PurchaseLib merges ReceivePartial) and ZALDETIA.SchedulerNET's receiving scan reads the stored state as PartiallyReceived: one state
        // (in this order Mono prints it as PartiallyReceived).
        ReceivePartial = PartiallyReceived,
        PartiallyReceivedClosed = PartialReceived + 2,
        Pending,
        Received = 2,
        ReceivedClosed = Pending + 3,
        Rejected,
        Requested,
        Reviewed,
        STARTED,
        UNRECEIVED,
        Void
    }
}
