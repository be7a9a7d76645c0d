/*
 * Loads scheduler work orders from two SQL Server connections. Released quote line items come
 * through GetBraberenConn, and split work orders come from the WorkOrders table through
 * GetCalnovioConn. The constructor picks the line-item query text from a schema switch, and each
 * getter appends its own WHERE clause to that text or to the split query. Six getters run both
 * queries into one DataSet and concatenate FillWorkOrders output ("Orders") with
 * FillSplitWorkOrder output ("WorkOrders"), in that order. GetAllOrders, GetOrdersForLineItems and
 * GetOrders run only the line-item query. FillWorkOrder drops everything before the first nonzero
 * digit of the number fields, and LoadQuoteHeader reads shipping data from the quote header XML.
 */
using System;
using System.Xml;
using System.Collections;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Scheduling;
using TormeVex.NameValue;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Specialises BaseDataAccess by supplying the query texts and column names in the constructor
    /// and overriding the getters and row-to-WorkOrder conversion; shared settings come from
    /// m_oSchedulerConfig and m_gTestUser on the base.
    /// </summary>
    public class ZENDETODataAccess : BaseDataAccess
    {
        #region Constructors

        /// <summary>
        /// Every query built by this class starts from BASE_ORDER_QUERY or SPLIT_BASE_ORDER_QUERY,
        /// so both must be set here before any getter runs; getters append a WHERE clause directly
        /// after the trailing space.
        /// </summary>
        public ZENDETODataAccess() 
        {
			// The switch is read once, at construction; changing the setting afterwards does not
			// affect an existing instance.
			if (!m_oSchedulerConfig.SwitchToLatestBraberenDBSchemaVersion)
			{
				// Joins each line item to its master row and quote, and aliases Field4, Field2,
				// Field1, Field9 and Field10 to SalesOrderNumber, ShippingBranch, WorkOrderNumber,
				// WindowCount and GlassCount, which is the names FillWorkOrder reads.
				BASE_ORDER_QUERY = "SELECT Quotes.QuoteID, Quotes.ClientID, Quotes.UserID, Quotes.Status, Quotes.IntegrationStatus, Quotes.QuoteHeader, Quotes.QuoteNumber, Quotes.Field4 AS SalesOrderNumber, Quotes.DateRequested, Quotes.OrderDate, Quotes.ShipDate, Quotes.Field2 AS ShippingBranch, Quotes.ShippingZoneID, Quotes.ShippingMethodID, Quotes.TruckingMethodID, LineItemMaster.LineItemMasterID, LineItemMaster.LineNumber AS LineNumber, LineItemMaster.PKVersion, LineItems.LineItemID, LineItems.LeadTime, LineItems.PurchasingLeadTime, LineItems.CategoryCode, LineItems.SplitFlag, LineItems.PurchasingStatus, LineItems.ManufacturingStatus, LineItems.ExpectedReleaseToManufacturingDate, LineItems.ExpectedPurchaseDate, LineItems.Field1 AS WorkOrderNumber, LineItems.Field9 AS WindowCount, LineItems.InvoicedQuantity, LineItems.Series, LineItems.Family, LineItems.UnitType, LineItems.Category1, LineItems.Category2, LineItems.Category3, LineItems.Category4, LineItems.Category5, LineItems.Field10 AS GlassCount, LineItems.Description, LineItems.Quantity, LineItems.LineNumber AS LineItemLineNumber, LineItems.ProductCode, LineItems.RoutingsXML, LineItems.ConfiguratorType, LineItems.DateSplitted, LineItems.DateCompleted, LineItems.DateShipped, LineItems.DateInvoiced, LineItems.Location, LineItems.TrackingNumber, LineItems.PackingSlip, LineItems.WorkOrderNotes AS Notes, LineItems.ShippingMethodID AS LIShippingMethod, LineItems.TruckingMethodID AS LITruckingMethod, LineItems.ShippingZoneID AS LIShippingZone, Quotes.PONumber, LineItems.DealerExtendedPrice, LineItems.Room, LineItems.RoutingsXmlComp, LineItems.WorkOrderGroupID, LineItems.IsLoaded, LineItems.ShipmentNumber, LineItems.ViewDataXml FROM LineItems with (nolock) INNER JOIN LineItemMaster with (nolock) ON LineItems.LineItemMasterID = LineItemMaster.LineItemMasterID INNER JOIN Quotes with (nolock) ON LineItemMaster.QuoteID = Quotes.QuoteID ";
				// Reads the WorkOrders table, whose rows already carry the quote, line and
				// shipping columns, so no join is needed; LIMNumber and LINumber are aliased to
				// the same names the line-item query uses.
				SPLIT_BASE_ORDER_QUERY = "SELECT WorkOrders.QuoteID, WorkOrders.ClientID, WorkOrders.UserID, WorkOrders.Status, WorkOrders.IntegrationStatus, WorkOrders.QuoteHeader, WorkOrders.QuoteNumber, WorkOrders.DateRequested, WorkOrders.ShipDate, WorkOrders.PONumber, WorkOrders.ShippingZoneID, WorkOrders.ShippingMethodID, WorkOrders.TruckingMethodID, WorkOrders.LineItemMasterID, WorkOrders.LIMNumber AS LineNumber, WorkOrders.LineItemID, WorkOrders.LeadTime, WorkOrders.PurchasingLeadTime, WorkOrders.CategoryCode, WorkOrders.SplitFlag, WorkOrders.PurchasingStatus, WorkOrders.ManufacturingStatus, WorkOrders.ExpectedReleaseToManufacturingDate, WorkOrders.ExpectedPurchaseDate, WorkOrders.Invoiced, WorkOrders.ShippingName, WorkOrders.ShippingAddress1, WorkOrders.ShippingAddress2, WorkOrders.ShippingAddress3, WorkOrders.ShippingCity, WorkOrders.ShippingState, WorkOrders.ShippingZipCode, WorkOrders.ShippingCountry, WorkOrders.ShippingPhone, WorkOrders.ShippingFax, WorkOrders.Description, WorkOrders.LIQuantity AS Quantity, WorkOrders.LINumber AS LineItemLineNumber, WorkOrders.ProductCode, WorkOrders.RoutingsXML, WorkOrders.ConfiguratorType, WorkOrders.DealerExtendedPrice, WorkOrders.Room, WorkOrders.WorkOrderID, WorkOrders.WorkOrderNumber, WorkOrders.WOQuantity, WorkOrders.WOIndex, WorkOrders.Location, WorkOrders.TrackingNumber, WorkOrders.Notes, WorkOrders.DateCompleted, WorkOrders.DateShipped, WorkOrders.DateInvoiced, WorkOrders.DateSplitted, WorkOrders.DateCompleted, WorkOrders.DateShipped, WorkOrders.DateInvoiced, WorkOrders.Location, WorkOrders.TrackingNumber, WorkOrders.PackingSlip, WorkOrders.Notes, WorkOrders.ShippingMethodID AS LIShippingMethod, WorkOrders.TruckingMethodID AS LITruckingMethod, WorkOrders.ShippingZoneID AS LIShippingZone, WorkOrders.TrackingOnly, WorkOrders.RoutingsXmlComp, WorkOrders.WorkOrderGroupID, WorkOrders.IsLoaded, WorkOrders.ShipmentNumber, WorkOrders.SalesOrderNumber, WorkOrders.ShippingBranch, WorkOrders.WindowCount, WorkOrders.GlassCount, WorkOrders.ViewDataXml FROM WorkOrders ";
			}
			else
			{
				// Reads the *Small date columns aliased back to DateRequested, ShipDate,
				// ExpectedReleaseToManufacturingDate and ExpectedPurchaseDate, so those readers
				// see unchanged names; QuoteHeaderComp, DescriptionComp and RoomComp keep their
				// own names, and LineItems.RoutingsXML and LineItems.Location are not selected in
				// this branch.
				BASE_ORDER_QUERY = "SELECT Quotes.QuoteID, Quotes.ClientID, Quotes.UserID, Quotes.Status, Quotes.IntegrationStatus, Quotes.QuoteHeaderComp, Quotes.QuoteNumber, Quotes.Field4 AS SalesOrderNumber, Quotes.DateRequestedSmall AS DateRequested, Quotes.OrderDate, Quotes.ShipDateSmall AS ShipDate, Quotes.Field2 AS ShippingBranch, Quotes.ShippingZoneID, Quotes.ShippingMethodID, Quotes.TruckingMethodID, LineItemMaster.LineItemMasterID, LineItemMaster.LineNumber AS LineNumber, LineItemMaster.PKVersion, LineItems.LineItemID, LineItems.LeadTime, LineItems.PurchasingLeadTime, LineItems.CategoryCode, LineItems.SplitFlag, LineItems.PurchasingStatus, LineItems.ManufacturingStatus, LineItems.ExpectedReleaseToManufacturingDateSmall AS ExpectedReleaseToManufacturingDate, LineItems.ExpectedPurchaseDateSmall AS ExpectedPurchaseDate, LineItems.Field1 AS WorkOrderNumber, LineItems.Field9 AS WindowCount, LineItems.InvoicedQuantity, LineItems.Series, LineItems.Family, LineItems.UnitType, LineItems.Category1, LineItems.Category2, LineItems.Category3, LineItems.Category4, LineItems.Category5, LineItems.Field10 AS GlassCount, LineItems.DescriptionComp, LineItems.Quantity, LineItems.LineNumber AS LineItemLineNumber, LineItems.ProductCode, LineItems.ConfiguratorType, LineItems.DateSplitted, LineItems.DateCompleted, LineItems.DateShipped, LineItems.DateInvoiced, LineItems.TrackingNumber, LineItems.PackingSlip, LineItems.WorkOrderNotes AS Notes, LineItems.ShippingMethodID AS LIShippingMethod, LineItems.TruckingMethodID AS LITruckingMethod, LineItems.ShippingZoneID AS LIShippingZone, Quotes.PONumber, LineItems.DealerExtendedPrice, LineItems.RoomComp, LineItems.RoutingsXmlComp, LineItems.WorkOrderGroupID, LineItems.IsLoaded, LineItems.ShipmentNumber, LineItems.ViewDataXml FROM LineItems with (nolock) INNER JOIN LineItemMaster with (nolock) ON LineItems.LineItemMasterID = LineItemMaster.LineItemMasterID INNER JOIN Quotes with (nolock) ON LineItemMaster.QuoteID = Quotes.QuoteID ";
				// The split query text is the same as in the other branch; only the line-item
				// query depends on the schema switch.
				SPLIT_BASE_ORDER_QUERY = "SELECT WorkOrders.QuoteID, WorkOrders.ClientID, WorkOrders.UserID, WorkOrders.Status, WorkOrders.IntegrationStatus, WorkOrders.QuoteHeader, WorkOrders.QuoteNumber, WorkOrders.DateRequested, WorkOrders.ShipDate, WorkOrders.PONumber, WorkOrders.ShippingZoneID, WorkOrders.ShippingMethodID, WorkOrders.TruckingMethodID, WorkOrders.LineItemMasterID, WorkOrders.LIMNumber AS LineNumber, WorkOrders.LineItemID, WorkOrders.LeadTime, WorkOrders.PurchasingLeadTime, WorkOrders.CategoryCode, WorkOrders.SplitFlag, WorkOrders.PurchasingStatus, WorkOrders.ManufacturingStatus, WorkOrders.ExpectedReleaseToManufacturingDate, WorkOrders.ExpectedPurchaseDate, WorkOrders.Invoiced, WorkOrders.ShippingName, WorkOrders.ShippingAddress1, WorkOrders.ShippingAddress2, WorkOrders.ShippingAddress3, WorkOrders.ShippingCity, WorkOrders.ShippingState, WorkOrders.ShippingZipCode, WorkOrders.ShippingCountry, WorkOrders.ShippingPhone, WorkOrders.ShippingFax, WorkOrders.Description, WorkOrders.LIQuantity AS Quantity, WorkOrders.LINumber AS LineItemLineNumber, WorkOrders.ProductCode, WorkOrders.RoutingsXML, WorkOrders.ConfiguratorType, WorkOrders.DealerExtendedPrice, WorkOrders.Room, WorkOrders.WorkOrderID, WorkOrders.WorkOrderNumber, WorkOrders.WOQuantity, WorkOrders.WOIndex, WorkOrders.Location, WorkOrders.TrackingNumber, WorkOrders.Notes, WorkOrders.DateCompleted, WorkOrders.DateShipped, WorkOrders.DateInvoiced, WorkOrders.DateSplitted, WorkOrders.DateCompleted, WorkOrders.DateShipped, WorkOrders.DateInvoiced, WorkOrders.Location, WorkOrders.TrackingNumber, WorkOrders.PackingSlip, WorkOrders.Notes, WorkOrders.ShippingMethodID AS LIShippingMethod, WorkOrders.TruckingMethodID AS LITruckingMethod, WorkOrders.ShippingZoneID AS LIShippingZone, WorkOrders.TrackingOnly, WorkOrders.RoutingsXmlComp, WorkOrders.WorkOrderGroupID, WorkOrders.IsLoaded, WorkOrders.ShipmentNumber, WorkOrders.SalesOrderNumber, WorkOrders.ShippingBranch, WorkOrders.WindowCount, WorkOrders.GlassCount, WorkOrders.ViewDataXml FROM WorkOrders ";
			}

			// Raw column behind the WorkOrderNumber alias, given both with the full table name and
			// with the LI table alias for queries that alias LineItems that way.
			WO_NUMBER_COLUMN = "LineItems.Field1";
			WO_NUMBER_COLUMN_2 = "LI.Field1";
            // Raw column behind the SalesOrderNumber alias, in full-name and Q-alias forms,
            // matching the Field4 alias in BASE_ORDER_QUERY.
            BASE_SO_NUMBER_COLUMN = "Quotes.Field4";
			BASE_SO_NUMBER_COLUMN_2 = "Q.Field4";
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Get orders with the given manufacturing status
        /// </summary>
        /// <param name="Status"></param>
        /// <returns></returns>
        public override WorkOrderList GetOrdersWithStatus(ScheduledStatus Status)
        {
            // Every getter here locks the same instance, so a long fill on one thread blocks the
            // other getters on the same object until it returns.
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                // Released line items come from the Braberen connection and split work orders
                // from the Calnovio connection. Every method that returns both merges the two
                // result sets into one list.
                SqlConnection MPconn = GetCalnovioConn();
                // Both connections are obtained before either query runs and are closed only after
                // both result sets have been converted.
                SqlConnection CPconn = GetBraberenConn();
                
                // Released orders with the given status, ordered by quote number
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status IN (" + (int)QuoteStatus.RELEASED + 
                                ")AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                                ") AND LineItems.ManufacturingStatus = " + (int)Status + " AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL) AND Quotes.UserID <> '" + m_oSchedulerConfig.TestUser.ToString() + "' ";

                // An empty QuotesField5Filter adds no condition; a non-empty one drops quotes
                // whose Field5 equals it, and under SQL comparison rules quotes with a NULL Field5
                // are dropped too, because NULL <> value is not true.
                if(m_oSchedulerConfig.QuotesField5Filter.Length > 0)
                {
                    strSQL += "AND Quotes.Field5 <> @Field5Filter ";
                }

                // Rows come back grouped by quote and master line number, and FillWorkOrders keeps
                // that row order in the list it returns.
                strSQL += "ORDER BY Quotes.QuoteNumber, LineItemMaster.LineNumber";

                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                // The parameter is added whether or not the filter clause was appended; the text
                // only refers to it when QuotesField5Filter is non-empty.
                command.Parameters.AddWithValue("@Field5Filter", m_oSchedulerConfig.QuotesField5Filter);
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                // The table name "Orders" is what FillWorkOrders is told to read, so the two
                // strings must stay in step.
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", new int[]{(int)Status}, false));

                // Split work orders with the given status, ordered by quote number
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + 
                                (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                                ") AND ManufacturingStatus = " + (int)Status + " AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) AND UserID <> '" +
                                m_oSchedulerConfig.TestUser.ToString() + "' ";
                // The split rows are filtered on the WorkOrders table's own status column, exclude
                // TrackingOnly rows, and use the same test-user exclusion; LIMNumber is the column
                // aliased as LineNumber.
                strSQL += "ORDER BY QuoteNumber, LIMNumber";

                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                // A second table name in the same DataSet keeps the split rows apart from the
                // "Orders" rows already loaded.
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                // The list holds the converted line-item rows first and the split work orders
                // after them; the two blocks are not merged or resorted, so the result is two
                // separately ordered runs.
                return workOrders;
            }
        }

        /// <summary>
        /// Get orders with the given manufacturing and purchasing statuses
        /// </summary>
        /// <param name="arStatus"></param>
        /// <param name="arPurchasedStatus"></param>
        /// <returns></returns>
        public override WorkOrderList GetOrdersWithPurchasedStatus(ScheduledStatus[] arStatus, PurchasedStatus[] arPurchasedStatus)
        {
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();

                // A null or empty array of either kind returns an empty list before any query is
                // run.
                if ((arStatus == null) || (arStatus.Length <= 0))
                    return workOrders;
                if ((arPurchasedStatus == null) || (arPurchasedStatus.Length <= 0))
                    return workOrders;

                // Builds a comma-separated list of enum values for the IN clause; for two statuses
                // whose values are 2 and 5 this gives "2,5" and arStatuses {2, 5}.
                string strStatus = "";
                // The integer array is what FillWorkOrders receives, and it passes it on to
                // FillSplitWorkOrder for each split line item.
                int[] arStatuses = new int[arStatus.Length];
                for (int i = 0; i < arStatus.Length; i++)
                {
                    ScheduledStatus status = arStatus[i];
                    int val = (int)status;
                    arStatuses[i] = val;
                    strStatus += val.ToString();
                    // The comma is added only between items, so a single status gives "2" and the
                    // IN list never ends with a comma.
                    if (i < arStatus.Length - 1)
                        strStatus += ",";
                }

                // Purchasing statuses go only into the SQL text; FillWorkOrders takes
                // manufacturing statuses alone, so no integer array is kept for these.
                string strPurchasedStatus = "";
                for (int i = 0; i < arPurchasedStatus.Length; i++)
                {
                    PurchasedStatus status = arPurchasedStatus[i];
                    int val = (int)status;
                    strPurchasedStatus += val.ToString();
                    if (i < arPurchasedStatus.Length - 1)
                        strPurchasedStatus += ",";
                }

                // Released orders with the given statuses, ordered by quote number
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status IN (" + (int)QuoteStatus.RELEASED +
                                ")AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY +
                                ") AND LineItems.ManufacturingStatus in (" + strStatus + ") AND LineItems.PurchasingStatus in (" + strPurchasedStatus + 
                                ") AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL) AND UserID <> '" + m_oSchedulerConfig.TestUser.ToString() + 
                                "' ORDER BY Quotes.QuoteNumber, LineItemMaster.LineNumber";

                // Unlike GetOrdersWithStatus, this line-item query carries no Field5 filter and
                // has no parameters; both status lists must match for a row to be returned.
                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", arStatuses, false));

                // Split work orders with the given statuses, ordered by quote number
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                         ") AND ManufacturingStatus in (" + strStatus + ") AND PurchasingStatus in (" + strPurchasedStatus + ") AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) AND UserID <> '" +
                         m_oSchedulerConfig.TestUser.ToString() + "' ORDER BY QuoteNumber, LIMNumber";

                // The split query applies the same two status lists to the WorkOrders table, so a
                // split work order is returned only when both of its own statuses match.
                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                return workOrders;
            }
        }

        /// <summary>
        /// Get all orders with status of Open or Hold
        /// </summary>
        /// <returns></returns>
        public override WorkOrderList GetOpenOrders()
        {
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();
                
                // Released orders that are open or on hold
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status = " + (int)QuoteStatus.RELEASED +
                                " AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.MUNTINONLY + "," + (int)ConfiguratorType.GLASS + 
                                ") AND Quotes.UserID <> '" + m_oSchedulerConfig.TestUser.ToString() + "' ";

                if(m_oSchedulerConfig.QuotesField5Filter.Length > 0)
                {
                    strSQL += "AND Quotes.Field5 <> @Field5Filter ";
                }

                // Only Open and Hold line items qualify, and split line items are left to the
                // query below; this query ends without ORDER BY, so line-item rows also come back
                // in server order.
                strSQL += "AND LineItems.ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Hold + ") " +
                          "AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL)";

                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                // As in GetOrdersWithStatus, the parameter is always supplied and only referenced
                // when the Field5 clause was added.
                command.Parameters.AddWithValue("@Field5Filter", m_oSchedulerConfig.QuotesField5Filter);
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", new int[]{(int)ScheduledStatus.Open, (int)ScheduledStatus.Hold}, false));


                // Unlike the Braberen query, this one has no ORDER BY, so split rows come back
                // in whatever order the server returns them.
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.GLASS +
                         "," + (int)ConfiguratorType.MUNTINONLY + ") AND UserID <> '" + m_oSchedulerConfig.TestUser.ToString() + "' " + 
                         "AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) ";

                // The split rows are restricted to the same two statuses, matching the status
                // array given to FillWorkOrders above.
                strSQL += "AND ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Hold + ") ";

                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                return workOrders;
            }
        }

        /// <summary>
        /// Only the Braberen query runs here, and the empty status array is passed straight
        /// through to FillWorkOrders. Split line items among these rows are still expanded row by
        /// row inside FillWorkOrders.
        /// </summary>
        public override WorkOrderList GetAllOrders()
        {
            lock(this)
            {
                DataSet ds = new DataSet();

                // Only the Braberen connection is used by this method's query.
                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();
                
                // We want all orders with status of Released and ConfiguratorType of Complete, Muntin, or Glass.
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status = " + (int)QuoteStatus.RELEASED +
                                " AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.MUNTINONLY + "," + (int)ConfiguratorType.GLASS + 
                                ") AND Quotes.UserID <> '" + m_gTestUser.ToString() + "'";

                // This text excludes m_gTestUser, not m_oSchedulerConfig.TestUser as the status
                // getters do; there is no ManufacturingStatus or SplitFlag condition here.
                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // With no SplitFlag condition, split line items reach FillWorkOrders, and each of
                // them is expanded with this empty status array.
                return FillWorkOrders(ds, "Orders", new int[0], false);
            }
        }

        /// <summary>
        /// Get all non-shipped orders
        /// </summary>
        /// <returns></returns>
        public override WorkOrderList GetAllOrdersNotShipped()
        {
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();

                // We want all orders with status of Released and ConfiguratorType of Complete, Muntin or Glass that aren't shipped yet
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status IN (" + (int)QuoteStatus.RELEASED + ") " +
                                "AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.MUNTINONLY + "," + (int)ConfiguratorType.GLASS + ") " +
                                "AND LineItems.ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Scheduled + "," + (int)ScheduledStatus.CutAndGlued + "," + (int)ScheduledStatus.Packaged + "," + (int)ScheduledStatus.Hold + ") " +
                                "AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL) AND Quotes.UserID <> '" + m_gTestUser.ToString() + "'";

                // Five manufacturing statuses qualify: Open, Scheduled, CutAndGlued, Packaged and
                // Hold. GetAllOrdersNotInvoiced uses the same five plus Shipped.
                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", new int[]{(int)ScheduledStatus.Open, (int)ScheduledStatus.Scheduled, (int)ScheduledStatus.CutAndGlued, (int)ScheduledStatus.Packaged, (int)ScheduledStatus.Hold}, false));

                // The split query has no UserID condition and no ORDER BY, so split work orders of
                // the test user are included and come back in server order.
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + 
                                        "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                                        ") AND ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Scheduled + "," + (int)ScheduledStatus.CutAndGlued + "," + 
                                        (int)ScheduledStatus.Packaged + "," + (int)ScheduledStatus.Hold + 
                                        ") AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) ";
               
                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                return workOrders;
            }
        }


		/// <summary>
		/// Zones, Customers and EndDate are not used; the result is exactly what the parameterless
		/// GetAllOrdersNotShipped returns.
		/// </summary>
		public override WorkOrderList GetAllOrdersNotShipped(ArrayList Zones, NameGUIDList Customers, System.DateTime EndDate)
		{
			return GetAllOrdersNotShipped();
		}



        /// <summary>
        /// Get all shipped orders that still need to be invoiced
        /// </summary>
        /// <returns></returns>
        public override WorkOrderList GetAllShippedOrdersNotInvoiced()
        {
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();

                // We want all orders that have been Shipped
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.UserID <> '" + m_gTestUser.ToString() + "' " +
                                "AND LineItems.ManufacturingStatus = " + (int)ScheduledStatus.Shipped + 
                                " AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL)";
                    
                // Line items are chosen only by user, Shipped status and SplitFlag; there is no
                // quote-status or configurator-type condition and no invoice column is tested.
                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", new int[]{(int)ScheduledStatus.Shipped}, false));


                // The split query adds the configurator-type condition but has no UserID
                // condition, so the two halves of the list are selected by different rules.
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + 
                                "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                                ") AND ManufacturingStatus IN (" + (int)ScheduledStatus.Shipped + 
                                ") AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) ";

                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                return workOrders;
            }
        }

        /// <summary>
        /// Get all non-invoiced orders
        /// </summary>
        /// <returns></returns>
        public override WorkOrderList GetAllOrdersNotInvoiced()
        {
            lock (this)
            {
                DataSet ds = new DataSet();
                WorkOrderList workOrders = new WorkOrderList();

                SqlConnection MPconn = GetCalnovioConn();
                SqlConnection CPconn = GetBraberenConn();

                // We want all orders with status of Released and ConfiguratorType of Complete, Muntin or Glass that aren't invoiced yet
                string strSQL = BASE_ORDER_QUERY + " WHERE Quotes.Status IN (" + (int)QuoteStatus.RELEASED + ")" +
                                "AND LineItems.ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + "," + (int)ConfiguratorType.MUNTINONLY + "," + (int)ConfiguratorType.GLASS + ") " +
                                "AND LineItems.ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Scheduled + "," + (int) ScheduledStatus.CutAndGlued + 
                                "," + (int)ScheduledStatus.Packaged + "," + (int)ScheduledStatus.Hold + "," + (int)ScheduledStatus.Shipped + 
                                ") AND (LineItems.SplitFlag <> 1 OR LineItems.SplitFlag IS NULL) ";
                    
                // Six statuses qualify here, the not-shipped set plus Shipped, and neither this
                // query nor the split one below excludes the test user.
                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // Then split out...
                workOrders.AddRange(FillWorkOrders(ds, "Orders", new int[]{(int)ScheduledStatus.Open, (int)ScheduledStatus.Scheduled, (int) ScheduledStatus.CutAndGlued, (int)ScheduledStatus.Packaged, (int)ScheduledStatus.Hold, (int)ScheduledStatus.Shipped}, false));

                // Only the split query is ordered, by QuoteNumber and LIMNumber; the line-item
                // rows above come back in server order.
                strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE ConfiguratorType IN (" + (int)ConfiguratorType.COMPLETE + 
                                        "," + (int)ConfiguratorType.GLASS + "," + (int)ConfiguratorType.MUNTINONLY + 
                                        ") AND ManufacturingStatus IN (" + (int)ScheduledStatus.Open + "," + (int)ScheduledStatus.Scheduled + "," + (int)ScheduledStatus.CutAndGlued + "," + 
                                        (int)ScheduledStatus.Packaged + "," + (int)ScheduledStatus.Hold + "," + (int)ScheduledStatus.Shipped + 
                                        ") AND (TrackingOnly <> 1 OR TrackingOnly IS NULL) ORDER BY QuoteNumber, LIMNumber";
                
                command = new SqlCommand(strSQL, MPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "WorkOrders");

                // Then split out...
                workOrders.AddRange(FillSplitWorkOrder(ds, "WorkOrders", false));

                MPconn.Close();
                CPconn.Close();

                return workOrders;
            }
        }

        /// <summary>
        /// Gets all orders with specified line item in the ID field - used when a production note is deleted.
        /// </summary>
        /// <param name="LineItemIDs"></param>
        /// <returns></returns>
        public override WorkOrderList GetOrdersForLineItems(System.Collections.ArrayList LineItemIDs)
        {
            lock(this)
            {
                WorkOrderList workOrders = new WorkOrderList();

                DataSet ds = new DataSet();

                // Only the Braberen connection is used; split work orders for these IDs come only
                // from rows that FillWorkOrders expands.
                SqlConnection CPconn = GetBraberenConn();
                
                // Builds an IN list of quoted Guid literals; for two IDs a and b the text ends "IN
                // ('a','b'," until the trailing comma is removed below.
                string strSQL = BASE_ORDER_QUERY + " WHERE LineItems.LineItemID IN (";

                // Each element is unboxed to Guid, so an element of any other type throws
                // InvalidCastException before a query is run.
                foreach(Guid id in LineItemIDs)
                {
                    strSQL += "'" + id.ToString() + "',";
                }

                // remove last comma
                int index = strSQL.LastIndexOf(",");
                // LastIndexOf finds the comma after the last ID, so "'a','b'," becomes "'a','b'"
                // and the closing parenthesis is appended next.
                string sqlString = strSQL.Remove(index, 1); 
                sqlString += ")";

                SqlCommand command = new SqlCommand(sqlString, CPconn);
                command.CommandType = CommandType.Text;
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                // An empty status array is passed, so split line items among the results are
                // expanded without a status list.
                return FillWorkOrders(ds, "Orders", new int[0], false);
            }
        }


        public override WorkOrderList GetOrders(string workOrderNumber)
        {
            lock(this)
            {
                DataSet ds = new DataSet();

                SqlConnection CPconn = GetBraberenConn();
                
                // Matches the raw Field1 value, not the trimmed WorkOrderNumber that FillWorkOrder
                // stores; a stored "WO0123" appears on the WorkOrder as "123", and only "WO0123"
                // finds it here.
                string strSQL = BASE_ORDER_QUERY + " WHERE LineItems.Field1 = @WorkOrderNumber";

                SqlCommand command = new SqlCommand(strSQL, CPconn);
                command.CommandType = CommandType.Text;
                // A null number is sent as an empty string; a null parameter value would leave
                // @WorkOrderNumber unsupplied and SQL Server would reject the command.
                command.Parameters.AddWithValue("@WorkOrderNumber", workOrderNumber ?? "");
                SetCommandTimeOut(ref command);
                SqlDataAdapter dataAdapter = new SqlDataAdapter(command);
                dataAdapter.Fill(ds, "Orders");

                return FillWorkOrders(ds, "Orders", new int[0], false);
            }
        }

		/// <summary>
		/// Delegates to the base implementation with no change.
		/// </summary>
		public override ArrayList GetDistinctZones()
		{
			return base.GetDistinctZones ();
		}

        #endregion

        #region Protected Methods

        /// <summary>
        /// Converts each row of the named table in order; rows IsWorkOrderSplit accepts are
        /// replaced by the split work orders FillSplitWorkOrder loads for their LineItemID, and all
        /// other rows become one WorkOrder each.
        /// </summary>
        protected override WorkOrderList FillWorkOrders(DataSet dataSet, string TableName, int[] status, bool UpdateHeaderFieldsOnly)
        {
	        WorkOrderList workOrders = new WorkOrderList();
	        
	        WorkOrder oWO;

	        // Loop through the rows
	        for (int i = 0; i < dataSet.Tables[TableName].Rows.Count; i++)
	        {
		        DataRow item = dataSet.Tables[TableName].Rows[i];
		 
		        // A fresh WorkOrder is created for every row, and it is added to the list only on
		        // the non-split path.
		        oWO = new WorkOrder();

                if (IsWorkOrderSplit(item))
                {
                    string strLineItemID = Guid.Empty.ToString();
                    // A split row with a NULL LineItemID adds nothing to the list.
                    if(!item.IsNull("LineItemID"))
                    {
                        strLineItemID = item["LineItemID"].ToString();
                        // The status array and header flag are passed through unchanged, so the
                        // caller's statuses decide which split work orders come back for the line
                        // item.
                        workOrders.AddRange(FillSplitWorkOrder(strLineItemID, status, UpdateHeaderFieldsOnly));
                    }
                }
                else
                {
                    // Each non-split row becomes exactly one WorkOrder, keeping the table's row
                    // order.
                    FillWorkOrder(oWO, item, UpdateHeaderFieldsOnly);
                    workOrders.Add(oWO);
                }
	        }

	        return workOrders;
        }

        #endregion

        #region Private Methods

        /// <summary>
        /// Lets the base fill the shared fields, then overwrites the numbers, branch and counts
        /// from the aliased columns; conversion failures are caught, so a bad value leaves that
        /// field as the base or default set it.
        /// </summary>
        protected override void FillWorkOrder(WorkOrder order, DataRow row, bool UpdateHeaderFieldsOnly)
        {
        	// Fill header data first
	        base.FillWorkOrder(order, row, UpdateHeaderFieldsOnly);

	        string theString = "";

	        // DBNull is tested first, so the trimming below only ever sees a stored value.
	        if (!row.IsNull("SalesOrderNumber"))
	        {
		        theString = Convert.ToString(row["SalesOrderNumber"]);

				if((theString != null) && (theString.Length > 0))
				{
					try
					{
						// Finds the first digit 1 to 9; zero is not in the set, so leading zeros
						// are skipped along with any prefix.
						int ndxOfFirstNum = theString.IndexOfAny(new char[] {'1','2','3','4','5','6','7','8','9'});
						// Keeps everything from that digit on: "SO00123" gives index 4 and "123",
						// while "SO12A" gives "12A", since characters after the first digit are
						// kept.
						order.SalesOrderNumber = theString.Substring(ndxOfFirstNum, theString.Length - ndxOfFirstNum);
					}
					catch 
					{
						// A value with no digit 1 to 9, such as "ABC" or "000", makes IndexOfAny
						// return -1; Substring then throws ArgumentOutOfRangeException and the
						// untrimmed text is stored.
						order.SalesOrderNumber = theString;
					}
				}
	        }

	        if (!row.IsNull("ShippingBranch")) 
	        {
		        // The branch code is trimmed by the same first-nonzero-digit rule, so "BR07" is
		        // stored as "7".
		        theString = Convert.ToString(row["ShippingBranch"]);

		        if((theString != null) && (theString.Length > 0))
		        {
			        try 
			        {
						int ndxOfFirstNum = theString.IndexOfAny(new char[] {'1','2','3','4','5','6','7','8','9'});
						order.ShippingBranch = theString.Substring(ndxOfFirstNum, theString.Length - ndxOfFirstNum);
			        } 
			        catch 
			        {
				        order.ShippingBranch = theString;
			        }
		        }
	        }

	        // The master line number is stored as text, as the query returned it.
	        if (!row.IsNull("LineNumber")) 
	        {
		        try 
		        {
			        order.LineNumber = row["LineNumber"].ToString();
		        }
		        catch 
		        {

		        }
	        }

	        if (!row.IsNull("WorkOrderNumber"))
	        {
		        theString = Convert.ToString(row["WorkOrderNumber"]);

		        // Unlike the two fields above there is no null test on the string;
		        // Convert.ToString of a non-null value does not return null.
		        if(theString.Length > 0)
		        {
			        try 
			        {
						// Same trimming as the sales order number; this trimmed form is what
						// callers see, while GetOrders must be given the stored form.
						int ndxOfFirstNum = theString.IndexOfAny(new char[] {'1','2','3','4','5','6','7','8','9'});
						order.WorkOrderNumber = theString.Substring(ndxOfFirstNum, theString.Length - ndxOfFirstNum);
			        } 
			        catch
			        {
				        order.WorkOrderNumber = theString;
			        }
		        }
	        }

	        if (!row.IsNull("WindowCount")) 
	        {
		        try 
		        {
			        // Convert.ToInt32 on text such as "12" gives 12; text that is not an integer,
			        // such as "12.5", throws FormatException, and the catch leaves WindowCount
			        // unchanged.
			        order.WindowCount = Convert.ToInt32(row["WindowCount"]);
		        }
		        catch 
		        {

		        }
	        }

	        // Same rule as WindowCount: a value that cannot be converted leaves GlassCount
	        // unchanged.
	        if (!row.IsNull("GlassCount")) 
	        {
		        try 
		        {
			        order.GlassCount = Convert.ToInt32(row["GlassCount"]);
		        }
		        catch
		        {

		        }
	        }
        }

        /// <summary>
        /// Reads shipping settings from the quote header XML into the work order; an empty
        /// QuoteHeader leaves every field untouched.
        /// </summary>
        protected override void LoadQuoteHeader(WorkOrder oWO)
        {
            XmlDocument oXmlDocument = new XmlDocument();
            // With no resolver, LoadXml does not fetch external DTDs or entities while loading the
            // header.
            oXmlDocument.XmlResolver = null;
            if (oWO.QuoteHeader.Length > 0)
            {
                oXmlDocument.LoadXml(oWO.QuoteHeader);
                XmlNode oMenu = oXmlDocument.DocumentElement;
                if (oMenu != null )
                {
                    XmlNode header;
                    XmlNode oNode;
                    // The path is relative to the document element, so the header must sit at
                    // QuoteHeaderData/QuoteHeader directly under the root.
                    header = oMenu.SelectSingleNode("QuoteHeaderData/QuoteHeader");
                    if (header != null)
                    {
                        oNode = header.SelectSingleNode("shippingmethod");
                        if (oNode != null)
                        {
                            // Takes the first attribute by position, not by name, so attribute
                            // order in the stored XML decides which value is read.
                            oWO.ShippingMethod = oNode.Attributes[0].Value;
                        }
						
                        oNode = header.SelectSingleNode("shipzone");

                        oNode = header.SelectSingleNode("dropnumber");
                        if(oNode != null)
                        {
	                        // A dropnumber value that is not an integer throws FormatException
	                        // here, and nothing in this method catches it.
	                        oWO.DropNumber = Convert.ToInt32(oNode.Attributes[0].Value);
                        }
                    }

                    XmlNode shipping;
                    // Shipping is looked up directly under the root element, not inside
                    // QuoteHeaderData.
                    shipping = oMenu.SelectSingleNode("Shipping");
                    if (shipping != null)
                    {
                        XmlNode address;
                        address = shipping.SelectSingleNode("ShippingAddress");
                        // Once Shipping exists, ShippingAddress and each of the nine child
                        // elements must exist with at least one attribute; a missing one throws
                        // NullReferenceException, leaving the fields before it already set.
                        oNode = address.SelectSingleNode("name");
                        oWO.ShippingName = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("address1");
                        oWO.ShippingAddress1 = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("address2");
                        oWO.ShippingAddress2 = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("city");
                        oWO.ShippingCity = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("state");
                        oWO.ShippingState = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("zip");
                        oWO.ShippingZip = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("phone");
                        oWO.ShippingPhone = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("fax");
                        oWO.ShippingFax = oNode.Attributes[0].Value;
                        oNode = address.SelectSingleNode("integrationid");
                        oWO.ShippingIntegrationID = oNode.Attributes[0].Value;
                    }
                }
            }
        }


		public override string GetSplitWorkOrderNumberForLineItem(string LineItemID, string WorkOrderID)
		{
			// The schema flag decides how WorkOrderID is parsed: as an integer under UseFENMEROSchema,
			// otherwise as a Guid. Text in the wrong form throws FormatException from
			// Convert.ToInt32 or from the Guid constructor.
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				return GetSplitWorkOrderNumberForLineItem(new Guid(LineItemID), Convert.ToInt32(WorkOrderID));
			}
			else
			{
				// LineItemID is parsed as a Guid under both settings; only the form of WorkOrderID
				// depends on UseFENMEROSchema.
				return GetSplitWorkOrderNumberForLineItem(new Guid(LineItemID), new Guid(WorkOrderID));
			}
		}

		/// <summary>
		/// Returns an empty string for every input and runs no query.
		/// </summary>
		private string GetSplitWorkOrderNumberForLineItem(Guid LineItemID, int WorkOrderID)
		{
			string wroNum = "";
			return wroNum;
		}

        /// <summary>
        /// Looks up one split work order by the pair of IDs on the Calnovio connection and returns
        /// its WorkOrderNumber, or an empty string when no row matches.
        /// </summary>
        private string GetSplitWorkOrderNumberForLineItem(Guid LineItemID, Guid WorkOrderID)
        {
            string wroNum = "";

            SqlConnection MPconn = GetCalnovioConn();
            
            // Both Guids are written into the text in their standard hyphenated form inside
            // quotes.
            string strSQL = SPLIT_BASE_ORDER_QUERY + " WHERE WorkOrderID = '" + WorkOrderID.ToString() + "' AND LineItemID = '" + LineItemID.ToString() + "'";

            SqlCommand command = new SqlCommand(strSQL, MPconn);
            command.CommandType = CommandType.Text;
            SetCommandTimeOut(ref command);
            // ExecuteReader needs an open connection, so GetCalnovioConn must return one already
            // opened.
            SqlDataReader reader = command.ExecuteReader();
            
            // Only the first row is read; if several rows matched, the rest are ignored.
            if(reader.Read())
            {
                // Convert.ToString turns a DBNull column into an empty string, so a NULL number
                // gives the same result as no row.
                wroNum = Convert.ToString(reader["WorkOrderNumber"]);
            }

            MPconn.Close();
            reader.Close();

            return wroNum;
        }


		protected override string GetWorkOrderNumberForLineItem(string LineItemID, bool dummy)
		{
			// Under UseFENMEROSchema, the V2 method is called, and it always returns an empty string.
			if(m_oSchedulerConfig.UseFENMEROSchema)
			{
				return GetWorkOrderNumberForLineItemV2(new Guid(LineItemID), dummy);
			}
			else
			{
				// The dummy flag does not change the query in the Guid overload below; it is only
				// passed along.
				return GetWorkOrderNumberForLineItem(new Guid(LineItemID), dummy);
			}
		}

		private string GetWorkOrderNumberForLineItemV2(Guid LineItemID, bool dummy)
		{
			string wroNum = "";
			return wroNum;
		}

        /// <summary>
        /// Returns the raw Field1 value of the line item, as aliased WorkOrderNumber, without the
        /// digit trimming FillWorkOrder applies; no matching line item gives an empty string.
        /// </summary>
        private string GetWorkOrderNumberForLineItem(Guid LineItemID, bool dummy)
        {
            string wroNum = "";

            SqlConnection CPconn = GetBraberenConn();
            
            // The line item is matched by its Guid alone, with no status, user or SplitFlag
            // condition.
            string strSQL = BASE_ORDER_QUERY + " WHERE LineItems.LineItemID = '" + LineItemID.ToString() + "'";

            SqlCommand command = new SqlCommand(strSQL, CPconn);
            command.CommandType = CommandType.Text;
            SetCommandTimeOut(ref command);
            SqlDataReader reader = command.ExecuteReader();
            
            if (reader.Read())
            {
                // Only the first row is read, and a NULL Field1 comes back as an empty string.
                wroNum = Convert.ToString(reader["WorkOrderNumber"]);
            }

            reader.Close();
            CPconn.Close();

            return wroNum;
        }
        #endregion
    }
}
