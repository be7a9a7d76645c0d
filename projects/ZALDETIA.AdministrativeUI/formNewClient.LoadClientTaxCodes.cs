using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Data;
using System.Text;
using System.ComponentModel;
using System.Threading;
using TormeVex;
using WeltaRia.WebCommon;
using ZALDETIA.IDataAccess;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using WeltaRia.ProgrammingPoints;
using System.Xml;
using ZALDETIA.AdministrativeUI.AdministrativeUIresources ;


namespace ZALDETIA.AdministrativeUI
{
	public partial class formNewClient : Form
    {
        #region Private Methods

        /// <summary>
        /// Loads the information into the tax code drop down.
        /// </summary>
        private void LoadClientTaxCodes()
        {
            // Save off the current ID so we can reselect the same one later.
            int TaxID = 0;
            // The current selection is remembered by ID because Clear discards the item objects;
            // the matching new object is reselected below.
            if (comboTaxCode.SelectedItem != null)
            {
                TaxID = ((ClientTaxCode)comboTaxCode.SelectedItem).ID;
            }

            //Start updating the combo box.
            comboTaxCode.BeginUpdate();

            //Remove any items in the supplier combo box.
            comboTaxCode.Items.Clear();

            // The blank entry with ID 0 stands for no tax code, which EnableDisableTaxes treats as
            // allowing client-specific taxes.
            ClientTaxCode NA = new ClientTaxCode();
            NA.Name = "";
            NA.ID = 0;
            comboTaxCode.Items.Add(NA);

            ClientTaxCodeList oClientTaxCodeList;
            // When limited by county, the list depends on the billing county text, so this must be
            // reloaded after that field changes or the previous tax code may no longer be offered
            // and the selection is lost.
            if (m_ConfigObject.LimitTaxCodesByCountyForManagement)
            {
                oClientTaxCodeList = m_RDA.GetClientTaxCodes(textBillCounty.Text.Trim());
            }
            else
            {
                oClientTaxCodeList = m_RDA.GetClientTaxCodes();
            }

            foreach (ClientTaxCode oClientTaxCode in oClientTaxCodeList)
            {
                comboTaxCode.Items.Add(oClientTaxCode);
                if (oClientTaxCode.ID == TaxID)
                {
                    comboTaxCode.SelectedItem = oClientTaxCode;
                }
            }
            //Stop updating the combo box.
            comboTaxCode.EndUpdate();
        }

        /// <summary>
        /// This method will enable and disable the client specific tax fields accordingly.
       /// </summary>
        private void EnableDisableTaxes()
        {
            textTax1.Enabled = true;
            textTax2.Enabled = true;
            comboTaxCode.Enabled = true;
            // A tax code with ID above 0 and client-specific taxes are mutually exclusive:
            // choosing a code clears both tax boxes.
            if (comboTaxCode.SelectedItem != null && ((ClientTaxCode)comboTaxCode.SelectedItem).ID > 0)
            {
                //If the tax code combo box contains an item, then disable the client specific taxes.  Clear out any client specific taxes.
                textTax1.Enabled = false;
                textTax2.Enabled = false;
                textTax1.Text = "";
                textTax2.Text = "";
                return;
            }

            // Don't allow them to select if there is a client specific tax
            if (textTax1.Text.Trim().Length > 0 || textTax2.Text.Trim().Length > 0)
            {
                comboTaxCode.Enabled = false;
                comboTaxCode.SelectedItem = null;
            }
        }

        /// <summary>
        /// Loads data from database into combobox for sales territories
        /// </summary>
        private void LoadSalesTerritories()
        {
            int territoryID = 0;
            if (cboSalesTerritory.SelectedItem != null)
                territoryID = ((SalesTerritory)cboSalesTerritory.SelectedItem).ID;
            
            cboSalesTerritory.BeginUpdate();
            cboSalesTerritory.Items.Clear();

            // The default-constructed territory is the blank first choice; reselection matches on
            // ID, so a previously blank selection matches a real territory only if one has the
            // default ID.
            SalesTerritory territory = new SalesTerritory();
            cboSalesTerritory.Items.Add(territory);

            foreach (SalesTerritory oTerritory in m_RDA.GetSalesTerritories())
            {
                cboSalesTerritory.Items.Add(oTerritory);
                if (oTerritory.ID == territoryID)
                    cboSalesTerritory.SelectedItem = oTerritory;
            }
            cboSalesTerritory.EndUpdate();
        }
            
