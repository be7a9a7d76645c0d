using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    /// <summary>
    /// Written from its caller (SpecialOrderPartDetailsByLI). Receives one purchase order line
    /// scanned by line item: the quantity being received now (the part's ReceivingQuantity, what is still outstanding
    /// to begin with; more adds an over-received variance when the order is closed), the branch's sub-location it goes to, and whether the order is
    /// marked outstanding, as the receiving scan's own part details offer them.
    /// </summary>
    public class FormEditPurchasedPart : Form
    {
        private readonly PurchasedPartInfo m_oPart;
        private readonly NumericUpDown numReceiving = new NumericUpDown { Location = new Point(130, 64), Width = 120, DecimalPlaces = 2, Maximum = 1000000 };
        private readonly ComboBox cboSubLocations = new ComboBox { Location = new Point(130, 92), Width = 220, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly CheckBox chkOutstanding = new CheckBox { Location = new Point(12, 122), AutoSize = true, Text = "Mark the purchase order outstanding" };

        public FormEditPurchasedPart(BaseDataAccess DataAccess, SchedulerConfiguration Config, PurchasedPartInfo Part, bool Receiving,
            clsApplicationObject AppObject, PurchaseOrderInfo PurchaseOrder)
        {
            m_oPart = Part;
            Text = "Receive " + Part.PartCode;
            Size = new Size(380, 220);
            StartPosition = FormStartPosition.CenterParent;
            double outstanding = Math.Max(0, Part.Quantity - Part.ReceivedQuantity);
            numReceiving.Value = (decimal)outstanding;
            numReceiving.Enabled = Receiving;
            cboSubLocations.Items.Add(SubLocation.GetBlankEntry());
            if (PurchaseOrder != null)
                cboSubLocations.Items.AddRange(DataAccess.GetSubLocationsSorted(PurchaseOrder.BranchID).ToArray());
            cboSubLocations.SelectedIndex = 0;
            Button ok = new Button { Text = "OK", Location = new Point(190, 148) };
            Button cancel = new Button { Text = "Cancel", Location = new Point(275, 148), DialogResult = DialogResult.Cancel };
            ok.Click += (s, e) => { m_oPart.ReceivingQuantity = (double)numReceiving.Value; DialogResult = DialogResult.OK; };
            Controls.AddRange(new Control[] {
                new Label { Text = Part.Description, Location = new Point(12, 12), AutoSize = true },
                new Label { Text = "Ordered " + Part.Quantity + ", received " + Part.ReceivedQuantity + " " + Part.PurchaseUoM, Location = new Point(12, 38), AutoSize = true },
                new Label { Text = "Receiving now:", Location = new Point(12, 66), AutoSize = true }, numReceiving,
                new Label { Text = "Sub Location:", Location = new Point(12, 94), AutoSize = true }, cboSubLocations,
                chkOutstanding, ok, cancel });
            AcceptButton = ok;
            CancelButton = cancel;
        }

        /// <summary>The sub-location picked, or null for none (the blank entry).</summary>
        public int? SubLocationID
        {
            get { return cboSubLocations.SelectedIndex > 0 ? ((SubLocation)cboSubLocations.SelectedItem).ID : null; }
        }

        /// <summary>Whether the user marked the purchase order outstanding.</summary>
        public bool PurchaseOrderOutstandingChanged
        {
            get { return chkOutstanding.Checked; }
        }
    }
}
