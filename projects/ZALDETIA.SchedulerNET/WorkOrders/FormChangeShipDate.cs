using System;
using System.Drawing;
using System.Windows.Forms;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// The date dialog of the work order manager and the shipping screens, written from its callers: a
    /// labelled date (ship, completion, load or start date) and, when asked for, the notes sent to
    /// the customer with a changed ship date.
    /// </summary>
    public class FormChangeShipDate : Form
    {
        private readonly Label lblDate = new Label { Name = "lblDate", Location = new Point(12, 15), AutoSize = true };
        private readonly DateTimePicker dtpDate = new DateTimePicker { Name = "dtpDate", Location = new Point(160, 12), Width = 200 };
        private readonly TextBox txtNotes = new TextBox { Name = "txtNotes", Location = new Point(12, 45), Size = new Size(348, 60), Multiline = true };

        public FormChangeShipDate(bool ShowCommunicationNotes)
        {
            FormBorderStyle = FormBorderStyle.FixedDialog;
            StartPosition = FormStartPosition.CenterParent;
            MinimizeBox = MaximizeBox = ShowInTaskbar = false;
            ClientSize = new Size(372, ShowCommunicationNotes ? 150 : 85);
            txtNotes.Visible = ShowCommunicationNotes;
            Button btnOK = new Button { Name = "btnOK", Text = "OK", DialogResult = DialogResult.OK, Location = new Point(204, ClientSize.Height - 35) };
            Button btnCancel = new Button { Name = "btnCancel", Text = "Cancel", DialogResult = DialogResult.Cancel, Location = new Point(285, ClientSize.Height - 35) };
            Controls.AddRange(new Control[] { lblDate, dtpDate, txtNotes, btnOK, btnCancel });
            AcceptButton = btnOK;
            CancelButton = btnCancel;
        }

        public string LabelText
        {
            get { return lblDate.Text; }
            set { lblDate.Text = value; }
        }

        /// <summary>Leaves only the notes (the shipping module's shipment editor asks for a communication note on a date already set).</summary>
        public void HideDateTimePicker()
        {
            dtpDate.Visible = lblDate.Visible = false;
        }

        public string FormTitle
        {
            get { return Text; }
            set { Text = value; }
        }

        /// <summary>The date chosen; an unset date (before the picker's first day) leaves the picker at today.</summary>
        public DateTime SelectedDate
        {
            get { return dtpDate.Value; }
            set { if (value >= DateTimePicker.MinimumDateTime) dtpDate.Value = value; }
        }

        public string CommunicationNotes
        {
            get { return txtNotes.Text; }
        }
    }
}
