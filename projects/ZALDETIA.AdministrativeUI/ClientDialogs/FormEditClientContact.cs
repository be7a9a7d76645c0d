// Written from its callers (formNewClient's add and edit contact buttons).
using System.Windows.Forms;
using WeltaRia.WebCommon;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Edits the client contact it is handed, in place, on OK (the client form saves its contacts
    /// with the client).
    /// </summary>
    public class FormEditClientContact : Form
    {
        /// <summary>
        /// The contact handed to Initialize, which must run before the dialog is shown, since OK
        /// writes into it.
        /// </summary>
        private ClientContact m_oContact;
        private TextBox textName, textRole, textPhone, textMobilePhone, textFax, textEmail;
        private CheckBox chkSendOrderAck;

        public FormEditClientContact()
        {
            InitializeComponent();
        }

        /// <summary>Shows the contact; with allowEdit false the fields are read only and OK changes nothing.</summary>
        public void Initialize(ClientContact contact, bool allowEdit)
        {
            m_oContact = contact;
            textName.Text = contact.Name;
            textRole.Text = contact.Role;
            textPhone.Text = contact.Phone;
            textMobilePhone.Text = contact.MobilePhone;
            textFax.Text = contact.Fax;
            textEmail.Text = contact.Email;
            chkSendOrderAck.Checked = contact.SendOrderAckToThisFax;
            // Every field is enabled or disabled together, and butOK_Click reads textName.Enabled
            // as the edit flag.
            foreach (Control field in new Control[] { textName, textRole, textPhone, textMobilePhone, textFax, textEmail, chkSendOrderAck })
            {
                field.Enabled = allowEdit;
            }
        }

        private void butOK_Click(object sender, System.EventArgs e)
        {
            // In read-only mode the dialog closes as Cancel, so the caller takes the contact as
            // unchanged.
            if (!textName.Enabled)
            {
                DialogResult = DialogResult.Cancel;
                return;
            }
            // The contact is changed in place; nothing is saved here.
            m_oContact.Name = textName.Text;
            m_oContact.Role = textRole.Text;
            m_oContact.Phone = textPhone.Text;
            m_oContact.MobilePhone = textMobilePhone.Text;
            m_oContact.Fax = textFax.Text;
            m_oContact.Email = textEmail.Text;
            m_oContact.SendOrderAckToThisFax = chkSendOrderAck.Checked;
            // OK is given DialogResult.None, so setting the result here is what closes the dialog;
            // Enter, through AcceptButton, goes the same way.
            DialogResult = DialogResult.OK;
        }

        /// <summary>
        /// OK is left without a dialog result so its handler decides between OK and Cancel.
        /// </summary>
        private void InitializeComponent()
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.None);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Client Contact", null, 380, 250, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            AcceptButton = butOK;
            textName = DialogLayout.Text(table, "textName", "Name", null);
            textRole = DialogLayout.Text(table, "textRole", "Role", null);
            textPhone = DialogLayout.Text(table, "textPhone", "Phone", null);
            textMobilePhone = DialogLayout.Text(table, "textMobilePhone", "Mobile phone", null);
            textFax = DialogLayout.Text(table, "textFax", "Fax", null);
            textEmail = DialogLayout.Text(table, "textEmail", "E-mail", null);
            chkSendOrderAck = DialogLayout.Row(table, "", new CheckBox { Name = "chkSendOrderAck", Text = "Send order acknowledgements to this fax", AutoSize = true });
        }
    }
}
