using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The split dialog of the work order manager, written from its callers: how many of the work order's
    /// own units (WorkOrderQty; Quantity is its line item's) go to a new work order; the rest stay with the order.
    /// </summary>
    public class FormSplitWorkOrders : Form
    {
        private readonly double m_dQuantity;
        private readonly NumericUpDown numSplit = new NumericUpDown { Name = "numSplit", Location = new Point(200, 12), Width = 80, Minimum = 1 };

        public FormSplitWorkOrders(WorkOrder Order)
        {
            m_dQuantity = Order.WorkOrderQty;
            Text = "Split Work Order #" + Order.WorkOrderNumber;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(292, 80);
            numSplit.Maximum = Math.Max(1, (decimal)m_dQuantity - 1);
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(124, 45), Enabled = m_dQuantity > 1 };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(205, 45) };
            Controls.AddRange(new Control[] { new Label { Text = "Units to the new work order (of " + m_dQuantity + "):", Location = new Point(12, 15), AutoSize = true },
                numSplit, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>The quantities of the pieces: the units the order keeps, then those of the new work order.</summary>
        public ArrayList ArrayListNumber
        {
            get { return new ArrayList { m_dQuantity - (double)numSplit.Value, (double)numSplit.Value }; }
        }
    }
}
