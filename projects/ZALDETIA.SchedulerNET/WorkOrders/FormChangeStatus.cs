using System;
using System.Linq;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The status dialog of the work order manager and the shipping schedule, written from its callers:
    /// the work orders' scheduled status to change to. A work order on a closed shipment keeps its
    /// status: the choice is locked and the dialog says why.
    /// </summary>
    public class FormChangeStatus : Form
    {
        private readonly ComboBox cboStatus = new ComboBox { Name = "cboStatus", Location = new Point(100, 12), Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };
        private readonly Label lblShipment = new Label { Name = "lblShipment", Location = new Point(12, 42), AutoSize = true, Visible = false,
            Text = "The work order is on a closed shipment." };

        public FormChangeStatus()
        {
            Text = "Change Status";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(312, 105);
            foreach (ScheduledStatus status in Enum.GetValues(typeof(ScheduledStatus)).Cast<ScheduledStatus>().Distinct())
                cboStatus.Items.Add(status);
            cboStatus.SelectedIndex = 0;
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(144, 70) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(225, 70) };
            Controls.AddRange(new Control[] { new Label { Text = "New status:", Location = new Point(12, 15), AutoSize = true }, cboStatus, lblShipment, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public ScheduledStatus Status
        {
            get { return (ScheduledStatus)cboStatus.SelectedItem; }
            set { cboStatus.SelectedItem = value; }
        }

        public bool IsInShipment
        {
            get { return lblShipment.Visible; }
            set { lblShipment.Visible = value; cboStatus.Enabled = !value; }
        }
    }
}
