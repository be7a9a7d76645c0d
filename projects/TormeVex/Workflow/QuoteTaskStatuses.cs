namespace TormeVex
{
    /// <summary>The state of a workflow task on a quote; the server stores it as its number.</summary>
    public enum QuoteTaskStatuses
    {
        Inactive,
        Active,
        Activated,
        InProgress,
        Completed,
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
