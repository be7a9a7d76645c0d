namespace TormeVex.Scheduling
{
    /// <summary>The manufacturing status of a line item, work order or component; the server stores
    /// it as its number. Open orders are not yet scheduled; Scheduled through Packaged follow an
    /// order through production; Shipped, Invoiced and Closed come after.</summary>
    public enum ScheduledStatus
    {
        Open = 0,
        Scheduled,
        InProduction,
        CutAndGlued,
        Packaged,
        ProductionComplete,
        CompleteReady,
        CompleteShipped,
        Shipped,
        WorkOrderShipped,
        Invoiced,
        WorkOrderInvoiced,
        Closed,
        Hold,
        Canceled,
        Deleted,
        Adjusted,
        NotScheduled,
        Active,
        InActive,
        InProgress,
        Paused,
        Complete,
        None,
        UnScheduled,
        Released,
        Arrived,
        // ZALDETIA.SchedulerNET.ShippingRevised's shipment editor: a work order frozen or reserved on a shipment, or complete there, and one planned on none.
        COFreeze,
        COReserved,
        COWorkOrderComplete,
        NotPlanned,
        // ZALDETIA.SchedulerNET's shipping schedule names these four so.
        NotStarted = Open,
        OnHold = Hold,
        InProcess = InProgress,
        Finished = Complete,
        // ZALDETIA.SchedulerNET.ShippingRevised's move of work orders names Canceled so.
        Cancelled = Canceled
    }
}
