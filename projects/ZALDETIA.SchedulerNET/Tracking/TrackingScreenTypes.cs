namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written from its caller (ComponentsListViewControl opens the tracking window on
    /// an order's quote number). The tracking search's options as the tracking window's
    /// SelectTrackingDisplay takes them (the base schedules module's schedules open it with 1, a work order number).</summary>
    public enum TrackingScreenTypes
    {
        ViewByOrder = 0
    }
}
