using System.Windows.Forms;

namespace ZALDETIA.BOMGenerator.GUI
{
    /// <summary>
    /// Asks for one line of text (FormEditRangeLookups names its copy with it): the caller sets the
    /// caption and the starting InputValue; OK keeps what was typed, Cancel or closing leaves it.
    /// </summary>
    public class frmInputDialogBox : Form
    {
        private readonly TextBox txtInput = new TextBox { Dock = DockStyle.Top };

        public frmInputDialogBox()
        {
            Width = 360;
            Height = 110;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            MinimizeBox = false;
            MaximizeBox = false;
            Button btnOK = new Button { Text = "OK", DialogResult = DialogResult.OK, Left = 170, Top = 35 };
            Button btnCancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Left = 255, Top = 35 };
            Controls.Add(btnOK);
            Controls.Add(btnCancel);
            Controls.Add(txtInput);
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public string InputValue
        {
            get { return txtInput.Text; }
            set { txtInput.Text = value; }
        }
    }
}
