/*
 * Runs a two-step shipping search. A modal criteria dialog collects the status, ship date, client
 * and ship zone filters. The data access layer turns those filters into a work order list, and a
 * summary dialog then shows it. Initialize must run before Search, because Search uses the data
 * access and provider objects it stores.
 */
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.SchedulerNET.ReportDataProvider;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.Shipping
{
	public class BaseShippingSearch : IShippingSearch
	{
		private BaseDataAccess m_oDataAccess;
		private IShippingDataProvider m_oDataProvider;
		private WorkOrderList m_alSearchResults;

		public BaseShippingSearch( ) 
		{
		}
        #region IShippingSearch Members

		public void Initialize(BaseDataAccess dataAccess, IShippingDataProvider dataProvider)
		{
			m_oDataAccess = dataAccess;
			m_oDataProvider = dataProvider;
			m_alSearchResults = new WorkOrderList( );
		}

		public void Search( )
		{
			DialogResult	dr;
			FormSearchShippingWO fWO = new FormSearchShippingWO();

			fWO.Initialize(m_oDataAccess);
			dr = fWO.ShowDialog();
			if(dr == DialogResult.OK)
			{
				m_alSearchResults = m_oDataAccess.SearchShippingWO(fWO.Status, fWO.ShipDateSearchType, fWO.ShipDate, fWO.ClientSearchType, fWO.ExceptionalClients, fWO.ShipZoneSearchType, fWO.ExceptionalShipZones);
				fWO.Dispose();
			}
			else
			{
				fWO.Dispose();
				// On cancel or close, the earlier results stay in place and no summary opens.
				return;
			}


			FormWOShippingSummary frmWOShippingSummary = new FormWOShippingSummary();
			frmWOShippingSummary.Initialize(m_alSearchResults, m_oDataAccess, m_oDataProvider);

			frmWOShippingSummary.ShowDialog();
			frmWOShippingSummary.Dispose();
		}
        #endregion
    }
}
