using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The EDI standard dialog that the editor's EDIIntegration opens to add or edit a mapping: it starts
    /// with the code, description and customer item number handed in (empty for a new one), and on
    /// OK the caller reads them back. Written from its caller.
    /// </summary>
    public class AddEDIStandard : Form
    {
        private readonly TextBox txtEDICode = new TextBox();
        private readonly TextBox txtDescription = new TextBox();
        private readonly TextBox txtCustomerItemNumber = new TextBox();

        public AddEDIStandard(string EDICode, string Description, string CustomerItemNumber)
        {
            Text = "EDI Standard";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            ShowInTaskbar = false;
            ClientSize = new System.Drawing.Size(360, 130);
            txtEDICode.Text = EDICode;
            txtDescription.Text = Description;
            txtCustomerItemNumber.Text = CustomerItemNumber;
            int y = 10;
            foreach (var (label, control) in new (string, Control)[] { ("Customer Item #", txtCustomerItemNumber), ("EDI Code", txtEDICode), ("Description", txtDescription) })
            {
                Controls.Add(new Label { Text = label, Left = 10, Top = y + 3, Width = 100 });
                control.SetBounds(110, y, 240, 20);
                Controls.Add(control);
                y += 28;
            }
            var butOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
            butOK.SetBounds(190, y + 5, 75, 23);
            var butCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            butCancel.SetBounds(275, y + 5, 75, 23);
            Controls.Add(butOK);
            Controls.Add(butCancel);
            AcceptButton = butOK;
            CancelButton = butCancel;
        }

        public string EDICode => txtEDICode.Text;

        public string Description => txtDescription.Text;

        public string CustomerItemNumber => txtCustomerItemNumber.Text;
    }
}
