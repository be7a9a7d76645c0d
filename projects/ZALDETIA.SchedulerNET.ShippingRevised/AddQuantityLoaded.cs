using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The shipment editor's "Quantity Loaded" dialog, written from its callers: the quantity of the group loaded. Sash and window groups
    /// load in steps, so for them it is the quantity loaded now (at most what is left); for the others the new total.
    /// </summary>
    public class AddQuantityLoaded : Form
    {
        private readonly NumericUpDown nudQuantity = new NumericUpDown { Name = "nudQuantity", Location = new Point(130, 12), Width = 100 };
        private readonly Label lblQuantity = new Label { Text = "Quantity loaded:", Location = new Point(12, 15), AutoSize = true };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(74, 50) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(155, 50) };

        public AddQuantityLoaded()
        {
            Text = "Quantity Loaded";
            ClientSize = new Size(245, 85);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.AddRange(new Control[] { lblQuantity, nudQuantity, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public void Initialize(WorkOrderGroup Group)
        {
            bool inSteps = Group.ConfiguratorTypes == ConfiguratorTypes.Sash || Group.ConfiguratorTypes == ConfiguratorTypes.Window;
            nudQuantity.Maximum = (decimal)Math.Max(0, inSteps ? Group.Quantity - Group.QuantityLoaded : Group.Quantity);
            nudQuantity.Value = inSteps ? nudQuantity.Maximum : (decimal)Math.Min(Group.QuantityLoaded, (double)nudQuantity.Maximum);
        }

        public int QuantityLoaded
        {
            get { return (int)nudQuantity.Value; }
        }
    }
}
