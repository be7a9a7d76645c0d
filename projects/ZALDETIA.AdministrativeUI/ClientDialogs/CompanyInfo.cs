// Written from its callers (formNewClient's add and edit company buttons).
using System;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using WeltaRia.ProgrammingPoints;
using WeltaRia.WebCommon;
using ZALDETIA.ApplicationObject;

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Edits one of the client's two-step companies in place on OK (the client form saves its
    /// companies with the client): its address, its markup limits and, where the client allows
    /// two-step company discounts (the client's discounts are handed in, else null), a percentage
    /// for each discount. A company needs a name no other of the client's companies has.
    /// </summary>
    public class CompanyInfo : Form
    {
        private readonly TwoStepCompanyData m_oCompany;
        /// <summary>
        /// The client's companies, used only for the name check on OK; the edited company is
        /// skipped by its CompanyID, so keeping its own name passes.
        /// </summary>
        private readonly TwoStepCompanyDataList m_oCompanies;
        private TextBox textName, textAddress1, textAddress2, textAddress3, textCity, textState, textZip, textCountry, textPhone, textFax, textEmail,
            textIntegrationID, textIntegrationID2;
        private ComboBox comboMarkupType, comboMarkupPriceType;
        private NumericUpDown numericPresetAmount, numericPresetPercentage, numericMinAmount, numericMinPercentage, numericMaxAmount, numericMaxPercentage;
        /// <summary>
        /// Stays null when no client discounts were handed in; butOK_Click relies on that null to
        /// leave the company's Discounts as they were.
        /// </summary>
        private DataGridView gridDiscounts;

        public CompanyInfo(Icon icon, ref TwoStepCompanyData company, clsApplicationObject appObject, DiscountInfoList clientDiscounts,
            TwoStepCompanyDataList companies, AProgrammingPoints programmingPoints)
        {
            m_oCompany = company;
            m_oCompanies = companies;
            // Must run before the fields are filled, since it creates every control; the flag
            // decides whether the discount grid exists at all.
            InitializeComponent(icon, clientDiscounts != null);
            textName.Text = company.CompanyName;
            textAddress1.Text = company.CompanyAddress1;
            textAddress2.Text = company.CompanyAddress2;
            textAddress3.Text = company.CompanyAddress3;
            textCity.Text = company.CompanyCity;
            textState.Text = company.CompanyState;
            textZip.Text = company.CompanyZip;
            textCountry.Text = company.CompanyCountry;
            textPhone.Text = company.CompanyPhone;
            textFax.Text = company.CompanyFax;
            textEmail.Text = company.CompanyEmail;
            textIntegrationID.Text = company.CompanyIntegrationID;
            textIntegrationID2.Text = company.CompanyIntegrationID2;
            // The combo's items are the boxed values of the markup enum added by Choice, so the
            // company's value selects the item equal to it.
            comboMarkupType.SelectedItem = company.MarkupType;
            comboMarkupPriceType.SelectedItem = company.MarkupPriceType;
            numericPresetAmount.Value = company.PresetMarkupAmount;
            numericPresetPercentage.Value = company.PresetMarkupPercentage;
            numericMinAmount.Value = company.MinMarkupAmount;
            numericMinPercentage.Value = company.MinMarkupPercentage;
            numericMaxAmount.Value = company.MaxMarkupAmount;
            numericMaxPercentage.Value = company.MaxMarkupPercentage;
            if (clientDiscounts != null)
            {
                foreach (DiscountInfo discount in clientDiscounts)
                {
                    // The company's list may be null; a client discount with no company entry
                    // shows 0, e.g. client discounts A and B with the company holding A at 5 give
                    // rows A 5 and B 0.
                    TwoStepCompanyDiscount companyDiscount = company.Discounts?.Find(d => d.DiscountID == discount.ID);
                    int row = gridDiscounts.Rows.Add(discount.Name, companyDiscount == null ? 0m : companyDiscount.DiscountPercentage);
                    // The row keeps the client's DiscountInfo so OK can rebuild the ID and name
                    // from the row rather than from the displayed text.
                    gridDiscounts.Rows[row].Tag = discount;
                }
            }
        }

        private void butOK_Click(object sender, EventArgs e)
        {
            string name = textName.Text.Trim();
            // The trimmed name is compared without regard to case, so " acme " clashes with an
            // existing "ACME" unless that is this same company.
            if (name.Length == 0 || m_oCompanies.Exists(c => c.CompanyID != m_oCompany.CompanyID && string.Equals(c.CompanyName, name, StringComparison.OrdinalIgnoreCase)))
            {
                MessageBox.Show(this, name.Length == 0 ? "Please enter the company's name." : "Another company of this client has that name.", Text);
                // OK's button result is None, so returning here without setting DialogResult keeps
                // the dialog open for a correction.
                return;
            }
            m_oCompany.CompanyName = name;
            m_oCompany.CompanyAddress1 = textAddress1.Text;
            m_oCompany.CompanyAddress2 = textAddress2.Text;
            m_oCompany.CompanyAddress3 = textAddress3.Text;
            m_oCompany.CompanyCity = textCity.Text;
            m_oCompany.CompanyState = textState.Text;
            m_oCompany.CompanyZip = textZip.Text;
            m_oCompany.CompanyCountry = textCountry.Text;
            m_oCompany.CompanyPhone = textPhone.Text;
            m_oCompany.CompanyFax = textFax.Text;
            m_oCompany.CompanyEmail = textEmail.Text;
            m_oCompany.CompanyIntegrationID = textIntegrationID.Text;
            m_oCompany.CompanyIntegrationID2 = textIntegrationID2.Text;
            m_oCompany.MarkupType = (TwoStepCompanyMarkupTypes)comboMarkupType.SelectedItem;
            m_oCompany.MarkupPriceType = (TwoStepCompanyMarkupPriceTypes)comboMarkupPriceType.SelectedItem;
            m_oCompany.PresetMarkupAmount = numericPresetAmount.Value;
            m_oCompany.PresetMarkupPercentage = numericPresetPercentage.Value;
            m_oCompany.MinMarkupAmount = numericMinAmount.Value;
            m_oCompany.MinMarkupPercentage = numericMinPercentage.Value;
            m_oCompany.MaxMarkupAmount = numericMaxAmount.Value;
            m_oCompany.MaxMarkupPercentage = numericMaxPercentage.Value;
            if (gridDiscounts != null)
            {
                // The list is rebuilt whole: every client discount gets an entry, 0 ones included,
                // and entries for discounts the client no longer has are dropped.
                m_oCompany.Discounts = new TwoStepCompanyDiscountList();
                foreach (DataGridViewRow row in gridDiscounts.Rows)
                {
                    DiscountInfo discount = (DiscountInfo)row.Tag;
                    // The second cell is the percent column; Convert.ToDecimal turns an empty
                    // (null) cell into 0.
                    m_oCompany.Discounts.Add(new TwoStepCompanyDiscount { DiscountID = discount.ID, DiscountName = discount.Name, DiscountPercentage = Convert.ToDecimal(row.Cells[1].Value) });
                }
            }
            // Setting the result closes the modal dialog; fields were copied only after the name
            // check passed.
            DialogResult = DialogResult.OK;
        }

        private NumericUpDown Amount(TableLayoutPanel table, string name, string label)
        {
            // Amounts and percentages share one field shape: two decimals, from minus to plus one
            // billion.
            return DialogLayout.Row(table, label, new NumericUpDown { Name = name, DecimalPlaces = 2, Minimum = -1000000000, Maximum = 1000000000 });
        }

        private ComboBox Choice(TableLayoutPanel table, string name, string label, Type values)
        {
            ComboBox combo = DialogLayout.Row(table, label, new ComboBox { Name = name, DropDownStyle = ComboBoxStyle.DropDownList });
            // Every defined member of the enum type becomes an item, in the order Enum.GetValues
            // returns them.
            foreach (object value in Enum.GetValues(values))
            {
                combo.Items.Add(value);
            }
            return combo;
        }

        /// <summary>
        /// OK is made with result None so butOK_Click can validate before closing, and is set as
        /// AcceptButton here because Begin only picks buttons whose result is OK; the form is
        /// taller when the discount grid is added.
        /// </summary>
        private void InitializeComponent(Icon icon, bool withDiscounts)
        {
            Button butOK = DialogLayout.Button("butOK", "OK", DialogResult.None);
            butOK.Click += butOK_Click;
            TableLayoutPanel table = DialogLayout.Begin(this, "Company", icon, 440, withDiscounts ? 720 : 600, butOK, DialogLayout.Button("butCancel", "Cancel", DialogResult.Cancel));
            AcceptButton = butOK;
            textName = DialogLayout.Text(table, "textName", "Name", null);
            textAddress1 = DialogLayout.Text(table, "textAddress1", "Address 1", null);
            textAddress2 = DialogLayout.Text(table, "textAddress2", "Address 2", null);
            textAddress3 = DialogLayout.Text(table, "textAddress3", "Address 3", null);
            textCity = DialogLayout.Text(table, "textCity", "City", null);
            textState = DialogLayout.Text(table, "textState", "State", null);
            textZip = DialogLayout.Text(table, "textZip", "Zip", null);
            textCountry = DialogLayout.Text(table, "textCountry", "Country", null);
            textPhone = DialogLayout.Text(table, "textPhone", "Phone", null);
            textFax = DialogLayout.Text(table, "textFax", "Fax", null);
            textEmail = DialogLayout.Text(table, "textEmail", "E-mail", null);
            textIntegrationID = DialogLayout.Text(table, "textIntegrationID", "Integration ID", null);
            textIntegrationID2 = DialogLayout.Text(table, "textIntegrationID2", "Integration ID 2", null);
            comboMarkupType = Choice(table, "comboMarkupType", "Markup type", typeof(TwoStepCompanyMarkupTypes));
            comboMarkupPriceType = Choice(table, "comboMarkupPriceType", "Markup on", typeof(TwoStepCompanyMarkupPriceTypes));
            numericPresetAmount = Amount(table, "numericPresetAmount", "Preset markup amount");
            numericPresetPercentage = Amount(table, "numericPresetPercentage", "Preset markup %");
            numericMinAmount = Amount(table, "numericMinAmount", "Minimum markup amount");
            numericMinPercentage = Amount(table, "numericMinPercentage", "Minimum markup %");
            numericMaxAmount = Amount(table, "numericMaxAmount", "Maximum markup amount");
            numericMaxPercentage = Amount(table, "numericMaxPercentage", "Maximum markup %");
            if (withDiscounts)
            {
                gridDiscounts = DialogLayout.Row(table, "Discounts", new DataGridView { Name = "gridDiscounts", AllowUserToAddRows = false, AllowUserToDeleteRows = false, AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill }, true);
                gridDiscounts.Columns.Add("colDiscount", "Discount");
                gridDiscounts.Columns.Add(new DataGridViewTextBoxColumn { Name = "colPercentage", HeaderText = "%", ValueType = typeof(decimal) });
                gridDiscounts.Columns[0].ReadOnly = true;
            }
        }
    }
}
