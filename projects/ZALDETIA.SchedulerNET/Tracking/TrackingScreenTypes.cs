namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Written from its caller (280's ComponentsListViewControl opens the tracking window on
    /// an order's quote number); in no part. The tracking search's options as the tracking window's
    /// SelectTrackingDisplay takes them (012's schedules open it with 1, a work order number).</summary>
    public enum TrackingScreenTypes
    {
        ViewByOrder = 0
    }
}
