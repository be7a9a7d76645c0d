namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its callers (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's capacity screen lists the labor pools and searches by one).</summary>
    public class LaborPool
    {
        public int LaborPoolID { get; set; }
        public string Name { get; set; }
    }

    /// <summary>Written from its callers (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's FormChangeStart, configured as 1, 2, 3 in SchedulerChangeStartDateOptions).</summary>
    public enum SchedulerChangeStartDateOption
    {
        CurrentSchedule = 1,
        CurrentWithChildren = 2,
        AllWOSchedules = 3,
    }

    /// <summary>Written from its caller (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's capacity screen reads an item's load date by this type).</summary>
    public enum WorkOrderLoadType
    {
        Predicted = 0,
        Assembly = 1,
    }
}