        /// <summary>
        /// Loads data from database into the Default SalesRep dropdown
        /// </summary>
        private void LoadDefaultSalesReps()
        {
            Guid salesRepID = System.Guid.Empty;
            if (cboDefaultSalesRep.SelectedItem != null)
                salesRepID = ((SalesRep)cboDefaultSalesRep.SelectedItem).SalesRepID;
            
            cboDefaultSalesRep.BeginUpdate();
            cboDefaultSalesRep.Items.Clear();

            SalesRep salesPerson = new SalesRep();
            cboDefaultSalesRep.Items.Add(salesPerson);

            foreach (SalesRep oPerson in m_RDA.GetSalesPeople(m_gClientID))
            {
                // skip sales reps whose status is set but is not the active code
                if (!string.IsNullOrEmpty(oPerson.Active))
                {
                    if (oPerson.Active != m_oAppObject.AppConfig.ActiveSalesRepCode.ToString())
                    {
                        continue;
                    }
                }

                cboDefaultSalesRep.Items.Add(oPerson);
                if (oPerson.SalesRepID == salesRepID)
                    cboDefaultSalesRep.SelectedItem = oPerson;
            }

            cboDefaultSalesRep.EndUpdate();

        }

        /// <summary>
        /// This method will enable the hold duration textbox if the auto hole has been set to hold duration.
        /// </summary>
        private void EnableDisableHoldDuration()
        {
            // Index 1 is the hold-duration choice; any other choice clears the duration so a stale
            // value is not saved.
            if (comboAutoOrderHold.SelectedIndex == 1)
            {
                textHoldDuration.Enabled = true;
            }
            else
            {
                textHoldDuration.Enabled = false;
                textHoldDuration.Text = string.Empty;
            }

        }

	    /// <summary>
	    /// Populates the discounts list from the database
	    /// </summary>
	    private void LoadClientDiscounts(Guid ClientID)
	    {
	        listDiscounts.BeginUpdate();
	        listDiscounts.Items.Clear();
	        // Get all discounts...
	        DataSet ds = m_RDA.GetDiscountInfoForClient(ClientID);
	        if (ds.Tables[0].Rows.Count > 0)
	        {
	            foreach (DataRow dr in ds.Tables[0].Rows)
	            {
	                ClientDiscountInfo oInfo = new ClientDiscountInfo();
	                ListViewItem dItem = new ListViewItem((String) dr["DiscountName"]);

	                //get the translation if one exist
	                if (dr["TranslatedName"] != DBNull.Value)
	                {
	                    String translatedText = (String) dr["TranslatedName"];
	                    if (!dItem.Text.Equals(translatedText) && !string.IsNullOrEmpty(translatedText))
	                    {
	                        dItem.Text = translatedText;
	                    }
	                }


	                // See if it was set from a preset
	                if (dr["PresetDiscountID"] != System.DBNull.Value)
	                {
	                    // if it was a preset, display that information
	                    dItem.SubItems.Add(m_RDA.GetPresetName((Guid) dr["PresetDiscountID"]));
	                    // The stored percent is a fraction, shown times 100, e.g. 0.15 displays as
	                    // 15.
	                    dItem.SubItems.Add((Convert.ToSingle(m_RDA.GetPresetPercent((Guid) dr["PresetDiscountID"]))*100).ToString());
	                    oInfo.PresetID = (Guid) dr["PresetDiscountID"];
	                }
	                else
	                {
	                    // If they have a unique one, then populate that instead
	                    dItem.SubItems.Add("");
	                    dItem.SubItems.Add((Convert.ToSingle(dr["DiscountPercent"])*100).ToString());
	                    oInfo.PresetID = System.Guid.Empty;
	                }
	                // The discount kept in the tag is parsed back from the displayed text, so it
	                // is the percentage value (15), not the fraction.
	                oInfo.Discount = float.Parse(dItem.SubItems[2].Text);
	                oInfo.DiscountID = (Guid) dr["DiscountID"];
	                dItem.Tag = oInfo;
	                listDiscounts.Items.Add(dItem);
	            }
	        }
	        listDiscounts.EndUpdate();
	    }

