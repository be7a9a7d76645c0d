namespace TormeVex.Scheduling
{
    /// <summary>Where an assembly is in production; stored as an int (0 when none is recorded).</summary>
    public enum AssemblyStatus
    {
        NotScheduled = 0,
        InProduction = 1,
        Complete = 2,
        ALL = 3,
        // ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules screen: its batched tab.
        Batch = 4,
        // ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's schedules list controls: the pending list's and the overall schedule's list status.
        None = 5,
        ESTIMATE = 6,
    }
}
