namespace ZALDETIA.View
{
    /// <summary>The column type of a schedule's own fields (its SchedulerFieldType tells dates, numbers and text apart).</summary>
    public class SortByScheduleViewField
    {
    }
}
