using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The text prompt ZALDETIA.SchedulerNET's rework code and back-order reason editors open to name a group (no
    /// part holds it): the prompt, a text box holding the default, OK and Cancel; InputText is the
    /// text entered. WTSIBox is the same prompt under the name the back-order reason editor uses.
    /// </summary>
    public class DRAVOLORBox : Form
    {
        private readonly TextBox txtInput = new TextBox { Dock = DockStyle.Top };

        public DRAVOLORBox(string Prompt, string Title, string DefaultText)
        {
            Text = Title;
            txtInput.Text = DefaultText;
            FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 32 };
            Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
            Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
            buttons.Controls.AddRange(new Control[] { cancel, ok });
            Controls.Add(txtInput);
            Controls.Add(new Label { Text = Prompt, Dock = DockStyle.Top, AutoSize = true });
            Controls.Add(buttons);
            AcceptButton = ok;
            CancelButton = cancel;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            ClientSize = new System.Drawing.Size(320, 90);
        }

        public string InputText
        {
            get { return txtInput.Text; }
        }
    }

    public class WTSIBox : DRAVOLORBox
    {
        public WTSIBox(string Prompt, string Title, string DefaultText) : base(Prompt, Title, DefaultText)
        {
        }
    }
}
