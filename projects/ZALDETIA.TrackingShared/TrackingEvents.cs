using System.Collections.Generic;

namespace ZALDETIA.TrackingShared
{
    // Written from their callers (283's tracking display controls and 290's ScheduleAssemblyControl; in no part):
    // what a tracking view asks of the window that hosts it.

    /// <summary>Show the view with the item of the ID (a GUID for a sales order or line item, else a number).</summary>
    public delegate void DrillUpDownEvent(DisplayOptions display, string SearchID);

    public delegate void MarkWorkOrderRushOrRemoveRush(int workOrderID, bool MarkAsRush);

    public delegate void Rework(string workOrderNumber, int sequenceNumber, int partSequenceNumber);

    public delegate void PrintPaperworkForAssemblies(List<int> alAssemblySequenceIDs, int masterScheduleID);
}
