using TormeVex.Scheduling;

namespace ZALDETIA.View
{
    /// <summary>The work order manufacturing statuses the view queries name, as ScheduledStatus numbers them.</summary>
    public enum ManufacturingStatus
    {
        Completed = ScheduledStatus.ProductionComplete,
        Shipped = ScheduledStatus.Shipped,
        MasterShipped = ScheduledStatus.CompleteShipped
    }
}
