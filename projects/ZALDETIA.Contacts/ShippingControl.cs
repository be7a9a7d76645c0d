/*
 * Edits the quote contact's shipping address on an address base class given the Ship prefix, plus
 * an integration ID and a lot. It offers find, edit and create contact controls. Each field edit
 * is reported by key and value, and the quote is marked dirty. LoadData remembers the client it
 * loaded. A later load of a different client raises AddressSameAsShippingBaseonCompany so the
 * other address tabs can follow. Validation needs a name while the name is shown, and a postal
 * code that passes the base class's check.
 */
namespace ZALDETIA.Contacts
{
    using System;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.Quotation;
    using WeltaRia.ProgrammingPoints;

    /// <summary>The shipping (sold to) address of the quote's contact, its integration ID and lot.</summary>
    public class ShippingControl : AddressControl
    {
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;
        public delegate void OnContactOkToSave(bool bSaveOK);
        public event OnContactOkToSave ContactOkToSave;
        public delegate void OnAddressSameAsShippingBaseonCompany();
        public event OnAddressSameAsShippingBaseonCompany AddressSameAsShippingBaseonCompany;
        public delegate void OnContactFieldChanged(string FieldName, string NewValue);
        public event OnContactFieldChanged ContactFieldChanged;
        public event EventHandler FindContactClicked;
        public event EventHandler EditContactClicked;

        private readonly Button butFindContact = new Button { Name = "butFindContact", AutoSize = true };
        private readonly Button butEditContact = new Button { Name = "butEditContact", AutoSize = true };
        private readonly CheckBox chkCreateContact = new CheckBox { Name = "chkCreateContact", AutoSize = true };
        private readonly CheckBox chkUseContactData = new CheckBox { Name = "chkUseContactData", AutoSize = true, Text = "Use contact data" };
        private readonly CheckBox chkContactCopy = new CheckBox { Name = "chkContactCopy", AutoSize = true, Text = "Copy to contact", Visible = false };
        private bool m_bNewQuoteWorkflowMode;
        /// <summary>
        /// Guid.Empty until the first LoadData; compared with each later contact's ClientID.
        /// </summary>
        private Guid m_gLoadedClientID;

        public ShippingControl() : base("Ship")
        {
            AddField("IntegrationID", "Integration ID", "IntegrationID");
            AddField("Lot", "Lot", "Lot");
            FlowLayoutPanel oButtons = new FlowLayoutPanel { AutoSize = true };
            oButtons.Controls.AddRange(new Control[] { butFindContact, butEditContact, chkCreateContact, chkUseContactData, chkContactCopy });
            AddRow(oButtons);
            // Sets the three captions to "Find Contact", "Edit Contact" and "Create Contact" until
            // a caller sets another name.
            ContactName = "Contact";
            butFindContact.Click += (s, e) => { if (FindContactClicked != null) FindContactClicked(this, e); };
            butEditContact.Click += (s, e) => { if (EditContactClicked != null) EditContactClicked(this, e); };
            chkCreateContact.CheckedChanged += (s, e) => { if (ContactOkToSave != null) ContactOkToSave(chkCreateContact.Checked); };
        }

        protected override void FieldEdited(string key, string value)
        {
            // Reported before the dirty mark, with the field's key, e.g. "City", and its new text.
            if (ContactFieldChanged != null)
                ContactFieldChanged(key, value);
            if (QuoteSetDirty != null)
                QuoteSetDirty();
        }

