/*
 * A fixed-size dialog whose four properties read and write its controls directly, so values set
 * before ShowDialog appear in the fields and are read back after it closes; the constructor stacks
 * a label and control per field, then places OK and Cancel below them.
 */
using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// The lead time code dialog that the editor's LeadTimeCodes opens to add or edit a code: the caller
    /// sets the code's fields, shows it, and on OK writes the fields back to its row.
    /// </summary>
    public class AddLeadTimeCode : Form
    {
        private readonly TextBox txtCode = new TextBox();
        private readonly TextBox txtDescription = new TextBox();
        private readonly NumericUpDown numLeadTime = new NumericUpDown();
        private readonly NumericUpDown numType = new NumericUpDown();
        private readonly Button butOK = new Button();
        private readonly Button butCancel = new Button();

        public AddLeadTimeCode()
        {
            Text = "Lead Time Code";
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new System.Drawing.Size(320, 160);
            txtCode.MaxLength = 50;
            // Raising Maximum lets any non-negative int be set; Minimum stays at the NumericUpDown
            // default of 0, and setting a value outside the range throws.
            numLeadTime.Maximum = numType.Maximum = int.MaxValue;
            int y = 10;
            foreach (var (label, control) in new (string, Control)[] { ("Code", txtCode), ("Description", txtDescription), ("Lead Time", numLeadTime), ("Type", numType) })
            {
                Controls.Add(new Label { Text = label, Left = 10, Top = y + 3, Width = 90 });
                control.SetBounds(100, y, 210, 20);
                Controls.Add(control);
                // After the four rows y is 10 + 4 × 28 = 122, so the buttons sit at 127, inside
                // the 160-high client area.
                y += 28;
            }
            butOK.Text = "OK";
            butOK.SetBounds(150, y + 5, 75, 23);
            butOK.DialogResult = DialogResult.OK;
            butCancel.Text = "Cancel";
            butCancel.SetBounds(235, y + 5, 75, 23);
            butCancel.DialogResult = DialogResult.Cancel;
            Controls.Add(butOK);
            Controls.Add(butCancel);
            // Enter and Esc press these buttons, and their DialogResult values close the dialog
            // when it is shown modally.
            AcceptButton = butOK;
            CancelButton = butCancel;
        }

        public string Code { get => txtCode.Text; set => txtCode.Text = value; }

        public string Description { get => txtDescription.Text; set => txtDescription.Text = value; }

        public int LeadTime { get => (int)numLeadTime.Value; set => numLeadTime.Value = value; }

        public int Type { get => (int)numType.Value; set => numType.Value = value; }
    }
}
