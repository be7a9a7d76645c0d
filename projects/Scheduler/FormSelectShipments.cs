using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The shipments the shipping report selection (ShippingReportSelection) prints for, picked as the shipping screen that
    /// hands them (which the given code lacks) would: every shipment, one a line; OK hands back those checked.
    /// </summary>
    public class FormSelectShipments : Form
    {
        private readonly CheckedListBox clbShipments = new CheckedListBox { Name = "clbShipments", Dock = DockStyle.Fill, CheckOnClick = true };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel };

        public FormSelectShipments(ShipmentList Shipments)
        {
            Text = "Select Shipments";
            Size = new Size(360, 400);
            StartPosition = FormStartPosition.CenterParent;
            foreach (Shipment shipment in Shipments)
                clbShipments.Items.Add(shipment);
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 35 };
            buttons.Controls.Add(btnCancel);
            buttons.Controls.Add(btnOK);
            Controls.Add(clbShipments);
            Controls.Add(buttons);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public ShipmentList SelectedShipments
        {
            get
            {
                ShipmentList shipments = new ShipmentList();
                foreach (Shipment shipment in clbShipments.CheckedItems)
                    shipments.Add(shipment);
                return shipments;
            }
        }
    }
}
