namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>013's move dialog (MoveWorkOrders) names the scheduler's back order reason control (082) under this namespace.</summary>
    public class BackOrderReasonControl : ZALDETIA.SchedulerNET.BackOrderReasonControl
    {
    }
}
