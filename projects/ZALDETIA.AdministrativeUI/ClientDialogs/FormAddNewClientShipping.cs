// Written from its caller (formNewClient.EditShippingAddress).
using System;
using System.Drawing;
using System.Windows.Forms;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Adds or edits one of the client's ship-to addresses and saves it through the data access on
    /// OK (SaveClientShipping; a new address gets a new ID, which ID hands back). The copy button
    /// fills the fields from the client's billing address, which CopyBillAddress asks the client
    /// form for. An address is two-step only under a two-step parent client.
    /// </summary>
    public class FormAddNewClientShipping : Form
    {
        /// <summary>
        /// A handler returns the billing address to copy; a null result, or no handler at all,
        /// leaves the fields as they are.
        /// </summary>
        public delegate ClientShipData OnCopyBillAddress();

        /// <summary>Asked for the client's billing address by the copy button.</summary>
        public event OnCopyBillAddress CopyBillAddress;

        private readonly ARemoteDataAccessSQL m_RDA;
        /// <summary>
        /// The address being edited. It is a blank one with a fresh ID from the constructor until
        /// SetAllInfo replaces it. OK writes the boxes into this same object, so its fields without
        /// boxes keep their values.
        /// </summary>
        private ClientShipData m_oShipData;
        private TextBox textName, textAddress1, textAddress2, textAddress3, textCity, textState, textZip, textCounty, textCountry,
            textPhone, textMobilePhone, textFax, textEmail, textIntegrationID, textComment;
        private CheckBox chkTwoStep;

        public FormAddNewClientShipping(bool isNewAddress, clsApplicationConfiguration config, clsUser user, ARemoteDataAccessSQL rda,
            Guid clientID, Icon icon, Guid parentID, bool parentTwoStepClient, AProgrammingPoints programmingPoints)
        {
            m_RDA = rda;
            // The controls must exist before the next two lines and SetAllInfo touch them.
            InitializeComponent(isNewAddress, icon);
            // The box is enabled only under a two-step parent, but SetAllInfo still ticks it from
            // the stored value, so a disabled box saves back whatever the address already had.
            chkTwoStep.Enabled = parentTwoStepClient;
            // This starts a new address; for an edit, the caller's later SetAllInfo call replaces
            // it, ID included.
            SetAllInfo(new ClientShipData { ID = Guid.NewGuid(), ClientID = clientID });
        }

        /// <summary>The address's ID (a new address's once saved).</summary>
        public Guid ID
        {
            get { return m_oShipData.ID; }
        }

        /// <summary>Shows the address; what the dialog has no field for is kept as it is and saved with it.</summary>
        public void SetAllInfo(ClientShipData shipData)
        {
            m_oShipData = shipData;
            ShowAddress(shipData);
            chkTwoStep.Checked = shipData.TwoStep;
            textIntegrationID.Text = shipData.IntegrationID;
            textComment.Text = shipData.Comment;
        }

        private void ShowAddress(ClientShipData address)
        {
            textName.Text = address.Name;
            textAddress1.Text = address.Address1;
            textAddress2.Text = address.Address2;
            textAddress3.Text = address.Address3;
            textCity.Text = address.City;
            textState.Text = address.State;
            textZip.Text = address.Zip;
            textCounty.Text = address.County;
            textCountry.Text = address.Country;
            textPhone.Text = address.Phone;
            textMobilePhone.Text = address.MobilePhone;
            textFax.Text = address.Fax;
            textEmail.Text = address.Email;
        }

        private void butCopyBillAddress_Click(object sender, EventArgs e)
        {
            // Only the address boxes are overwritten, through ShowAddress. The integration ID,
            // comment and two-step box stay, and nothing reaches m_oShipData until OK.
            ClientShipData billAddress = CopyBillAddress?.Invoke();
            if (billAddress != null)
            {
                ShowAddress(billAddress);
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            // Every box is written back, so a copied billing address is saved only here, and the
            // object is saved even when no box changed.
            m_oShipData.Name = textName.Text;
            m_oShipData.Address1 = textAddress1.Text;
            m_oShipData.Address2 = textAddress2.Text;
            m_oShipData.Address3 = textAddress3.Text;
            m_oShipData.City = textCity.Text;
            m_oShipData.State = textState.Text;
            m_oShipData.Zip = textZip.Text;
            m_oShipData.County = textCounty.Text;
            m_oShipData.Country = textCountry.Text;
            m_oShipData.Phone = textPhone.Text;
            m_oShipData.MobilePhone = textMobilePhone.Text;
            m_oShipData.Fax = textFax.Text;
            m_oShipData.Email = textEmail.Text;
            m_oShipData.IntegrationID = textIntegrationID.Text;
            m_oShipData.Comment = textComment.Text;
            m_oShipData.TwoStep = chkTwoStep.Checked;
            // The whole object is saved, its ID and ClientID as they came from the constructor or
            // SetAllInfo.
            m_RDA.SaveClientShipping(m_oShipData);
        }

        /// <summary>
        /// OK and Cancel are given DialogResult.OK and Cancel, while the copy button is given
        /// DialogResult.None.
        /// </summary>
        private void InitializeComponent(bool isNewAddress, Icon icon)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.OK);
            butOK.Click += butOK_Click;
            Button butCopy = DialogLayout.Button("butCopyBillAddress", "Copy Billing Address", DialogResult.None);
            butCopy.Click += butCopyBillAddress_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, isNewAddress ? "New Shipping Address" : "Edit Shipping Address", icon, 420, 520,
                butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel), butCopy);
            textName = DialogLayout.Text(table, "textName", "Name", null);
            textAddress1 = DialogLayout.Text(table, "textAddress1", "Address 1", null);
            textAddress2 = DialogLayout.Text(table, "textAddress2", "Address 2", null);
            textAddress3 = DialogLayout.Text(table, "textAddress3", "Address 3", null);
            textCity = DialogLayout.Text(table, "textCity", "City", null);
            textState = DialogLayout.Text(table, "textState", "State", null);
            textZip = DialogLayout.Text(table, "textZip", "Zip", null);
            textCounty = DialogLayout.Text(table, "textCounty", "County", null);
            textCountry = DialogLayout.Text(table, "textCountry", "Country", null);
            textPhone = DialogLayout.Text(table, "textPhone", "Phone", null);
            textMobilePhone = DialogLayout.Text(table, "textMobilePhone", "Mobile phone", null);
            textFax = DialogLayout.Text(table, "textFax", "Fax", null);
            textEmail = DialogLayout.Text(table, "textEmail", "E-mail", null);
            textIntegrationID = DialogLayout.Text(table, "textIntegrationID", "Integration ID", null);
            textComment = DialogLayout.Text(table, "textComment", "Comment", null);
            chkTwoStep = DialogLayout.Row(table, "", new CheckBox { Name = "chkTwoStep", Text = "Two-step", AutoSize = true });
        }
    }
}
