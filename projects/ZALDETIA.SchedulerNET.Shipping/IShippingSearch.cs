using ZALDETIA.SchedulerNET.ReportDataProvider;

namespace ZALDETIA.SchedulerNET.Shipping
{
    /// <summary>A shipping search (BaseShippingSearch): set up on the scheduler's data access and shipping report data, then run.</summary>
    public interface IShippingSearch
    {
        void Initialize(BaseDataAccess dataAccess, IShippingDataProvider dataProvider);
        void Search();
    }

    /// <summary>The shipping module (BaseShippingModule): set up, then its work order search run.</summary>
    public interface IShippingModule
    {
        void Initialize(BaseDataAccess dataAccess, IShippingDataProvider dataProvider);
        void Run();
        void SearchWorkOrders();
    }
}
