using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>A ship-to customer of the packing slip's report view (Paperwork): its customer info and a view of its orders' items.</summary>
    public class ViewClient : CustomerWorkOrders
    {
        public IView View { get; } = new BaseView();
    }
}
