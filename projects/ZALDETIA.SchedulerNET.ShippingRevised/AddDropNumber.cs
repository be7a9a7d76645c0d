using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    /// <summary>The shipment editor's "Drop Number" dialog, written from its callers: the drop number given to the groups chosen.</summary>
    public class AddDropNumber : Form
    {
        private readonly NumericUpDown nudDropNumber = new NumericUpDown { Name = "nudDropNumber", Location = new Point(110, 12), Width = 100, Maximum = 9999 };
        private readonly Label lblDropNumber = new Label { Text = "Drop number:", Location = new Point(12, 15), AutoSize = true };
        private readonly Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(54, 50) };
        private readonly Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(135, 50) };

        public AddDropNumber()
        {
            Text = "Drop Number";
            ClientSize = new Size(225, 85);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            Controls.AddRange(new Control[] { lblDropNumber, nudDropNumber, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        /// <summary>Starts from the drop number given (the highest of the groups chosen).</summary>
        public void Initialize(int DropNumber)
        {
            nudDropNumber.Value = DropNumber;
        }

        public int DropNumber
        {
            get { return (int)nudDropNumber.Value; }
        }
    }
}