	    /// <summary>
	    /// Populates the Shipping Addresses list from the database
	    /// </summary>
	    /// <param name="ClientID"></param>
	    private void LoadClientShipping(Guid ClientID)
		{
			listViewShipping.Items.Clear();
			//Populate Ship to addresses from DB here.
			foreach(DataRow dr in m_RDA.GetClientAddressList(ClientID).Tables[0].Rows)
			{
				ListViewItem itm = new ListViewItem();
				if(!dr.IsNull("Name"))
				{
					itm.Text = (string)dr["Name"];
				}
				if(!dr.IsNull("DefaultShipAddress"))
				{
					// Boolean value is stored in database as a bit (tinyint) and comes back to us as an int - need to cast
					Boolean defaultAddr = Convert.ToBoolean(dr["DefaultShipAddress"]);
					itm.SubItems.Add(defaultAddr.ToString());
					if(defaultAddr == true)
					{
						// If several rows are flagged default, the last one read wins.
						m_gDefaultShipAddress = (Guid)dr["ID"];
					}
				}
				else
				{
					itm.SubItems.Add(false.ToString());
				}
				itm.Tag = (Guid)dr["ID"];
				listViewShipping.Items.Add(itm);
			}

            if (m_bShowPKVendors)
            {
                ctlPKVendors.RefreshClientData();
            }
		}


	    /// <summary>
        /// Enables or disables credit limit field depending on checkbox
        /// </summary>
        private void EnableCreditLimitInformation()
        {
            if (!m_ConfigObject.DisableCreditLimitFieldsInClientManagement)
            {
                lblCreditLimit.Enabled = chkHasCreditLimit.Checked;
                textCreditLimit.Enabled = chkHasCreditLimit.Checked;
                if (!chkHasCreditLimit.Checked)
                {
                    // Unchecking resets the limit to 0 so a hidden value is not saved.
                    textCreditLimit.Text = "0";
                }

            }
            else
            {
                lblCreditLimit.Enabled = false;
                textCreditLimit.ReadOnly = true;
                chkHasCreditLimit.Enabled = false;
            }
        }

	    private void LoadClientContacts()
		{
			listViewContacts.Items.Clear();
            foreach (ClientContact oClientContact in m_CurrentEditClient.ClientContacts)
            {
                ListViewItem itm = new ListViewItem(oClientContact.Name);
                itm.SubItems.Add(oClientContact.Role);
                itm.SubItems.Add (oClientContact.SendOrderAckToThisFax.ToString());
                itm.Tag = oClientContact;
                listViewContacts.Items.Add(itm);
            }
		}

        private void ValidateClientContact(ClientContact oContact)
        {
            if (oContact.SendOrderAckToThisFax)
            {
                foreach (ListViewItem itm in listViewContacts.Items)
                {
                    ClientContact CommSP = (ClientContact)itm.Tag;
                    // Only one contact may receive order acknowledgements by fax; turning it on
                    // for this contact turns it off for every other listed contact.
                    if (CommSP.SendOrderAckToThisFax && CommSP != oContact)
                        CommSP.SendOrderAckToThisFax = false;
                }

            }
        }

        private void LoadShippingCompletionReports()
        {
            Dictionary<int, string> allCompletionReports = m_RDA.GetAllMPShippingCompletionReports();
            bool manual = false;
            int completionReportId = m_RDA.GetShippingCompletionReportForClient(m_gClientID, out manual);

            // Key -1 marks no completion report; cbCompletionReport_SelectedIndexChanged hides the
            // send-by choice for it.
            KeyValuePair<int, string> none = new KeyValuePair<int, string>(-1, "None");
            cbCompletionReport.Items.Clear();
            cbCompletionReport.Items.Add(none);
            cbCompletionReport.SelectedItem = none;
            cbCompletionReport.DisplayMember = "Value";
            cbCompletionReport.ValueMember = "Key";
            foreach (KeyValuePair<int, string> completionReport in allCompletionReports)
            {
                cbCompletionReport.Items.Add(completionReport);
                if (completionReport.Key == completionReportId)
                {
                    cbCompletionReport.SelectedItem = completionReport;
                }
            }

            // Index 1 is the manual send type, index 0 the other.
            cbCompReportType.SelectedIndex = manual ? 1 : 0;
        }

