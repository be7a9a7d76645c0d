namespace TormeVex.Scheduling
{
    /// <summary>A drop's delivery status as the driver's dispatch reports it (ZALDETIA.SchedulerNET.ShippingRevised's shipment editor shows Completed, and
    /// Closed, Deferred and Voided as skipped); stored as an int, 0 while nothing is reported.</summary>
    public enum CalculatedDeliveryStatus
    {
        None = 0,
        Pending = 1,
        Completed = 2,
        Closed = 3,
        Deferred = 4,
        Voided = 5
    }
}
