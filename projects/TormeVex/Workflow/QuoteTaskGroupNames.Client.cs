namespace TormeVex
{
    /// <summary>The groups of the workflow tasks by deadline or start day, in the order they are shown.</summary>
    public enum QuoteTaskGroupNames
    {
        Finished,
        Inactive,
        SinceLastWeek,
        SinceYesterday,
        Late,
        DueToday,
        DueThisWeek,
        DueNextWeek,
        DueAfterNextWeek
    }
}
