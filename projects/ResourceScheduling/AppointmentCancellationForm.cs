/*
 * Collects free-text notes for cancelling an appointment and, on OK, stamps the appointment with a
 * new cancellation record and saves it through the data access. The caller must construct the
 * form, call Initialize, then show it; clicking OK before Initialize dereferences a null user and
 * throws. The dialog result tells the caller whether the save ran.
 */
using System;
using System.Windows.Forms;

using ResourceSchedulingClassLibrary;

namespace ResourceScheduling
{
    /// <summary>
    /// Asks for the notes of a cancellation. OK records who cancelled the appointment, when, with
    /// the notes, and saves it as cancelled through the data access.
    /// </summary>
    public class AppointmentCancellationForm : Form
    {
        private AppointmentObject m_oAppointment;
        private ZALDETIA.User.clsUser m_oUser;
        private IResourceSchedulingDataAccess m_oDataAccess;

        private TextBox txtNotes;

        public AppointmentCancellationForm()
        {
            Label lblNotes = new Label();
            lblNotes.Text = "Notes:";
            lblNotes.Location = new System.Drawing.Point(12, 12);
            lblNotes.AutoSize = true;

            this.txtNotes = new TextBox();
            this.txtNotes.Name = "txtNotes";
            // AcceptsReturn is left false, so Enter inside this box presses OK rather than
            // starting a new line.
            this.txtNotes.Multiline = true;
            this.txtNotes.Location = new System.Drawing.Point(12, 32);
            this.txtNotes.Size = new System.Drawing.Size(360, 120);

            Button btnOK = new Button();
            btnOK.Name = "btnOK";
            btnOK.Text = "OK";
            btnOK.Location = new System.Drawing.Point(216, 164);
            btnOK.Click += new EventHandler(this.btnOK_Click);

            Button btnCancel = new Button();
            btnCancel.Text = "Cancel";
            btnCancel.Location = new System.Drawing.Point(297, 164);
            // With DialogResult set and the button registered as CancelButton, Cancel or Escape
            // closes a modal dialog without touching the appointment.
            btnCancel.DialogResult = DialogResult.Cancel;

            this.Text = "Cancel Appointment";
            this.ClientSize = new System.Drawing.Size(384, 199);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MinimizeBox = false;
            this.MaximizeBox = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.AcceptButton = btnOK;
            this.CancelButton = btnCancel;
            this.Controls.AddRange(new Control[] { lblNotes, this.txtNotes, btnOK, btnCancel });
        }

        /// <summary>
        /// Only stores the references; nothing is checked until OK is clicked, so null arguments
        /// surface there.
        /// </summary>
        public void Initialize(AppointmentObject oAppointment, ZALDETIA.User.clsUser user, IResourceSchedulingDataAccess dataAccess)
        {
            this.m_oAppointment = oAppointment;
            this.m_oUser = user;
            this.m_oDataAccess = dataAccess;
        }

        private void btnOK_Click(object sender, EventArgs e)
        {
            CancellationInformation oInfo = new CancellationInformation();
            // ReasonID and Reason are not filled here, so they stay 0 and null.
            oInfo.Notes = this.txtNotes.Text;
            oInfo.UserID = this.m_oUser.UserID;
            oInfo.UserName = this.m_oUser.UserName;
            oInfo.Date = DateTime.Now;
            this.m_oAppointment.CancellationInformation = oInfo;

            // If this call throws, the DialogResult below is never set and the dialog stays open,
            // while the appointment object already holds the new cancellation record.
            this.m_oDataAccess.CancelAppointment(this.m_oAppointment, (int)this.m_oUser.UserContext);

            this.DialogResult = DialogResult.OK;
        }
    }
}
