using System.Drawing;
using System.Windows.Forms;
using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>The shipping method dialog of the work order manager, written from its callers: one of the scheduler's shipping methods, by name.</summary>
    public class FormChangeShipMethod : Form
    {
        private readonly Label lblMethod = new Label { Name = "lblMethod", Location = new Point(12, 15), AutoSize = true };
        private readonly ComboBox cboMethod = new ComboBox { Name = "cboMethod", Location = new Point(130, 12), Width = 200, DropDownStyle = ComboBoxStyle.DropDownList };

        public FormChangeShipMethod(BaseDataAccess DataAccess)
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(342, 80);
            foreach (ShippingMethod method in DataAccess.GetShippingMethods())
                cboMethod.Items.Add(method);
            cboMethod.DisplayMember = "Name";
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(174, 45), Enabled = false };
            // The callers hand in no current method and store the chosen one's ID: OK waits for a choice.
            cboMethod.SelectedIndexChanged += delegate { btnOK.Enabled = cboMethod.SelectedItem != null; };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(255, 45) };
            Controls.AddRange(new Control[] { lblMethod, cboMethod, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public string LabelText
        {
            get { return lblMethod.Text; }
            set { lblMethod.Text = value; }
        }

        public string FormTitle
        {
            get { return Text; }
            set { Text = value; }
        }

        /// <summary>The method chosen (153 reads its name).</summary>
        public ShippingMethod ShippingMethod
        {
            get { return (ShippingMethod)cboMethod.SelectedItem; }
        }
    }
}
