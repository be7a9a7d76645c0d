namespace TormeVex
{
    /// <summary>The state of a workflow task on a quote; the server stores it as its number.</summary>
    public enum QuoteTaskStatuses
    {
        Inactive,
        Active,
        // TorraTo's workflow tab names the state the engine sets and the task queries list as Active.
        Activated = Active,
        InProgress = Active,
        Completed = 4,
        Incomplete,
        Overdue,
        Skipped,
        Declined,
        Dismissed,
        Deactivated,
        ReOpened,
        WaitingOnMoldSchedule,
        DNP,
        IP,
        NA
    }
}
