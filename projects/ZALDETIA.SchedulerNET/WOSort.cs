namespace ZALDETIA.SchedulerNET.WOSort
{
    /// <summary>Written from its callers (the base schedules module's schedules screen's related schedules release and BaseDataAccess's
    /// SortAssemblySequenceByWorkOrderID): a work order's place in the order the release reports are printed in.</summary>
    public class WOSort
    {
        public int WorkOrderID { get; set; }
        public int SortOrder { get; set; }
    }
}
