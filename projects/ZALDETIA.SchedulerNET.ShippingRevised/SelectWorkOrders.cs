/*
 * Lists the work orders from GetWorkOrdersToShip as checkbox rows and hands the checked ones back
 * as a WorkOrderList. It leaves out the orders the caller says are already on the shipment.
 * Initialize fills the rows and must run before the form is shown, and GetSelectedWOs is read
 * after ShowDialog returns. Each row keeps its WorkOrder in Tag, and the order of each row's text
 * matches the headers set in the constructor.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipment details' work order picker, written from its callers: the work orders ready to ship that are on no shipment, less those
    /// already on this one (by work order, and an unsplit order by its line item), one a checked row; OK hands back those checked.
    /// </summary>
    public class SelectWorkOrders : Form
    {
        private readonly ListView lvWorkOrders = new ListView { Name = "lvWorkOrders", Dock = DockStyle.Fill, View = System.Windows.Forms.View.Details, CheckBoxes = true, FullRowSelect = true };
        /// <summary>
        /// OK is not tied to the checkboxes, so closing with nothing checked returns an empty list
        /// from GetSelectedWOs.
        /// </summary>
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel };

        public SelectWorkOrders()
        {
            Text = "Select Work Orders";
            Size = new Size(640, 420);
            StartPosition = FormStartPosition.CenterParent;
            foreach (string column in new[] { "Work Order", "Sales Order", "Line", "Quantity", "Customer", "City", "Ship Zone", "Ship Method" })
                lvWorkOrders.Columns.Add(column, 75);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            Controls.Add(lvWorkOrders);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public void Initialize(clsApplicationObject AppObject, BaseDataAccess DataAccess, SchedulerConfiguration Config, List<int> WorkOrderIDs, List<Guid> LineItemIDs)
        {
            foreach (WorkOrder order in DataAccess.GetWorkOrdersToShip())
            {
                // An order is skipped when its own ID is listed, or when it is not split and its
                // line item is listed. For example, with line item L already planned, an unsplit
                // order on L is hidden, while a split order on L still shows unless its ID is
                // listed.
                if (WorkOrderIDs.Contains(order.WorkOrderID) || (!order.SplitFlag && LineItemIDs.Contains(order.LineItemID)))
                    continue;
                lvWorkOrders.Items.Add(new ListViewItem(new[] { order.WorkOrderNumber, order.SalesOrderNumber, order.LineNumber, order.Quantity.ToString(),
                    order.ShippingName, order.ShipCity, order.ShippingZone2, order.ShippingMethod2 }) { Tag = order });
            }
        }

        public WorkOrderList GetSelectedWOs()
        {
            // Checked rows come back in list order, each cast from its Tag.
            return new WorkOrderList(lvWorkOrders.CheckedItems.Cast<ListViewItem>().Select(item => (WorkOrder)item.Tag));
        }
    }
}
