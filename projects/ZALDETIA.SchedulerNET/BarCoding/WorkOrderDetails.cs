using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// The scanned work order's details on the work order status and label scans, written from its
    /// callers: its picture beside its number, order, product, quantity, status and location; the
    /// details show only once a scan finds the work order.
    /// </summary>
    public class WorkOrderDetails : UserControl
    {
        private readonly PictureBox pictureWorkOrder = new PictureBox { Name = "pictureWorkOrder", Dock = DockStyle.Left, Width = 160, SizeMode = PictureBoxSizeMode.Zoom };
        private readonly Label lblWorkOrderDetails = new Label { Name = "lblWorkOrderDetails", Dock = DockStyle.Fill };

        public WorkOrderDetails()
        {
            Controls.Add(lblWorkOrderDetails);
            Controls.Add(pictureWorkOrder);
        }

        public void HideShowDetails(bool Show)
        {
            lblWorkOrderDetails.Visible = Show;
        }

        /// <summary>The details of the first work order a scan found, with the count of the others.</summary>
        public void SetDetails(WorkOrderInfoList WorkOrders)
        {
            SetDetails(WorkOrders[0]);
            if (WorkOrders.Count > 1)
                lblWorkOrderDetails.Text += "\r\n(" + WorkOrders.Count + " work orders)";
        }

        public void SetDetails(WorkOrder Order)
        {
            lblWorkOrderDetails.Text = "Work Order #" + Order.WorkOrderNumber + "\r\nSales Order #" + Order.SalesOrderNumber + "  " + Order.JobName
                + "\r\n" + Order.Description + "\r\nQuantity: " + Order.Quantity + "\r\nStatus: " + Order.CurrentScheduledStatus + "\r\nLocation: " + Order.Location;
        }

        public void SetImage(Image Image)
        {
            pictureWorkOrder.Image = Image;
        }

        public void ClearDetails()
        {
            lblWorkOrderDetails.Text = string.Empty;
            pictureWorkOrder.Image = null;
        }
    }
}
