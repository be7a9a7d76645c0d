namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>Which level of an order the tracking screen shows; the upper-case names are the assembly view's names for the same levels.</summary>
    public enum DisplayOptions
    {
        None,
        Main,
        SalesOrder,
        LineItem,
        WorkOrder,
        AssemblySequence,
        Assembly,
        Shipment,
        QUOTE = SalesOrder,
        LINE_ITEM = LineItem,
        WORK_ORDER = WorkOrder,
        ASSEMBLY_SEQUENCE = AssemblySequence
    }

    /// <summary>Asks the tracking screen to show another level of the order, by its ID.</summary>
    public delegate void DrillUpDownEvent(DisplayOptions Option, string ID);
}

namespace ZALDETIA.SchedulerNET.Tracking
{
    /// <summary>The state of a line item's update while it runs; other values mean it is done.</summary>
    public enum UpdateStatus
    {
        Starting,
        InProgress
    }
}