        /// <summary>
        /// Fills the tab from the contact. A contact of another client than the one shown, loaded
        /// after the first load, raises AddressSameAsShippingBaseonCompany.
        /// </summary>
        public void LoadData(ClientsStruct Contact, bool LoadIntegrationID, bool InitialLoad)
        {
            // Read before LoadFields overwrites the box, so it can be put back.
            string sIntegrationID = m_oBoxes["IntegrationID"].Text;
            LoadFields(Contact);
            m_bLoading = true;
            if (!LoadIntegrationID)
                m_oBoxes["IntegrationID"].Text = sIntegrationID;
            if (InitialLoad)
                chkUseContactData.Checked = PullFromContact;
            m_bLoading = false;
            // Computed before the stored ID is replaced. Initial load of client A raises nothing
            // and stores A; a later load of B raises the event and stores B; loading B again
            // raises nothing.
            bool bOtherClient = !InitialLoad && Contact.ClientID != m_gLoadedClientID;
            m_gLoadedClientID = Contact.ClientID;
            if (bOtherClient && AddressSameAsShippingBaseonCompany != null)
                AddressSameAsShippingBaseonCompany();
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            SaveFields(Contact);
        }

        /// <summary>The shipping address alone (no integration ID or lot), as billing and job info copy it.</summary>
        public void SaveDataForBilling(ref ClientsStruct Contact)
        {
            // Eleven address keys, each written to Ship plus the key, e.g. the City box to
            // ShipCity; the integration ID and lot are left out.
            foreach (string key in new[] { "Name", "Addr1", "Addr2", "City", "County", "State", "Zip", "Country", "Phone", "Fax", "CustomerInfo" })
            {
                SetMember(Contact, "Ship" + key, m_oBoxes[key].Text);
            }
        }

        /// <summary>A shipping name is required while the name is shown; the zip must pass validation.</summary>
        public bool DataIsOK()
        {
            // With the name hidden only the postal code is checked.
            return (!m_bNameShown || m_oBoxes["Name"].Text.Trim().Length > 0) && PostalCodeIsOK();
        }

        public bool ValidateSave(QuoteHeaderErrorList errorList)
        {
            if (DataIsOK())
                return true;
            if (errorList != null)
                errorList.Add(QuoteHeaderError.CreateQuoteHeaderError(ShippingName + ": " + ContactsResources.Strings.ANameAndAValidPostalCodeAreRequired, ErrorTypes.Error));
            return false;
        }

        /// <summary>The project owner's address fills an empty shipping tab.</summary>
        public ClientsStruct ProjectOwner
        {
            set
            {
                // Text already in any box keeps the owner's address out, so typed data is never
                // overwritten; null is ignored.
                if (value != null && !FieldsHaveData())
                    LoadFields(value);
            }
        }

        public string ShippingName { get; set; } = "Shipping";
        public string IntegrationIDName { set { m_oLabels["IntegrationID"].Text = value; } }
        /// <summary>
        /// Null or empty keeps the current label.
        /// </summary>
        public string LotName { set { if (!string.IsNullOrEmpty(value)) m_oLabels["Lot"].Text = value; } }
        public ControlStateEnum ShowIntegrationID { set { ApplyState("IntegrationID", value); } }

        public string ContactName
        {
            set
            {
                butFindContact.Text = "Find " + value;
                butEditContact.Text = "Edit " + value;
                chkCreateContact.Text = "Create " + value;
            }
        }

        public bool PullFromContact { get; set; }
        /// <summary>
        /// The base class gets the value first; the edit button then follows it.
        /// </summary>
        public override bool AllowContactEdit { set { base.AllowContactEdit = value; butEditContact.Enabled = value; } }
        public bool ContactCopyCheckVisible { set { chkContactCopy.Visible = value; } }
        public bool CreateContactCheckVisible { set { chkCreateContact.Visible = value; } }
        public bool CreateContactChecked { get { return chkCreateContact.Checked; } set { chkCreateContact.Checked = value; } }
        public bool UseContactDataEnable { set { chkUseContactData.Enabled = value; } }
        public bool UseContactDataChecked { set { chkUseContactData.Checked = value; } }

        /// <summary>In the new quote workflow a contact is only found, not edited.</summary>
        public bool NewQuoteWorkflowMode
        {
            get { return m_bNewQuoteWorkflowMode; }
            // Only visibility changes here; AllowContactEdit still sets whether the button is
            // enabled.
            set { m_bNewQuoteWorkflowMode = value; butEditContact.Visible = !value; }
        }

        public clsQuotation Quote { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
    }
}