	    #endregion

        /// <summary>
        /// Checks if the client being added is a duplicate of one already on file
        /// Client is ponter to object to add.
        /// </summary>
        /// <param name="client"></param>
        private void CheckForDuplicateClient(ClientData client)
        {
            m_CurrentEditClient = client;
            
            ZALDETIAThreadBox5 threadDialog = new ZALDETIAThreadBox5("Checking for existing client...", "Verifying");
            // The duplicate check runs on a pool thread while ShowDialog blocks here; the dialog
            // is disposed only after it closes, so the worker must close it through
            // RunDelegateOnThreadedUI rather than touch it after this method returns.
            ThreadPool.QueueUserWorkItem(CheckForDuplicateClientThreaded, threadDialog);
            threadDialog.ShowDialog();
            threadDialog.Dispose();
            threadDialog = null;

        }

        /// <summary>
        /// This method is used to run a delegate on a control that was created inside of a worker thread.  Running the delegate
        /// using the Invoke method of the control insures thread safe access.
        /// </summary>
        /// <param name="threadedDialog"></param>
        /// <param name="inputDelegate"></param>
        /// <param name="options"></param>
        private void RunDelegateOnThreadedUI(ZALDETIAThreadBox5 threadedDialog, Delegate inputDelegate, object[] options)
        {
            //Check to see if the UI was created, and that the user hasn't cancelled the form before running
            //the delegate.
            if (threadedDialog.UICreated && !threadedDialog.Canceled)
            {
                //Check if we need to run the delegate with parameters. 
                if (options != null)
                {
                    threadedDialog.Invoke(inputDelegate,options);
                }
                else
                {
                    threadedDialog.Invoke(inputDelegate);
                }
            }
        }

        /// <summary>
        /// Parse security attributes from xml string.  Return an ArrayList of 
        /// SecurityAttributes to caller.
        /// </summary>
        /// <param name="xml">xml security string</param>
        /// <param name="IsUser">is the string for a user</param>
        /// <returns>array of SecurityAttributes</returns>
        private ArrayList ParseSecurityXML(string xml, bool IsUser)
        {
            // Only a user's security string keeps its Configurators and ConfiguratorNameValues
            // blocks; clearing them first means a user without those nodes does not inherit blocks
            // left over from an earlier parse.
            if (IsUser)
            {
                sConfiguratorXML = null;
                sConfiguratorNameValueXML = null;
            }

            // Null or empty input is treated as an empty root so LoadXml does not throw and the
            // result is an empty list.
            if (xml == "" || xml == null)
            {
                xml = "<ZALDETIASecurity />";
            }
            //Temporary list of security attributes.
            ArrayList tmpList = new ArrayList();

            //Load the Security XML into an XML document
            XmlDocument xmlDoc = new XmlDocument();
            // With no resolver, external entities and DTD references in the stored string are not
            // fetched while loading.
            xmlDoc.XmlResolver = null;
            xmlDoc.LoadXml(xml);

            foreach (XmlNode childNode in xmlDoc.DocumentElement)
            {
                SecurityAttribute tmpAttribute = new SecurityAttribute();
                tmpAttribute.Name = childNode.Name;
                switch (childNode.Name)
                {
                    // These two nodes are kept verbatim as raw XML and are never added to the
                    // attribute list; CreateSecurityXML writes them back after the flag elements.
                    case "Configurators":
                        if (IsUser)
                        {
                            sConfiguratorXML = childNode.OuterXml;
                        }
                        continue;

                    case "ConfiguratorNameValues":
                        if (IsUser)
                        {
                            sConfiguratorNameValueXML = childNode.OuterXml;
                        }
                        continue;

                }

                // Each flag is read from its first attribute as an integer, e.g. value="1" gives
                // true and "0" gives false; a node with no attributes or a non-numeric value
                // throws and is dropped from the list.
                try
                {
                    tmpAttribute.Value = Convert.ToBoolean(Convert.ToInt16(childNode.Attributes[0].Value));
                }
                catch
                {
                    continue;
                }

                tmpList.Add(tmpAttribute);
            }


            return tmpList;
        }

