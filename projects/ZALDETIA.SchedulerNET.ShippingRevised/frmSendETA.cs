using System.Data;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>
    /// The drop ETA screen's send dialog, written from its callers: the recipients the screen worked out (one row per client,
    /// address and e-mail/fax pair, with their sales orders), e-mail or fax checked per row. Sending the ETA
    /// report to them is not built yet (README, ShippingRevised).
    /// </summary>
    public class frmSendETA : Form
    {
        private readonly DataGridView dgvRecipients = new DataGridView { Name = "dgvRecipients", Dock = DockStyle.Fill, AllowUserToAddRows = false };

        public frmSendETA(DataTable ClientShipping, BaseDataAccess DataAccess, DataTable DataPerWOG, clsApplicationObject AppObject, Icon Icon)
        {
            Text = "Send Shipping ETA";
            this.Icon = Icon;
            Size = new Size(800, 400);
            StartPosition = FormStartPosition.CenterParent;
            dgvRecipients.DataSource = ClientShipping;
            Controls.Add(dgvRecipients);
            // Its own way out (Close, Escape): without a window manager, as under Xvfb, a form has no close box.
            CancelButton = new Button { Text = "Close", Dock = DockStyle.Bottom, DialogResult = DialogResult.Cancel };
            Controls.Add((Button)CancelButton);
        }
    }
}
