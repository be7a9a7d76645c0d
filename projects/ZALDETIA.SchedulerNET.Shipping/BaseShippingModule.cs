/*
 * Shipping module that, on Initialize, keeps the data access and data provider and creates a
 * BaseShippingSearch initialized with the same pair; SearchWorkOrders passes straight to that
 * search, so Initialize must run first.
 */
using System.Windows;
using System.Data.SqlTypes;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.SchedulerNET.ReportDataProvider;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class BaseShippingModule : IShippingModule
	{
		private BaseDataAccess m_oDataAccess;
		private IShippingSearch m_oShippingSearch;
		private IShippingDataProvider m_oDataProvider;

		public BaseShippingModule()
		{

		}

		public void Initialize(BaseDataAccess dataAccess, IShippingDataProvider dataProvider)
		{
			m_oDataAccess = dataAccess;
			m_oDataProvider = dataProvider;

			// A new search object is created on each Initialize call.
			m_oShippingSearch = new BaseShippingSearch();
			m_oShippingSearch.Initialize(dataAccess, dataProvider);
		}

		public void Run()
		{
		}

		public void SearchWorkOrders()
		{
			m_oShippingSearch.Search();
		}
	}
}
