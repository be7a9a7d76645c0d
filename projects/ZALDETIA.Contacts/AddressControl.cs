namespace ZALDETIA.Contacts
{
    using System.Windows.Forms;
    using TormeVex;

    /// <summary>The address fields the shipping and billing tabs share (Ship* or Bill* of ClientsStruct).</summary>
    public class AddressControl : ContactFieldsControl
    {
        private static readonly string[] cContactRows = { "Name", "CustomerInfo", "Phone", "Fax" };
        protected AddressControl(string prefix)
        {
            AddField("Name", "Name", prefix + "Name");
            AddField("Addr1", "Address", prefix + "Addr1");
            AddField("Addr2", "", prefix + "Addr2");
            AddField("City", "City", prefix + "City");
            AddField("County", "County", prefix + "County");
            AddField("State", "State", prefix + "State");
            AddField("Zip", "Zip", prefix + "Zip");
            AddField("Country", "Country", prefix + "Country");
            AddField("Phone", "Phone", prefix + "Phone");
            AddField("Fax", "Fax", prefix + "Fax");
            AddField("CustomerInfo", "Contact", prefix + "CustomerInfo");
        }

        public string ApplicationName { get; set; }
        public bool PostalCodeValidation { get; set; }
        public ZALDETIA.IDataAccess.IDataAccess DataAccess { get; set; }
        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; set; }
        public ContactsControl.ControlLocation FENMEROLocation { get; set; }

        public ControlStateEnum ShowName { set { ApplyState("Name", value); m_bNameShown = value != ControlStateEnum.NotVisible; } }
        /// <summary>Whether the name is shown (its box's Visible also reads false while its tab is not on screen).</summary>
        protected bool m_bNameShown = true;
        public ControlStateEnum ShowPhone { set { ApplyState("Phone", value); } }
        public ControlStateEnum ShowFax { set { ApplyState("Fax", value); } }
        public ControlStateEnum ShowCustomerInfo { set { ApplyState("CustomerInfo", value); } }

        /// <summary>The address boxes are read-only when contact edits are not allowed.</summary>
        public virtual bool AllowContactEdit
        {
            set
            {
                foreach (TextBox oBox in m_oBoxes.Values)
                    oBox.ReadOnly = !value;
            }
        }

        /// <summary>Moves the contact rows (name, contact, phone, fax) above the address, as the Sold To tab shows them.</summary>
        public void ReOrderControls()
        {
            m_oLayout.SuspendLayout();
            for (int i = 0; i < cContactRows.Length; i++)
            {
                m_oLayout.Controls.SetChildIndex(m_oLabels[cContactRows[i]], i * 2);
                m_oLayout.Controls.SetChildIndex(m_oBoxes[cContactRows[i]], i * 2 + 1);
            }
            m_oLayout.ResumeLayout();
        }

        /// <summary>
        /// An edit on the General tab replaces the matching address field only while that field
        /// still holds the general value it had before.
        /// </summary>
        public void SetTextFromGeneral(clsContacts.GeneralFieldName FieldName, string Value, string OldValue)
        {
            string key = FieldName == clsContacts.GeneralFieldName.Address ? "Addr1" : FieldName.ToString();
            TextBox oBox;
            if (m_oBoxes.TryGetValue(key, out oBox) && oBox.Text == (OldValue ?? ""))
            {
                oBox.Text = Value;
            }
        }

        /// <summary>With postal code validation on, a zip must be 5 or 9 digits (a dash allowed) or a 6 character Canadian code.</summary>
        protected bool PostalCodeIsOK()
        {
            string zip = m_oBoxes["Zip"].Text.Trim();
            if (!PostalCodeValidation || zip.Length == 0)
                return true;
            return System.Text.RegularExpressions.Regex.IsMatch(zip, @"^(\d{5}(-?\d{4})?|[A-Za-z]\d[A-Za-z] ?\d[A-Za-z]\d)$");
        }
    }
}