        /// <summary>
        /// Inverse method to ParseSecurityXMl.  Takes in a list of 
        /// SecurityAttributes and rebuilds an xml string.
        /// </summary>
        /// <param name="secList">list of SecurityAttributes</param>
        /// <returns>Security xml string</returns>
        private string CreateSecurityXML(ArrayList secList)
        {
            //Rebuild the security string with the data in the list.
            StringBuilder builder = new StringBuilder();
            //Set up the XML writer.
            XmlWriter xtwXMLWriter = XmlWriter.Create(builder, XmlSettingHelper.GetSettings());
            //Write out the root element.
            xtwXMLWriter.WriteStartElement("ZALDETIASecurity");
            //Walk through the list of security attributes.
            foreach (SecurityAttribute attr in secList)
            {
                //Write out the current element.
                xtwXMLWriter.WriteStartElement(attr.Name, null);
                //Write out the attribute.
                xtwXMLWriter.WriteAttributeString("value", Convert.ToInt16(attr.Value).ToString());
                //Write out the closing element.
                xtwXMLWriter.WriteEndElement();
            }

            // These fields are filled only by a ParseSecurityXML call with IsUser true, so the
            // order of calls decides whether the configurator blocks are written back.
            if (sConfiguratorXML != null)
            {
                xtwXMLWriter.WriteRaw(sConfiguratorXML);
            }
            if (sConfiguratorNameValueXML != null)
            {
                xtwXMLWriter.WriteRaw(sConfiguratorNameValueXML);
            }

            //Write out the closing element.
            xtwXMLWriter.WriteEndElement();
            //Flush the buffer.
            xtwXMLWriter.Flush();
            //Close the XML writer.
            xtwXMLWriter.Close();
            //Return the string.
            return builder.ToString();
        }

        /// <summary>
        /// Returns a ShipData object that is used to ship the billing address
        /// </summary>
        /// <returns> ShipData object</returns>
        private ClientShipData CopyClientBillAddress()
        {
            return new ClientShipData()
                {
                    ClientID = m_gClientID,
                    Address1 = textBillingAddress1.Text,
                    Address2 = textBillingAddress2.Text,
                    Address3 = textBillingAddress3.Text,
                    City = textBillingCity.Text,
                    Fax = textBillingFax.Text,
                    Name = textBillingName.Text,
                    Phone = textBillingPhone.Text,
                    MobilePhone = textBillingMobilePhone.Text,
                    State = textBillingState.Text,
                    Zip = textBillingZip.Text,
                    Country = textBillingCountry.Text,
                    County = textBillCounty.Text,
                    IntegrationID = textIntegrationID.Text,
                    Email = txtEmail.Text
                };
        }

        #region Control Events

