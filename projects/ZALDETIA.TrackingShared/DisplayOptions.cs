namespace ZALDETIA.TrackingShared
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's tracking display controls and ZALDETIA.TrackingShared's ScheduleAssemblyControl):
    /// the tracking views a search or a drill up or down shows. The upper-case names that ZALDETIA.SchedulerNET's assembly view
    /// climbs with are the same views under the older names (the tracking display switches on the others).
    /// </summary>
    public enum DisplayOptions
    {
        None = 0,
        Main = 1,
        SalesOrder = 2,
        LineItem = 3,
        WorkOrder = 4,
        Assembly = 5,
        AssemblySequence = 6,
        Shipment = 7,
        QUOTE = SalesOrder,
        LINE_ITEM = LineItem,
        WORK_ORDER = WorkOrder,
        ASSEMBLY_SEQUENCE = AssemblySequence
    }
}
