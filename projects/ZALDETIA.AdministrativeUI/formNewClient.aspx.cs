/*
 * Event handlers and helpers for a Windows Forms dialog that creates or edits a client. Most
 * handlers open a modal child form, such as the contact, company, name-value, shipping or grouping
 * editor, and copy its result back into this form's list controls or fields only when the user
 * confirms. The form shares state across those calls: m_gClientID, m_gSalesRepID, the configurator
 * XML strings, the cached discount list m_lCurrentClientDiscounts and _deletedCompanyIDs. The
 * loaders fill combos, tabs and the preferences control from m_RDA and m_oAppObject. LoadCustomTab
 * sets m_oCustomRegion, which EditFields later reads. EditFields checks the form in a fixed order
 * and stops at the first failing check.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Xml.XPath;
using System.Linq;
using System.Xml.Linq;
using System.Data.SqlTypes;
using System.Drawing;

using ZALDETIA.AdministrativeUI.AdministrativeUIresources;
using TormeVex;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.LocalDataAccess;
using ZALDETIA.UserManagement;
using WeltaRia.WebCommon;


namespace ZALDETIA.AdministrativeUI
{
	public partial class formNewClient : System.Windows.Forms.Form
	{
        /// <summary>
        /// Edits the single selected contact in place. The row's Tag holds the ClientContact
        /// object, and the edit form changes that same object. After OK, only the visible columns
        /// are refreshed from it and the contact is validated again. With zero or several rows
        /// selected, nothing happens.
        /// </summary>
        private void btnEditContact_Click(object sender, EventArgs e)
        {
            if (listViewContacts.SelectedItems.Count == 1)
            {
                ClientContact contact = (ClientContact)listViewContacts.SelectedItems[0].Tag;
                FormEditClientContact f = new FormEditClientContact();
                f.Initialize(contact, true);
                f.ShowDialog();
                if (f.DialogResult == DialogResult.OK)
                {
                    // The selected item is read again here instead of being stored earlier. Name,
                    // role and the fax-acknowledgement flag are written into the sub-items found
                    // through their column headers' indices.
                    ListViewItem li = listViewContacts.SelectedItems[0];
                    li.Text = contact.Name;
                    li.SubItems[colHeadContactRole.Index].Text = contact.Role;
                    li.SubItems[colSendOrderAck.Index].Text = contact.SendOrderAckToThisFax.ToString();
                    ValidateClientContact(contact);
                }
            }
            
        }

        /// <summary>
        /// Removes the row only when exactly one row is selected, and asks for no confirmation. The
        /// ClientContact held in the row's Tag leaves the list with it.
        /// </summary>
        private void btnDeleteContact_Click(object sender, EventArgs e)
        {
            if (listViewContacts.SelectedItems.Count == 1)
            {
                listViewContacts.Items.RemoveAt(listViewContacts.SelectedIndices[0]);
            }
        }
        
        /// <summary>
        /// Stores the chosen rep's ID in m_gSalesRepID. When the selection becomes null, the
        /// previously stored ID is kept.
        /// </summary>
        private void cboDefaultSalesRep_SelectedIndexChange(object sender, EventArgs e)
        {
            if (cboDefaultSalesRep.SelectedItem != null)
            {
                m_gSalesRepID = ((SalesRep)cboDefaultSalesRep.SelectedItem).SalesRepID;
                

            }
        }

        #region EDI Controls
        /// <summary>
        /// The invoice EDI assembly, class and path inputs and the path button are enabled only for
        /// the EDI method. For any other method they are cleared as well as disabled, so switching
        /// away from EDI and back leaves them empty.
        /// </summary>
        private void cbbInvoiceMethod_SelectedIndexChanged(object sender, EventArgs e)
        {
            if (cbbInvoiceMethod != null && ((FaxEmailMethods)cbbInvoiceMethod.SelectedItem) != FaxEmailMethods.EDI)
            {
                this.txtInvoiceEDIAssembly.Text = string.Empty;
                this.txtInvoiceEDIClass.Text = string.Empty;
                this.txtInvoiceEDIAssembly.Enabled = false;
                this.txtInvoiceEDIClass.Enabled = false;
                this.txtInvoiceEDIPath.Text = string.Empty;
                this.txtInvoiceEDIPath.Enabled = false;
                this.btnChooseInvoiceEDIPath.Enabled = false;
            }
            else
            {
            	this.txtInvoiceEDIAssembly.Enabled = true;
                this.txtInvoiceEDIClass.Enabled = true;
                this.txtInvoiceEDIPath.Enabled = true;
                this.btnChooseInvoiceEDIPath.Enabled = true;
            }
        }

        /// <summary>
        /// Both EDI path buttons share folderBrowserDialog1. The target text box changes only when
        /// the user confirms the folder with OK.
        /// </summary>
        private void btnChooseInvoiceEDIPath_Click(object sender, EventArgs e)
        {
            if (this.folderBrowserDialog1.ShowDialog() == DialogResult.OK)
            {
                this.txtInvoiceEDIPath.Text = this.folderBrowserDialog1.SelectedPath;
            }
        }

        /// <summary>
        /// Same as the invoice path button, but writes to the order acknowledgement path box.
        /// </summary>
        private void btnOrderAckEDIPath_Click(object sender, EventArgs e)
        {
            if (this.folderBrowserDialog1.ShowDialog() == DialogResult.OK)
            {
                this.txtOrderAckEDIPath.Text = this.folderBrowserDialog1.SelectedPath;
            }
        }
        #endregion

        /// <summary>
        /// The copy-address button is visible only while a parent is set. Guid.Empty means no
        /// parent.
        /// </summary>
        private void ctlClientRelationships_ParentRelationshipChanged(Guid ParentID)
        {
            if (ParentID == Guid.Empty)
            {
                btnCopyAddress.Visible = false;
            }
            else
            {
                btnCopyAddress.Visible = true;
            }
        }
       /// <summary>
       /// Reads the parent from the relationships control again and asks before overwriting,
       /// because SetAddressInfo replaces every billing field and the email.
       /// </summary>
       private void btnCopyAddress_Click(object sender, EventArgs e)
        {
            Guid parentID = ctlClientRelationships.ParentID;
            if(parentID != Guid.Empty)
            {
                if(ZALDETIABox.Show(Strings.ThisWillOverwriteYourExistingAddressDataContinue,
                    Strings.Validation,
                    MessageBoxButtons.YesNo,
                    System.Drawing.SystemIcons.Warning) == DialogResult.Yes)
                {
                    // If GetClientData returns null, SetAddressInfo does nothing and the current
                    // address fields stay as they are.
                    SetAddressInfo(m_RDA.GetClientData(parentID));
                }
            }
        }
        
        
        /// <summary>
        /// Opens the shared name-value editor in the mode chosen by true, starting from
        /// sConfiguratorNameValueXML. The string is replaced only on OK, so Cancel keeps the
        /// previous XML.
        /// </summary>
        private void butConfiguratorNameValues_Click(object sender, System.EventArgs e)
        {
            FormNameValueContainer frm = new FormNameValueContainer(sConfiguratorNameValueXML, true);
            if (frm.ShowDialog(this) == DialogResult.OK)
            {
                sConfiguratorNameValueXML = frm.GetConfiguratorNameValueXML();
            }
        }

       

        /// <summary>
        /// Same editor opened with false, working on sConfiguratorXML. The result is read back
        /// through GetTreeTagsXML and stored only on OK.
        /// </summary>
        private void butTreeTagNameValues_Click(object sender, System.EventArgs e)
        {
            FormNameValueContainer frm = new FormNameValueContainer(sConfiguratorXML, false);
            if (frm.ShowDialog(this) == DialogResult.OK)
            {
                sConfiguratorXML = frm.GetTreeTagsXML();
            }
        }

        /// <summary>
        /// Builds a new company with a fresh Guid tied to m_gClientID. The dialog receives a list
        /// copied from the companies already shown, and the new company is appended to
        /// listCompanies only on OK.
        /// </summary>
        private void butAddCompany_Click(object sender, System.EventArgs e)
		{
            TwoStepCompanyData company = new TwoStepCompanyData();
            company.CompanyID = Guid.NewGuid();
            company.ClientID = m_gClientID;
            TwoStepCompanyDataList list = new TwoStepCompanyDataList();
            foreach (TwoStepCompanyData temp in listCompanies.Items)
            {
                list.Add(temp);
            }

            // Discounts are loaded lazily, at most once per form: only when the edited client
            // allows two-step discounts and nothing is cached yet. Later dialogs reuse
            // m_lCurrentClientDiscounts. When m_CurrentEditClient is null, the dialog gets
            // whatever is cached, which may be null.
            if (m_CurrentEditClient != null && m_CurrentEditClient.AllowTwoStepCompanyDiscounts && m_lCurrentClientDiscounts == null)
            {
                UserManagement.IUserManagementDataAccess UMda = UserManagement.ClassLibrary.CreateDataAccess(m_ConfigObject, m_User);
                m_lCurrentClientDiscounts = UMda.GetDiscountsForClientLimitedInfo(m_CurrentEditClient.ClientID);
            }

            // company is passed by ref, so the object added to the list afterwards is whatever the
            // dialog leaves in that variable.
            CompanyInfo compdlg = new CompanyInfo(Icon, ref company, m_oAppObject, m_lCurrentClientDiscounts, list, m_oProgrammingPoints);
            if(compdlg.ShowDialog(this) == DialogResult.OK)
			{
                listCompanies.Items.Add(company);
			}
       }

        /// <summary>
        /// The copied list is built before the selection check, so it also contains the company
        /// being edited. With no selection, nothing else happens.
        /// </summary>
        private void butEditCompanies_Click(object sender, System.EventArgs e)
        {
            TwoStepCompanyDataList list = new TwoStepCompanyDataList();
            foreach (TwoStepCompanyData temp in listCompanies.Items)
            {
                list.Add(temp);
            }
            if (listCompanies.SelectedItem != null)
            {
                TwoStepCompanyData company = (TwoStepCompanyData)listCompanies.SelectedItem;
                // Same lazy, cache-once loading of the client's discounts as in the add handler.
                if (m_CurrentEditClient != null && m_CurrentEditClient.AllowTwoStepCompanyDiscounts && m_lCurrentClientDiscounts == null)
                {
                    UserManagement.IUserManagementDataAccess UMda = UserManagement.ClassLibrary.CreateDataAccess(m_ConfigObject, m_User);
                    m_lCurrentClientDiscounts = UMda.GetDiscountsForClientLimitedInfo(m_CurrentEditClient.ClientID);
                }
                CompanyInfo compdlg = new CompanyInfo(Icon, ref company, m_oAppObject, m_lCurrentClientDiscounts, list, m_oProgrammingPoints);
                if (compdlg.ShowDialog(this) == DialogResult.OK)
                {
                    // The item is removed and inserted again at its old index so the list shows
                    // the company's changed text. Setting SelectedIndex afterwards keeps the same
                    // row selected.
                    int index = listCompanies.SelectedIndex;
                    listCompanies.Items.Remove(company);
                    listCompanies.Items.Insert(index, company);
                    listCompanies.SelectedIndex = index;
                }
            }
        }

        /// <summary>
        /// Deletes only after the user confirms. The company ID is recorded in _deletedCompanyIDs
        /// before the item is removed, because removing it from the list alone keeps no record of
        /// which stored company went away.
        /// </summary>
        private void butDelCompany_Click(object sender, System.EventArgs e)
        {
            if(listCompanies.SelectedItem != null)
            {
                if (MessageBox.Show(this, Strings.DeleteCompany, Strings.Delete, MessageBoxButtons.YesNo) == DialogResult.Yes)
    			{
                    this._deletedCompanyIDs.Add(((TwoStepCompanyData)listCompanies.SelectedItem).CompanyID);
    					listCompanies.Items.Remove(listCompanies.SelectedItem);
    			}
            }
        }

        /// <summary>
        /// Double-click reuses the edit handler, but only when exactly one item is selected.
        /// </summary>
        private void listCompanies_DoubleClick(object sender, System.EventArgs e)
        {
            if (listCompanies.SelectedItems.Count == 1)
				butEditCompanies_Click(sender, e);      
        }

		/// <summary>
		/// Replaces the list contents with the client's Company collection. The list items are
		/// those data objects themselves, so the edit handler changes them directly.
		/// </summary>
		private void LoadCompanies(ClientData Client)
		{
            listCompanies.Items.Clear();
            foreach (TwoStepCompanyData Company in Client.Company)
			{
                listCompanies.Items.Add(Company);
			}
		}


        /// <summary>
        /// Adds an optional tab from the custom UI framework, and only when programming points and
        /// a framework instance exist. The tab is built first and handed to LoadCustomRegion, which
        /// may place views on it and fill in the parameters. It is added to tabsClient only if it
        /// ended up with controls. The returned region is kept in m_oCustomRegion for the custom
        /// validation in EditFields.
        /// </summary>
        private void LoadCustomTab()
		{
			// Load the client tab
			if (m_oProgrammingPoints != null)
			{
				// Workspace name passed to LoadCustomRegion to pick the client module.
				var clientWorkspaceName = "CustomClientModule";
				CustomUIFramework.ABootstrapper CustomUIFramework = m_oProgrammingPoints.GetCustomUIFrameworkInstance();
				if (CustomUIFramework != null)
				{
					TabPage customTabPage = new TabPage();
					customTabPage.Name = "Custom";
                    customTabPage.Text = Strings.CustomerSpecificFieldsTabName;
					customTabPage.UseVisualStyleBackColor = true;

					var parameters = new CustomUI.CustomClientParameters(m_oAppObject);
					m_oCustomRegion = CustomUIFramework.LoadCustomRegion(customTabPage, clientWorkspaceName, parameters);
					if (m_oCustomRegion != null)
					{
						// parameters is read after LoadCustomRegion, so a display name set by the
						// loaded module replaces the default caption. An empty or null name keeps
						// the default.
						if (!String.IsNullOrEmpty(parameters.TabPageDisplayName))
						{
							customTabPage.Text = parameters.TabPageDisplayName;
						}

						// If one of the custom views is a type of CustomUIFramework view, dock it to fill the tab
						foreach (Control control in customTabPage.Controls)
						{
							// Only views that implement the framework's IView interface are docked
							// to fill the tab. Other controls keep their layout.
							if (control is ZALDETIA.CustomUIFramework.Views.IView)
							{
								control.Dock = DockStyle.Fill;
							}
						}
					}

					// This check runs whether or not a region was returned, so an empty tab is
					// never shown.
					if (customTabPage.Controls.Count > 0)
					{
						tabsClient.TabPages.Add(customTabPage);
					}
				}
			}
		}

		/// <summary>
		/// Acts on the first selected row, whose Tag holds the group's Guid. Rows without a Tag, or
		/// an empty selection, are ignored.
		/// </summary>
		private void EditCustomGroup()
		{
			if (listViewGroupings.SelectedItems.Count > 0 &&
				listViewGroupings.SelectedItems[0].Tag != null)
			{
				Guid _id = (Guid)listViewGroupings.SelectedItems[0].Tag;

				// The title is built from the configured singular client name.
				LaunchEditForm(_id, CtrlClientGroupingManagement.FormActions.Edit, string.Format(Strings.EditClientGrouping, m_oAppObject.AppConfig.SystemNameClientSingular));
			}
		}

		/// <summary>
		/// Opens FormEditClientGrouping modally, with this form's icon and the given title. The
		/// dialog result is not read, so nothing on this form is refreshed afterwards.
		/// </summary>
		private void LaunchEditForm(Guid groupID, CtrlClientGroupingManagement.FormActions action,
			string title)
		{
			FormEditClientGrouping f = new FormEditClientGrouping(m_oAppObject, groupID,
				action, false, null, null, null, null, false, m_oProgrammingPoints);
			f.Icon = this.Icon;
			f.Text = title;
			f.ShowDialog(this);
		}




		/// <summary>
		/// Copies the billing name, address lines, city, state, zip, county, country, phones, fax,
		/// bill-to and email from a ClientData into the address tab. A null client leaves every
		/// field untouched.
		/// </summary>
		private void SetAddressInfo(ClientData Client)
		{
			if (Client != null)
			{
				this.textBillingAddress1.Text = Client.BillAddress1;
				this.textBillingAddress2.Text = Client.BillAddress2;
				this.textBillingAddress3.Text = Client.BillAddress3;
				this.textBillingCity.Text = Client.BillCity;
				this.textBillingFax.Text = Client.BillFax;
				this.textBillingTo.Text = Client.BillTo;
				this.textBillingName.Text = Client.BillName;
				this.textBillingPhone.Text = Client.BillPhone;
				this.textBillingMobilePhone.Text = Client.BillMobilePhone;
				this.textBillingState.Text = Client.BillState;
				this.textBillingZip.Text = Client.BillZip;
				this.textBillingCountry.Text = Client.BillCountry;
				this.textBillCounty.Text = Client.BillCounty;
				this.txtEmail.Text = Client.Email;
			}
		}

        /// <summary>
        /// Opens the shipping-address dialog to add an address (isNewAddress true) or edit one. The
        /// parent ID and the two-step flag come from the relationships control only when that tab
        /// is present. Otherwise they are Guid.Empty and false.
        /// </summary>
        private void EditShippingAddress(bool isNewAddress, ClientShipData shipData)
        {
            Guid parentID = Guid.Empty;
            bool parentTwoStepClient = false;
            if (tabsClient.TabPages.Contains(tabRelationships))
            {
                parentID = ctlClientRelationships.ParentID;
                parentTwoStepClient = ctlClientRelationships.TwoStep;
            }
            // The using block disposes the dialog, together with its event subscription, once this
            // method is done with it.
            using (FormAddNewClientShipping theForm = new FormAddNewClientShipping(isNewAddress, m_ConfigObject,
                                            m_User, m_RDA, m_gClientID, Icon, parentID, parentTwoStepClient, m_oProgrammingPoints))
            {
                // Lets the dialog call CopyClientBillAddress on this form to take the client's
                // billing address.
                theForm.CopyBillAddress += new FormAddNewClientShipping.OnCopyBillAddress(CopyClientBillAddress);
                // Existing data is loaded only for an edit with a non-null shipData. A new address
                // starts blank.
                if (!isNewAddress && shipData != null)
                {
                    theForm.SetAllInfo(shipData);
                }
                // On OK the shipping list is reloaded from storage, so any previous selection is
                // lost. It is then restored below.
                if (theForm.ShowDialog(this) == DialogResult.OK)
                {
                    // Reloads the shipping information so things are correctly sorted
                    this.LoadClientShipping(m_gClientID);

                    // Select the inserted address
                    foreach (ListViewItem item in listViewShipping.Items)
                    {
                        // Each shipping row's Tag is a Guid. The row matching the dialog's ID is
                        // selected, so the added or edited address stays highlighted after the
                        // reload.
                        if ((Guid)item.Tag == theForm.ID)
                        {
                            item.Selected = true;
                            break;
                        }
                    }
                }
            } // using

        }

		/// <summary>
		/// Runs only when client preferences are enabled. float.MinValue marks a limit as unset,
		/// both for an empty box and for text that float.Parse rejects. Example: min pct "abc"
		/// becomes float.MinValue, while "12.5" becomes 12.5.
		/// </summary>
		private void UpdateMarginsForPreferences()
		{
			if (m_ConfigObject.UseClientPreferences)
			{
				float minAmt = float.MinValue;
				float maxAmt = float.MinValue;
				float minPct = float.MinValue;
				float maxPct = float.MinValue;
				try
				{
					if (textMinMarkupAmt.Text.Length == 0)
						minAmt = float.MinValue;
					else
						minAmt = float.Parse(textMinMarkupAmt.Text);
				}
				catch
				{
					minAmt = float.MinValue;
				}
				try
				{
					if (textMaxMarkupAmt.Text.Length == 0)
						maxAmt = float.MinValue;
					else
						maxAmt = float.Parse(textMaxMarkupAmt.Text);
				}
				catch
				{
					maxAmt = float.MinValue;
				}
				try
				{
					if (textMinMarkupPct.Text.Length == 0)
						minPct = float.MinValue;
					else
						minPct = float.Parse(textMinMarkupPct.Text);
				}
				catch
				{
					minPct = float.MinValue;
				}
				try
				{
					if (textMaxMarkupPct.Text.Length == 0)
						maxPct = float.MinValue;
					else
						maxPct = float.Parse(textMaxMarkupPct.Text);
				}
				catch
				{
					maxPct = float.MinValue;
				}
				// All four limits are passed together, including the float.MinValue markers for
				// unset values.
				ctlPreferences.SetMargins(minAmt, maxAmt, minPct, maxPct);
			}
		}

		/// <summary>
		/// Initializes the preferences control with the newest version of the quoting configurator,
		/// all discount codes and the allowed brands. A null Client gives Guid.Empty and false for
		/// customer list price codes.
		/// </summary>
		private void LoadClientPreferences(QuotingPreferences oPreferences, ClientData Client)
        {
            ConfiguratorStruct Config = m_oAppObject.LocalDataAccess.GetNewestVersion(m_oAppObject.LocalDataAccess.GetConfiguratorID(ConfiguratorTypes.Quoting));
            Guid gClientID = Client == null ? Guid.Empty : Client.ClientID;
            bool useClientListPriceCodes = (Client == null ? false : Client.UseCustomerListPriceCodes);

            NameValue.DiscountCodeList allDiscounts = m_RDA.GetAllDiscountCodes();

			// Allowed brands are looked up from the app's brand filter, the current user's ID and
			// the client ID.
			List<int> BrandsAllowed = m_RDA.GetBrandsAllowed(m_oAppObject.AppConfig.BrandFilter, m_oAppObject.User.UserID, gClientID, true);
			ctlPreferences.Initialize(m_oAppObject, Config, TormeVex.PreferenceTypes.Client, null,
			useClientListPriceCodes, oPreferences, allDiscounts, gClientID, BrandsAllowed, m_oProgrammingPoints);
        }

		#region EditsFields

		/// <summary>
		/// Validates the whole form before saving. At the first failure it usually switches to the
		/// tab holding the field, shows one message and returns false, and no later checks run. It
		/// returns true only when every check passes, including any custom-region subscribers
		/// checked last.
		/// </summary>
		private bool EditFields()
		{
            if (textIntegrationID.Text == string.Empty)
            {
                tabsClient.SelectedTab = tabGeneral;
                ZALDETIABox.Show(Strings.IntegrationIDIsRequiredField,
                    Strings.InvalidData);
                return false;
            }
			if (textBillingName.Text == string.Empty && !m_oAppObject.AppConfig.ClientBillNameNotRequired)
			{
				tabsClient.SelectedTab = this.tabAddresses;
                ZALDETIABox.Show(Strings.BillingNameIsRequiredField,
                    Strings.InvalidData);
				return false;
			}

            // Messages use the configured singular client name. Strings.Client is used when that
            // name is null or empty.
            String sClientName = m_ConfigObject.SystemNameClientSingular;
            if (sClientName == null || sClientName.Length == 0)
                sClientName = Strings.Client;


			if (textClientName.Text == string.Empty)
			{
				tabsClient.SelectedTab = tabGeneral;
				ZALDETIABox.Show(sClientName + Strings.NameIsRequiredField,
					Strings.InvalidData);
				return false;
			}
            // With dealer client types enabled, index 0 of the type combo counts as no type
            // chosen.
            if (m_ConfigObject.UseDealerClientType && comboClientType.SelectedIndex == 0)
            {
                tabsClient.SelectedTab = tabGeneral;
                ZALDETIABox.Show(sClientName + Strings.TypeIsRequiredField,
                    Strings.InvalidData);
                return false;
            }
			// The markup, tax, credit-limit and priority boxes may be left empty. Non-empty text
			// is parsed only to test it, the value is thrown away, and a parse exception is what
			// marks the input as invalid. Parsing follows the current culture's number format.
			try
			{
				if (this.textMinMarkupPct.Text.Length > 0)
					float.Parse(textMinMarkupPct.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.MinimumMarkupPercentageIsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textMaxMarkupPct.Text.Length > 0)
					float.Parse(textMaxMarkupPct.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.MaximumMarkupPercentageIsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textMinMarkupAmt.Text.Length > 0)
					float.Parse(textMinMarkupAmt.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.MinimumMarkupAmountIsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textMaxMarkupAmt.Text.Length > 0)
					float.Parse(textMaxMarkupAmt.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.MaximumMarkupAmountIsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textTax1.Text.Length > 0)
					double.Parse(textTax1.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.Tax1IsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textTax2.Text.Length > 0)
					double.Parse(textTax2.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.Tax2IsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textCreditLimit.Text.Length > 0)
					double.Parse(textCreditLimit.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabPricing;
                ZALDETIABox.Show(Strings.CreditLimitIsInvalid,
                    Strings.InvalidData);
				return false;
			}
			try
			{
				if (this.textProductionPriority.Text.Length > 0)
					int.Parse(textProductionPriority.Text);
			}
			catch
			{
				tabsClient.SelectedTab = this.tabGeneral;
                ZALDETIABox.Show(Strings.ProductionPriorityIsInvalid,
                    Strings.InvalidData);
				return false;
			}

			// At least one shipping row is required only when ForceShipAddressForNewClient is set.
			if (m_ConfigObject.ForceShipAddressForNewClient && listViewShipping.Items.Count < 1)
			{
				tabsClient.SelectedTab = this.tabAddresses;
                ZALDETIABox.Show(Strings.AtLeastOneShippingAddressIsRequired,
                    Strings.InvalidData);
				return false;
			}
			// The hold duration must parse as an int and be zero or more. Example: "-3" fails the
			// sign check, and "3d" fails parsing.
			if (textHoldDuration.Text.Length > 0)
			{
				try
				{
					if (int.Parse(textHoldDuration.Text) < 0)
					{
                        ZALDETIABox.Show(Strings.TheAutomaticOrderHoldDurationMayNotBeNegative,
                            Strings.InvalidData);
						return false;
					}
				}
				catch
				{
					tabsClient.SelectedTab = this.tabGeneral;
                    ZALDETIABox.Show(Strings.AutomaticOrderHoldDurationIsInvalid,
                        Strings.InvalidData);
					return false;
				}
			}
            // The upcharge is checked with TryParse. On failure the box gets focus with its text
            // selected, so the user can retype it at once.
            if (txtCustomUpcharge.Text.Length > 0)
            {
                double customvalue = 0;
                if (!double.TryParse(txtCustomUpcharge.Text, out customvalue))
                {
                    tabsClient.SelectedTab = tabCustom;
                    ZALDETIABox.Show(m_ConfigObject.CustomUpchargeText + Strings.MustBeANumericValue, Strings.Error);
                    txtCustomUpcharge.Focus();
                    txtCustomUpcharge.SelectAll();
                    return false;
                }
            }
            // Runs only when m_IsCalnovioEnvironment and ReleaseScreensSeparatelyEnabled are both
            // true. Release option index 0 is refused when the client's stored lockup exists and
            // is anything other than Lockup.None.
            if (m_IsCalnovioEnvironment && m_ConfigObject.ReleaseScreensSeparatelyEnabled && cmbReleaseScreensOption.SelectedIndex == 0)
            {
                ClientsLockup oClientLockup = m_RDA.GetClientsLockup(m_gClientID);
                if (oClientLockup != null && oClientLockup.Lockup != Lockup.None)
                {
                    tabsClient.SelectedTab = tabCustom;
                    ZALDETIABox.Show(Strings.LockupIsUsedAndThisRequiresDelayingReleasingTheScreens, Strings.InvalidData);
                    cmbReleaseScreensOption.Focus();
                    return false;
                }
            }
            // With retention enabled, non-empty text must parse and lie between 0 and 100
            // inclusive. Example: "100" passes, while "100.5" and "-1" fail.
            if (m_ConfigObject.EnableRetentionAndHeldItems && txtDefaultRetentionPct.Text.Length > 0)
            {
                float customvalue = 0;
                if (!float.TryParse(txtDefaultRetentionPct.Text, out customvalue))
                {
                    tabsClient.SelectedTab = tabCustom;
                    ZALDETIABox.Show(Strings.TheDefaultRetentionMustBeANumericValue, Strings.InvalidData);
                    txtDefaultRetentionPct.Focus();
                    txtDefaultRetentionPct.SelectAll();
                    return false;
                }
                if (customvalue > 100 || customvalue < 0)
                {
                    tabsClient.SelectedTab = tabCustom;
                    ZALDETIABox.Show(Strings.TheDefaultRetentionMustBeBetween0And100Percent, Strings.InvalidData);
                    txtDefaultRetentionPct.Focus();
                    txtDefaultRetentionPct.SelectAll();
                    return false;
                }
            }
            // Each invoice method needs its own delivery target. EDI needs both assembly and
            // class, Fax needs the billing fax, and Email needs the email, where whitespace-only
            // text counts as blank. Other methods need nothing.
            if (this.cbbInvoiceMethod.SelectedItem != null)
            {
                switch ((FaxEmailMethods)this.cbbInvoiceMethod.SelectedItem)
                {
                    case FaxEmailMethods.EDI:
                        bool ediassemblyempty = this.txtInvoiceEDIAssembly.Text.Trim() == string.Empty;
                        bool ediclassempty = this.txtInvoiceEDIClass.Text.Trim() == string.Empty;
                        if(ediassemblyempty || ediclassempty)
                        {
                            ZALDETIABox.Show(Strings.TheInvoiceEDIClassAndAssemblyFieldsCannotBeBlankWhenTheInvoiceMethodIsEDI,
                                Strings.InvalidData);
                            tabsClient.SelectedTab = this.tabPricing;
                            // Focus goes to the assembly box when it is blank, and otherwise to
                            // the class box.
                            if (ediassemblyempty)
                            {
                                this.txtInvoiceEDIAssembly.Focus();
                            }
                            else if (ediclassempty)
                            {
                                this.txtInvoiceEDIClass.Focus();
                            }
                            return false;
                        }
                        break;
                    case FaxEmailMethods.Fax:
                        if (this.textBillingFax.Text.Trim() == string.Empty)
                        {
                            ZALDETIABox.Show(Strings.TheBillFaxCannotBeBlankWhenTheInvoiceMethodIsFax,
                                Strings.InvalidData);
                            tabsClient.SelectedTab = this.tabAddresses;
                            this.textBillingFax.Focus();
                            return false;
                        }
                        break;
                    case FaxEmailMethods.Email:
                        if (this.txtEmail.Text.Trim() == string.Empty)
                        {
                            ZALDETIABox.Show(Strings.TheBillEmailCannotBeBlankWhenTheInvoiceMethodIsEmail,
                                Strings.InvalidData);
                            tabsClient.SelectedTab = this.tabAddresses;
                            this.txtEmail.Focus();
                            return false;
                        }
                        break;
                }
            }
            // The EDI order acknowledgement also needs a non-blank assembly and class. This
            // message uses Strings.Client as its caption.
            if (comboOrderAck.SelectedItem != null)
            {
                if ((OrderAcknowledgementTypes)comboOrderAck.SelectedItem == OrderAcknowledgementTypes.EDI)
                {
                    if (this.txtOrderAckEDIAssembly.Text.Trim() == string.Empty || this.txtOrderAckEDIClass.Text.Trim() == string.Empty)
                    {
                        ZALDETIABox.Show(Strings.TheOrderAcknowledgementEDIClassAndAssemblyFieldsMustNotBeBlank,
                            Strings.Client);
                        return false;
                    }
                }
            }

			// The relationships control validates its own data first and supplies the error text.
			if (!this.ctlClientRelationships.ValidateData(out string strError))
			{
				tabsClient.SelectedTab = tabRelationships;
                ZALDETIABox.Show(strError, Strings.RelationshipValidation);
				return false;
			}
            
			// A parent is refused when it equals the client being edited, or when
			// ClientRelationshipExists(parentID, true, false) returns true for it.
			Guid parentID = this.ctlClientRelationships.ParentID;
			if (parentID != Guid.Empty)
			{
				if (parentID == this.m_gClientID)
				{
					tabsClient.SelectedTab = tabRelationships;
                    ZALDETIABox.Show(Strings.TheSelectedParentCannotBeTheSameAsTheClientBeingEdited,
                        Strings.RelationshipValidation);
					return false;
				}
				if (m_RDA.ClientRelationshipExists(parentID, true, false))
				{
					tabsClient.SelectedTab = tabRelationships;
                    ZALDETIABox.Show(Strings.TheSelectedParentIsInvalidBecauseItIsTheChildOfAnotherClient,
                        Strings.RelationshipValidation);
					return false;
				}
			}

			// When a territory is required, both an empty selection and a territory with ID 0
			// count as missing.
			if (this.m_oAppObject.AppConfig.RequireSalesTerritoryForClient)
			{
				if (cboSalesTerritory.SelectedItem == null || ((SalesTerritory)cboSalesTerritory.SelectedItem).ID == 0)
				{
					tabsClient.SelectedTab = this.tabGeneral;
                    ZALDETIABox.Show(Strings.SalesTerritoryIsRequiredField,
                        Strings.InvalidData);
					cboSalesTerritory.Focus();
					return false;
				}
			}
			// Custom Validations
            bool ContinueSave = true;
            // Custom subscribers get the last word. The arguments start with ContinueSave set to
            // true, and a subscriber may set it to false to block the save. With no region, no
            // aggregator or no subscribers, the result stays true.
            if (m_oCustomRegion != null && m_oCustomRegion.RegionEventAggregator != null)
            {
                if (m_oCustomRegion.RegionEventAggregator.GetEvent<CustomUI.ValidateClientDataEvent>().HasSubscribers)
                {
                    var args = new CustomUI.ValidateClientDataEventArgs();
                    args.ContinueSave = ContinueSave;
                    m_oCustomRegion.RegionEventAggregator.GetEvent<CustomUI.ValidateClientDataEvent>().Publish(args);
                    ContinueSave = args.ContinueSave;
                }
            }

            if (ContinueSave == false)
            {
                return ContinueSave;
            }

			return true;
		}

		/// <summary>
		/// Shows or hides the installation defaults panel.
		/// </summary>
		private void SetInstallationVisible(bool VisibleValue)
		{
			pnlInstallationDefault.Visible = VisibleValue;
		}
		/// <summary>
		/// Shows or hides the contract adjustments panel.
		/// </summary>
		private void SetContractAdjusmentVisible(bool VisibleValue)
		{
			pnlContractAdjustments.Visible = VisibleValue;
		}

        /// <summary>
        /// Shows or hides the PO-required panel.
        /// </summary>
        private void SetPORequiredVisible(bool VisibleValue)
        {
            pnlPORequired.Visible = VisibleValue;
        }
        /// <summary>
        /// Binds the invoice report combo to a dictionary, using the keys as values and the values
        /// as display text. It then selects the client's stored report by key. With an empty
        /// dictionary the combo is left as it was.
        /// </summary>
        private void LoadClientInvoiceReport(Guid ClientID)
        {
            string defaultInvoiceReport = "";
            Dictionary<string, string> allInvoiceReports = m_RDA.GetInvoiceReports(ref defaultInvoiceReport);
            if (allInvoiceReports.Count > 0)
            {
                cmbInvoiceReport.DataSource = new System.Windows.Forms.BindingSource(allInvoiceReports, null);
                cmbInvoiceReport.DisplayMember = "Value";
                cmbInvoiceReport.ValueMember = "Key";
                string invoiceReport = m_RDA.GetClientToMPInvoiceReport(ClientID);
                cmbInvoiceReport.SelectedValue = invoiceReport;
            }
        }
        /// <summary>
        /// Binds the currencies the same way, with the integer IDs as values, and leaves nothing
        /// selected (index -1). When no currencies are configured, the combo is disabled and shows
        /// a fixed notice instead.
        /// </summary>
        private void LoadCurrencies()
        {
            int defCurrency = 0;
            Dictionary<int, string> allCurrencies = m_RDA.GetCurrencies(ref defCurrency);

            if (allCurrencies.Count > 0)
            {
                cmbCurrency.DataSource = new System.Windows.Forms.BindingSource(allCurrencies, null);
                cmbCurrency.DisplayMember = "Value";
                cmbCurrency.ValueMember = "Key";
                cmbCurrency.SelectedIndex = -1;
            }
            else
            {
                cmbCurrency.Enabled = false;
                cmbCurrency.Text = "No currencies set-up in CalnoVio";
            }
        }

		#endregion


	}
}
