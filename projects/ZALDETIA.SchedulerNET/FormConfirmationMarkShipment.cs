using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The question whether to mark a fully loaded shipment complete, which the given code lacks: the message,
    /// Yes and No, and whether all its work orders are marked complete too (AssembliesStatus).
    /// </summary>
    public class FormConfirmationMarkShipment : Form
    {
        private readonly CheckBox cbxAssembliesStatus = new CheckBox { Name = "cbxAssembliesStatus", Text = "Mark all work orders as complete (may take a while)", AutoSize = true, Left = 12, Top = 56 };

        public FormConfirmationMarkShipment(string Message, string Caption)
        {
            Text = Caption;
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = false;
            ClientSize = new System.Drawing.Size(420, 130);
            Button yes = new Button { Name = "btnYes", Text = "Yes", DialogResult = DialogResult.Yes, Left = 240, Top = 92 };
            Button no = new Button { Name = "btnNo", Text = "No", DialogResult = DialogResult.No, Left = 330, Top = 92 };
            Controls.Add(new Label { Text = Message, Left = 12, Top = 12, Width = 396, Height = 36 });
            Controls.Add(cbxAssembliesStatus);
            Controls.Add(yes);
            Controls.Add(no);
            AcceptButton = yes;
            CancelButton = no;
        }

        public bool AssembliesStatus
        {
            get { return cbxAssembliesStatus.Checked; }
        }
    }
}
