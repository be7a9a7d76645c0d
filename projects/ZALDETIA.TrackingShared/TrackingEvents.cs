using System.Collections.Generic;

namespace ZALDETIA.TrackingShared
{
    // Written from their callers (ZALDETIA.SchedulerNET's tracking display controls and ZALDETIA.TrackingShared's ScheduleAssemblyControl):
    // what a tracking view asks of the window that hosts it.

    /// <summary>Show the view with the item of the ID (a GUID for a sales order or line item, else a number).</summary>
    public delegate void DrillUpDownEvent(DisplayOptions display, string SearchID);

    public delegate void MarkWorkOrderRushOrRemoveRush(int workOrderID, bool MarkAsRush);

    public delegate void Rework(string workOrderNumber, int sequenceNumber, int partSequenceNumber);

    public delegate void PrintPaperworkForAssemblies(List<int> alAssemblySequenceIDs, int masterScheduleID);
}

namespace ZALDETIA.TrackingShared
{
    // Written from their caller (ZALDETIA.SchedulerNET's tracking display subscribes to its five views' events).

    /// <summary>Show the view with the item of the two IDs (an assembly and its work order).</summary>
    public delegate void DrillUpDown2Event(DisplayOptions display, string SearchID1, string SearchID2);

    /// <summary>The chosen line items (to unlock, or to show the attributes of).</summary>
    public delegate void LineItemsEvent(List<LineItem> lineItems);

    /// <summary>The chosen work orders (to change the status of).</summary>
    public delegate void WorkOrdersEvent(List<TormeVex.Scheduling.WorkOrder> workOrders);

    /// <summary>The work order (to mark back ordered).</summary>
    public delegate void WorkOrderIDEvent(int workOrderID);

    /// <summary>The work order whose comment is edited.</summary>
    public delegate void WorkOrderCommentEvent(TormeVex.Scheduling.WorkOrder workOrder);

    /// <summary>The container to show.</summary>
    public delegate void ContainerEvent(int containerID);
}
