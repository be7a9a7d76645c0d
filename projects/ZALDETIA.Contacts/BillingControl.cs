/*
 * Edits the billing address through the shared address rows, bound to the Bill* members, plus a
 * "same as shipping" check box. User edits and check changes raise QuoteSetDirty, and check
 * changes also raise AddressSameAsShipping. Loads, both from the contact and from the shipping
 * fields, raise neither, because they run with the loading flag set.
 */
namespace ZALDETIA.Contacts
{
    using System.Windows.Forms;
    using TormeVex;

    /// <summary>The billing address, or a mirror of the shipping address while "same as shipping" is checked.</summary>
    public class BillingControl : AddressControl
    {
        /// <summary>
        /// Raised after a user edit to any address box or to the check box, so the owner can mark
        /// the quote as changed.
        /// </summary>
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;
        public delegate void OnAddressSameAsShipping(bool Checked);
        public event OnAddressSameAsShipping AddressSameAsShipping;

        private readonly CheckBox chkSameAsShipping = new CheckBox { Name = "chkSameAsShipping", AutoSize = true, Text = "Same as Shipping" };

        /// <summary>
        /// The "Bill" prefix binds each field key to a member such as BillZip or BillAddr1.
        /// </summary>
        public BillingControl() : base("Bill")
        {
            // Added after the address rows, so the check box spans both columns below them.
            AddRow(chkSameAsShipping);
            chkSameAsShipping.CheckedChanged += (s, e) =>
            {
                if (!m_bLoading && AddressSameAsShipping != null)
                    AddressSameAsShipping(chkSameAsShipping.Checked);
                if (!m_bLoading && QuoteSetDirty != null)
                    QuoteSetDirty();
            };
        }

        protected override void FieldEdited(string key, string value)
        {
            if (QuoteSetDirty != null)
                QuoteSetDirty();
        }

        public void LoadData(ClientsStruct Contact)
        {
            LoadFields(Contact);
            // LoadFields clears the loading flag when it finishes, so it is set again here to keep
            // the programmatic check change from raising either event.
            m_bLoading = true;
            chkSameAsShipping.Checked = Contact.BillingSameAsShipping;
            m_bLoading = false;
        }

        public void SaveData(ref ClientsStruct Contact)
        {
            SaveFields(Contact);
            Contact.BillingSameAsShipping = chkSameAsShipping.Checked;
        }

        /// <summary>Shows the shipping address (the Ship* fields of the struct) as the billing address.</summary>
        public void LoadDataForShipping(ClientsStruct ShippingInfo)
        {
            m_bLoading = true;
            foreach (System.Collections.Generic.KeyValuePair<string, TextBox> field in m_oBoxes)
            {
                // Uses the same keys with the "Ship" prefix, so the Zip box shows ShipZip. The
                // loading flag keeps FieldEdited, and so QuoteSetDirty, from firing.
                field.Value.Text = System.Convert.ToString(GetMember(ShippingInfo, "Ship" + field.Key));
            }
            m_bLoading = false;
        }

        public bool BillingSameAsShipping { get { return chkSameAsShipping.Checked; } }

        /// <summary>
        /// For example, the value "Shipping" makes the caption "Same as Shipping".
        /// </summary>
        public string ShippingName { set { chkSameAsShipping.Text = "Same as " + value; } }
    }
}