	    /// <summary>
        /// Manage the groupings associated with the client.
        /// </summary>
        private void btnManageGroupings_Click(object sender, System.EventArgs e)
        {
            using (FormClientGroupingManagement uc = new FormClientGroupingManagement(m_oAppObject, m_oProgrammingPoints))
            {
                // Yes saves first and opens the grouping window only if the save succeeds; No
                // opens it without saving; Cancel does nothing.
                DialogResult result = MessageBox.Show(Strings.EditClientSaveAndContinue, Strings.SaveClient, MessageBoxButtons.YesNoCancel);
                if (result == DialogResult.Yes)
                {
                    if (SaveClient())
                    {
                        uc.Icon = this.Icon;
                        this.Close();
                        // The form is hidden explicitly so it is not shown behind the grouping
                        // dialog, which still uses it as owner.
                        this.Visible = false;
                        uc.ShowDialog(this);
                    }
                }
                else if (result == DialogResult.No)
                {
                    uc.Icon = this.Icon;
                    this.Close();
                    this.Visible = false;
                    uc.ShowDialog(this);
                }
            }
        }
        /// <summary>
        /// Only load the groupings tab if and when it is selected.
        /// </summary>
        private void tabsClient_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Groupings are loaded once per form instance on first selection of the tab; later
            // changes are not picked up until the form is reopened.
            if ((tabsClient.SelectedTab == tabGroupings) && !m_bGroupingsLoaded)
            {
                Cursor.Current = Cursors.WaitCursor;
                try
                {
                    // display the groupings on the client...
                    listViewGroupings.BeginUpdate();
                    listViewGroupings.Items.Clear();
                    ClientInfo cInfo = m_RDA.GetConfiguratorClientInfo(m_gClientID);
                    // Sorting by group type keeps rows of the same type together in the list.
                    cInfo.Groupings.Sort(delegate(ClientGrouping lhs, ClientGrouping rhs)
                                             {
                                                 return string.Compare(lhs.GroupType, rhs.GroupType);
                                             });
                    foreach (ClientGrouping cGrp in cInfo.Groupings)
                    {
                        ListViewItem item = new ListViewItem(new string[] {cGrp.GroupType, cGrp.GroupBackendName, cGrp.IntegrationID, cGrp.IntegrationID2 });
                        item.Tag = cGrp.ClientGroupingID;
                        listViewGroupings.Items.Add(item);
                    }
                    listViewGroupings.EndUpdate();
                    m_bGroupingsLoaded = true;
                }
                finally
                {
                    Cursor.Current = Cursors.Default;
                }
            }
        }

        private void listViewGroupings_DoubleClick(object sender, System.EventArgs e)
        {
            DialogResult result = MessageBox.Show(Strings.EditClientSaveAndContinue, Strings.SaveClient, MessageBoxButtons.YesNoCancel);
            if (result == DialogResult.Yes)
            {
                if (SaveClient())
                {
                    this.Close();
                    this.Visible = false;
                    EditCustomGroup();
                }
            }
            else if (result == DialogResult.No)
            {
                this.Close();
                this.Visible = false;
                EditCustomGroup();
            }
        }

        private void cbCompletionReport_SelectedIndexChanged(object sender, EventArgs e)
        {
            KeyValuePair<int, string> completionReport = (KeyValuePair<int, string>)cbCompletionReport.SelectedItem;
            if (completionReport.Key == -1)
            {
                cbCompReportType.Visible = false;
                lblSendCompRptBy.Visible = false;
            }
            else
            {
                cbCompReportType.Visible = true;
                lblSendCompRptBy.Visible = true;
            }
        }

        private void formNewClient_FormClosing(object sender, FormClosingEventArgs e)
        {
            // Closing with a Cancel result, including by the window's close box, runs the cancel
            // handling.
            if (this.DialogResult == DialogResult.Cancel)
            {
                this.CancelForm();
            }
        }

        #endregion

        #region Form Controls

        /// <summary>
        /// Hide the controls when a user should not be able to save client information changes.
        /// </summary>
        private void MakeFormReadOnly()
        {
            foreach (TabPage tab in this.tabsClient.TabPages)
            {
                // The preferences tab stays enabled but its display is switched to read-only so it
                // can still be viewed; every other tab is disabled outright.
                if (tab == tabPreferences)
                {
                    foreach (Control ctrl in this.tabPreferences.Controls)
                    {
                        if (ctrl is ZALDETIA.QuotePreferences.PreferencesDisplay)
                        {
                            ((ZALDETIA.QuotePreferences.PreferencesDisplay)ctrl).MakeReadOnly();
                        }
                    }
                }
                else
                {
                    tab.Enabled = false;
                }
            }
            btn_Submit.Enabled = false;
        }

        #endregion Form Controls

        #region Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Unhooking the focus handlers stops the tax boxes from calling back into this
                // form during teardown.
                textTax1.LostFocus -= TaxLostFocus;
                textTax2.LostFocus -= TaxLostFocus;
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        #endregion
	}
}
