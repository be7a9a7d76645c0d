using System;
using System.Linq;
using System.Collections.Generic;
using System.Collections;
using TormeVex.Scheduling;
using ZALDETIA.Errorhandler;
using System.Xml;
using System.Windows.Forms;
using System.Data.SqlClient;
using System.Data;
using System.Reflection;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// Every database query, lookup and configuration flag goes through the data access object
    /// given to the constructor; besides it the class keeps only the report view it loaded last.
    /// </summary>
    public class Paperwork
    {
        #region Fields

        /// <summary>
        /// Set only when a nonzero view ID is passed, and read right after loading to copy its
        /// fields into the working view.
        /// </summary>
        private IView oViewReport = null;
        /// <summary>
        /// Source of the SchedulerConfiguration flags read here (DealerSystem,
        /// PreventPrintingShippingPaperworkWhenPrinted, DropNumDescPackingSlip,
        /// AllowSplitAssemblies) and of every query, including one back-order count per written
        /// work order.
        /// </summary>
        private BaseDataAccess m_oDataAccess = null;

        #endregion

        #region Constructors

        /// <summary>
        /// Only stores the data access object; no query runs until a packing slip is generated.
        /// </summary>
        public Paperwork(BaseDataAccess oDataAccess)
        {
            m_oDataAccess = oDataAccess;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Forwards with no work order list, filters, status search or existing-order list; the
        /// overload it calls then supplies a Type of 0.
        /// </summary>
        public void GeneratePackingSlip(ShipmentList oShipmentList, string Path, int ViewID, PaperWorkLocation enumPaperWorkLocation)
        {
            GeneratePackingSlip(oShipmentList, Path, ViewID, enumPaperWorkLocation, null, null, null, null);

        }

        /// <summary>
        /// Same as the four-argument form, but passes Type on to the order query used for the Top
        /// location.
        /// </summary>
        public void GeneratePackingSlip(ShipmentList oShipmentList, string Path, int ViewID, PaperWorkLocation enumPaperWorkLocation, int Type)
        {
            GeneratePackingSlip(oShipmentList, Path, ViewID, enumPaperWorkLocation, null, null, null, null, Type);

        }
        /// <summary>
        /// Supplies a Type of 0 to the main overload.
        /// </summary>
        public void GeneratePackingSlip(ShipmentList oShipmentList, string Path, int ViewID, PaperWorkLocation enumPaperWorkLocation, WorkOrderList oWorkOrderList, FilterList filterList, StatusSearch statusSearch, List<int> ExistWorkOrders)
        {
            GeneratePackingSlip(oShipmentList, Path, ViewID, enumPaperWorkLocation, oWorkOrderList, filterList, statusSearch, ExistWorkOrders, 0);
        }
        /// <summary>
        /// Loads the orders once into a single view shared by all shipments, then writes the file
        /// at Path in one pass: PackingSlips, then per shipment a Header and Customers, then per
        /// customer its WorkOrders. ViewID 0 selects the default layout; any other value loads that
        /// report view and uses the report layout for every shipment. Type is only passed to the
        /// Top query. Nothing is returned, and a failure shows only as the error dialog.
        /// </summary>
        public void GeneratePackingSlip(ShipmentList oShipmentList, string Path, int ViewID, PaperWorkLocation enumPaperWorkLocation, WorkOrderList oWorkOrderList, FilterList filterList, StatusSearch statusSearch, List<int> ExistWorkOrders, int Type)
        {
            // Number of default fields before report fields are appended; GenerateWorkOrder uses
            // it as the index where report fields begin. It stays 0 when ViewID is 0, where it
            // plays no part.
            int NumberOfFields = 0;
            // wr is declared outside the try so the finally block can flush and close it after a
            // failure.
            IView oView = null; XmlTextWriter wr = null;
            try
            {

                // The timer is disposed when this block ends, also when an exception leaves the
                // block before the catch runs.
                using (new ViewPerformanceTimer("GeneratePackingSlip", "Finished generating report XML", oView))
                {
                    // The default packing-slip layout depends on the DealerSystem flag; its items
                    // are cleared below, so only its fields are kept.
                    oView = ShippingView.GenerateDefaultViewPackingSlip(m_oDataAccess.SchedulerConfiguration.DealerSystem);
                    if (ViewID != 0)
                    {
                        // Example: with 10 default fields and a 3-field report view, fields 0 to 9
                        // are the defaults, fields 10 to 12 are the report's, and NumberOfFields
                        // is 10.
                        NumberOfFields = oView.Fields.Count;
                        oViewReport = m_oDataAccess.GetViewByID(ViewID);
                        oView.Fields.AddRange(oViewReport.Fields);
                    }
                    // Starts from an empty item list, so the only items are those loaded by the
                    // branch for the chosen location.
                    oView.ViewItems.Clear();

                    if (enumPaperWorkLocation == PaperWorkLocation.Top)
                    {
                        List<Guid> workOrderGroupIDs = new List<Guid>();
                        // Collects the ID of every work order group on every shipment, in shipment
                        // order and with repeats kept; the helper hands back a new list through
                        // the ref parameter.
                        GetWorkOrderGroupsFromShipment(oShipmentList, ref workOrderGroupIDs);
                        string shippingCondition = string.Empty;
                        // When this setting is on, the extra SQL condition skips orders whose
                        // PackingSlipPrinted flag is set, and a NULL flag counts as not printed.
                        if (m_oDataAccess.SchedulerConfiguration.PreventPrintingShippingPaperworkWhenPrinted)
                        {
                            shippingCondition = " AND ISNULL(WorkOrders.PackingSlipPrinted,0) = 0 ";
                        }
                        // Fills oView's items with the orders of those groups, narrowed by the
                        // condition and by Type.
                        m_oDataAccess.GetOrdersForWorkOrderGroup(oView, workOrderGroupIDs, shippingCondition, Type);
                    }
                    else if (enumPaperWorkLocation == PaperWorkLocation.Bottom)
                    {
                        // Fills oView from the caller's work order list, filters and status search
                        // instead of from the shipments.
                        GetWorkOrdersforPackingSlip(oView, oWorkOrderList, filterList, statusSearch, ExistWorkOrders);
                    }

                    // Creates or overwrites the file at Path; a null encoding makes the writer use
                    // UTF-8. No XML declaration is written because WriteStartDocument is not
                    // called.
                    wr = new XmlTextWriter(Path, null);
                    wr.Formatting = Formatting.Indented;
                    wr.WriteStartElement("PackingSlips");

                    // Every shipment reads the same oView, so an order that matches two shipments
                    // appears on both slips.
                    for (int i = 0; i < oShipmentList.Count; i++)
                    {
                        Shipment oShipment = oShipmentList[i];

                        // Created fresh for each shipment, so the orders and customers of one slip
                        // do not carry into the next.
                        WorkOrderList oWOL = new WorkOrderList();
                        ArrayList alCustomers = new ArrayList();

                        WorkOrderGroup oWOG;
                        List<Guid> IDs;
                        // Default layout: gathers the shipment's orders into a plain
                        // WorkOrderList.
                        if (ViewID == 0)
                        {
                            // Each loaded order is compared with the shipment's groups. For
                            // shipment number 0 it is matched by line item against the orders
                            // inside each group; otherwise it is matched by its work order group
                            // ID. In the group-ID case the break ends the search over groups,
                            // while in the line-item case it leaves only the inner loop and the
                            // search goes on with the next group.
                            for (int ind = 0; ind < oView.ViewItems.Count; ind++)
                            {
                                // Each view item's tag holds its WorkOrder; the cast expects every
                                // loaded item to carry a WorkOrderViewTag.
                                WorkOrder oScheOrder = ((WorkOrderViewTag)((ViewItem)oView.ViewItems[ind]).Tag).WorkOrder;
                                for (int j = 0; j < oShipment.WorkOrderGroups.Count; j++)
                                {
                                    WorkOrderGroup oOrderGroup = oShipment.WorkOrderGroups[j];
                                    if (oShipment.ShipmentNumber == 0)
                                    {
                                        for (int k = 0; k < oOrderGroup.WorkOrders.Count; k++)
                                        {
                                            WorkOrder oOrder = oOrderGroup.WorkOrders[k];
                                            if (oScheOrder.LineItemID == oOrder.LineItemID)
                                            {
                                                oWOL.Add(oScheOrder);
                                                break;
                                            }
                                        }
                                    }
                                    else if (oScheOrder.WorkOrderGroupID == oOrderGroup.ID)
                                    {
                                        oWOL.Add(oScheOrder);
                                        break;
                                    }
                                }
                            }

                            // Sort keys in order: drop number (descending when
                            // DropNumDescPackingSlip is set), then quote number, line number and
                            // work order number. SortMe returns the sorted list, so the result is
                            // reassigned.
                            oWOL.ClearSortOrder();
                            if (m_oDataAccess.SchedulerConfiguration.DropNumDescPackingSlip)
                                oWOL.AddSortColumn(new WorkOrder.clsSortByDropNumberDesc());
                            else
                                oWOL.AddSortColumn(WorkOrder.SortByDropNumber);

                            oWOL.AddSortColumn(WorkOrder.SortByQuoteNumber);
                            oWOL.AddSortColumn(WorkOrder.SortByLineNumber);
                            oWOL.AddSortColumn(WorkOrder.SortByWorkOrderNumber);
                            oWOL = oWOL.SortMe();
                            // Grouping walks the sorted list, so customers appear in the order of
                            // their first sorted work order, and each customer's orders keep the
                            // sorted order.
                            alCustomers = GroupWorkOrdersByCustomer(oWOL);
                        }
                        else
                        {
                            // In report-view mode only this shipment's orders are grouped.
                            // GroupSplittedWorkOrders removes duplicate line items from that
                            // per-shipment view, so oView itself keeps all items.
                            IView oShipmentView = oView.CloneMe();
                            oShipmentView.ViewItems.Clear();
                            for (int ind = 0; ind < oView.ViewItems.Count; ind++)
                            {
                                ViewItem oItem = (ViewItem)oView.ViewItems[ind];
                                // IsOrderInShipment applies the same two matching rules as the
                                // default layout.
                                if (IsOrderInShipment(((WorkOrderViewTag)oItem.Tag).WorkOrder, oShipment))
                                    oShipmentView.ViewItems.Add(oItem);
                            }
                            // Collapsing runs before grouping, so each customer receives items
                            // that are already collapsed.
                            GroupSplittedWorkOrders(oShipmentView);
                            alCustomers = GroupWorkOrdersByCustomer(oShipmentView);
                        }

                        wr.WriteStartElement("PackingSlip");

                        wr.WriteStartElement("Header");
                        // The Header content comes from ReportingHelper, built from the shipment
                        // and the data access object.
                        ReportingHelper.GenerateShipmentInfo(wr, oShipment, m_oDataAccess);
                        wr.WriteEndElement(); // END Header element.

                        wr.WriteStartElement("Customers");
                        // oWOG and IDs persist across all customers of this shipment. oWOG is the
                        // group the last order was merged into, and IDs holds the line items
                        // already listed for that group.
                        oWOG = new WorkOrderGroup();
                        IDs = new List<Guid>();
                        if (ViewID == 0)
                        {
                            for (int j = 0; j < alCustomers.Count; j++)
                            {
                                // order holds the group each listed work order was merged into,
                                // and orderItems holds the work order itself; both are filled in
                                // the same step, so index m pairs them.
                                List<WorkOrderGroup> order = new List<WorkOrderGroup>();
                                List<WorkOrder> orderItems = new List<WorkOrder>();
                                CustomerWorkOrders oCW = (CustomerWorkOrders)alCustomers[j];
                                wr.WriteStartElement("Customer");
                                GenerateCustomerInfo(wr, oCW.CustInfo);
                                wr.WriteStartElement("WorkOrders");
                                for (int k = 0; k < oCW.WorkOrders.Count; k++)
                                {
                                    WorkOrder oOrder = oCW.WorkOrders[k];
                                    bool ispresent = false;
                                    // A change of group starts a new run: IDs is cleared and the
                                    // shipment's groups are searched for the order's group. If the
                                    // group is found, it becomes oWOG and its comment is replaced
                                    // by the order's comment; if not, oWOG ends as a new empty
                                    // group carrying the order's comment.
                                    if (oWOG.ID != oOrder.WorkOrderGroupID)
                                    {
                                        IDs.Clear();
                                        for (int l = 0; l < oShipment.WorkOrderGroups.Count; l++)
                                        {
                                            // oWOG is reassigned on every pass, so after a miss on
                                            // the last group it is a new empty group, not one left
                                            // from an earlier order.
                                            oWOG = oShipment.WorkOrderGroups[l];
                                            if (oOrder.WorkOrderGroupID == oWOG.ID)
                                            {
                                                oWOG.Comment = oOrder.Comment;
                                                break;
                                            }
                                            else
                                            {
                                                oWOG = new WorkOrderGroup();
                                                oWOG.Comment = oOrder.Comment;
                                            }
                                        }
                                    }
                                    else if (oOrder.Comment.Length > 0)
                                    {
                                        // Further orders of the same group add their non-empty
                                        // comments on new lines. Example: two orders of one group
                                        // with comments "A" and "B" give the group comment "A",
                                        // then "A" followed by a newline and "B".
                                        if (oWOG.Comment.Length > 0)
                                        {
                                            oWOG.Comment += Environment.NewLine;
                                        }
                                        oWOG.Comment += oOrder.Comment;
                                    }

                                    // Only the first order of each line item within the current
                                    // group run is listed; later orders with the same line item
                                    // are skipped, though their comments have already been added
                                    // to the group.
                                    for (int l = 0; l < IDs.Count; l++)
                                    {
                                        if (oOrder.LineItemID == IDs[l])
                                        {
                                            ispresent = true;
                                            break;
                                        }
                                    }
                                    if (!ispresent)
                                    {
                                        // The listed order takes the group's container code,
                                        // shipped quantity, quantity and group number, so these
                                        // elements show group values instead of the order's own.
                                        // The order is also added to the group's WorkOrders
                                        // collection, which for a found group is the shipment's
                                        // own object.
                                        IDs.Add(oOrder.LineItemID);
                                        oOrder.ContainerCode = oWOG.ContainerCode;
                                        oOrder.QuantityShipped = oWOG.ShippedQuantity;
                                        oOrder.WorkOrderQty = oWOG.Quantity;
                                        oOrder.WorkOrderNumber = oWOG.WorkOrderGroupNumber;
                                        oWOG.WorkOrders.Add(oOrder);
                                        order.Add(oWOG);
                                        orderItems.Add(oOrder);
                                    }
                                }
                                // Each listed work order is written with its group's
                                // combined comment. Comments appended after the group was added
                                // are included, because the group object is shared.
                                for (int m = 0; m < order.Count; m++)
                                {
                                    WorkOrder workOrder = orderItems[m];
                                    workOrder.Comment = order[m].Comment;
                                    wr.WriteStartElement("WorkOrder");
                                    GenerateWorkOrder(wr, workOrder, oShipment);
                                    wr.WriteEndElement(); // END WorkOrder element.
                                }
                                wr.WriteEndElement(); // END WorkOrders element.

                                wr.WriteEndElement(); // END Customer element.
                                // Flushing after each customer pushes the finished Customer
                                // element to the file.
                                wr.Flush();
                            }
                        }
                        else
                        {
                            // Report layout: alCustomers holds ViewClient entries, each carrying
                            // its customer info and a view of that customer's collapsed items.
                            for (int j = 0; j < alCustomers.Count; j++)
                            {
                                ViewClient oCW = (ViewClient)alCustomers[j];
                                wr.WriteStartElement("Customer");
                                GenerateCustomerInfo(wr, ((CustomerWorkOrders)oCW).CustInfo);
                                wr.WriteStartElement("WorkOrders");
                                for (int k = 0; k < oCW.View.ViewItems.Count; k++)
                                {
                                    ViewItem oOrder = oCW.View.ViewItems[k] as ViewItem;
                                    wr.WriteStartElement("WorkOrder");
                                    // Passes the full view and NumberOfFields so that the report
                                    // fields after the defaults can be paired with each item's
                                    // values.
                                    GenerateWorkOrder(wr, oOrder, oView, NumberOfFields, oShipment);
                                    wr.WriteEndElement(); // END WorkOrder element.
                                }
                                wr.WriteEndElement(); // END WorkOrders element.

                                wr.WriteEndElement(); // END Customer element.
                                wr.Flush();
                            }
                        }

                        // Closes Customers and PackingSlip for this shipment; PackingSlips is
                        // closed after the loop.
                        wr.WriteEndElement(); // END Customers element.
                        wr.WriteEndElement(); // END PackingSlip element.
                    }
                    wr.WriteEndElement(); // END PackingSlips element.
                }
            }
            catch (Exception exp)
            {
                // The exception is shown to the user and not rethrown, so the caller continues as
                // if the call had finished; the file keeps whatever was written before the
                // failure.
                ErrorHandler err = new ErrorHandler(exp);
                err.ShowDialog();
                err.Dispose();
            }
            finally
            {
                // Runs both after success and after a caught failure.
                if (wr != null)
                {
                    wr.Flush();
                    wr.Close();
                }
                wr = null;
            }
        }

        /// <summary>
        /// Adds the ID of every group on every shipment to a new list, handed back through the ref
        /// parameter, and builds a SQL IN condition from the same IDs. Example: groups g1 and g2
        /// give "WorkOrderGroupID in('g1','g2')", with the trailing comma dropped by the Substring
        /// step.
        /// </summary>
        private static string GetWorkOrderGroupsFromShipment(ShipmentList oShipmentList, ref List<Guid> oWorkOrderGroupIDs)
        {
            string sIDsCondition = "WorkOrderGroupID in(";
            // The caller's list is replaced, not appended to.
            oWorkOrderGroupIDs = new List<Guid>();
            for (int i = 0; i < oShipmentList.Count; i++)
            {
                Shipment oShipment = oShipmentList[i];

                for (int j = 0; j < oShipment.WorkOrderGroups.Count; j++)
                {
                    WorkOrderGroup oOrderGroup = oShipment.WorkOrderGroups[j];
                    oWorkOrderGroupIDs.Add(oOrderGroup.ID);
                    sIDsCondition += "'" + oOrderGroup.ID.ToString() + "',";
                }
            }

            sIDsCondition = sIDsCondition.Substring(0, sIDsCondition.Length - 1) + ")";
            return sIDsCondition;
        }

        /// <summary>
        /// Collapses view items that share a line item into one, and sets the container code, work
        /// order number and ship quantity on the kept order through database lookups over one
        /// connection. For each item k, later items with the same line item are counted and marked
        /// for removal, and item k gets a quantity of matches plus one. An item with no later match
        /// gets quantity 1 if the database reports its line item as split, and its ordered Quantity
        /// otherwise. Example: line items L1, L1, L2, L1 end as L1 with quantity 3 followed by L2.
        /// </summary>
        private void GroupSplittedWorkOrders(IView oView)
        {
            // Marked items are collected in a second view and removed only after the scan, so
            // indexes k and j keep pointing at the same items while the scan runs.
            IView WorkOrderGroupsNeedsToBeRemoved = oView.CloneMe();
            // One new connection serves every lookup in the scan and is disposed in the finally
            // block.
            SqlConnection connection = (SqlConnection)m_oDataAccess.GetConnection(BaseDataAccess.DatabaseConnectionOption.NewConnection);
            try
            {
            for (int k = 0; k < oView.ViewItems.Count; k++)
            {
                int SplitNumber = 0;
                bool FoundSplitWorkOrders = false;

                WorkOrder mainorder = ((WorkOrderViewTag)((ViewItem)oView.ViewItems[k]).Tag).WorkOrder;

                // Scans backward from the last item down to k + 1, so item k is compared only with
                // the items after it.
                for (int j = oView.ViewItems.Count - 1; j > k; j--)
                {
                    ViewItem viewitem = (ViewItem)oView.ViewItems[j];
                    WorkOrder splitorder = ((WorkOrderViewTag)viewitem.Tag).WorkOrder;
                    if (mainorder.LineItemID == splitorder.LineItemID)
                    {

                        FoundSplitWorkOrders = true;
                        SplitNumber++;
                        WorkOrderGroupsNeedsToBeRemoved.ViewItems.Add(viewitem);
                    }
                }

                // Both branches fetch the same container code and work order number; they differ
                // only in how WorkOrderQty is set.
                if (FoundSplitWorkOrders)
                {
                    mainorder.ContainerCode =
                        m_oDataAccess.GetContainerCodeForLineItem(mainorder.WorkOrderGroupID, connection);
                    mainorder.WorkOrderNumber =
                        m_oDataAccess.GetWorkOrderNumberForLineItem(mainorder.LineItemID, connection);
                    // Example: a kept item with two later duplicates gets 2 + 1 = 3.
                    mainorder.WorkOrderQty = SplitNumber + 1;
                }
                else
                {
                    mainorder.ContainerCode =
                        m_oDataAccess.GetContainerCodeForLineItem(mainorder.WorkOrderGroupID, connection);
                    mainorder.WorkOrderNumber =
                        m_oDataAccess.GetWorkOrderNumberForLineItem(mainorder.LineItemID, connection);
                    // With no duplicate in this view, a split line item counts as one piece, and
                    // an unsplit one ships its full Quantity.
                    if (m_oDataAccess.IsWorkOrderSplit(mainorder.LineItemID, connection))
                        mainorder.WorkOrderQty = 1;
                    else
                        mainorder.WorkOrderQty = mainorder.Quantity;
                }
            }
            }
            finally
            {
                // The connection is disposed even when a data call above throws.
                if (connection != null)
                {
                    connection.Dispose();
                }
            }
            // Removal runs after the connection is disposed, because it needs no database access.
            for (int a = 0; a < WorkOrderGroupsNeedsToBeRemoved.ViewItems.Count; a++)
            {
                ViewItem item = (ViewItem)WorkOrderGroupsNeedsToBeRemoved.ViewItems[a];
                oView.ViewItems.Remove(item);
            }
        }

        /// <summary>
        /// Builds a customer key from the ship-to fields of each item's order. The item is appended
        /// to the first customer with the same name, first address line and city, ignoring case and
        /// surrounding spaces; otherwise a new ViewClient is created for it. A customer's other
        /// fields, such as zip and phone, come from its first order, and customers keep the order
        /// in which they first appear.
        /// </summary>
        private ArrayList GroupWorkOrdersByCustomer(IView oView)
        {
            ViewClient oCW = null;
            ArrayList alCustomers = new ArrayList();
            for (int i = 0; i < oView.ViewItems.Count; i++)
            {

                ViewItem vi = (ViewItem)oView.ViewItems[i];
                WorkOrder woO = ((WorkOrderViewTag)vi.Tag).WorkOrder;

                CustomerInfo oCI;
                oCI = new CustomerInfo();
                oCI.ShippingNumber = woO.ShipmentNumber;
                oCI.ShippingName = woO.ShipName;
                oCI.ShippingAddress1 = woO.ShipAddress1;
                oCI.ShippingAddress2 = woO.ShipAddress2;
                oCI.ShippingAddress3 = woO.ShipAddress3;
                oCI.ShippingCity = woO.ShipCity;
                oCI.ShippingState = woO.ShipState;
                oCI.ShippingZip = woO.ShipZip;
                oCI.ShippingPhone = woO.ShipPhone;
                oCI.ShippingFax = woO.ShipFax;
                oCI.ShippingIntegrationID = woO.ShipIntegrationID;
                oCI.ShippingBranch = woO.ShippingBranch;
                oCI.ShippingZone = woO.ShippingZone;
                oCI.ShippingZone2 = woO.ShippingZone2;
                oCI.ShippingMethod = woO.ShippingMethod;
                oCI.ShippingMethod2 = woO.ShippingMethod2;
                oCI.ShippingClientIntegrationID = woO.ClientIntegrationID;

                // FindCustomerInfo compares only the name, first address line and city, so orders
                // that differ in zip or phone still join one customer.
                int index = FindCustomerInfo(alCustomers, oCI);
                if (index >= 0)
                {
                    oCW = (ViewClient)alCustomers[index];
                    oCW.View.ViewItems.Add(vi);
                }
                else
                {
                    oCW = new ViewClient();
                    ((CustomerWorkOrders)oCW).CustInfo = oCI;
                    oCW.View.ViewItems.Add(vi);
                    alCustomers.Add(oCW);
                }
            }
            return alCustomers;
        }

        /// <summary>
        /// Same grouping as the view overload, but collects WorkOrder objects into
        /// CustomerWorkOrders entries for the default layout.
        /// </summary>
        private ArrayList GroupWorkOrdersByCustomer(WorkOrderList oWOL)
        {
            CustomerWorkOrders oCW = null;
            ArrayList alCustomers = new ArrayList();
            for (int i = 0; i < oWOL.Count; i++)
            {
                WorkOrder woO = oWOL[i];

                CustomerInfo oCI;
                oCI = new CustomerInfo();
                oCI.ShippingNumber = woO.ShipmentNumber;
                oCI.ShippingName = woO.ShipName;
                oCI.ShippingAddress1 = woO.ShipAddress1;
                oCI.ShippingAddress2 = woO.ShipAddress2;
                oCI.ShippingAddress3 = woO.ShipAddress3;
                oCI.ShippingCity = woO.ShipCity;
                oCI.ShippingState = woO.ShipState;
                oCI.ShippingZip = woO.ShipZip;
                oCI.ShippingPhone = woO.ShipPhone;
                oCI.ShippingFax = woO.ShipFax;
                oCI.ShippingIntegrationID = woO.ShipIntegrationID;
                oCI.ShippingBranch = woO.ShippingBranch;
                oCI.ShippingZone = woO.ShippingZone;
                oCI.ShippingZone2 = woO.ShippingZone2;
                oCI.ShippingMethod = woO.ShippingMethod;
                oCI.ShippingMethod2 = woO.ShippingMethod2;
                oCI.ShippingClientIntegrationID = woO.ClientIntegrationID;

                int index = FindCustomerInfo(alCustomers, oCI);
                if (index >= 0)
                {
                    oCW = (CustomerWorkOrders)alCustomers[index];
                    oCW.WorkOrders.Add(woO);
                }
                else
                {
                    oCW = new CustomerWorkOrders();
                    oCW.CustInfo = oCI;
                    oCW.WorkOrders.Add(woO);
                    alCustomers.Add(oCW);
                }
            }
            return alCustomers;
        }

        /// <summary>
        /// Writes the customer block as child elements of the current Customer element, in a fixed
        /// order. WriteString escapes markup characters, and a null or empty value gives an element
        /// with no text.
        /// </summary>
        private static void GenerateCustomerInfo(XmlTextWriter myXmlTextWriter, CustomerInfo oCI)
        {
            // create node: <Number>value</Number>
            myXmlTextWriter.WriteStartElement("Number");
            myXmlTextWriter.WriteString(oCI.ShippingNumber.ToString());
            myXmlTextWriter.WriteEndElement(); // END Number element.

            // create node: <ClientIntegrationID>value</ClientIntegrationID>
            myXmlTextWriter.WriteStartElement("ClientIntegrationID");
            myXmlTextWriter.WriteString(oCI.ShippingClientIntegrationID);
            myXmlTextWriter.WriteEndElement(); // END ClientIntegrationID element.

            // create node: <IntegrationID>value</IntegrationID>
            myXmlTextWriter.WriteStartElement("IntegrationID");
            myXmlTextWriter.WriteString(oCI.ShippingIntegrationID);
            myXmlTextWriter.WriteEndElement(); // END IntegrationID element.

            // create node: <Name>value</Name>
            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(oCI.ShippingName);
            myXmlTextWriter.WriteEndElement(); // END Name element.

            // create node: <ShippingAddress1>value</ShippingAddress1>
            myXmlTextWriter.WriteStartElement("ShippingAddress1");
            myXmlTextWriter.WriteString(oCI.ShippingAddress1);
            myXmlTextWriter.WriteEndElement(); // END ShippingAddress1 element.

            // create node: <ShippingAddress2>value</ShippingAddress2>
            myXmlTextWriter.WriteStartElement("ShippingAddress2");
            myXmlTextWriter.WriteString(oCI.ShippingAddress2);
            myXmlTextWriter.WriteEndElement(); // END ShippingAddress2 element.

            // create node: <ShippingAddress3>value</ShippingAddress3>
            myXmlTextWriter.WriteStartElement("ShippingAddress3");
            myXmlTextWriter.WriteString(oCI.ShippingAddress3);
            myXmlTextWriter.WriteEndElement(); // END ShippingAddress3 element.

            // create node: <City>value</City>
            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(oCI.ShippingCity);
            myXmlTextWriter.WriteEndElement(); // END City element.

            // create node: <State>value</State>
            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(oCI.ShippingState);
            myXmlTextWriter.WriteEndElement(); // END State element.

            // create node: <Zip>value</Zip>
            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(oCI.ShippingZip);
            myXmlTextWriter.WriteEndElement(); // END Zip element.

            // create node: <Phone>value</Phone>
            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(oCI.ShippingPhone);
            myXmlTextWriter.WriteEndElement(); // END Phone element.

            // create node: <Fax>value</Fax>
            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(oCI.ShippingFax);
            myXmlTextWriter.WriteEndElement(); // END Fax element.

            // create node: <Zone>value</Zone>
            myXmlTextWriter.WriteStartElement("Zone");
            myXmlTextWriter.WriteString(oCI.ShippingZone);
            myXmlTextWriter.WriteEndElement(); // END Zone element.

            // create node: <Zone2>value</Zone2>
            myXmlTextWriter.WriteStartElement("Zone2");
            myXmlTextWriter.WriteString(oCI.ShippingZone2);
            myXmlTextWriter.WriteEndElement(); // END Zone2 element.

            // create node: <Method>value</Method>
            myXmlTextWriter.WriteStartElement("Method");
            myXmlTextWriter.WriteString(oCI.ShippingMethod);
            myXmlTextWriter.WriteEndElement(); // END Method element.

            // create node: <Method2>value</Method2>
            myXmlTextWriter.WriteStartElement("Method2");
            myXmlTextWriter.WriteString(oCI.ShippingMethod2);
            myXmlTextWriter.WriteEndElement(); // END Method2 element.
        }

        /// <summary>
        /// Writes the standard elements for the item's order, then one element per report field.
        /// ind counts image fields among the first iStartFrom view fields, and count is the number
        /// of report fields. The loop walks the item's last count values and pairs value i with
        /// view field i + ind, which lines up when the item holds no value for image fields.
        /// Example: 12 view fields, iStartFrom 10 with 2 image fields among them, and an item with
        /// 10 values: i runs from 8 to 9 and reads view fields 10 and 11.
        /// </summary>
        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, ViewItem oViewItem, IView oView, int iStartFrom, Shipment shipment)
        {

            WorkOrder order = ((WorkOrderViewTag)oViewItem.Tag).WorkOrder;

            GenerateWorkOrder(myXmlTextWriter, order, shipment);

            int ind = 0;
            for (int i = 0; i < iStartFrom; i++)
            {
                if (oView.Fields[i].FieldType == ViewFieldType.Image)
                {
                    ind++;
                }
            }

            int count = oView.Fields.Count - iStartFrom;
            for (int i = oViewItem.Fields.Count - count; i < oViewItem.Fields.Count; i++)
            {
                IViewValue oViewValue = (IViewValue)oViewItem.Fields[i];
                ViewField oViewField = (ViewField)oView.Fields[i + ind];

                // Field names are trimmed and stripped of the characters listed in
                // EscapeXMLStartElement; the value is cast to String, so each report value has to
                // be a string or null.
                myXmlTextWriter.WriteStartElement(EscapeXMLStartElement(oViewField.Name.Trim()));
                myXmlTextWriter.WriteString((String)oViewValue.Value);
                myXmlTextWriter.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes the fixed elements for one work order: numbers, dates, the bill-to, sold-to and
        /// ship-to blocks, values from the quote header XML, quantities, prices, optional dealer PO
        /// data, extra data and optional assemblies. For internal shipments the ship-to comes from
        /// the receiving branch, and that step changes the order object in place.
        /// </summary>
        private void GenerateWorkOrder(XmlTextWriter myXmlTextWriter, WorkOrder order, Shipment shipment)
        {
            XmlDocument xmldoc = new XmlDocument();
            // Without a quote header the document stays empty and every quote header lookup below
            // runs against it; a malformed header makes LoadXml throw, which ends generation in
            // the caller's catch.
            if (!string.IsNullOrEmpty(order.QuoteHeader))
            {
                xmldoc.LoadXml(order.QuoteHeader);
            }
            // create node: <SalesOrderNumber>value</SalesOrderNumber>
            myXmlTextWriter.WriteStartElement("SalesOrderNumber");
            myXmlTextWriter.WriteString(order.SalesOrderNumber);
            myXmlTextWriter.WriteEndElement(); // END SalesOrderNumber element.

            // create node: <LineItemNumber>value</LineItemNumber> 
            myXmlTextWriter.WriteStartElement("LineItemNumber");
            myXmlTextWriter.WriteString(order.LineNumber);
            myXmlTextWriter.WriteEndElement(); // END LineNumber element.


            // create node: <WorkOrderNumber>value</WorkOrderNumber>
            myXmlTextWriter.WriteStartElement("WorkOrderNumber");
            myXmlTextWriter.WriteString(order.WorkOrderNumber);
            myXmlTextWriter.WriteEndElement(); // END WorkOrderNumber element.


            // create node: <Series>value</Series>
            myXmlTextWriter.WriteStartElement("Series");
            myXmlTextWriter.WriteString(order.Series);
            myXmlTextWriter.WriteEndElement(); // END Series element.

            // create node: <ShipDate>value</ShipDate>
            myXmlTextWriter.WriteStartElement("ShipDate");
            // A MinValue date leaves the element empty; other dates use the current culture's
            // short date format.
            if (order.ShipDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.ShipDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement(); // END ShipDate element.

            // create node: <PlanShipDate>value</PlanShipDate>
            myXmlTextWriter.WriteStartElement("PlanShipDate");
            if (order.PlanShipDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.PlanShipDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement(); // END PlanShipDate element.

            // create node: <RequestedDate>value</RequestedDate>
            myXmlTextWriter.WriteStartElement("RequestedDate");
            if (order.RequestDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.RequestDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement(); // END RequestedDate element.

            // create node: <CompletedDate>value</CompletedDate>
            myXmlTextWriter.WriteStartElement("CompletedDate");
            if (order.CompletedDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.CompletedDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement(); // END CompletedDate element.

            // create node: <JobName>value</JobName>
            myXmlTextWriter.WriteStartElement("JobName");
            myXmlTextWriter.WriteString(order.JobName);
            myXmlTextWriter.WriteEndElement(); // END JobName element.

            // create node: <OrderDate>value</OrderDate>
            myXmlTextWriter.WriteStartElement("OrderDate");
            if (order.OrderDate != DateTime.MinValue)
            {
                myXmlTextWriter.WriteString(order.OrderDate.ToShortDateString());
            }
            myXmlTextWriter.WriteEndElement(); // END OrderDate element.

            //Quantity  
            myXmlTextWriter.WriteStartElement("Quantity");
            // Quantity and QuantityOrdered both carry order.Quantity, while ShipQuantity below
            // carries WorkOrderQty.
            myXmlTextWriter.WriteString(order.Quantity.ToString());
            myXmlTextWriter.WriteEndElement(); // END Quantity element.

            // create node: <PONumber>value</PONumber>
            myXmlTextWriter.WriteStartElement("PONumber");
            myXmlTextWriter.WriteString(order.PONumber);
            myXmlTextWriter.WriteEndElement(); // END PONumber element.

            // create node: <Warehouse>value</Warehouse>
            myXmlTextWriter.WriteStartElement("Warehouse");
            myXmlTextWriter.WriteString(order.Warehouse);
            myXmlTextWriter.WriteEndElement(); // END Warehouse element.

            // create node: <ContainerCode>value</ContainerCode>
            myXmlTextWriter.WriteStartElement("ContainerCode");
            myXmlTextWriter.WriteString(order.ContainerCode);
            myXmlTextWriter.WriteEndElement(); // END ContainerCode element.

            // create node: <TrackingNumber>value</TrackingNumber>
            myXmlTextWriter.WriteStartElement("TrackingNumber");
            myXmlTextWriter.WriteString(order.TrackingNumber);
            myXmlTextWriter.WriteEndElement(); // END TrackingNumber element.

            //create node: <WorkOrderComment>value</WorkOrderComment>
            myXmlTextWriter.WriteStartElement("WorkOrderComment");
            myXmlTextWriter.WriteString(order.Comment);
            myXmlTextWriter.WriteEndElement(); // END WorkOrderComment element.

            //******* Bill To *******//
            myXmlTextWriter.WriteStartElement("BillTo");

            // create node: <Name>value</Name>
            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.BillName);
            myXmlTextWriter.WriteEndElement(); // END Name element.

            // create node: <Address1>value</Address1>
            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.BillAddress1);
            myXmlTextWriter.WriteEndElement(); // END Address1 element.

            // create node: <Address2>value</Address2>
            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.BillAddress2);
            myXmlTextWriter.WriteEndElement(); // END Address2 element.

            // create node: <Address3>value</Address3>
            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.BillAddress3);
            myXmlTextWriter.WriteEndElement(); // END Address3 element.

            // create node: <City>value</City>
            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.BillCity);
            myXmlTextWriter.WriteEndElement(); // END City element.

            // create node: <State>value</State>
            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.BillState);
            myXmlTextWriter.WriteEndElement(); // END State element.

            // create node: <Zip>value</Zip>
            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.BillZip);
            myXmlTextWriter.WriteEndElement(); // END Zip element.

            // create node: <Phone>value</Phone>
            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.BillPhone);
            myXmlTextWriter.WriteEndElement(); // END Phone element.

            // create node: <Fax>value</Fax>
            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.BillFax);
            myXmlTextWriter.WriteEndElement(); // END Fax element.

            myXmlTextWriter.WriteEndElement(); // END BillTo element.

            //**** Sold To ****//
            myXmlTextWriter.WriteStartElement("SoldTo");

            // create node: <Name>value</Name>
            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.ShippingName);
            myXmlTextWriter.WriteEndElement(); // END Name element.

            // create node: <Address1>value</Address1>
            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.ShippingAddress1);
            myXmlTextWriter.WriteEndElement(); // END Address1 element.

            // create node: <Address2>value</Address2>
            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.ShippingAddress2);
            myXmlTextWriter.WriteEndElement(); // END Address2 element.

            // create node: <Address3>value</Address3>
            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.ShippingAddress3);
            myXmlTextWriter.WriteEndElement(); // END Address3 element.

            // create node: <City>value</City>
            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.ShippingCity);
            myXmlTextWriter.WriteEndElement(); // END City element.

            // create node: <State>value</State>
            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.ShippingState);
            myXmlTextWriter.WriteEndElement(); // END State element.

            // create node: <Zip>value</Zip>
            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.ShippingZip);
            myXmlTextWriter.WriteEndElement(); // END Zip element.

            // create node: <Phone>value</Phone>
            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.ShippingPhone);
            myXmlTextWriter.WriteEndElement(); // END Phone element.

            // create node: <Fax>value</Fax>
            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.ShippingFax);
            myXmlTextWriter.WriteEndElement(); // END Fax element.

            myXmlTextWriter.WriteEndElement(); // END SoldTo element.

            //*** Ship To ***// 
            myXmlTextWriter.WriteStartElement("ShipTo");
            // For an internal shipment with a receiving branch ID other than 0, the ship-to fields
            // are overwritten from the first row of that branch; with no row, the order's own
            // ship-to is kept. Customer grouping ran earlier, so the Customer element still shows
            // the order's original ship-to.
            if (shipment.IsInternal)
            {
                DataTable dtBranch = null;
                if (shipment.ReceivingBranchID != 0)
                {
                    dtBranch = m_oDataAccess.GetBranch(shipment.ReceivingBranchID);
                }
                if (dtBranch != null && dtBranch.Rows.Count > 0)
                {
                    order.ShipName = dtBranch.Rows[0]["Name"].ToString();
                    order.ShipAddress1 = dtBranch.Rows[0]["Address1"].ToString();
                    order.ShipAddress2 = dtBranch.Rows[0]["Address2"].ToString();
                    // No third address line is read from the branch row, so Address3 is cleared
                    // instead of keeping the order's value.
                    order.ShipAddress3 = string.Empty;
                    order.ShipCity = dtBranch.Rows[0]["City"].ToString();
                    order.ShipState = dtBranch.Rows[0]["State"].ToString();
                    order.ShipZip = dtBranch.Rows[0]["Zip"].ToString();
                    order.ShipFax = dtBranch.Rows[0]["Fax"].ToString();
                    order.ShipPhone = dtBranch.Rows[0]["Phone"].ToString();
                }

            }
            // create node: <Name>value</Name>
            myXmlTextWriter.WriteStartElement("Name");
            myXmlTextWriter.WriteString(order.ShipName);
            myXmlTextWriter.WriteEndElement(); // END Name element.

            // create node: <Address1>value</Address1>
            myXmlTextWriter.WriteStartElement("Address1");
            myXmlTextWriter.WriteString(order.ShipAddress1);
            myXmlTextWriter.WriteEndElement(); // END Address1 element.

            // create node: <Address2>value</Address2>
            myXmlTextWriter.WriteStartElement("Address2");
            myXmlTextWriter.WriteString(order.ShipAddress2);
            myXmlTextWriter.WriteEndElement(); // END Address2 element.

            // create node: <Address3>value</Address3>
            myXmlTextWriter.WriteStartElement("Address3");
            myXmlTextWriter.WriteString(order.ShipAddress3);
            myXmlTextWriter.WriteEndElement(); // END Address3 element.

            // create node: <City>value</City>
            myXmlTextWriter.WriteStartElement("City");
            myXmlTextWriter.WriteString(order.ShipCity);
            myXmlTextWriter.WriteEndElement(); // END City element.

            // create node: <State>value</State>
            myXmlTextWriter.WriteStartElement("State");
            myXmlTextWriter.WriteString(order.ShipState);
            myXmlTextWriter.WriteEndElement(); // END State element.

            // create node: <Zip>value</Zip>
            myXmlTextWriter.WriteStartElement("Zip");
            myXmlTextWriter.WriteString(order.ShipZip);
            myXmlTextWriter.WriteEndElement(); // END Zip element.

            // create node: <Phone>value</Phone>
            myXmlTextWriter.WriteStartElement("Phone");
            myXmlTextWriter.WriteString(order.ShipPhone);
            myXmlTextWriter.WriteEndElement(); // END Phone element.

            // create node: <Fax>value</Fax>
            myXmlTextWriter.WriteStartElement("Fax");
            myXmlTextWriter.WriteString(order.ShipFax);
            myXmlTextWriter.WriteEndElement(); // END Fax element.

            //************************Comment*************************************//	
            myXmlTextWriter.WriteStartElement("ShippingComment");
            // The shipping comment is read from the quote header and written inside ShipTo.
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "shipcomment"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteEndElement(); // END ShipTo element.

            //Sales Terms
            myXmlTextWriter.WriteStartElement("SalesTerms");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "salesterms"));
            myXmlTextWriter.WriteEndElement(); // END SalesTerms element.

            //Supplied element
            myXmlTextWriter.WriteStartElement("Supplied");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "supplied"));
            myXmlTextWriter.WriteEndElement(); // END Supplied element.

            //Screen element
            myXmlTextWriter.WriteStartElement("Screen");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "screen"));
            myXmlTextWriter.WriteEndElement(); // END Screen element.

            //Freight element
            myXmlTextWriter.WriteStartElement("Freight");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "freight"));
            myXmlTextWriter.WriteEndElement(); // END Freight element.

            //Shipping Method element
            myXmlTextWriter.WriteStartElement("ShippingMethod");
            myXmlTextWriter.WriteString(order.WOShippingMethod);
            myXmlTextWriter.WriteEndElement(); // END ShippingMethod element.

            //Description element
            myXmlTextWriter.WriteStartElement("Description");
            myXmlTextWriter.WriteString(order.Description);
            myXmlTextWriter.WriteEndElement(); // END Description element.

            //Extended Price element
            myXmlTextWriter.WriteStartElement("ExtendedPrice");
            myXmlTextWriter.WriteString(order.TotalDealerExtended.ToString());
            myXmlTextWriter.WriteEndElement(); // END ExtendedPrice element.

            //Comment element
            myXmlTextWriter.WriteStartElement("Comment");
            // Both Comment and RoomComment below carry the Room value.
            myXmlTextWriter.WriteString(order.Room);
            myXmlTextWriter.WriteEndElement(); // END Comment element.

            //QuantityOrdered element
            myXmlTextWriter.WriteStartElement("QuantityOrdered");
            myXmlTextWriter.WriteString(order.Quantity.ToString());
            myXmlTextWriter.WriteEndElement(); // END QuantityOrdered element.

            myXmlTextWriter.WriteStartElement("DropNumber");
            myXmlTextWriter.WriteString(order.DropNumber.ToString());
            myXmlTextWriter.WriteEndElement(); // END DropNumber element.

            // calculate some quantities
            double previousShippedQty = order.QuantityShipped -
                                        ((order.CurrentScheduledStatus == ScheduledStatus.Shipped ||
                                          order.CurrentScheduledStatus == ScheduledStatus.Arrived)
                                            ? order.WorkOrderLoadedQty
                                            : 0);

            // For Shipped or Arrived, the loaded quantity is subtracted from QuantityShipped to
            // give the previous amount, and the total is QuantityShipped itself; for any other
            // status, the previous amount is QuantityShipped and the loaded quantity is added to
            // give the total. Example: QuantityShipped 5 and loaded 2 give previous 3 and total 5
            // when Shipped, and previous 5 and total 7 otherwise; the current quantity is 2 in
            // both cases.
            double totalShippedQty = order.QuantityShipped +
                                        ((order.CurrentScheduledStatus == ScheduledStatus.Shipped ||
                                          order.CurrentScheduledStatus == ScheduledStatus.Arrived)
                                            ? 0
                                            : order.WorkOrderLoadedQty);
            
            // create node: <PreviousShippedQuantity>value</PreviousShippedQuantity>(To Generate Packing Slip Report For Loaded Orders)
            myXmlTextWriter.WriteStartElement("PreviousShippedQuantity");
            myXmlTextWriter.WriteString(previousShippedQty.ToString());
            myXmlTextWriter.WriteEndElement();

            //compute for total shipped quantity
            // create node: <TotalShippedQuantity>value</TotalShippedQuantity>(To Generate Packing Slip Report For Loaded Orders)
            myXmlTextWriter.WriteStartElement("TotalShippedQuantity");
            myXmlTextWriter.WriteString(totalShippedQty.ToString());
            myXmlTextWriter.WriteEndElement();
            
            // create node: <CurrentShippedQuantity>value</CurrentShippedQuantity>(To Generate Packing Slip Report For Loaded Orders)
            myXmlTextWriter.WriteStartElement("CurrentShippedQuantity");
            myXmlTextWriter.WriteString(Convert.ToString(order.WorkOrderLoadedQty));
            myXmlTextWriter.WriteEndElement();

            // One back-order query runs per written work order, keyed by shipment and line item.
            double yBackOrderedQty = m_oDataAccess.GetNumberOfBackOrdersForLineItemOnShipment(shipment.ID, order.LineItemID);
            myXmlTextWriter.WriteStartElement("QuantityBackOrdered");
            myXmlTextWriter.WriteString(yBackOrderedQty.ToString());
            myXmlTextWriter.WriteEndElement();

            // WorkOrderQty comes from the group quantity in the default layout, or from
            // GroupSplittedWorkOrders in the report layout.
            myXmlTextWriter.WriteStartElement("ShipQuantity");
            myXmlTextWriter.WriteString(order.WorkOrderQty.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("Image");
            myXmlTextWriter.WriteString(order.LineItemImage.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("LIMImage");
            myXmlTextWriter.WriteString(order.LineItemMasterImage.ToString());
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CustomerPrice");
            // The "N" format uses the current culture's group separators and decimal digits.
            myXmlTextWriter.WriteString(order.CustomerPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("CustomerExtendedPrice");
            myXmlTextWriter.WriteString(order.CustomerExtendedPrice.ToString("N"));
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("SalesPerson");
            myXmlTextWriter.WriteString(QuoteHeaderUtilities.GetQuoteHeaderFieldValueByXML(xmldoc, "salesperson"));
            myXmlTextWriter.WriteEndElement();
            myXmlTextWriter.WriteStartElement("RoomComment");
            myXmlTextWriter.WriteString(order.Room);
            myXmlTextWriter.WriteEndElement();

            // The PO elements are written only for a dealer system; otherwise they are left out
            // entirely rather than written empty.
            if (m_oDataAccess.SchedulerConfiguration.DealerSystem)
            {
                myXmlTextWriter.WriteStartElement("PONumbers");
                myXmlTextWriter.WriteString(order.PONumbers);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("POVendor");
                myXmlTextWriter.WriteString(order.POVendor);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("POExpectedDate");
                myXmlTextWriter.WriteString(order.POExpectedDate);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("LastReceivedDate");
                myXmlTextWriter.WriteString(order.LastReceivedDate);
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("ActualReceivedDate");
                myXmlTextWriter.WriteString(order.ActualReceivedDate);
                myXmlTextWriter.WriteEndElement();
            }


            // write extended data
            myXmlTextWriter.WriteRaw(m_oDataAccess.ReformatExtraData(order.ExtraDataXML.ToString()));

            /***  Build Assembly Information ***/
            if (m_oDataAccess.SchedulerConfiguration.AllowSplitAssemblies)
            {
                List<AssemblySequence> assemblies;
                // Assemblies are looked up by group when the order has a group ID, and by work
                // order number otherwise.
                if (order.WorkOrderGroupID != Guid.Empty)
                    assemblies = m_oDataAccess.GetAssemblySequencesByWorkOrderGroupID(order.WorkOrderGroupID);
                else
                    assemblies = m_oDataAccess.GetAssemblySequencesByWorkOrderNumber(order.WorkOrderNumber);


                // The Assemblies element is left out when no sequence is found.
                if (assemblies.Count > 0)
                {
                    myXmlTextWriter.WriteStartElement("Assemblies");
                    foreach (AssemblySequence sequence in assemblies)
                    {
                        myXmlTextWriter.WriteStartElement("Assembly");

                        myXmlTextWriter.WriteStartElement("Name");
                        myXmlTextWriter.WriteString(sequence.AssemblyName);
                        myXmlTextWriter.WriteEndElement(); // END Name element.

                        myXmlTextWriter.WriteStartElement("SequenceNumber");
                        myXmlTextWriter.WriteString(sequence.SequenceNumber.ToString());
                        myXmlTextWriter.WriteEndElement(); // END SequenceNumber element.

                        myXmlTextWriter.WriteStartElement("WorkOrderNumber");
                        myXmlTextWriter.WriteString(sequence.WorkOrderNumber);
                        myXmlTextWriter.WriteEndElement(); // END WorkOrderNumber element.

                        myXmlTextWriter.WriteStartElement("Description");
                        myXmlTextWriter.WriteString(sequence.AssemblyDescription);
                        myXmlTextWriter.WriteEndElement(); // END Description element.

                        myXmlTextWriter.WriteStartElement("IsLoaded");
                        myXmlTextWriter.WriteString(sequence.IsLoaded.ToString());
                        myXmlTextWriter.WriteEndElement(); // END IsLoaded element.

                        myXmlTextWriter.WriteEndElement(); // END Assembly
                    }
                    myXmlTextWriter.WriteEndElement(); // END Assemblies
                }
            }


        }

        /// <summary>
        /// Returns the index of the first customer whose name, first address line and city match,
        /// or -1 when none does. Entries are cast to CustomerWorkOrders, which is how both customer
        /// lists built above are searched.
        /// </summary>
        private int FindCustomerInfo(ArrayList alCustomers, CustomerInfo oCI)
        {
            int iReturn = -1;
            for (int i = 0; i < alCustomers.Count; i++)
            {
                CustomerInfo oCITemp = ((CustomerWorkOrders)alCustomers[i]).CustInfo;
                if (IsStringsMatch(oCITemp.ShippingName, oCI.ShippingName) &&
                    IsStringsMatch(oCITemp.ShippingAddress1, oCI.ShippingAddress1) &&
                    IsStringsMatch(oCITemp.ShippingCity, oCI.ShippingCity))
                {
                    iReturn = i;
                    break;
                }
            }
            return iReturn;
        }

        /// <summary>
        /// Returns true when the order belongs to one of the shipment's groups, matched the same
        /// way as in the default layout.
        /// </summary>
        private static bool IsOrderInShipment(WorkOrder oScheOrder, Shipment oShipment)
        {
            // Returns true at the first match; a shipment with no groups matches nothing.
            for (int j = 0; j < oShipment.WorkOrderGroups.Count; j++)
            {
                WorkOrderGroup oOrderGroup = oShipment.WorkOrderGroups[j];
                if (oShipment.ShipmentNumber == 0)
                {
                    for (int k = 0; k < oOrderGroup.WorkOrders.Count; k++)
                    {
                        if (oScheOrder.LineItemID == oOrderGroup.WorkOrders[k].LineItemID)
                            return true;
                    }
                }
                else if (oScheOrder.WorkOrderGroupID == oOrderGroup.ID)
                {
                    return true;
                }
            }
            return false;
        }

        /// <summary>
        /// Changes a field name into a name usable as an element name. Characters not allowed
        /// in element names, and some punctuation, are removed.
        /// </summary>
        private static string EscapeXMLStartElement(string strValue)
        {
            strValue = strValue.Replace("&", "");	// Removed like the other invalid characters.
            strValue = strValue.Replace("<", "");
            strValue = strValue.Replace(">", "");
            strValue = strValue.Replace("\"", "");
            strValue = strValue.Replace("'", "");
            strValue = strValue.Replace(" ", "");
            strValue = strValue.Replace("(", "");
            strValue = strValue.Replace(")", "");
            strValue = strValue.Replace("/", "");
            strValue = strValue.Replace("\\", "");
            strValue = strValue.Replace(",", "");
            strValue = strValue.Replace("#", "");
            // Example: a field named "Unit Price (ea)" becomes "UnitPriceea".
            return strValue;
        }

        /// <summary>
        /// Two nulls match, and a single null does not; otherwise the strings are compared after
        /// lowercasing and trimming, so " Main St" and "main st" match.
        /// </summary>
        private static bool IsStringsMatch(string s1, string s2)
        {
            if (s1 == null && s2 == null)
            {
                return true;
            }
            if (s1 == null || s2 == null)
            {
                return false;
            }
            else
            {
                return s1.ToLower().Trim() == s2.ToLower().Trim();
            }
        }

        /// <summary>
        /// Turns each work order into a filter, keyed by its work order ID when it is split and by
        /// its line item ID otherwise, then loads the matching orders into the view with the given
        /// statuses and filters. The query runs only when there is at least one order and both the
        /// status search and the filter list are present; otherwise nothing is loaded and the slips
        /// list no customers.
        /// </summary>
        private void GetWorkOrdersforPackingSlip(IView oView, WorkOrderList oWorkOrderList, FilterList filterList, StatusSearch statusSearch, List<int> ExistWorkOrders)
        {
            List<OrderFilter> OrderIDs = new List<OrderFilter>();
            for (int i = 0; i < oWorkOrderList.Count; i++)
            {
                WorkOrder wo = oWorkOrderList[i];

                OrderFilter of = new OrderFilter();
                of.SplitFlag = wo.SplitFlag;
                if (wo.SplitFlag)
                {
                    of.ItemID = wo.WorkOrderID.ToString();

                }
                else
                {
                    of.ItemID = wo.LineItemID.ToString();
                }

                OrderIDs.Add(of);
            }

            if (OrderIDs.Count > 0)
            {

                byte show = 1;
                if (statusSearch != null && filterList != null)
                {
                    // The status values are cast to ScheduledStatus before being passed on.
                    m_oDataAccess.GetOrdersWithStatus(oView, statusSearch.Status.Cast<ScheduledStatus>().ToList(), filterList, show, ExistWorkOrders, OrderIDs);
                }
            }
            OrderIDs = null;
        }

        #endregion

        #region "Enums"

        /// <summary>
        /// Chooses where the orders come from: Top loads them by the shipments' work order groups,
        /// and Bottom loads them from the work order list passed to GeneratePackingSlip.
        /// </summary>
        public enum PaperWorkLocation
        {
            Top = 0,
            Bottom = 1,
        }

        #endregion
    } // END Paperwork class.
} // END ZALDETIA.SchedulerNET.ShippingRevised namespace
