/*
 * Collects a free-text reason for re-ordering; OK starts disabled and is re-enabled from the
 * trimmed text on each change, and the caller reads the trimmed reason after OK.
 */
using System;
using System.Windows.Forms;

namespace CydeTro
{
    /// <summary>Asks why an ordered quote is ordered again; OK is allowed once a reason is typed.</summary>
    public class dlgOrderChangeReason : Form
    {
        private readonly TextBox m_oReason = new TextBox { Multiline = true, Width = 360, Height = 80 };

        public string OrderChangeReason
        {
            // Trimming on every read means leading and trailing whitespace never reaches the
            // caller.
            get { return m_oReason.Text.Trim(); }
        }

        public dlgOrderChangeReason()
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MaximizeBox = MinimizeBox = false;
            StartPosition = FormStartPosition.CenterParent;
            FlowLayoutPanel oLayout = new FlowLayoutPanel { Dock = DockStyle.Fill, FlowDirection = FlowDirection.TopDown, AutoSize = true };
            Button oOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Enabled = false };
            Button oCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            // Testing the trimmed text keeps OK disabled for input made only of spaces or line
            // breaks, such as "   ".
            m_oReason.TextChanged += (s, e) => oOK.Enabled = OrderChangeReason.Length > 0;
            oLayout.Controls.Add(new Label { Text = "Reason for the order change:", AutoSize = true });
            oLayout.Controls.Add(m_oReason);
            oLayout.Controls.Add(oOK);
            oLayout.Controls.Add(oCancel);
            Controls.Add(oLayout);
            AcceptButton = oOK;
            CancelButton = oCancel;
            AutoSize = true;
            AutoSizeMode = AutoSizeMode.GrowAndShrink;
        }
    }
}
