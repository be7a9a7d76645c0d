/*
 * A fixed-size modal confirm box: the caller fills lblMessage and chkInclude, shows the form with
 * ShowDialog, then reads the DialogResult and the tick.
 */
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.InventoryManager
{
    /// <summary>A yes/no question with one option to tick: the caller sets the message and the option's text; OK or Cancel close it.</summary>
    public class FormConfirmationDialog : Form
    {
        /// <summary>
        /// Public so the caller sets the question and the option text and reads chkInclude.Checked
        /// after closing; the label does not size itself, so long text wraps inside its 316 by 36
        /// box.
        /// </summary>
        public Label lblMessage = new Label { AutoSize = false };
        public CheckBox chkInclude = new CheckBox { AutoSize = true };

        public FormConfirmationDialog()
        {
            Text = "Confirm";
            ClientSize = new Size(340, 120);
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            lblMessage.SetBounds(12, 12, 316, 36);
            chkInclude.Location = new Point(12, 52);
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK };
            btnOK.SetBounds(172, 84, 75, 26);
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            btnCancel.SetBounds(253, 84, 75, 26);
            Controls.AddRange(new Control[] { lblMessage, chkInclude, btnOK, btnCancel });
            // Enter presses OK and Escape presses Cancel; each button's DialogResult closes the
            // modal form and becomes its result.
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }
    }
}
