/*
 * Edits a contact's margin, tax and discount percentages and lists its discount and customer list
 * price codes. Values are shown and read in the current culture. They are written back only when
 * all three numbers are in range, and the contact is then marked as having preferences. The code
 * lists are display-only, and Initialize sets whether each is visible.
 */
namespace ZALDETIA.Contacts
{
    using System.Globalization;
    using System.Windows.Forms;
    using TormeVex;
    using TormeVex.NameValue;
    using TormeVex.Quotation;
    using WeltaRia.ProgrammingPoints;
    using ZALDETIA.ApplicationConfiguration;
    using ZALDETIA.LocalDataAccess;
    using ZALDETIA.User;

    /// <summary>The contact's pricing preferences (margin, tax, discount) and its discount and list price codes.</summary>
    public class PreferencesControl : ContactFieldsControl
    {
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;

        private readonly ListBox lstDiscountCodes = new ListBox { Name = "lstDiscountCodes", Height = 60, Dock = DockStyle.Fill };
        private readonly ListBox lstCustomerListPriceCodes = new ListBox { Name = "lstCustomerListPriceCodes", Height = 60, Dock = DockStyle.Fill };

        public PreferencesControl()
        {
            // Key, label and bound member: Margin shows MarginPctPreference, Tax shows
            // Tax1Preference and Discount shows ShipDiscount.
            AddField("Margin", "Margin %", "MarginPctPreference");
            AddField("Tax", "Tax %", "Tax1Preference");
            AddField("Discount", "Discount %", "ShipDiscount");
            AddRow(lstDiscountCodes);
            AddRow(lstCustomerListPriceCodes);
        }

        protected override void FieldEdited(string key, string value)
        {
            if (QuoteSetDirty != null)
                QuoteSetDirty();
        }

        public void Initialize(clsDataAccess DataAccess, clsUser User, bool DiscountCodesVisible, bool CustomerListPriceCodesVisible, clsApplicationConfiguration AppConfig, ZALDETIA.ApplicationObject.clsApplicationObject AppObject, AProgrammingPoints ProgrammingPoints)
        {
            lstDiscountCodes.Visible = DiscountCodesVisible;
            lstCustomerListPriceCodes.Visible = CustomerListPriceCodesVisible;
        }

        public void LoadData(ClientsStruct Contact)
        {
            m_bLoading = true;
            // Formatted in the current culture so DataIsOK and SaveData, which parse in the same
            // culture, read it back, e.g. 12.5 shows as "12,5" where the comma is the decimal
            // separator.
            m_oBoxes["Margin"].Text = Contact.MarginPctPreference.ToString(CultureInfo.CurrentCulture);
            m_oBoxes["Tax"].Text = Contact.Tax1Preference.ToString(CultureInfo.CurrentCulture);
            m_oBoxes["Discount"].Text = Contact.ShipDiscount.ToString(CultureInfo.CurrentCulture);
            // Cleared first so a reload doesn't append to the previous contact's codes; a null
            // collection leaves its list empty.
            lstDiscountCodes.Items.Clear();
            lstCustomerListPriceCodes.Items.Clear();
            if (Contact.DiscountCodes != null)
                foreach (object oCode in Contact.DiscountCodes) lstDiscountCodes.Items.Add(oCode);
            if (Contact.CustomerListPriceCodes != null)
                foreach (object oCode in Contact.CustomerListPriceCodes) lstCustomerListPriceCodes.Items.Add(oCode);
            m_bLoading = false;
        }

        /// <summary>Writes the preferences only when all of them are valid; marks the contact as having preferences.</summary>
        public void SaveData(ref ClientsStruct Contact)
        {
            // When any value fails the check the contact is left untouched, HavePreferences
            // included, so the Parse calls below can't throw on bad text.
            if (DataIsOK())
            {
                Contact.MarginPctPreference = float.Parse(m_oBoxes["Margin"].Text, CultureInfo.CurrentCulture);
                Contact.Tax1Preference = double.Parse(m_oBoxes["Tax"].Text, CultureInfo.CurrentCulture);
                Contact.ShipDiscount = float.Parse(m_oBoxes["Discount"].Text, CultureInfo.CurrentCulture);
                Contact.HavePreferences = true;
            }
        }

        /// <summary>Each percentage is a number from 0 to 100 (the margin below 100).</summary>
        public bool DataIsOK()
        {
            double margin, tax, discount;
            // Checks run in order and stop at the first failure. The margin must be below 100
            // while tax and discount may equal 100: margin "100" fails, tax "100" passes, "-1" or
            // an empty box fails.
            return double.TryParse(m_oBoxes["Margin"].Text, NumberStyles.Float, CultureInfo.CurrentCulture, out margin) && margin >= 0 && margin < 100
                && double.TryParse(m_oBoxes["Tax"].Text, NumberStyles.Float, CultureInfo.CurrentCulture, out tax) && tax >= 0 && tax <= 100
                && double.TryParse(m_oBoxes["Discount"].Text, NumberStyles.Float, CultureInfo.CurrentCulture, out discount) && discount >= 0 && discount <= 100;
        }

        public bool ValidateSave(QuoteHeaderErrorList errorList)
        {
            if (DataIsOK())
                return true;
            if (errorList != null)
                errorList.Add(QuoteHeaderError.CreateQuoteHeaderError(ContactsResources.Strings.PreferencesMustBePercentages, ErrorTypes.Error));
            return false;
        }
    }
}
