/*
 * Edits a contact's name, phone and address in the six boxes built from
 * clsContacts.GeneralFieldName, bound to the contact's Gen-prefixed members. Each edit is reported
 * with both its new and its previous value, and name and phone edits are also reported as required
 * quote data. The quote is then marked dirty. LoadData sets the previous values that the first
 * edits report. A create-contact check box reports whether the contact may be saved and is locked
 * once ContactAdded is set.
 */
namespace ZALDETIA.Contacts
{
    using System.Collections.Generic;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.Quotation;
    using WeltaRia.ProgrammingPoints;

    /// <summary>The contact's general data (name, phone, address); name and phone edits go on to the address tabs.</summary>
    public class GeneralControl : ContactFieldsControl
    {
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;
        public delegate void OnContactOkToSave(bool bSaveOK);
        public event OnContactOkToSave ContactOkToSave;
        public delegate void OnGeneralFieldChangedHandler(clsContacts.GeneralFieldName FieldName, string Value, string OldValue);
        public event OnGeneralFieldChangedHandler GeneralFieldChange;
        public delegate void OnSetRequiredDataValue(RequiredDataFieldName FieldName, string Value);
        public event OnSetRequiredDataValue SetRequiredDataValue;

        private readonly CheckBox chkCreateContact = new CheckBox { Name = "chkCreateContact", AutoSize = true, Text = "Create contact" };
        private readonly Dictionary<string, string> m_oOldValues = new Dictionary<string, string>();
        private bool m_bContactAdded;

        public GeneralControl()
        {
            // The key and the label are both the enum name, and the member is Gen plus that name,
            // e.g. City binds GenCity; FieldEdited relies on the key being the enum name.
            foreach (clsContacts.GeneralFieldName field in System.Enum.GetValues(typeof(clsContacts.GeneralFieldName)))
            {
                AddField(field.ToString(), field.ToString(), "Gen" + field.ToString());
                // Seeding with an empty string means the first edit before any LoadData reports an
                // old value of "".
                m_oOldValues[field.ToString()] = "";
            }
            AddRow(chkCreateContact);
            chkCreateContact.CheckedChanged += (s, e) => { if (ContactOkToSave != null) ContactOkToSave(chkCreateContact.Checked); };
        }

        protected override void FieldEdited(string key, string value)
        {
            // Parse succeeds because every key added here is a GeneralFieldName name.
            clsContacts.GeneralFieldName field = (clsContacts.GeneralFieldName)System.Enum.Parse(typeof(clsContacts.GeneralFieldName), key);
            if (GeneralFieldChange != null)
                GeneralFieldChange(field, value, m_oOldValues[key]);
            m_oOldValues[key] = value;
            RequiredDataFieldName required;
            // Only Name and Phone also exist in RequiredDataFieldName, so an Address, City, State
            // or Zip edit skips this event and only marks the quote dirty.
            if (SetRequiredDataValue != null && System.Enum.TryParse(key, out required))
                SetRequiredDataValue(required, value);
            if (QuoteSetDirty != null)
                QuoteSetDirty();
        }

        public void LoadData(ClientsStruct Contact)
        {
            LoadFields(Contact);
            // Stores the loaded texts as the previous values, so the first edit after a load
            // reports the loaded text as OldValue.
            foreach (KeyValuePair<string, TextBox> field in m_oBoxes)
                m_oOldValues[field.Key] = field.Value.Text;
            // Reapplies the lock, so a contact marked as added keeps the check box disabled after
            // every reload.
            chkCreateContact.Enabled = !m_bContactAdded;
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            SaveFields(Contact);
        }

        /// <summary>The general name is required.</summary>
        public bool ValidateSave(QuoteHeaderErrorList errorList)
        {
            // A name of only spaces counts as empty.
            if (m_oBoxes["Name"].Text.Trim().Length > 0)
                return true;
            // A null list still makes the check fail; it just records no message.
            if (errorList != null)
                errorList.Add(QuoteHeaderError.CreateQuoteHeaderError(ContactsResources.Strings.ANameIsRequired, ErrorTypes.Error));
            return false;
        }

        /// <summary>Once the contact was added it can't be created again.</summary>
        public bool ContactAdded
        {
            get { return m_bContactAdded; }
            // Setting it to false enables the check box again.
            set { m_bContactAdded = value; chkCreateContact.Enabled = !value; }
        }

        public bool CreateContactChecked { get { return chkCreateContact.Checked; } set { chkCreateContact.Checked = value; } }
        public bool CreateContactCheckVisible { set { chkCreateContact.Visible = value; } }
        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; set; }
        public clsQuotation Quote { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
    }
}
