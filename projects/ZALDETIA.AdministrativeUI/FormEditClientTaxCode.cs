/*
 * This dialog edits one ClientTaxCode: location names, four rates with their group assignments,
 * surtax, exemption type, default taxability for shipping, handling and misc, group names and
 * vendor. The Load handler hides panels according to the application configuration and fills the
 * combos. In edit mode LoadTaxCode then copies the stored values into the controls, and
 * LoadTaxCodeGroups sets the group combos. On Save, EditData validates the name and SaveData
 * copies the controls back into the object, creating it in add mode. When group two compounds on
 * group one, SaveData scales group two rates up and LoadTaxCode scales them back down, so the user
 * sees what they typed.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Inventory;
using CommonLibrary = TormeVex;

namespace ZALDETIA.AdministrativeUI
{
	/// <summary>
	/// Dialog that adds or edits one ClientTaxCode. It splits state, county, city and other rates
	/// into two groups, and group two may compound on group one.
	/// </summary>
	public class FormEditClientTaxCode : Form
	{
		#region Controls
		private System.Windows.Forms.Panel pnlSave;
		private System.Windows.Forms.Panel pnlDemographics;
		private System.Windows.Forms.TextBox textBoxState;
		private System.Windows.Forms.TextBox textBoxCounty;
		private System.Windows.Forms.TextBox textBoxCity;
		private System.Windows.Forms.TextBox textBoxName;
		/// <summary>
		/// The four rate boxes and the two surtax boxes are wired to KeyPressedFloat in
		/// InitializeComponent, which filters their keystrokes.
		/// </summary>
		private System.Windows.Forms.TextBox textBoxStateRate;
		private System.Windows.Forms.TextBox textBoxCountyRate;
		private System.Windows.Forms.TextBox textBoxCityRate;
		/// <summary>
		/// InitializeComponent sets this button's DialogResult to Cancel, so it closes the dialog
		/// without running SaveData.
		/// </summary>
		private System.Windows.Forms.Button butCancel;
		/// <summary>
		/// This button has no DialogResult of its own. butSave_Click sets OK only after EditData
		/// passes, so a failed validation keeps the dialog open.
		/// </summary>
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Label lblStateRate;
		private System.Windows.Forms.Label lblState;
		private System.Windows.Forms.Label lblCounty;
		private System.Windows.Forms.Label lblCity;
		private System.Windows.Forms.Label lblName;
		private System.Windows.Forms.Label lblCountyRate;
		private System.Windows.Forms.Label lblCityRate;
		private System.Windows.Forms.TextBox textBoxOtherRate;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label lblTaxExemptType;
		private System.Windows.Forms.GroupBox grpbxExemption;
		private System.Windows.Forms.RadioButton radbtnExemptionB;
		private System.Windows.Forms.RadioButton radbtnExemptionA;
		private System.Windows.Forms.Panel pnlExemption;
		private System.Windows.Forms.ToolTip toolTip1;
		private System.Windows.Forms.Label lblStateGroup;
		/// <summary>
		/// The four group combos use the DropDownList style, so only the bound enum values can be
		/// picked and the casts in SaveData hold.
		/// </summary>
		private System.Windows.Forms.ComboBox cboOtherGroup;
		private System.Windows.Forms.Label lblOtherGroup;
		private System.Windows.Forms.ComboBox cboCityGroup;
		private System.Windows.Forms.Label lblCityGroup;
		private System.Windows.Forms.ComboBox cboCountyGroup;
		private System.Windows.Forms.Label lblCountyGroup;
		private System.Windows.Forms.ComboBox cboStateGroup;
        /// <summary>
        /// SaveData also reads this panel's Visible flag to decide whether to write VendorID.
        /// </summary>
        private System.Windows.Forms.Panel pnlVendor;
        private System.Windows.Forms.ComboBox cboVendor;
        private System.Windows.Forms.Label lblVendor;
        private System.Windows.Forms.Panel pnlTaxGroup;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtGroupTwoName;
        private System.Windows.Forms.TextBox txtGroupOneName;
        /// <summary>
        /// When checked, SaveData scales group two rates so they compound on group one, and
        /// LoadTaxCode reverses that scaling for display.
        /// </summary>
        private System.Windows.Forms.CheckBox chkTax2Mult;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox textBoxSurTaxRate;
        private System.Windows.Forms.Label lblSurTax;
        private System.Windows.Forms.TextBox textBoxSurTaxLimit;
        private System.Windows.Forms.Label lblSurTaxLimit;
        /// <summary>
        /// Hidden for dealer systems or when ShowSurTaxCharges is off. SaveData still parses the
        /// surtax boxes whether or not the panel is visible.
        /// </summary>
        private System.Windows.Forms.Panel pnlSurtax;
        /// <summary>
        /// Holds the three default taxability combos. Only the dealer system check hides this
        /// panel.
        /// </summary>
        private System.Windows.Forms.Panel pnlShipping;
        private System.Windows.Forms.ComboBox cboMiscTaxDefault;
        private System.Windows.Forms.Label lblMiscTaxDefault;
        private System.Windows.Forms.ComboBox cboHandlingTaxDefault;
        private System.Windows.Forms.Label lblHandlingTaxDefault;
        private System.Windows.Forms.ComboBox cboShippingTaxDefault;
        private System.Windows.Forms.Label lblShippingTaxDefault;
		/// <summary>
		/// The designer container that owns toolTip1. Dispose disposes it.
		/// </summary>
		private System.ComponentModel.IContainer components;
		#endregion Controls

		/// <summary>
		/// Created in the constructor and set up to open one topic of the help file when help is
		/// requested on this form.
		/// </summary>
		private HelpProvider hpHelpProvider;
		private const string HELP_FILE_NAME = "BrabeRen.chm";
		/// <summary>
		/// Passed as the help keyword. With HelpNavigator.Topic it names a page inside the help
		/// file.
		/// </summary>
		private const string HELP_FILE_TOPIC = "BrabeRen/The_Tools_Menu/Edit_Tax_Code_Form.htm";

		/// <summary>
		/// The object being edited. It is null in add mode until SaveData creates it, and callers
		/// read it back through TaxCode.
		/// </summary>
		private ClientTaxCode	m_oClientTaxCode;
		/// <summary>
		/// Supplies the configuration flags and remote data access. The Load handler reads it, not
		/// the constructor.
		/// </summary>
		private clsApplicationObject m_oAppObject;
		/// <summary>
		/// Holds the vendors bound to cboVendor, with a blank vendor at index 0. It stays null when
		/// vendors are not shown, and LoadTaxCode checks for that before matching VendorID.
		/// </summary>
		private VendorLimitedInfoList m_oVendors;

		#region ctors

		/// <summary>
		/// Pass null for clientTaxCode to add a new code. When editing, SaveData writes into the
		/// instance passed here.
		/// </summary>
		public FormEditClientTaxCode( Icon icon, ClientTaxCode clientTaxCode, clsApplicationObject appObject )
		{
			// This must run first so the controls exist before the help, icon and title settings
			// below touch the form.
			InitializeComponent();

			hpHelpProvider = new HelpProvider();

			// Windows Forms shows this caption help button only when the minimize and maximize
			// boxes are off.
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);

			this.Icon = icon;

			m_oClientTaxCode = clientTaxCode;

			// A null tax code means add mode. SaveData creates the new instance.
			if(m_oClientTaxCode == null)
				this.Text = "Add Tax Code";

			// Stored for the Load handler, which reads configuration and vendors from it.
			m_oAppObject = appObject;
		}


		#endregion ctors

		#region Properties

		/// <summary>
		/// In add mode this is null until a successful save. Cancel leaves the code unchanged,
		/// because fields are written only in SaveData.
		/// </summary>
		public ClientTaxCode TaxCode
		{
			get
			{
				return m_oClientTaxCode;
			}
		}
		#endregion Properties

		#region event handlers

		/// <summary>
		/// Runs once when the form first loads. Panels are hidden first, the combos are filled
		/// next, and only then are the tax code's values copied in.
		/// </summary>
		private void FormEditClientTaxCode_Load(object sender, System.EventArgs e)
		{
			// Dealer systems hide these panels. The checks below only hide panels, so none of them
			// can show a panel hidden here.
			if (m_oAppObject.AppConfig.DealerSystem)
            {
                // SaveData reads controls whether or not they are visible, except the vendor
                // combo. So a hidden pnlTaxGroup still has its checkbox state saved.
                pnlSurtax.Visible = false;
                pnlShipping.Visible = false;
                pnlVendor.Visible = false;
                pnlExemption.Visible = false;
                pnlTaxGroup.Visible = false;
            }

            if (!m_oAppObject.AppConfig.ShowSurTaxCharges)
            {
                pnlSurtax.Visible = false;
            }

            if (!m_oAppObject.AppConfig.EnableTaxExemptForDropShip)
            {
                pnlExemption.Visible = false;
            }

            // A dealer system may already have hidden this panel. If vendors are enabled, the list
            // is still fetched, and the panel stays hidden.
            if (!m_oAppObject.AppConfig.ShowVendorsForClientTaxCodes)
            {
                pnlVendor.Visible = false;
            }
            else
            {
                // The returned list is changed in place by inserting the blank entry, and then
                // bound.
                m_oVendors = m_oAppObject.RemoteDataAccessSQL.GetAllVendorsLimitedInfo();

                // A blank vendor with ID 0 at the top lets the user pick no vendor. On save it is
                // written as "0", not as an empty string.
                VendorLimitedInfo limitedEmptyVendor = new VendorLimitedInfo();
                limitedEmptyVendor.ID = 0;
                limitedEmptyVendor.Name = "";
                m_oVendors.Insert(0, limitedEmptyVendor);
                cboVendor.DataSource = m_oVendors;
                // Selecting the blank entry by reference makes "no vendor" the starting choice for
                // new codes.
                cboVendor.SelectedItem = limitedEmptyVendor;
            }

			// When the configured state name is empty, the designer labels stay as they are.
			if(m_oAppObject != null && m_oAppObject.AppConfig.SystemNameStateName != "")
			{
				lblState.Text = m_oAppObject.AppConfig.SystemNameStateName + ":";
				lblStateRate.Text = m_oAppObject.AppConfig.SystemNameStateName + " rate:";
			}

			if(m_oAppObject != null && m_oAppObject.AppConfig.SystemNameDealerMisc.Length > 0)
			{
				// Only the word "Misc" in the designer text is swapped for the configured name.
				lblMiscTaxDefault.Text = lblMiscTaxDefault.Text.Replace("Misc", m_oAppObject.AppConfig.SystemNameDealerMisc);
			}

            // The enum names are used only to size the list, and then they are overwritten with
            // display text. The list position must match the numeric value of TaxCalculationTypes,
            // because SelectedIndex is cast to and from that enum on save and load.
            String[] taxCalcTypes = Enum.GetNames(typeof(TaxCalculationTypes));
            // These four assignments assume the enum has at least four names. Any further names
            // keep their enum names as display text.
            taxCalcTypes[0] = "No Tax";
            taxCalcTypes[1] = "Use All";
            taxCalcTypes[2] = "Use Tax1 Only";
            taxCalcTypes[3] = "Use Tax2 Only";

            // Each combo gets its own items through AddRange, so the three selections are
            // independent. Index 0, "No Tax", is the starting value for new codes.
            cboShippingTaxDefault.Items.AddRange(taxCalcTypes);
            cboShippingTaxDefault.SelectedIndex = 0;

            cboHandlingTaxDefault.Items.AddRange(taxCalcTypes);
            cboHandlingTaxDefault.SelectedIndex = 0;

            cboMiscTaxDefault.Items.AddRange(taxCalcTypes);
            cboMiscTaxDefault.SelectedIndex = 0;

			// LoadTaxCode must run after the default combos are filled and the vendor list is
			// bound. Otherwise its SelectedIndex and vendor choices would be overwritten or have
			// nothing to select.
			if(m_oClientTaxCode != null)
				LoadTaxCode();
            // Called in both modes. In add mode every group combo starts at the first enum value.
            LoadTaxCodeGroups(m_oClientTaxCode != null);
		}

		#endregion event handlers

		#region Methods

		/// <summary>
		/// Copies the stored tax code into the controls. It is called only in edit mode, after the
		/// combos are filled and the vendors bound.
		/// </summary>
		private void LoadTaxCode()
		{
			// This is g2 / (1 + g1/100) in percent, where g1 and g2 are the stored group totals.
			// It undoes the scaling done in SaveData. For example, a stored g1 of 6 and a stored
			// g2 of 10.6 give (0.106 + 1.06) / 1.06 - 1 = 0.1, so 10.
			double originalTotalTax = ((m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) / 100 + (1 + m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax1) / 100))
				/ (1 + m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax1) / 100) - 1) * 100;

			this.textBoxCity.Text = m_oClientTaxCode.City;
			// The stored value is unscaled only when group two compounds, this rate is in group
			// two, and the group two total is nonzero. The last test keeps the division below from
			// dividing by zero.
			if (m_oClientTaxCode.GroupTwoMultiplicative & m_oClientTaxCode.CityGroup == ClientTaxCodeGroups.Tax2 & m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) != 0)
			{
				// When group two is multiplicative, a rate in group two is shown as its share of
				// the stored group two total times the unscaled total. A stored 10.6 that is the
				// whole group therefore shows as 10, the value the user typed.
				this.textBoxCityRate.Text = (((m_oClientTaxCode.CityRate / 100) / (m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) / 100) * originalTotalTax)).ToString();
			}
			else
			{
				// Every rate outside the compounding case was stored as typed, so it is shown
				// unchanged.
				this.textBoxCityRate.Text = m_oClientTaxCode.CityRate.ToString();
			}

			this.textBoxCounty.Text = m_oClientTaxCode.County;
			// The county rate uses the same test and unscaling as the city rate.
			if (m_oClientTaxCode.GroupTwoMultiplicative & m_oClientTaxCode.CountyGroup == ClientTaxCodeGroups.Tax2 & m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) != 0)
			{
				this.textBoxCountyRate.Text = (((m_oClientTaxCode.CountyRate / 100) / (m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) / 100) * originalTotalTax)).ToString();
			}
			else
			{
				this.textBoxCountyRate.Text = m_oClientTaxCode.CountyRate.ToString();
			}

			this.textBoxName.Text = m_oClientTaxCode.Name;
			this.textBoxState.Text = m_oClientTaxCode.State;
			// The state rate uses the same test and unscaling, here without the extra outer
			// parentheses.
			if (m_oClientTaxCode.GroupTwoMultiplicative & m_oClientTaxCode.StateGroup == ClientTaxCodeGroups.Tax2 & m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) != 0)
			{
				this.textBoxStateRate.Text = ((m_oClientTaxCode.StateRate / 100) / (m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) / 100) * originalTotalTax).ToString();
			}
			else
			{
				this.textBoxStateRate.Text = m_oClientTaxCode.StateRate.ToString();
			}
			// The other rate has no name box, only the rate and group.
			if (m_oClientTaxCode.GroupTwoMultiplicative & m_oClientTaxCode.OtherGroup == ClientTaxCodeGroups.Tax2 & m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) != 0)
			{
				this.textBoxOtherRate.Text = (((m_oClientTaxCode.OtherRate / 100) / (m_oClientTaxCode.GetTotalTaxForGroup(ClientTaxCodeGroups.Tax2) / 100) * originalTotalTax)).ToString();
			}
			else
			{
				this.textBoxOtherRate.Text = m_oClientTaxCode.OtherRate.ToString();
			}

			// Surtax values are decimals shown through a float conversion, so digits beyond float
			// precision do not appear in the box.
			this.textBoxSurTaxRate.Text = Decimal.ToSingle(m_oClientTaxCode.SurTaxRate).ToString();
			this.textBoxSurTaxLimit.Text = Decimal.ToSingle(m_oClientTaxCode.SurTaxLimit).ToString();

            // Any other value leaves both buttons unchecked. SaveData then writes String.Empty.
            switch (m_oClientTaxCode.TaxExemptType)
            {
                case "A":
                    this.radbtnExemptionA.Checked = true;
                    break;
                case "B":
                    this.radbtnExemptionB.Checked = true;
                    break;
                default:
                    break;
            }

            // These overwrite the index 0 defaults set in the Load handler.
            cboShippingTaxDefault.SelectedIndex = (int)m_oClientTaxCode.ShippingTaxableDefault;
            cboHandlingTaxDefault.SelectedIndex = (int)m_oClientTaxCode.HandlingTaxableDefault;
            cboMiscTaxDefault.SelectedIndex = (int)m_oClientTaxCode.MiscTaxableDefault;

            // Group names and the compounding flag are shown as stored. Setting Checked here is
            // what SaveData later reads to decide whether to rescale.
            txtGroupOneName.Text = m_oClientTaxCode.GroupOneName;
            txtGroupTwoName.Text = m_oClientTaxCode.GroupTwoName;
            chkTax2Mult.Checked = m_oClientTaxCode.GroupTwoMultiplicative;

            // The stored VendorID is a string, so it is matched against each ID's string form. If
            // nothing matches, the blank vendor stays selected.
            if ((m_oVendors != null) && (m_oClientTaxCode.VendorID != null) && (m_oClientTaxCode.VendorID.Length > 0))
            {
                // The combo's items are the bound m_oVendors list, including the blank entry with
                // ID 0.
                foreach (VendorLimitedInfo limitedVendor in cboVendor.Items)
                {
                    if (limitedVendor.ID.ToString() == m_oClientTaxCode.VendorID)
                    {
                        cboVendor.SelectedItem = limitedVendor;
                        break;
                    }
                }
            }
		}

        /// <summary>
        /// When bEdit is true, each combo selects the stored group by value. Otherwise all four
        /// combos select index 0.
        /// </summary>
        private void LoadTaxCodeGroups(bool bEdit)
        {
            // Each combo gets its own array from Enum.GetValues. If they were bound to one shared
            // list in the same BindingContext, their selections would move together.
            cboStateGroup.DataSource = Enum.GetValues(typeof(ClientTaxCodeGroups));
            if (bEdit)
            {
                // SelectedItem finds the stored enum value in the bound array by equality.
                cboStateGroup.SelectedItem = m_oClientTaxCode.StateGroup;
            }
            else
            {
                // Index 0 is the first value that Enum.GetValues returns. That method orders
                // values by their numeric value, not by declaration order.
                cboStateGroup.SelectedIndex = 0;
            }
            cboCountyGroup.DataSource = Enum.GetValues(typeof(ClientTaxCodeGroups));
            if (bEdit)
            {
                cboCountyGroup.SelectedItem = m_oClientTaxCode.CountyGroup;
            }
            else
            {
                cboCountyGroup.SelectedIndex = 0;
            }
            cboCityGroup.DataSource = Enum.GetValues(typeof(ClientTaxCodeGroups));
            if (bEdit)
            {
                cboCityGroup.SelectedItem = m_oClientTaxCode.CityGroup;
            }
            else
            {
                cboCityGroup.SelectedIndex = 0;
            }
            cboOtherGroup.DataSource = Enum.GetValues(typeof(ClientTaxCodeGroups));
            if (bEdit)
            {
                cboOtherGroup.SelectedItem = m_oClientTaxCode.OtherGroup;
            }
            else
            {
                cboOtherGroup.SelectedIndex = 0;
            }
        }

		#endregion Methods

		#region Save/Cancel
		/// <summary>
		/// Wired to the Save button's Click event in InitializeComponent.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			// If validation fails, nothing is written to the tax code and the dialog stays open.
			if(EditData())
			{
				SaveData();
				// The dialog closes with OK only after validation passes and the data is copied
				// into the tax code.
				DialogResult = DialogResult.OK;
			}
		}

		/// <summary>
		/// The name is the only field checked here. It must be non-blank after trimming.
		/// </summary>
		private bool EditData()
		{
			bool rc = true;

			if(textBoxName.Text.Trim().Length == 0)
			{
				rc = false;
				// The message box is shown here, so the caller only needs the boolean result.
				CommonLibrary.ZALDETIABox.Show(AdministrativeUIresources.Strings.ANameIsRequired, AdministrativeUIresources.Strings.Error);
			}

			return rc;

		}

		// An empty rate box counts as 0.
		private static double EnteredRate(TextBox RateBox)
		{
			// A nonempty box is parsed with double.Parse, which uses the current culture's number
			// format. EnteredRate is used only for the group totals. The stored rates are parsed
			// separately below.
			return RateBox.Text.Trim().Length > 0 ? double.Parse(RateBox.Text) : 0;
		}

		/// <summary>
		/// Rates are first summed per group, then stored, scaling each group two rate when
		/// compounding applies. The four rates and the surtax rate are rounded last.
		/// </summary>
		private void SaveData()
		{
			if(m_oClientTaxCode == null)
				m_oClientTaxCode = new ClientTaxCode();
			m_oClientTaxCode.City = this.textBoxCity.Text.Trim();
			m_oClientTaxCode.County = this.textBoxCounty.Text.Trim();
			m_oClientTaxCode.State = this.textBoxState.Text.Trim();
			m_oClientTaxCode.Name = this.textBoxName.Text.Trim();
            m_oClientTaxCode.GroupOneName = this.txtGroupOneName.Text.Trim();
            m_oClientTaxCode.GroupTwoName = this.txtGroupTwoName.Text.Trim();
            m_oClientTaxCode.GroupTwoMultiplicative = this.chkTax2Mult.Checked;

            // this makes sure the tax rates are consistant throughout the application
            //since tax group one adds in multiplicative way to group two
            double group1TotalTax = 0;
            double group2TotalTax = 0;
            double totalTax = 0;

            // When this is unchecked, both totals stay 0 and every rate below is stored as typed.
            if (this.chkTax2Mult.Checked)
            {
                group1TotalTax = 0;
                group2TotalTax = 0;

                // The cast holds because LoadTaxCodeGroups binds each group combo to
                // ClientTaxCodeGroups values. Any value other than Tax2 counts toward group one.
                if ((ClientTaxCodeGroups)this.cboCityGroup.SelectedItem == ClientTaxCodeGroups.Tax2)
                {
                    // For example, city 2 and state 4 in group one, county empty, and other 10 in
                    // group two give group totals of 6 and 10.
                    group2TotalTax = group2TotalTax + EnteredRate(this.textBoxCityRate);
                }
                else
                {
                    group1TotalTax = group1TotalTax + EnteredRate(this.textBoxCityRate);
                }

                if ((ClientTaxCodeGroups)this.cboStateGroup.SelectedItem == ClientTaxCodeGroups.Tax2)
                {
                    group2TotalTax = group2TotalTax + EnteredRate(this.textBoxStateRate);
                }
                else
                {
                    group1TotalTax = group1TotalTax + EnteredRate(this.textBoxStateRate);
                }

                if ((ClientTaxCodeGroups)this.cboCountyGroup.SelectedItem == ClientTaxCodeGroups.Tax2)
                {
                    group2TotalTax = group2TotalTax + EnteredRate(this.textBoxCountyRate);
                }
                else
                {
                    group1TotalTax = group1TotalTax + EnteredRate(this.textBoxCountyRate);
                }

                if ((ClientTaxCodeGroups)this.cboOtherGroup.SelectedItem == ClientTaxCodeGroups.Tax2)
                {
                    group2TotalTax = group2TotalTax + EnteredRate(this.textBoxOtherRate);
                }
                else
                {
                    group1TotalTax = group1TotalTax + EnteredRate(this.textBoxOtherRate);
                }

                // This is the group two tax applied on top of group one, as a fraction: (1 + g1)(1
                // + g2) - (1 + g1). With 6 and 10 entered it gives 1.06 * 1.10 - 1.06 = 0.106.
                totalTax = (1 + group1TotalTax / 100) * (1 + group2TotalTax / 100) - (1 + group1TotalTax / 100);
            }

			// An empty rate box stores 0.
			if(this.textBoxCityRate.Text.Trim().Length > 0)
            {
                // The group2TotalTax test guards the division below. With a zero group two total,
                // each group two rate is stored as typed.
                if ((ClientTaxCodeGroups)cboCityGroup.SelectedItem == ClientTaxCodeGroups.Tax2 && chkTax2Mult.Checked && group2TotalTax != 0)
                {
                    // Each group two rate keeps its share of the entered group two total, scaled
                    // to the compounded total and turned back into a percent. An entered 10 that
                    // is the whole group, with group one at 6, is stored as 100 * (10/10) * 0.106
                    // = 10.6. LoadTaxCode reverses this.
                    m_oClientTaxCode.CityRate = 100 * ((double.Parse(this.textBoxCityRate.Text) / group2TotalTax)) * totalTax;
                }
                else
                {
                    // Group one rates, and all rates when compounding is off, are stored as typed.
                    m_oClientTaxCode.CityRate = double.Parse(this.textBoxCityRate.Text);
                }
            }
			else
				m_oClientTaxCode.CityRate = 0;

			// The state, county and other rates follow the same rule as the city rate.
			if(this.textBoxStateRate.Text.Trim().Length > 0)
            {
                if ((ClientTaxCodeGroups)cboStateGroup.SelectedItem == ClientTaxCodeGroups.Tax2 && chkTax2Mult.Checked && group2TotalTax != 0)
                {
                    m_oClientTaxCode.StateRate = 100 * ((double.Parse(textBoxStateRate.Text) / group2TotalTax) * totalTax);
                }
                else
                {
                    m_oClientTaxCode.StateRate = double.Parse(this.textBoxStateRate.Text);
                }
            }
			else
				m_oClientTaxCode.StateRate = 0;

			if(this.textBoxCountyRate.Text.Trim().Length > 0)
            {
                if ((ClientTaxCodeGroups)cboCountyGroup.SelectedItem == ClientTaxCodeGroups.Tax2 && chkTax2Mult.Checked && group2TotalTax != 0)
                {
                    m_oClientTaxCode.CountyRate = 100 * ((double.Parse(this.textBoxCountyRate.Text) / group2TotalTax)) * totalTax;
                }
                else
                {
                    m_oClientTaxCode.CountyRate = double.Parse(this.textBoxCountyRate.Text);
                }
            }
			else
				m_oClientTaxCode.CountyRate = 0;

			if(this.textBoxOtherRate.Text.Trim().Length > 0)
            {
                if ((ClientTaxCodeGroups)cboOtherGroup.SelectedItem == ClientTaxCodeGroups.Tax2 && chkTax2Mult.Checked && group2TotalTax != 0)
                {
                    m_oClientTaxCode.OtherRate = 100 * ((double.Parse(this.textBoxOtherRate.Text) / group2TotalTax)) * totalTax;
                }
                else
                {
                    m_oClientTaxCode.OtherRate = double.Parse(this.textBoxOtherRate.Text);
                }
            }
			else
				m_oClientTaxCode.OtherRate = 0;

			// An empty box stores zero. Otherwise the text is parsed as a decimal.
			if(this.textBoxSurTaxRate.Text.Trim().Length > 0)
				m_oClientTaxCode.SurTaxRate = Decimal.Parse(this.textBoxSurTaxRate.Text);
			else
				m_oClientTaxCode.SurTaxRate = Decimal.Zero;

			if(this.textBoxSurTaxLimit.Text.Trim().Length > 0)
				m_oClientTaxCode.SurTaxLimit = Decimal.Parse(this.textBoxSurTaxLimit.Text);
			else
				m_oClientTaxCode.SurTaxLimit = Decimal.Zero;

            // Radio buttons in one group box are mutually exclusive, so at most one of these
            // branches matches.
            if (this.radbtnExemptionA.Checked == true)
            {
                m_oClientTaxCode.TaxExemptType = "A";
            }
            else if (this.radbtnExemptionB.Checked == true)
            {
                m_oClientTaxCode.TaxExemptType = "B";
            }
            else
            {
                m_oClientTaxCode.TaxExemptType = String.Empty;
            }

            // The groups come straight from the bound combos. The rate branches above read the
            // same combos, so writing the groups after the rates does not change the result.
            m_oClientTaxCode.StateGroup = (ClientTaxCodeGroups)cboStateGroup.SelectedItem;
            m_oClientTaxCode.CityGroup = (ClientTaxCodeGroups)cboCityGroup.SelectedItem;
            m_oClientTaxCode.CountyGroup = (ClientTaxCodeGroups)cboCountyGroup.SelectedItem;
            m_oClientTaxCode.OtherGroup = (ClientTaxCodeGroups)cboOtherGroup.SelectedItem;

            // Casting SelectedIndex to the enum relies on the list order built in the Load
            // handler.
            m_oClientTaxCode.ShippingTaxableDefault = (TaxCalculationTypes)this.cboShippingTaxDefault.SelectedIndex;
            m_oClientTaxCode.HandlingTaxableDefault = (TaxCalculationTypes)this.cboHandlingTaxDefault.SelectedIndex;
            m_oClientTaxCode.MiscTaxableDefault = (TaxCalculationTypes)this.cboMiscTaxDefault.SelectedIndex;

            if (this.pnlVendor.Visible == true)
            {
                // The vendor is written only while the panel is visible. When it is hidden, an
                // edited code keeps its existing VendorID.
                m_oClientTaxCode.VendorID = ((VendorLimitedInfo)cboVendor.SelectedItem).ID.ToString();
            }

            // Rounding happens after the group two scaling, so the stored values are what get
            // rounded. A reload may differ from the typed value in the last places.
            m_oClientTaxCode.CityRate = Math.Round(m_oClientTaxCode.CityRate, 4);
            m_oClientTaxCode.CountyRate = Math.Round(m_oClientTaxCode.CountyRate, 4);
            m_oClientTaxCode.OtherRate = Math.Round(m_oClientTaxCode.OtherRate, 4);
            m_oClientTaxCode.StateRate = Math.Round(m_oClientTaxCode.StateRate, 4);
            // SurTaxLimit is left as parsed and is not rounded here.
            m_oClientTaxCode.SurTaxRate = Math.Round(m_oClientTaxCode.SurTaxRate, 4);
		}

		#endregion Save/Cancel

		#region KeyPleasFloat
		/// <summary>
		/// Rejects any key that would make the text, with the key added at the end, fail to parse
		/// as a float. Backspace always passes.
		/// </summary>
		private void KeyPressedFloat(object sender, System.Windows.Forms.KeyPressEventArgs e)
		{
			// Every control wired to this handler is a TextBox, so the cast holds.
			System.Windows.Forms.TextBox txt = (System.Windows.Forms.TextBox) sender;
			string sTest;
			switch (e.KeyChar)
			{
				case '\b':  //keypress is DELETE or BACKSPACE
					return;
				// A leading "." is allowed even though "." alone does not parse.
				case '.':
					if (txt.Text.Length == 0)
						return;
					break;
			}
			// The candidate text is the current text followed by the typed key.
			sTest =  txt.Text + e.KeyChar;
			try
			{
				// float.Parse uses the current culture. For example, with "12" in the box, typing
				// "a" gives "12a", the parse throws, and the catch drops the key. Typing "5" gives
				// "125", which parses, so the key passes through.
				float x = float.Parse(sTest);
			}
			catch(Exception)
			{
				// Marking the key handled stops it from reaching the text box.
				e.Handled=true;
			}

		}
		#endregion KeyPleasFloat

		#region Component Designer generated code
		/// <summary>
		/// Disposes the designer container, which owns toolTip1, and then lets the base Form
		/// dispose the controls.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditClientTaxCode));
			this.pnlSave = new System.Windows.Forms.Panel();
			this.butCancel = new System.Windows.Forms.Button();
			this.butSave = new System.Windows.Forms.Button();
			this.pnlDemographics = new System.Windows.Forms.Panel();
			this.cboOtherGroup = new System.Windows.Forms.ComboBox();
			this.lblOtherGroup = new System.Windows.Forms.Label();
			this.cboCityGroup = new System.Windows.Forms.ComboBox();
			this.lblCityGroup = new System.Windows.Forms.Label();
			this.cboCountyGroup = new System.Windows.Forms.ComboBox();
			this.lblCountyGroup = new System.Windows.Forms.Label();
			this.cboStateGroup = new System.Windows.Forms.ComboBox();
			this.lblStateGroup = new System.Windows.Forms.Label();
			this.textBoxOtherRate = new System.Windows.Forms.TextBox();
			this.label1 = new System.Windows.Forms.Label();
			this.textBoxStateRate = new System.Windows.Forms.TextBox();
			this.textBoxCountyRate = new System.Windows.Forms.TextBox();
			this.textBoxCityRate = new System.Windows.Forms.TextBox();
			this.textBoxState = new System.Windows.Forms.TextBox();
			this.textBoxCounty = new System.Windows.Forms.TextBox();
			this.textBoxCity = new System.Windows.Forms.TextBox();
			this.textBoxName = new System.Windows.Forms.TextBox();
			this.lblStateRate = new System.Windows.Forms.Label();
			this.lblCountyRate = new System.Windows.Forms.Label();
			this.lblCityRate = new System.Windows.Forms.Label();
			this.lblState = new System.Windows.Forms.Label();
			this.lblCounty = new System.Windows.Forms.Label();
			this.lblCity = new System.Windows.Forms.Label();
			this.lblName = new System.Windows.Forms.Label();
			this.pnlSurtax = new System.Windows.Forms.Panel();
			this.textBoxSurTaxRate = new System.Windows.Forms.TextBox();
			this.textBoxSurTaxLimit = new System.Windows.Forms.TextBox();
			this.lblSurTax = new System.Windows.Forms.Label();
			this.lblSurTaxLimit = new System.Windows.Forms.Label();
			this.lblTaxExemptType = new System.Windows.Forms.Label();
			this.grpbxExemption = new System.Windows.Forms.GroupBox();
			this.radbtnExemptionB = new System.Windows.Forms.RadioButton();
			this.radbtnExemptionA = new System.Windows.Forms.RadioButton();
			this.pnlExemption = new System.Windows.Forms.Panel();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.chkTax2Mult = new System.Windows.Forms.CheckBox();
			this.pnlVendor = new System.Windows.Forms.Panel();
			this.cboVendor = new System.Windows.Forms.ComboBox();
			this.lblVendor = new System.Windows.Forms.Label();
			this.pnlTaxGroup = new System.Windows.Forms.Panel();
			this.txtGroupTwoName = new System.Windows.Forms.TextBox();
			this.txtGroupOneName = new System.Windows.Forms.TextBox();
			this.label3 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.pnlShipping = new System.Windows.Forms.Panel();
			this.cboMiscTaxDefault = new System.Windows.Forms.ComboBox();
			this.lblMiscTaxDefault = new System.Windows.Forms.Label();
			this.cboHandlingTaxDefault = new System.Windows.Forms.ComboBox();
			this.lblHandlingTaxDefault = new System.Windows.Forms.Label();
			this.cboShippingTaxDefault = new System.Windows.Forms.ComboBox();
			this.lblShippingTaxDefault = new System.Windows.Forms.Label();
			this.pnlSave.SuspendLayout();
			this.pnlDemographics.SuspendLayout();
			this.pnlSurtax.SuspendLayout();
			this.grpbxExemption.SuspendLayout();
			this.pnlExemption.SuspendLayout();
			this.pnlVendor.SuspendLayout();
			this.pnlTaxGroup.SuspendLayout();
			this.pnlShipping.SuspendLayout();
			this.SuspendLayout();
			// 
			// pnlSave
			// 
			this.pnlSave.Controls.Add(this.butCancel);
			this.pnlSave.Controls.Add(this.butSave);
			resources.ApplyResources(this.pnlSave, "pnlSave");
			this.pnlSave.Name = "pnlSave";
			// 
			// butCancel
			// 
			resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.butCancel.Name = "butCancel";
			// 
			// butSave
			// 
			resources.ApplyResources(this.butSave, "butSave");
			this.butSave.Name = "butSave";
			this.butSave.Click += new System.EventHandler(this.butSave_Click);
			// 
			// pnlDemographics
			// 
			this.pnlDemographics.Controls.Add(this.cboOtherGroup);
			this.pnlDemographics.Controls.Add(this.lblOtherGroup);
			this.pnlDemographics.Controls.Add(this.cboCityGroup);
			this.pnlDemographics.Controls.Add(this.lblCityGroup);
			this.pnlDemographics.Controls.Add(this.cboCountyGroup);
			this.pnlDemographics.Controls.Add(this.lblCountyGroup);
			this.pnlDemographics.Controls.Add(this.cboStateGroup);
			this.pnlDemographics.Controls.Add(this.lblStateGroup);
			this.pnlDemographics.Controls.Add(this.textBoxOtherRate);
			this.pnlDemographics.Controls.Add(this.label1);
			this.pnlDemographics.Controls.Add(this.textBoxStateRate);
			this.pnlDemographics.Controls.Add(this.textBoxCountyRate);
			this.pnlDemographics.Controls.Add(this.textBoxCityRate);
			this.pnlDemographics.Controls.Add(this.textBoxState);
			this.pnlDemographics.Controls.Add(this.textBoxCounty);
			this.pnlDemographics.Controls.Add(this.textBoxCity);
			this.pnlDemographics.Controls.Add(this.textBoxName);
			this.pnlDemographics.Controls.Add(this.lblStateRate);
			this.pnlDemographics.Controls.Add(this.lblCountyRate);
			this.pnlDemographics.Controls.Add(this.lblCityRate);
			this.pnlDemographics.Controls.Add(this.lblState);
			this.pnlDemographics.Controls.Add(this.lblCounty);
			this.pnlDemographics.Controls.Add(this.lblCity);
			this.pnlDemographics.Controls.Add(this.lblName);
			resources.ApplyResources(this.pnlDemographics, "pnlDemographics");
			this.pnlDemographics.Name = "pnlDemographics";
			// 
			// cboOtherGroup
			// 
			resources.ApplyResources(this.cboOtherGroup, "cboOtherGroup");
			this.cboOtherGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboOtherGroup.FormattingEnabled = true;
			this.cboOtherGroup.Name = "cboOtherGroup";
			// 
			// lblOtherGroup
			// 
			resources.ApplyResources(this.lblOtherGroup, "lblOtherGroup");
			this.lblOtherGroup.Name = "lblOtherGroup";
			// 
			// cboCityGroup
			// 
			resources.ApplyResources(this.cboCityGroup, "cboCityGroup");
			this.cboCityGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCityGroup.FormattingEnabled = true;
			this.cboCityGroup.Name = "cboCityGroup";
			// 
			// lblCityGroup
			// 
			resources.ApplyResources(this.lblCityGroup, "lblCityGroup");
			this.lblCityGroup.Name = "lblCityGroup";
			// 
			// cboCountyGroup
			// 
			resources.ApplyResources(this.cboCountyGroup, "cboCountyGroup");
			this.cboCountyGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCountyGroup.FormattingEnabled = true;
			this.cboCountyGroup.Name = "cboCountyGroup";
			// 
			// lblCountyGroup
			// 
			resources.ApplyResources(this.lblCountyGroup, "lblCountyGroup");
			this.lblCountyGroup.Name = "lblCountyGroup";
			// 
			// cboStateGroup
			// 
			resources.ApplyResources(this.cboStateGroup, "cboStateGroup");
			this.cboStateGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboStateGroup.FormattingEnabled = true;
			this.cboStateGroup.Items.AddRange(new object[] {
            resources.GetString("cboStateGroup.Items")});
			this.cboStateGroup.Name = "cboStateGroup";
			// 
			// lblStateGroup
			// 
			resources.ApplyResources(this.lblStateGroup, "lblStateGroup");
			this.lblStateGroup.Name = "lblStateGroup";
			// 
			// textBoxOtherRate
			// 
			resources.ApplyResources(this.textBoxOtherRate, "textBoxOtherRate");
			this.textBoxOtherRate.Name = "textBoxOtherRate";
			this.textBoxOtherRate.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// textBoxStateRate
			// 
			resources.ApplyResources(this.textBoxStateRate, "textBoxStateRate");
			this.textBoxStateRate.Name = "textBoxStateRate";
			this.textBoxStateRate.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// textBoxCountyRate
			// 
			resources.ApplyResources(this.textBoxCountyRate, "textBoxCountyRate");
			this.textBoxCountyRate.Name = "textBoxCountyRate";
			this.textBoxCountyRate.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// textBoxCityRate
			// 
			resources.ApplyResources(this.textBoxCityRate, "textBoxCityRate");
			this.textBoxCityRate.Name = "textBoxCityRate";
			this.textBoxCityRate.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// textBoxState
			// 
			resources.ApplyResources(this.textBoxState, "textBoxState");
			this.textBoxState.Name = "textBoxState";
			// 
			// textBoxCounty
			// 
			resources.ApplyResources(this.textBoxCounty, "textBoxCounty");
			this.textBoxCounty.Name = "textBoxCounty";
			// 
			// textBoxCity
			// 
			resources.ApplyResources(this.textBoxCity, "textBoxCity");
			this.textBoxCity.Name = "textBoxCity";
			// 
			// textBoxName
			// 
			resources.ApplyResources(this.textBoxName, "textBoxName");
			this.textBoxName.Name = "textBoxName";
			// 
			// lblStateRate
			// 
			resources.ApplyResources(this.lblStateRate, "lblStateRate");
			this.lblStateRate.Name = "lblStateRate";
			// 
			// lblCountyRate
			// 
			resources.ApplyResources(this.lblCountyRate, "lblCountyRate");
			this.lblCountyRate.Name = "lblCountyRate";
			// 
			// lblCityRate
			// 
			resources.ApplyResources(this.lblCityRate, "lblCityRate");
			this.lblCityRate.Name = "lblCityRate";
			// 
			// lblState
			// 
			resources.ApplyResources(this.lblState, "lblState");
			this.lblState.Name = "lblState";
			// 
			// lblCounty
			// 
			resources.ApplyResources(this.lblCounty, "lblCounty");
			this.lblCounty.Name = "lblCounty";
			// 
			// lblCity
			// 
			resources.ApplyResources(this.lblCity, "lblCity");
			this.lblCity.Name = "lblCity";
			// 
			// lblName
			// 
			resources.ApplyResources(this.lblName, "lblName");
			this.lblName.Name = "lblName";
			// 
			// pnlSurtax
			// 
			this.pnlSurtax.Controls.Add(this.textBoxSurTaxRate);
			this.pnlSurtax.Controls.Add(this.textBoxSurTaxLimit);
			this.pnlSurtax.Controls.Add(this.lblSurTax);
			this.pnlSurtax.Controls.Add(this.lblSurTaxLimit);
			resources.ApplyResources(this.pnlSurtax, "pnlSurtax");
			this.pnlSurtax.Name = "pnlSurtax";
			// 
			// textBoxSurTaxRate
			// 
			resources.ApplyResources(this.textBoxSurTaxRate, "textBoxSurTaxRate");
			this.textBoxSurTaxRate.Name = "textBoxSurTaxRate";
			this.textBoxSurTaxRate.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// textBoxSurTaxLimit
			// 
			resources.ApplyResources(this.textBoxSurTaxLimit, "textBoxSurTaxLimit");
			this.textBoxSurTaxLimit.Name = "textBoxSurTaxLimit";
			this.textBoxSurTaxLimit.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedFloat);
			// 
			// lblSurTax
			// 
			resources.ApplyResources(this.lblSurTax, "lblSurTax");
			this.lblSurTax.Name = "lblSurTax";
			// 
			// lblSurTaxLimit
			// 
			resources.ApplyResources(this.lblSurTaxLimit, "lblSurTaxLimit");
			this.lblSurTaxLimit.Name = "lblSurTaxLimit";
			// 
			// lblTaxExemptType
			// 
			resources.ApplyResources(this.lblTaxExemptType, "lblTaxExemptType");
			this.lblTaxExemptType.Name = "lblTaxExemptType";
			// 
			// grpbxExemption
			// 
			resources.ApplyResources(this.grpbxExemption, "grpbxExemption");
			this.grpbxExemption.Controls.Add(this.radbtnExemptionB);
			this.grpbxExemption.Controls.Add(this.radbtnExemptionA);
			this.grpbxExemption.Name = "grpbxExemption";
			this.grpbxExemption.TabStop = false;
			// 
			// radbtnExemptionB
			// 
			resources.ApplyResources(this.radbtnExemptionB, "radbtnExemptionB");
			this.radbtnExemptionB.Name = "radbtnExemptionB";
			this.radbtnExemptionB.TabStop = true;
			this.toolTip1.SetToolTip(this.radbtnExemptionB, resources.GetString("radbtnExemptionB.ToolTip"));
			this.radbtnExemptionB.UseVisualStyleBackColor = true;
			// 
			// radbtnExemptionA
			// 
			resources.ApplyResources(this.radbtnExemptionA, "radbtnExemptionA");
			this.radbtnExemptionA.Name = "radbtnExemptionA";
			this.radbtnExemptionA.TabStop = true;
			this.toolTip1.SetToolTip(this.radbtnExemptionA, resources.GetString("radbtnExemptionA.ToolTip"));
			this.radbtnExemptionA.UseVisualStyleBackColor = true;
			// 
			// pnlExemption
			// 
			this.pnlExemption.Controls.Add(this.lblTaxExemptType);
			this.pnlExemption.Controls.Add(this.grpbxExemption);
			resources.ApplyResources(this.pnlExemption, "pnlExemption");
			this.pnlExemption.Name = "pnlExemption";
			// 
			// chkTax2Mult
			// 
			resources.ApplyResources(this.chkTax2Mult, "chkTax2Mult");
			this.chkTax2Mult.Name = "chkTax2Mult";
			this.toolTip1.SetToolTip(this.chkTax2Mult, resources.GetString("chkTax2Mult.ToolTip"));
			this.chkTax2Mult.UseVisualStyleBackColor = true;
			// 
			// pnlVendor
			// 
			this.pnlVendor.Controls.Add(this.cboVendor);
			this.pnlVendor.Controls.Add(this.lblVendor);
			resources.ApplyResources(this.pnlVendor, "pnlVendor");
			this.pnlVendor.Name = "pnlVendor";
			// 
			// cboVendor
			// 
			resources.ApplyResources(this.cboVendor, "cboVendor");
			this.cboVendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboVendor.FormattingEnabled = true;
			this.cboVendor.Name = "cboVendor";
			// 
			// lblVendor
			// 
			resources.ApplyResources(this.lblVendor, "lblVendor");
			this.lblVendor.Name = "lblVendor";
			// 
			// pnlTaxGroup
			// 
			this.pnlTaxGroup.Controls.Add(this.txtGroupTwoName);
			this.pnlTaxGroup.Controls.Add(this.txtGroupOneName);
			this.pnlTaxGroup.Controls.Add(this.chkTax2Mult);
			this.pnlTaxGroup.Controls.Add(this.label3);
			this.pnlTaxGroup.Controls.Add(this.label2);
			resources.ApplyResources(this.pnlTaxGroup, "pnlTaxGroup");
			this.pnlTaxGroup.Name = "pnlTaxGroup";
			// 
			// txtGroupTwoName
			// 
			resources.ApplyResources(this.txtGroupTwoName, "txtGroupTwoName");
			this.txtGroupTwoName.Name = "txtGroupTwoName";
			// 
			// txtGroupOneName
			// 
			resources.ApplyResources(this.txtGroupOneName, "txtGroupOneName");
			this.txtGroupOneName.Name = "txtGroupOneName";
			// 
			// label3
			// 
			resources.ApplyResources(this.label3, "label3");
			this.label3.Name = "label3";
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// pnlShipping
			// 
			this.pnlShipping.Controls.Add(this.cboMiscTaxDefault);
			this.pnlShipping.Controls.Add(this.lblMiscTaxDefault);
			this.pnlShipping.Controls.Add(this.cboHandlingTaxDefault);
			this.pnlShipping.Controls.Add(this.lblHandlingTaxDefault);
			this.pnlShipping.Controls.Add(this.cboShippingTaxDefault);
			this.pnlShipping.Controls.Add(this.lblShippingTaxDefault);
			resources.ApplyResources(this.pnlShipping, "pnlShipping");
			this.pnlShipping.Name = "pnlShipping";
			// 
			// cboMiscTaxDefault
			// 
			resources.ApplyResources(this.cboMiscTaxDefault, "cboMiscTaxDefault");
			this.cboMiscTaxDefault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboMiscTaxDefault.FormattingEnabled = true;
			this.cboMiscTaxDefault.Name = "cboMiscTaxDefault";
			// 
			// lblMiscTaxDefault
			// 
			resources.ApplyResources(this.lblMiscTaxDefault, "lblMiscTaxDefault");
			this.lblMiscTaxDefault.Name = "lblMiscTaxDefault";
			// 
			// cboHandlingTaxDefault
			// 
			resources.ApplyResources(this.cboHandlingTaxDefault, "cboHandlingTaxDefault");
			this.cboHandlingTaxDefault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboHandlingTaxDefault.FormattingEnabled = true;
			this.cboHandlingTaxDefault.Name = "cboHandlingTaxDefault";
			// 
			// lblHandlingTaxDefault
			// 
			resources.ApplyResources(this.lblHandlingTaxDefault, "lblHandlingTaxDefault");
			this.lblHandlingTaxDefault.Name = "lblHandlingTaxDefault";
			// 
			// cboShippingTaxDefault
			// 
			resources.ApplyResources(this.cboShippingTaxDefault, "cboShippingTaxDefault");
			this.cboShippingTaxDefault.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboShippingTaxDefault.FormattingEnabled = true;
			this.cboShippingTaxDefault.Name = "cboShippingTaxDefault";
			// 
			// lblShippingTaxDefault
			// 
			resources.ApplyResources(this.lblShippingTaxDefault, "lblShippingTaxDefault");
			this.lblShippingTaxDefault.Name = "lblShippingTaxDefault";
			// 
			// FormEditClientTaxCode
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.pnlSave);
			this.Controls.Add(this.pnlTaxGroup);
			this.Controls.Add(this.pnlExemption);
			this.Controls.Add(this.pnlVendor);
			this.Controls.Add(this.pnlShipping);
			this.Controls.Add(this.pnlSurtax);
			this.Controls.Add(this.pnlDemographics);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
			this.Name = "FormEditClientTaxCode";
			this.Load += new System.EventHandler(this.FormEditClientTaxCode_Load);
			this.pnlSave.ResumeLayout(false);
			this.pnlDemographics.ResumeLayout(false);
			this.pnlDemographics.PerformLayout();
			this.pnlSurtax.ResumeLayout(false);
			this.pnlSurtax.PerformLayout();
			this.grpbxExemption.ResumeLayout(false);
			this.grpbxExemption.PerformLayout();
			this.pnlExemption.ResumeLayout(false);
			this.pnlVendor.ResumeLayout(false);
			this.pnlVendor.PerformLayout();
			this.pnlTaxGroup.ResumeLayout(false);
			this.pnlTaxGroup.PerformLayout();
			this.pnlShipping.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion
		#endregion Component Designer generated code
	}
}
