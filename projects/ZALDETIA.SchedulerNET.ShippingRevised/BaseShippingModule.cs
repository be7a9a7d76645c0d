/*
 * Acts as a shipping module that, once handed a data access object and a shipping data provider,
 * creates its own BaseShippingSearch and passes both to it. Initialize must run before
 * SearchWorkOrders, which hands the work to that search object, and Run does nothing.
 */
using ZALDETIA.SchedulerNET.ReportDataProvider;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET.Shipping;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    public class BaseShippingModule : ZALDETIA.SchedulerNET.Shipping.IShippingModule
    {        
        private BaseDataAccess m_oDataAccess;
        private IShippingSearch m_oShippingSearch;
        private ZALDETIA.SchedulerNET.ReportDataProvider.IShippingDataProvider m_oDataProvider;

        public BaseShippingModule()
        {
            
        }

        public void Initialize(BaseDataAccess dataAccess, ZALDETIA.SchedulerNET.ReportDataProvider.IShippingDataProvider dataProvider)
        {
            m_oDataAccess = dataAccess;
            m_oDataProvider = dataProvider;
            m_oShippingSearch = new BaseShippingSearch();
            m_oShippingSearch.Initialize(dataAccess, dataProvider);
        }

        public void Run()
        {
            
        }

        public void SearchWorkOrders()
        {
            // The search field is set only in Initialize, so calling this first throws a
            // NullReferenceException.
            m_oShippingSearch.Search();
        }
    }
}
