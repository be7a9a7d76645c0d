// Import methods for .Net
using System.IO;
using System.Collections;
using System.Xml;

// Import project libraries
using ZALDETIA.SchedulerNET;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ReportDataProvider
{
	/// <summary>
	/// This class allows the program to generate XML for different reports in the scheduler
	/// </summary>
	public class BaseShippingDataProvider : IShippingDataProvider
	{
		#region Private Member Variables
		private SchedulerConfiguration m_oConfig;
		private BaseDataAccess m_oDataAccess;
		#endregion

		#region Constructors/Destructors
		public BaseShippingDataProvider()
		{
			
		}
		#endregion
		
		#region IShippingDataProvider Members

		// Because we can only initialize the dataprovider after we know the type of database we're connecting to,
		// this must be wrapped in a method.  This function is run in the startup of the controller class.  Also, we might
		// as well take the configuration here as a parameter.  
		//		Any upcasting from BaseDataAccess and SchedulerConfiguration should be performed in the 
		//		schedulercontroller class and then passed in as a param
		public virtual void Initialize( BaseDataAccess dataAccess, SchedulerConfiguration ConfigurationObject )
		{
			// Set the dataaccess object
			m_oDataAccess = dataAccess;
			// Set the configurationobject
			m_oConfig = ConfigurationObject;
		}


		/// <summary>
		/// Writes one Order element per work order, in list order, under PackingSlipReport/Orders.
		/// Every order is included, whether or not it has shipped. The file at Path is created or
		/// overwritten.
		/// </summary>
		public virtual void GeneratePackingListReportXml( string Path, 
						ref WorkOrderList temporders )
		{
			XmlTextWriter writer = null;
			// A null encoding makes XmlTextWriter write UTF-8 with no encoding attribute in the
			// declaration. The writer is closed in a finally block, so the file handle is released
			// even if an exception is thrown.
			writer = new XmlTextWriter( Path, null );
			try
			{
			// Use indenting for readability.
			writer.Formatting = Formatting.Indented;
			// Write the root element.
			writer.WriteStartElement( "PackingSlipReport" );
			// Write the root element.
			writer.WriteStartElement( "Orders" );

			for( int i = 0; i < temporders.Count; i++ ) 
			{
				WorkOrder room = temporders[i];
				// Start the room element
				writer.WriteStartElement( "Order" );

				writer.WriteStartElement( "Name" );
				writer.WriteString( room.ShippingName );
				writer.WriteEndElement();

				writer.WriteStartElement( "IntegrationID" );
				writer.WriteString( room.ShippingIntegrationID );
				writer.WriteEndElement();

				writer.WriteStartElement( "ShippingAddress1" );
				writer.WriteString( room.ShippingAddress1 );
				writer.WriteEndElement();

				writer.WriteStartElement( "ShippingAddress2" );
				writer.WriteString( room.ShippingAddress2 );
				writer.WriteEndElement();

				writer.WriteStartElement( "ShippingAddress3" );
				writer.WriteString( room.ShippingAddress3 );
				writer.WriteEndElement();

				writer.WriteStartElement( "City" );
				writer.WriteString( room.ShippingCity );
				writer.WriteEndElement();

				writer.WriteStartElement( "State" );
				writer.WriteString( room.ShippingState );
				writer.WriteEndElement();

				writer.WriteStartElement( "Zip" );
				writer.WriteString( room.ShippingZip );
				writer.WriteEndElement();

				writer.WriteStartElement( "Phone" );
				writer.WriteString( GeneralMath.FormatPhoneNumber( room.ShippingPhone ) );
				writer.WriteEndElement();

				writer.WriteStartElement( "Fax" );
				writer.WriteString( GeneralMath.FormatPhoneNumber( room.ShippingFax ) );
				writer.WriteEndElement();

				writer.WriteStartElement( "Zone" );
				writer.WriteString( room.ShippingZone );
				writer.WriteEndElement();

				writer.WriteStartElement( "OrderNumber" );
				writer.WriteString( room.QuoteNumber );
				writer.WriteEndElement();

				writer.WriteStartElement( "SalesOrderNumber" );
				writer.WriteString( room.SalesOrderNumber );
				writer.WriteEndElement();

				writer.WriteStartElement( "WorkOrderNumber" );
				writer.WriteString( room.WorkOrderNumber );
				writer.WriteEndElement();

				writer.WriteStartElement( "ShipDate" );
				// The ship date uses the current culture's short date format, so the text changes
				// with the machine's locale.
				writer.WriteString( room.ShipDate.ToShortDateString() );
				writer.WriteEndElement();

				writer.WriteStartElement( "Quantity" );
				writer.WriteString( room.Quantity.ToString() );
				writer.WriteEndElement();

				writer.WriteStartElement( "PONumber" );
				writer.WriteString( room.PONumber );
				writer.WriteEndElement();

				writer.WriteStartElement( "Description" );
				writer.WriteString( room.Description );
				writer.WriteEndElement();

				writer.WriteStartElement( "ExtendedPrice" );
				// Currency and phone formatting are done here, so consumers of the file get
				// display strings rather than raw numbers.
				writer.WriteString( GeneralMath.FormatCurrencyValue( room.TotalDealerExtended ) );
				writer.WriteEndElement();

				writer.WriteStartElement( "AmountDue" );
				writer.WriteString( GeneralMath.FormatCurrencyValue( room.TotalDealerDue ) );
				writer.WriteEndElement();

				// Added 7/20/06
				writer.WriteStartElement( "QuantityShipped" );
				writer.WriteString( room.QuantityShipped.ToString() );
				writer.WriteEndElement();

				writer.WriteStartElement( "QuantityBackOrdered" );
				writer.WriteString( room.QuantityBackOrdered.ToString() );
				writer.WriteEndElement();

				// Quantity minus QuantityShipped, written separately from QuantityBackOrdered; the
				// two fields are not derived from each other here.
				double QuantityNotShipped = room.Quantity - room.QuantityShipped;
				writer.WriteStartElement( "QuantityNotShipped" );
				writer.WriteString( QuantityNotShipped.ToString() );
				writer.WriteEndElement();


				// The image is fetched per order with the configured resolution. This needs
				// Initialize to have been called first, otherwise m_oDataAccess and m_oConfig are
				// null.
				writer.WriteStartElement( "Image" );
				writer.WriteString( m_oDataAccess.GetImageForWorkOrder(	room.LineItemID,
					m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight ) );
				writer.WriteEndElement();

				// Write the ending tag for the order.
				writer.WriteEndElement();
				// The flush after each order pushes buffered output to the file as the work goes
				// along, since image data can make orders large.
				writer.Flush();
			}	

			// Write the ending tag for the root element.
			writer.WriteEndElement();
			// Write the ending tag for the root element.
			writer.WriteEndElement();
			// Ending flush.  Writes to file.
			writer.Flush();
			}
			finally
			{
				// This closes the writer.
				writer.Close();
			}
		}

		/// <summary>
		/// Writes ShippingReport with a DateThrough value passed through as given, followed by one
		/// Customer element per group. Each group holds only its orders that are not fully shipped,
		/// plus a prorated TotalDue.
		/// </summary>
		public virtual void GenerateShippingReportXml( string Path, 
			ref WorkOrderList temporders, string DateThrough )
		{
			// Grouping relies on the order of temporders, so it happens before any per-customer
			// sort.
			ArrayList customers = SplitWorkOrdersByCustomerName( temporders );
			double percentnotshipped, amountdue;
			XmlTextWriter writer = null;
			writer = new XmlTextWriter( Path, null );
			try
			{
			// Use indenting for readability.
			writer.Formatting = Formatting.Indented;
			// Write the root element.
			writer.WriteStartElement( "ShippingReport" );

			writer.WriteStartElement( "DateThrough" );
			writer.WriteString( DateThrough );
			writer.WriteEndElement();

			// Write the root element.
			writer.WriteStartElement( "Customers" );

			for( int i = 0; i < customers.Count; i++ ) 
			{
				// Start the customer element
				writer.WriteStartElement( "Customer" );

				WorkOrderList orders = (WorkOrderList) customers[i];
				// The sort order is reset before the columns are added. This keeps the order to
				// ship date, then sales order number, then work order number. SortMe's result is
				// used, so the sorted list replaces the grouped one.
				orders.ClearSortOrder();
				orders.AddSortColumn( WorkOrder.SortByShipDate );
				orders.AddSortColumn( WorkOrder.SortBySalesOrderNumber );
				orders.AddSortColumn( WorkOrder.SortByWorkOrderNumber );
				orders = orders.SortMe();

				double TotalDue = 0;
				for( int j = 0; j < orders.Count; j++ )
				{
					WorkOrder o = orders[j];
					// The fraction of units not yet shipped scales the dealer amount due. For
					// example, with Quantity 4, QuantityShipped 1 and TotalDealerDue 200, the
					// fraction is 0.75 and 150 is added. A Quantity of zero adds nothing to the
					// total.
					percentnotshipped = o.Quantity == 0 ? 0 : ( (double) o.Quantity - o.QuantityShipped ) / (double) o.Quantity;
					TotalDue += (double) percentnotshipped * (double) o.TotalDealerDue;
				}

				// The customer header fields come from the first order after sorting, so they are
				// taken from the earliest ship date. The guard matters for the empty group that
				// SplitWorkOrdersByCustomerName returns when there are no orders.
				if( orders.Count > 0 )
				{
					WorkOrder customer = orders[0];
					writer.WriteStartElement( "Name" );
					writer.WriteString( customer.ShippingName );
					writer.WriteEndElement();

					writer.WriteStartElement( "IntegrationID" );
					writer.WriteString( customer.ShippingIntegrationID );
					writer.WriteEndElement();

					writer.WriteStartElement( "ShippingAddress1" );
					writer.WriteString( customer.ShippingAddress1 );
					writer.WriteEndElement();

					writer.WriteStartElement( "ShippingAddress2" );
					writer.WriteString( customer.ShippingAddress2 );
					writer.WriteEndElement();

					writer.WriteStartElement( "ShippingAddress3" );
					writer.WriteString( customer.ShippingAddress3 );
					writer.WriteEndElement();

					writer.WriteStartElement( "City" );
					writer.WriteString( customer.ShippingCity );
					writer.WriteEndElement();

					writer.WriteStartElement( "State" );
					writer.WriteString( customer.ShippingState );
					writer.WriteEndElement();

					writer.WriteStartElement( "Zip" );
					writer.WriteString( customer.ShippingZip );
					writer.WriteEndElement();

					writer.WriteStartElement( "Phone" );
					writer.WriteString( GeneralMath.FormatPhoneNumber( customer.ShippingPhone ) );
					writer.WriteEndElement();

					writer.WriteStartElement( "Fax" );
					writer.WriteString( GeneralMath.FormatPhoneNumber( customer.ShippingFax ) );
					writer.WriteEndElement();

					writer.WriteStartElement( "Zone" );
					writer.WriteString( customer.ShippingZone );
					writer.WriteEndElement();

					writer.WriteStartElement( "TotalDue" );
					writer.WriteString( GeneralMath.FormatCurrencyValue( TotalDue ) );
					writer.WriteEndElement();


				}

				writer.WriteStartElement( "Orders" );

				for( int j = 0; j < orders.Count; j++ )
				{
					WorkOrder room = orders[j];

					// Fully shipped orders still count toward TotalDue above (they add zero), but
					// they are left out of the Orders list. A customer whose orders have all
					// shipped still gets a Customer element with an empty Orders element.
					if( room.Quantity != room.QuantityShipped )
					{
						// Start the room element
						writer.WriteStartElement( "Order" );

						writer.WriteStartElement( "SalesOrderNumber" );
						writer.WriteString( room.SalesOrderNumber );
						writer.WriteEndElement();

						writer.WriteStartElement( "WorkOrderNumber" );
						writer.WriteString( room.WorkOrderNumber );
						writer.WriteEndElement();

						writer.WriteStartElement( "ShipDate" );
						writer.WriteString( room.ShipDate.ToShortDateString() );
						writer.WriteEndElement();

						writer.WriteStartElement( "Quantity" );
						writer.WriteString( room.Quantity.ToString() );
						writer.WriteEndElement();

						writer.WriteStartElement( "PONumber" );
						writer.WriteString( room.PONumber );
						writer.WriteEndElement();

						writer.WriteStartElement( "Description" );
						writer.WriteString( room.Description );
						writer.WriteEndElement();

						writer.WriteStartElement( "ExtendedPrice" );
						writer.WriteString( GeneralMath.FormatCurrencyValue( room.TotalDealerExtended ) );
						writer.WriteEndElement();

						writer.WriteStartElement( "AmountDue" );
						// The same proportional formula as the TotalDue loop, so each order's
						// AmountDue adds up to the customer's TotalDue.
						percentnotshipped = room.Quantity == 0 ? 0 : ( (double) room.Quantity - room.QuantityShipped ) / (double) room.Quantity;
						amountdue = (double) percentnotshipped * (double) room.TotalDealerDue;
						writer.WriteString( GeneralMath.FormatCurrencyValue( amountdue ) );
						writer.WriteEndElement();

						writer.WriteStartElement( "Comment" );
						writer.WriteString( room.Room );
						writer.WriteEndElement();

						writer.WriteStartElement( "QuantityShipped" );
						writer.WriteString( room.QuantityShipped.ToString() );
						writer.WriteEndElement();

						writer.WriteStartElement( "QuantityBackOrdered" );
						writer.WriteString( room.QuantityBackOrdered.ToString() );
						writer.WriteEndElement();

						double QuantityNotShipped = room.Quantity - room.QuantityShipped;
						writer.WriteStartElement( "QuantityNotShipped" );
						writer.WriteString( QuantityNotShipped.ToString() );
						writer.WriteEndElement();

						writer.WriteStartElement( "Image" );
						writer.WriteString( m_oDataAccess.GetImageForWorkOrder(	room.LineItemID,
							m_oConfig.ResolutionWidth, m_oConfig.ResolutionHeight ) );
						writer.WriteEndElement();

						// Write the ending tag for the order.
						writer.WriteEndElement();
						writer.Flush();
					}
				}

				// Write the ending tag for the orders.
				writer.WriteEndElement();
				// Write the ending tag for the customer.
				writer.WriteEndElement();
				writer.Flush();
			}	

			// Write the ending tag for the root element.
			writer.WriteEndElement();
			// Write the ending tag for the root element.
			writer.WriteEndElement();
			// Ending flush.  Writes to file.
			writer.Flush();
			}
			finally
			{
				// This closes the writer.
				writer.Close();
			}

			// Once the file is closed, each grouped list and the list of groups are emptied. The
			// groups hold the same WorkOrder objects as temporders, and only the grouping lists
			// are cleared.
			for( int i = 0; i < customers.Count; i++ ) 
			{
				WorkOrderList temp = (WorkOrderList) customers[i];
				temp.Clear();
				temp = null;
			}
			customers.Clear();
			customers = null;
		}

		private ArrayList SplitWorkOrdersByCustomerName( WorkOrderList workorders )
		{
			ArrayList ret = new ArrayList();
			WorkOrderList list = new WorkOrderList();
			string lastname = "";

			for( int i = 0; i < workorders.Count; i++ )
			{
				WorkOrder wo = (WorkOrder) workorders[i];

				// Orders are grouped by runs of consecutive equal ShippingIntegrationID, so the
				// input is expected to be sorted by that ID already; a customer that appears in
				// two separate runs ends up as two groups.
				if( wo.ShippingIntegrationID != lastname && list.Count > 0 )
				{
					ret.Add( list );
					list = null;
					list = new WorkOrderList();
					lastname = wo.ShippingIntegrationID;
				}

				lastname = wo.ShippingIntegrationID;
				list.Add( wo );
			}

			// The last run is added after the loop. On an empty input this adds one empty list, so
			// the caller always receives at least one group.
			ret.Add( list );
			list = null;

			return ret;
		}
		#endregion
	}
}
