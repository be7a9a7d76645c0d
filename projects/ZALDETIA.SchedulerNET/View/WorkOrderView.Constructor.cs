/*
 * Defines three grid view types. WorkOrderView offers a 13-column default for managing orders, a
 * 15-column default for manufacturing, and a 12-column available list whose return column takes
 * its caption from the caller. LineItemView builds its available list from a private ten-field
 * list and, alone among the defaults here, seeds a default sort on its first column, which must
 * happen after the columns are added. PurchaseItemView sets only identity values in its default
 * and returns an empty available list.
 */
using System.Collections.Generic;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.View
{
    /// <summary>
    /// Defines a grid view for manufacturing callers
    /// </summary>
    public class WorkOrderView : BaseView
    {
        /// <summary>
        /// Create a new WorkOrderView
        /// </summary>
        public WorkOrderView()
        {
            // Only the view type is set; both factories below supply identity and columns.
            m_eViewType = ViewTypes.WorkOrder;
        }

        /// <summary>
        /// Create a default manage orders grid view.
        /// </summary>
        /// <returns>WorkOrderView with all the appropriate fields for the page.</returns>
        public static WorkOrderView GenerateDefaultViewManageOrders()
        {
            WorkOrderView oView = new WorkOrderView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            // Clearing first keeps the column set and order exactly the Adds that follow.
            oView.Fields.Clear();
            

            // This layout takes the work order number and manufacturing status from line items,
            // not the TableNone versions ShippingView uses.
            oView.Fields.Add(TableClients.CustomerNum());
            oView.Fields.Add(TableClients.ClientName());
            oView.Fields.Add(TableQuotes.Number());
            oView.Fields.Add(TableQuotes.CustomerPONum());
            oView.Fields.Add(TableShipments.ShipmentNum());
            oView.Fields.Add(TableLineItems.WONum());
            oView.Fields.Add(TableLineItems.ManufacturingStatus());
            oView.Fields.Add(TableLineItemMaster.Number());
            oView.Fields.Add(TableLineItems.Number());
            oView.Fields.Add(TableLineItems.Qty());
            oView.Fields.Add(TableWorkOrders.ShipDate());
            oView.Fields.Add(TableLineItems.CompletedQty());
            oView.Fields.Add(TableLineItems.LoadedQty());

            return oView;
        }

        /// <summary>
        /// Create a default manufacturing grid view.
        /// </summary>
        /// <returns>WorkOrderView with all the appropriate fields for the page.</returns>
        public static WorkOrderView GenerateDefaultView()
        {
            WorkOrderView oView = new WorkOrderView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            oView.Fields.Clear();

            // Both the integer quote number and the quote Number are shown, followed by work order
            // and line item identifiers.
            oView.Fields.Add(TableQuotes.QuoteNum_Int());
            oView.Fields.Add(TableQuotes.Number());
            oView.Fields.Add(TableWorkOrders.Number());
            oView.Fields.Add(TableLineItems.CategoryCode());
            oView.Fields.Add(TableWorkOrders.StartByDate());
            oView.Fields.Add(TableLineItems.ProductCode());
            oView.Fields.Add(TableLineItems.ConfiguratorType());
            oView.Fields.Add(TableLineItemMaster.PKVersion());
            oView.Fields.Add(TableWorkOrders.Qty());
            
            // Shipment and quote header columns sit between quantity and the work order shipping
            // method, which is kept last.
            oView.Fields.Add(TableShipments.ShipmentNum());
            oView.Fields.Add(TableQuoteHeaderXML.CMOOrderNum());
            oView.Fields.Add(TableQuoteHeaderXML.MarkCarton());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingInstructions());
            oView.Fields.Add(TableLineItems.LIRoom());

            oView.Fields.Add(TableWorkOrders.WOShpMethod());
            return oView;
        }
        /// <summary>
        /// Returns a list of the WorkOrderView fields that a user can view.
        /// </summary>
        /// <returns>List of WorkOrderView fields.</returns>
        public static List<ViewField> GetAvailableFields(string ReturnDisplayName)
        {
            // ReturnDisplayName is passed straight to the Return column; unlike ShippingView, this
            // method applies no fallback of its own.
            return new List<ViewField>()
            {
                TableClients.CustomerNum(),
                TableClients.ClientName(),
                TableClients.UsedForTesting(),
                TableLineItems.ManufacturingStatus(),
                TableLineItems.Qty(),
                TableLineItems.WONum(),
                TableWorkOrders.WorkOrderComment(),
                TableLineItemMaster.Return(ReturnDisplayName),
                TableBackOrder.BackOrderDate(), 
                TableBackOrder.BackOrderComment(), 
                TableBackOrder.BackOrdered(),
                TableBackOrder.BackOrderReason()
            };
        }
    }

    public class LineItemView : BaseView
    {
        public LineItemView()
        {
            // Stores the line item view type; the default sort is added only by
            // GenerateDefaultView.
            m_eViewType = ViewTypes.LineItem;
        }

        public static List<ViewField> GetAvailableFields()
        {
            List<ViewField> Fields = new List<ViewField>();

            // Copies the private list into a new one, so the caller owns the returned list.
            Fields.AddRange(GetLineItemViewFields());

            return Fields;
        }

        private static List<ViewField> GetLineItemViewFields()
        {
            // GenerateDefaultView uses these ten fields plus PlanCompletionDate.
            return new List<ViewField>()
            {
                TableQuotes.CustomerPONum(),
                TableLineItems.ManufacturingStatus(), 
                TableLineItems.Number(), 
                TableLineItemMaster.Number(),
                TableLineItems.ProductCode(),
                TableQuotes.QuoteNum(),
                TableQuotes.OrderDate(),
                TableLineItems.Qty(),
                TableQuotes.QuotedBy(),
                TableQuoteHeaderXML.ShippingMethod()
            };
        }

        public static LineItemView GenerateDefaultView()
        {
            LineItemView oView = new LineItemView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            oView.Default = true;
            oView.Fields.Clear();

            // CustomerPONum must stay the first Add, because GenerateDefaultSortColumn reads
            // Fields[0] and whatever is first becomes the default sort column.
            oView.Fields.Add(TableQuotes.CustomerPONum());
            oView.Fields.Add(TableLineItemMaster.Number());
            oView.Fields.Add(TableLineItems.Number());
            oView.Fields.Add(TableLineItems.Qty());
            oView.Fields.Add(TableQuotes.QuoteNum());
            oView.Fields.Add(TableLineItems.ManufacturingStatus());
            oView.Fields.Add(TableLineItems.ProductCode());
            oView.Fields.Add(TableQuotes.OrderDate());
            oView.Fields.Add(TableQuotes.QuotedBy());
            oView.Fields.Add(TableQuoteHeaderXML.ShippingMethod());
            oView.Fields.Add(TableWorkOrders.PlanCompletionDate());

            // Must run after the Adds; if called before them, Fields would be empty and Fields[0]
            // would have no element to read.
            oView.GenerateDefaultSortColumn();

            return oView;
        }

        private void GenerateDefaultSortColumn()
        {
            // Builds one sort entry from 0 and the first field's ColumnType and appends it to the
            // inherited default-sort list; each further call would append another entry.
            m_oDefaultSortFields.Add(new SortByViewColumn(0, Fields[0].ColumnType));
        }
    }

    public class PurchaseItemView : BaseView
    {
        public PurchaseItemView()
        {
            // Uses the same view type as WorkOrderView.
            m_eViewType = ViewTypes.WorkOrder;
        }

        public static List<ViewField> GetAvailableFields()
        {
            // Returns a new empty list, so this view offers no selectable columns.
            List<ViewField> Fields = new List<ViewField>();

            return Fields;
        }

        public static PurchaseItemView GenerateDefaultView()
        {
            PurchaseItemView oView = new PurchaseItemView();

            oView.ID = 0;
            oView.Name = "Default";
            oView.Description = "Default View";
            // No Clear or Add follows, so Fields keeps whatever the constructors leave in it.
            oView.Default = true;

            return oView;
        }
    }
}
