/*
 * Saves, cancels and drives the buttons of the client edit dialog. SaveClient copies every control
 * and form field into one ClientData, asks the user about possible duplicate clients, and then
 * writes through m_RDA. btn_Submit_Click wraps that save in a client lock check and closes the
 * dialog with OK on success. CancelForm removes child rows written under m_gClientID for a new
 * client whose dialog was cancelled, and releases the lock held on an existing client. Several
 * handlers delete or change shipping addresses, discounts and the default ship address at once, or
 * open child dialogs given m_RDA and m_gClientID, so not every change waits for SaveClient.
 */
using System;
using System.Collections.Generic;
using System.Data.OleDb;
using System.Drawing;
using System.Windows.Forms;

using ZALDETIA.AdministrativeUI.AdministrativeUIresources;
using ZALDETIA.AdministrativeUI.CustomUI;
using TormeVex;
using TormeVex.NameValue;
using TormeVex.Preferences;
using TormeVex.Quotation;
using ZALDETIA.CustomUIFramework;
using ZALDETIA.GeneralUI;
using ZALDETIA.IDataAccess;
using WeltaRia.WebCommon;
using ZALDETIA.User;
using ZALDETIA.UserManagement;

using Application = System.Windows.Forms.Application;
using ComboBox = System.Windows.Forms.ComboBox;
using DialogResult = System.Windows.Forms.DialogResult;
using Form = System.Windows.Forms.Form;
using ListViewItem = System.Windows.Forms.ListViewItem;


namespace ZALDETIA.AdministrativeUI
{
    public partial class formNewClient : Form
    {
        /// <summary>
        /// Runs the cleanup for a form that closes without saving. For a new client closed with
        /// Cancel, it removes the child rows already stored under m_gClientID. For an existing
        /// client, it releases the lock only if one was obtained.
        /// </summary>
        private void CancelForm()
        {
            //deal with anything that must be done when form isn't saved
            //including releasing locks if necessary
            if (m_IsNewClient && DialogResult == DialogResult.Cancel)
            {
                // This one empty list is passed to the Save calls below for pay terms, sales reps
                // and ship methods. Saving an empty association list is how those links are
                // removed.
                NameGUIDList temp = new NameGUIDList();
                //remove payment terms
                m_RDA.SaveClientToPayTerms(m_gClientID, temp);

                //remove sales people
                m_RDA.SaveClientToSalesRep(m_gClientID, temp);

                //remove notes
                m_RDA.DeleteClientNotes(m_gClientID);


                //remove reports
                ReportList oReports = new ReportList();
                // Reports are cleared through a separate data-access object built from the config
                // and the user, not through m_RDA. An empty ReportList is set for the client.
                UserManagement.ClassLibrary.CreateDataAccess(m_ConfigObject, m_User).SetReportsForClient(m_gClientID, oReports);

                //remove discounts
                foreach (ListViewItem item in listDiscounts.Items)
                {
                    // Every discount row must carry a ClientDiscountInfo in its Tag, or this cast
                    // throws InvalidCastException. DiscountID identifies the row to delete.
                    ClientDiscountInfo discount = (ClientDiscountInfo)item.Tag;
                    m_RDA.DeleteClientDiscount(m_gClientID, discount.DiscountID);
                }

                //remove ship to and ship to to payment terms associations
                foreach (ListViewItem item in listViewShipping.Items)
                {
                    // Shipping rows store the address Guid in their Tag. Unboxing fails if the Tag
                    // holds anything else.
                    Guid ShippingAddressID = (Guid)item.Tag;

                    // The address's discounts and ship-method links are removed before the address
                    // itself, so the dependent rows go first.
                    m_RDA.DeleteClientShipAddrDiscounts(ShippingAddressID);
                    m_RDA.SaveClientAddrToShipMethods(ShippingAddressID, temp);
                    //remove ship to addresses
                    m_RDA.DeleteClientShipping(ShippingAddressID);

                }
            }
            // New clients are excluded here. Only an existing client whose lock this form obtained
            // gets the lock released.
            if (_lockObtained && !m_IsNewClient)
            {
                m_RDA.ReleaseClientLock(m_gClientID, m_User.UserID);
            }
        }

        /// <summary>
        /// Returns true when the caller may treat the form as finished. That covers a real save,
        /// and also the duplicate popup's Abort result, which returns true without saving. It
        /// returns false when EditFields fails, the preferences are invalid, or the duplicate popup
        /// returns OK, Cancel or Retry.
        /// </summary>
        private bool SaveClient()
        {
            bool bSaved = false;
            // Nothing is gathered or written unless EditFields returns true. Otherwise the method
            // returns false.
            if (EditFields())
            {
                ClientData Data = new ClientData();
                if (m_ConfigObject.UseClientPreferences)
                {
                    QuotingPreferences oClientPrefs = new QuotingPreferences();

                    string strInvalidMessage = string.Empty;
                    // If the preferences control rejects its data, the Preferences tab is brought
                    // to the front and its message is shown. The method then returns false before
                    // anything is written.
                    if (!ctlPreferences.GetUpdatedPreferences(ref oClientPrefs, ref strInvalidMessage))
                    {
                        tabsClient.SelectedTab = tabPreferences;
                        ZALDETIABox.Show(strInvalidMessage, AdministrativeUIresources.Strings.InvalidData);
                        return bSaved;
                    }

                    // Client preferences are stored as one serialized string on the client data.
                    Data.SerializedQuotingPreferences = oClientPrefs.GetSerialization();
                }

                Data.ClientID = m_gClientID;
                Data.BillAddress1 = textBillingAddress1.Text;
                Data.BillAddress2 = textBillingAddress2.Text;
                Data.BillAddress3 = textBillingAddress3.Text;
                Data.BillCity = textBillingCity.Text;
                Data.BillFax = textBillingFax.Text;
                Data.BillName = textBillingName.Text;
                Data.BillTo = textBillingTo.Text;
                Data.BillPhone = textBillingPhone.Text;
                Data.BillMobilePhone = textBillingMobilePhone.Text;
                Data.BillState = textBillingState.Text;
                Data.BillZip = textBillingZip.Text;
                Data.BillCountry = textBillingCountry.Text;
                Data.ClientName = textClientName.Text;
                Data.IntegrationID = textIntegrationID.Text;
                Data.Email = txtEmail.Text;

                Data.BillCounty = textBillCounty.Text;
                Data.ExtraData = m_sExtraData;
                Data.BillMobilePhone = textBillingMobilePhone.Text;

                // Copies exactly 25 extra field values. Both m_sExtraFields and Data.ExtraFields
                // need at least 25 slots, or an IndexOutOfRangeException is thrown.
                for (int i = 0; i < 25; i++)
                {
                    Data.ExtraFields[i] = m_sExtraFields[i];
                }

                // These values come from m_oCreditCardInfo, which butCreditCard_Click replaces
                // only when the card dialog returns OK.
                Data.CreditCardNumber = m_oCreditCardInfo.CardNumber;
                Data.CreditCardExpirationDate = m_oCreditCardInfo.ExpirationDate;
                Data.CreditCardType = (int)m_oCreditCardInfo.CardType;
                Data.CreditCardNameOnCard = m_oCreditCardInfo.NameOnCard;
                Data.CreditCardStreetAddress = m_oCreditCardInfo.StreetAddress;
                Data.CreditCardZipCode = m_oCreditCardInfo.ZipCode;

                Data.Comment = m_sComment;
                Data.ClientTerms = m_sTerms;

                // These combos hold boxed enum values that are unboxed to int. A null SelectedItem
                // makes the unboxing throw NullReferenceException.
                Data.Status = (int)comboStatus.SelectedItem;
                Data.OrderAckType = (int)comboOrderAck.SelectedItem;
                Data.UseShipToFax = chkShipToFax.Checked;
                Data.InvoiceMethod = (int)cbbInvoiceMethod.SelectedItem;

                // Empty priority text is stored as -1. Non-numeric text makes Int32.Parse throw
                // FormatException, and nothing here catches it.
                if (textProductionPriority.Text.Length > 0)
                {
                    Data.ProductionPriority = Int32.Parse(textProductionPriority.Text);
                }
                else
                {
                    Data.ProductionPriority = -1;
                }
                Data.ClientHasCreditLimit = chkHasCreditLimit.Checked;
                // The limit is parsed only when the checkbox is ticked and the text is non-empty.
                // Otherwise it is stored as 0.0, even if text is present.
                if (Data.ClientHasCreditLimit && textCreditLimit.Text.Length > 0)
                {
                    Data.CreditLimit = Double.Parse(textCreditLimit.Text);
                }
                else
                {
                    Data.CreditLimit = 0.0;
                }
                // For this and the other yes/no combos below, index 0 means false. Any other index
                // means true, including -1 when nothing is selected.
                if (comboCreditHold.SelectedIndex == 0)
                {
                    Data.CreditHold = false;
                }
                else
                {
                    Data.CreditHold = true;
                }
                Data.NeedsAttention = chkNeedsAttention.Checked;
                Data.UsedForTesting = chkUsedForTesting.Checked;

                // The client type combo holds readable strings. DealerClientTypeStatic converts
                // the chosen string back to its enum value before the int cast.
                Data.DealerClientType = (int)DealerClientTypeStatic.ConvertFromReadableString(this.comboClientType.SelectedItem.ToString());

                if (comboAutoOrderHold.SelectedIndex == 0)
                {
                    Data.AutomaticOrderHold = false;
                }
                else
                {
                    Data.AutomaticOrderHold = true;
                }

                // Starts at -1. The empty catch means invalid text also leaves -1, because
                // int.Parse throws before assigning: "30" stores 30, while "abc" or an empty box
                // stores -1.
                int nDuration = -1;
                if (textHoldDuration.Text.Length != 0)
                {
                    try
                    {
                        nDuration = int.Parse(textHoldDuration.Text);
                    }
                    catch { }

                }
                Data.AutomaticOrderHoldDuration = nDuration;

                if (comboPrepay.SelectedIndex == 0)
                {
                    Data.PrepayStatus = false;
                }
                else
                {
                    Data.PrepayStatus = true;
                }

                Data.UseCustomerListPriceCodes = chkUseCustomerListPriceCodes.Checked;
                // The application-wide cache is cleared on every save attempt, including one the
                // duplicate popup later stops.
                m_oAppObject.UseCustomerListPriceCodesCache.Clear();

                double dSetupCharge = 0;
                // TryParse sets the out value to 0 on failure, so empty or invalid text stores 0
                // with no exception.
                double.TryParse(textQuoteClientMarkupSC.Text, out dSetupCharge);
                Data.QuoteClientMarkupSetupCharge = dSetupCharge;

                // Empty tax boxes leave Tax1 and Tax2 at ClientData's initial values rather than
                // setting them to zero.
                if (textTax1.Text.Length > 0)
                {
                    Data.Tax1 = Double.Parse(textTax1.Text);
                }

                if (textTax2.Text.Length > 0)
                {
                    Data.Tax2 = Double.Parse(textTax2.Text);
                }

                if (comboTaxCode.SelectedItem != null)
                {
                    Data.ClientTaxCodeID = ((ClientTaxCode)comboTaxCode.SelectedItem).ID;
                }
                else
                {
                    Data.ClientTaxCodeID = 0;
                }

                if (textMaxMarkupAmt.Text.Length > 0)
                {
                    Data.MaxMarkupAmt = Single.Parse(textMaxMarkupAmt.Text);
                }

                if (textMaxMarkupPct.Text.Length > 0)
                {
                    // Percentages are typed as whole numbers and stored as fractions: "15" becomes
                    // 0.15. The same holds for the minimum percentage below.
                    float f = Single.Parse(textMaxMarkupPct.Text);
                    f = f / 100;
                    Data.MaxMarkupPct = f;
                }

                if (textMinMarkupAmt.Text.Length > 0)
                {
                    Data.MinMarkupAmt = Single.Parse(textMinMarkupAmt.Text);
                }

                if (textMinMarkupPct.Text.Length > 0)
                {
                    float f = Single.Parse(textMinMarkupPct.Text);
                    f = f / 100;
                    Data.MinMarkupPct = f;
                }

                if (radioMarkup.Checked)
                {
                    Data.MarkupType = (int)MarkupTypes.Markup;
                }
                else
                {
                    Data.MarkupType = (int)MarkupTypes.Discount;
                }

                // The default ship address is written to the database right here, before the
                // duplicate check. It persists even if the popup later stops the client save.
                if (m_gDefaultShipAddress != Guid.Empty)
                {
                    // The reset and set run only for a form with no loaded client, or when the
                    // chosen default differs from the loaded client's default.
                    if (m_CurrentEditClient == null || m_CurrentEditClient.DefaultShipAddressID != m_gDefaultShipAddress)
                    {
                        ARemoteDataAccessSQL RDA = m_RDA;

                        // Reset all the other shipping addresses for this client
                        RDA.ResetClientShippingDefault(m_gClientID);

                        // Set this one
                        RDA.SetClientShippingDefault(m_gDefaultShipAddress, true);
                    }

                    Data.DefaultShipAddressID = m_gDefaultShipAddress;
                }

                if (cmbContractAdjustments.SelectedIndex == 0)
                {
                    Data.ContractAdjustments = false;
                }
                else
                {
                    Data.ContractAdjustments = true;
                }

                if (cmbPORequired.SelectedIndex == 0)
                {
                    Data.PORequired = false;
                }
                else
                {
                    Data.PORequired = true;
                }

                //  Installation
                if (cmbInstallation.SelectedIndex == 1)
                {
                    // Installation is read the other way round: only index 1 means true, and every
                    // other index, -1 included, means false.
                    Data.Installation = true;
                }
                else
                {
                    Data.Installation = false;
                }

                // The combo index is compared with the ReleaseScreensOption integer values. Any
                // index other than the first two matched cases, including -1, stores
                // ReleaseAfterFullPayment.
                switch (cmbReleaseScreensOption.SelectedIndex)
                {
                    case (int)ReleaseScreensOption.AlwaysRelease:
                        Data.ReleaseScreensOption = (int)ReleaseScreensOption.AlwaysRelease;
                        break;
                    case (int)ReleaseScreensOption.ReleaseAfterPartialPayment:
                        Data.ReleaseScreensOption = (int)ReleaseScreensOption.ReleaseAfterPartialPayment;
                        break;
                    case (int)ReleaseScreensOption.ReleaseAfterFullPayment:
                    default:
                        Data.ReleaseScreensOption = (int)ReleaseScreensOption.ReleaseAfterFullPayment;
                        break;
                }

                if (txtCustomUpcharge.Text.Length > 0)
                {
                    // Convert.ToSingle parses with the current culture. It throws FormatException
                    // on non-numeric text, which is not caught here.
                    Data.CustomUpcharge = Convert.ToSingle(txtCustomUpcharge.Text);
                }
                else
                {
                    Data.CustomUpcharge = 0;
                }

                // Set only when the verification queue is enabled. Here index 0 means required,
                // the reverse of the yes/no combos above.
                if (m_ConfigObject.EnableQuoteVerificationQueue)
                {
                    if (cmbReqQuoteVerification.SelectedIndex == 0)
                    {
                        Data.RequireQuoteVerification = true;
                    }
                    else
                    {
                        Data.RequireQuoteVerification = false;
                    }
                }

                if (cmbCurrency.SelectedValue != null)
                {
                    Data.CurrencyID = Convert.ToInt32(cmbCurrency.SelectedValue);
                }

                #region Turf Support
                // Sales Territory
                if (cboSalesTerritory.SelectedItem != null && ((SalesTerritory)cboSalesTerritory.SelectedItem).Name.Length > 0)
                {
                    // The territory is copied only when one is selected and its Name is non-empty.
                    // A blank-named entry leaves SalesTerritoryID at its initial value.
                    Data.SalesTerritoryID = ((SalesTerritory)cboSalesTerritory.SelectedItem).ID;
                }

                // Default Sales Rep
                if (cboDefaultSalesRep.SelectedItem != null)
                {
                    // When a rep is selected, its SalesRepID is copied, Guid.Empty included. When
                    // no rep is selected, SalesRepID is not assigned.
                    if (((SalesRep)cboDefaultSalesRep.SelectedItem).SalesRepID != Guid.Empty)
                    {
                        Data.SalesRepID = ((SalesRep)cboDefaultSalesRep.SelectedItem).SalesRepID;
                    }
                    else
                    {
                        Data.SalesRepID = Guid.Empty;
                    }
                }

                // Brand Associations
                Data.BrandIDs = ctlBrandAssociations.AssociatedBrands;
                Data.AutoAddNewBrands = ctlBrandAssociations.AutoAddNewBrands;

                // Warranty Associations
                Data.WarrantyIDs = ctlWarrantyAssociation.AssociatedWarranties;
                #endregion

                #region Security XML
                if (m_CurrentEditClient != null)
                {
                    Data.clientSecurityXML = m_CurrentEditClient.clientSecurityXML;
                }

                // The security XML is built from alSecurity by CreateSecurityXML and is what gets
                // saved.
                Data.clientSecurityXML = CreateSecurityXML(alSecurity);
                #endregion

                if (cboIntegrationGroup.SelectedItem != null)
                {
                    Data.IntegrationGroup = cboIntegrationGroup.SelectedItem.ToString();
                }
                else
                {
                    Data.IntegrationGroup = string.Empty;
                }

                #region Client Contacts

                {
                    // Each contact row's Tag holds the ClientContact object that
                    // btnAddContact_Click stored there.
                    foreach(ListViewItem item in listViewContacts.Items)
                    {
                        Data.ClientContacts.Add((ClientContact)item.Tag);
                    }
                }

                #endregion

                #region TwoStep Companies
                // listCompanies holds the TwoStepCompanyData objects themselves. The foreach casts
                // each item, so any other item type throws.
                foreach (TwoStepCompanyData company in listCompanies.Items)
                {
                    Data.Company.Add(company);
                }

                #endregion

                #region Retention and Held Items
                if ( m_ConfigObject.EnableRetentionAndHeldItems )
                {
                    // Convert.ToBoolean maps index 0 to false and any other index to true,
                    // including -1.
                    Data.RequiresRetention = Convert.ToBoolean( cmbRequiresRetention.SelectedIndex );
                    if ( txtDefaultRetentionPct.Text.Length > 0 )
                    {
                        // The percentage is rounded to four decimals and then turned into a
                        // fraction: "12.34567" becomes 12.3457, then 0.123457.
                        float f = float.Parse( txtDefaultRetentionPct.Text );
                        f = ( float )Math.Round( f, 4 );
                        f = f / 100;
                        Data.DefaultRetentionPct = f;
                    }
                    else
                    {
                        Data.DefaultRetentionPct = 0.0f;
                    }

                    Data.DefaultHeldItemDeliveryMethod =
                        ( int )cmbDefaultDeliveryMethod.SelectedItem;

                    // The numeric-up-down Value is a decimal and is truncated to int by the cast.
                    Data.RetentionBillDateTimespan =
                        ( int )nudRetentionBillDate.Value;
                }
                #endregion

                // If select item is Integration Assembly,
                //  store the assembly name and class name
                if (cbbInvoiceMethod.SelectedItem != null
                    && ((FaxEmailMethods)cbbInvoiceMethod.SelectedItem ==
                    FaxEmailMethods.IntegrationAssembly))
                {
                    // EDI settings are kept only when the invoice method is IntegrationAssembly,
                    // and the text is trimmed. A blank path leaves InvoiceEDIPath unassigned. Any
                    // other method, or no selection, sets all three to null.
                    Data.InvoiceEDIAssembly = txtInvoiceEDIAssembly.Text.Trim();
                    Data.InvoiceEDIClass = txtInvoiceEDIClass.Text.Trim();
                    //Pass Null Value,Problem: IDataAccess requires string type even
                    //if txtInvoiceEDIPath is empty string
                    if (txtInvoiceEDIPath.Text.Trim() != String.Empty)
                    {
                        Data.InvoiceEDIPath = txtInvoiceEDIPath.Text.Trim();
                    }
                }
                // Else pass NULL's
                else
                {
                    Data.InvoiceEDIAssembly = null;
                    Data.InvoiceEDIClass = null;
                    Data.InvoiceEDIPath = null;
                }

                // EDI Order Acknowledgement Assembly
                if (comboOrderAck.SelectedItem != null
                    && ((OrderAcknowledgementTypes)comboOrderAck.SelectedItem ==
                    OrderAcknowledgementTypes.OA_INTEGRATION_ASSEMBLY))
                {
                    // Unlike the invoice EDI fields, these values are copied untrimmed.
                    Data.OrderAckEDIAssembly = txtOrderAckEDIAssembly.Text;
                    Data.OrderAckEDIClass = txtOrderAckEDIClass.Text;
                    Data.OrderAckEDIDirectory = txtOrderAckEDIPath.Text;
                }
                else
                {
                    Data.OrderAckEDIAssembly = null;
                    Data.OrderAckEDIClass = null;
                    Data.OrderAckEDIDirectory = null;
                }

                // Order Integration Assembly
                Data.OrderIntegrationAssembly = txtOrderIntegrationAssembly.Text;
                // The order integration fields are copied whatever the other selections are.
                Data.OrderIntegrationCaption = txtOrderIntegrationCaption.Text;
                Data.OrderIntegrationClass = txtOrderIntegrationClass.Text;

                // Two Step
                Data.TwoStep = ctlClientRelationships.TwoStep;
                // Two-step status and the parent client come from the relationships control.
                Data.ParentID = ctlClientRelationships.ParentID;
                Data.AutoInvoice = this.chkAutoInvoice.Checked;
                Data.AutoSendInvoice = this.chkAutoSendInvoice.Checked;
                Data.AllowTwoStepCompanyDiscounts = this.chkAllowTwoStepCompanyDiscounts.Checked;

                // bTryToSave decides whether the client row is written, and bReturnValue becomes
                // the method's result. Both start true, so with no duplicates the client is saved
                // and true is returned.
                bool bTryToSave = true;
                bool bReturnValue = true;

                // Check for duplicates and save
                CheckForDuplicateClient(Data);
                // m_oDuplicateClients is a form field that is read after
                // CheckForDuplicateClient(Data) runs. The popup appears only when it has entries.
                if (m_oDuplicateClients.Count > 0)
                {
                    FormDuplicateClient oDuplicateClientPopup = new FormDuplicateClient();
                    oDuplicateClientPopup.Initialize(m_oDuplicateClients);
                    DialogResult oResult = oDuplicateClientPopup.ShowDialog();

                    switch (oResult)
                    {
                        case DialogResult.OK:
                            // Link selected. Don't save, open the linked client instead
                            formNewClient frmClient = new formNewClient(false, m_ConfigObject, m_User, m_RDA, Icon, m_oAppObject, m_oProgrammingPoints);
                            // OK means the user picked an existing client. That client is opened
                            // in a new modal formNewClient, this client is not saved, and false
                            // keeps this form open.
                            ClientData oClientData = m_RDA.GetClientData(oDuplicateClientPopup.JumpToClientID);
                            frmClient.SetAllInfo(oClientData);
                            frmClient.ShowDialog();
                            bTryToSave = false;
                            bReturnValue = false;
                            break;
                        // Ignore saves anyway and returns true.
                        case DialogResult.Ignore:
                            // going to save as don't care list
                            bTryToSave = true;
                            bReturnValue = true;
                            break;
                        // Cancel and Retry skip the save and return false, so the user stays on
                        // this form.
                        case DialogResult.Cancel:
                        case DialogResult.Retry:
                            bTryToSave = false;
                            bReturnValue = false;
                            break;
                        // Abort skips the save but returns true, so btn_Submit_Click closes the
                        // form with OK.
                        case DialogResult.Abort:
                            bTryToSave = false;
                            bReturnValue = true;
                            break;
                        // Any other result keeps both flags true, which saves the client the same
                        // way as Ignore.
                        default:
                            break;
                    }
                }
                if (bTryToSave)
                {
                    // Before the client row is written, PK vendors are saved and
                    // UpdateClientDataEvent is published to any subscribers. The args are created
                    // fresh and not read back.
                    ctlPKVendors.SavePKVendors();
                    if (m_oCustomRegion != null
                        && m_oCustomRegion.RegionEventAggregator != null
                        && m_oCustomRegion.RegionEventAggregator.GetEvent<UpdateClientDataEvent>().HasSubscribers)
                    {
                        UpdateClientDataEventArgs oArgs = new UpdateClientDataEventArgs();
                        m_oCustomRegion.RegionEventAggregator.GetEvent<UpdateClientDataEvent>().Publish(oArgs);
                    }
                    // The two-step company association cleanup for deleted companies runs only
                    // when ManageUsersToTwoStepCompanies is on and the list is non-empty.
                    m_RDA.SaveClient(Data);
                    if (m_ConfigObject.ManageUsersToTwoStepCompanies 
                        && _deletedCompanyIDs != null
                        && _deletedCompanyIDs.Count > 0)
                    {
                        foreach (Guid companyID in _deletedCompanyIDs)
                        {
                            m_RDA.RemoveTwoStepCompanyAssociationsForCompany(companyID);
                        }
                    }
                    // The client ID is read back from Data after the save, so the invoice report
                    // update and later calls use it.
                    m_gClientID = Data.ClientID;

                    if (cmbInvoiceReport.SelectedValue != null)
                        m_RDA.UpdateClientToMPInvoiceReport(m_gClientID, cmbInvoiceReport.SelectedValue.ToString());
                }

                // Set the board reports
                if (m_ConfigObject.EnableShipmentCompletionReportSetup)
                {
                    // This runs whenever the feature is enabled, even when bTryToSave is false.
                    // The unboxing throws NullReferenceException if nothing is selected. Index 1
                    // of the report type combo is passed as true.
                    KeyValuePair<int, string> selectedCompletionReport = (KeyValuePair<int, string>)this.cbCompletionReport.SelectedItem;
                    m_RDA.UpdateClientsToMPShippingCompletionReport(m_gClientID, selectedCompletionReport.Key, (cbCompReportType.SelectedIndex == 1));
                }
                bSaved = bReturnValue;
            }
            return bSaved;
        }

        /// <summary>
        /// Does nothing unless this form holds the client lock. New clients skip the lock check.
        /// The save must succeed before the lock is released, and the flag is cleared only if the
        /// release reports success.
        /// </summary>
        private void btn_Submit_Click(object sender, System.EventArgs e)
        {
            if (_lockObtained)
            {
                if (m_IsNewClient || m_RDA.CheckClientLock(ClientID, m_User.UserID))
                {
                    if (SaveClient())
                    {
                        if (m_RDA.ReleaseClientLock(ClientID, m_User.UserID))
                        {
                            _lockObtained = false;
                        }
                        // Setting DialogResult on a modal form closes it. On a failed save the
                        // method falls through and the form stays open.
                        DialogResult = DialogResult.OK;
                        return;
                    }
                }
                else
                {
                    // If the lock was lost, the form becomes read-only and the flag is cleared, so
                    // any later Submit click does nothing.
                    MessageBox.Show(Strings.TheLockForThisClientHasBeenLost);
                    MakeFormReadOnly();
                    _lockObtained = false;
                }
            }
        }

        private void butDelete_Click(object sender, System.EventArgs e)
        {
            // Acts only when exactly one address is selected. It deletes in the database at once,
            // not at save time, and then reloads the list from storage.
            if (listViewShipping.SelectedItems.Count == 1)
            {
                if (MessageBox.Show(this, Strings.DeleteThisShippingAddress, Strings.Delete, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    m_RDA.DeleteClientShipping((Guid)listViewShipping.SelectedItems[0].Tag);
                    LoadClientShipping(m_gClientID);
                }
            }
        }

        private void butAdd_Click(object sender, System.EventArgs e)
        {
            // true with a null record opens the shipping editor for a new address.
            EditShippingAddress(true, null);
        }

        private void listViewShipping_DoubleClick(object sender, System.EventArgs e)
        {
            if (listViewShipping.SelectedItems.Count == 1)
            {
                // Double-click and the Edit button share this path. Fresh shipping data is loaded
                // by the Guid stored in the row's Tag.
                EditShippingAddress(false, m_RDA.GetClientShipData((Guid)listViewShipping.SelectedItems[0].Tag));
            }
        }

        private void butEdit_Click(object sender, System.EventArgs e)
        {
            if (listViewShipping.SelectedItems.Count == 1)
            {
                EditShippingAddress(false, m_RDA.GetClientShipData((Guid)listViewShipping.SelectedItems[0].Tag));
            }
        }


        private void butDeleteDiscount_Click(object sender, System.EventArgs e)
        {
            // With several rows selected, only the first selected discount is deleted. The delete
            // is immediate, followed by a reload.
            if (listDiscounts.SelectedItems.Count > 0)
            {
                if (MessageBox.Show(this, Strings.DoYouWantToDeleteThisDiscount, Strings.Delete, MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    m_RDA.DeleteClientDiscount(m_gClientID, ((ClientDiscountInfo)listDiscounts.SelectedItems[0].Tag).DiscountID);
                    LoadClientDiscounts(m_gClientID);
                }
            }
        }

        private void butAddDiscount_Click(object sender, System.EventArgs e)
        {
            // Opens the discount dialog in add mode with empty IDs and a zero discount. The list
            // is reloaded after the dialog closes, whatever its result.
            EditDiscountDialogView editDiscountView = new EditDiscountDialogView(this.Icon, m_RDA, this.m_gClientID,
                true, Guid.Empty, Guid.Empty, 0f);
            editDiscountView.WindowStartupLocation = System.Windows.WindowStartupLocation.CenterScreen;
            editDiscountView.ShowDialog();
            LoadClientDiscounts(m_gClientID);
        }

        private void butEditDiscount_Click(object sender, System.EventArgs e)
        {
            if (listDiscounts.SelectedItems.Count > 0)
            {
                ClientDiscountInfo selectedDiscount = (ClientDiscountInfo)listDiscounts.SelectedItems[0].Tag;
                // The stored discount is divided by 100 before it is passed in, so a stored 15
                // reaches the dialog as 0.15.
                EditDiscountDialogView editDiscountView = new EditDiscountDialogView(
                    this.Icon,
                    m_RDA, 
                    this.m_gClientID,
                    false, 
                    selectedDiscount.DiscountID,
                    selectedDiscount.PresetID,
                    (float)selectedDiscount.Discount / 100f);
                editDiscountView.ShowDialog();
                LoadClientDiscounts(m_gClientID);
            }
        }

        private void butComment_Click(object sender, System.EventArgs e)
        {
            // m_sComment changes only on OK. It reaches the database only through SaveClient.
            FormEditText frmComment = new FormEditText(m_sComment, "Comment", this.Icon);
            if (frmComment.ShowDialog(this) == DialogResult.OK)
            {
                m_sComment = frmComment.EditedText;
            }
        }

        private void butTerms_Click(object sender, System.EventArgs e)
        {
            // m_sTerms changes only on OK and is saved as ClientTerms by SaveClient.
            FormEditText frmEditText = new FormEditText(m_sTerms, "Terms", Icon);
            if (frmEditText.ShowDialog(this) == DialogResult.OK)
            {
                m_sTerms = frmEditText.EditedText;
            }
        }

        private void butPriceBooks_Click(object sender, System.EventArgs e)
        {
            // The price books dialog works with m_RDA and m_gClientID directly and is disposed
            // after it closes.
            FormClientPriceBooks frm = new FormClientPriceBooks(m_RDA, m_gClientID, Icon);
            frm.ShowDialog(this);
            frm.Dispose();
        }

        private void butPayTerms_Click(object sender, System.EventArgs e)
        {
            formClientPayTerms frm = new formClientPayTerms(m_RDA, m_gClientID, Icon);
            frm.ShowDialog(this);
        }

        private void butSalesPeople_Click(object sender, System.EventArgs e)
        {
            // After the sales rep dialog, the default rep combo is rebuilt and the rep matching
            // m_gSalesRepID is reselected. If no rep matches, the selection is left as
            // LoadDefaultSalesReps set it.
            formClientSalesRep frm = new formClientSalesRep(m_RDA, m_gClientID, Icon, m_oAppObject.AppConfig.ActiveSalesRepCode);
            frm.ShowDialog(this);
            if (m_oAppObject.AppConfig.ShowDefaultSalesRepForClient)
            {
                LoadDefaultSalesReps();

                foreach (SalesRep oRep in cboDefaultSalesRep.Items)
                {
                    if (oRep.SalesRepID == m_gSalesRepID)
                    {
                        cboDefaultSalesRep.SelectedItem = oRep;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Switches the four limit labels between markup and discount wording and passes the type
        /// to the preferences control. radioDiscount_CheckedChanged does the mirror image, and both
        /// fire on a toggle, so the labels end up the same.
        /// </summary>
        private void radioMarkup_CheckedChanged(object sender, System.EventArgs e)
        {
            if (radioMarkup.Checked)
            {
                lblMaxMarkupAmt.Text = Strings.MaxMarkupAmount;
                lblMaxMarkupPct.Text = Strings.MaxMarkupPercent;
                lblMinMarkupAmt.Text = Strings.MinMarkupAmount;
                lblMinMarkupPct.Text = Strings.MinMarkupPercent;
            }
            else
            {
                lblMaxMarkupAmt.Text = Strings.MaxDiscountAmount;
                lblMaxMarkupPct.Text = Strings.MaxDiscountPercent;
                lblMinMarkupAmt.Text = Strings.MinDiscountAmount;
                lblMinMarkupPct.Text = Strings.MinDiscountPercent;
            }

            if (m_ConfigObject.UseClientPreferences)
            {
                ctlPreferences.SetMarkupType(radioMarkup.Checked ? MarkupTypes.Markup : MarkupTypes.Discount);
            }
        }

        private void radioDiscount_CheckedChanged(object sender, System.EventArgs e)
        {
            if (radioDiscount.Checked)
            {
                lblMaxMarkupAmt.Text = Strings.MaxDiscountAmount;
                lblMaxMarkupPct.Text = Strings.MaxDiscountPercent;
                lblMinMarkupAmt.Text = Strings.MinDiscountAmount;
                lblMinMarkupPct.Text = Strings.MinDiscountPercent;
            }
            else
            {
                lblMaxMarkupAmt.Text = Strings.MaxMarkupAmount;
                lblMaxMarkupPct.Text = Strings.MaxMarkupPercent;
                lblMinMarkupAmt.Text = Strings.MinMarkupAmount;
                lblMinMarkupPct.Text = Strings.MinMarkupPercent;
            }

            if (m_ConfigObject.UseClientPreferences)
            {
                ctlPreferences.SetMarkupType(radioDiscount.Checked ? MarkupTypes.Discount : MarkupTypes.Markup);
            }
        }

        private void butDefault_Click(object sender, System.EventArgs e)
        {
            if (listViewShipping.SelectedItems.Count == 1)
            {
                // Column 1 of every row is reset to "False" and the selected row is set to "True".
                // The new default is stored in m_gDefaultShipAddress and written only by
                // SaveClient.
                foreach (ListViewItem item in listViewShipping.Items)
                {
                    item.SubItems[1].Text = (false).ToString();
                }

                m_gDefaultShipAddress = (Guid)listViewShipping.SelectedItems[0].Tag;
                listViewShipping.SelectedItems[0].SubItems[1].Text = (true).ToString();
            }
        }

        private void butNotes_Click(object sender, System.EventArgs e)
        {
            // The notes dialog is given m_RDA and m_gClientID. CancelForm deletes those notes if a
            // new client is cancelled.
            FormClientNoteList frm = new FormClientNoteList(m_RDA, Icon, m_gClientID, m_ConfigObject);
            frm.ShowDialog(this);
        }

        private void menuItemReports_Click(object sender, System.EventArgs e)
        {
            // The reports dialog is initialized with this client and m_ClientList, then closed and
            // disposed after it returns.
            ClientsReports reports = new ClientsReports(m_ConfigObject, m_User);
            reports.Initialize(m_gClientID, m_ClientList);
            reports.ShowDialog();
            reports.Close();
            reports.Dispose();
        }

        private void comboOrderAck_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // The cast throws if nothing is selected. The fax checkbox is shown only for
            // acknowledgement types whose enum name contains "fax", in any case.
            OrderAcknowledgementTypes orderType = (OrderAcknowledgementTypes)comboOrderAck.SelectedItem;

            if (orderType.ToString().ToLower().IndexOf("fax") >= 0)
            {
                chkShipToFax.Enabled = true;
                chkShipToFax.Visible = true;
            }
            else
            {
                chkShipToFax.Enabled = false;
                chkShipToFax.Visible = false;
                // Unticking the hidden checkbox makes SaveClient store UseShipToFax as false.
                chkShipToFax.Checked = false;
            }

            if (orderType == OrderAcknowledgementTypes.OA_INTEGRATION_ASSEMBLY)
            {
                txtOrderAckEDIAssembly.Enabled = true;
                txtOrderAckEDIClass.Enabled = true;
                txtOrderAckEDIPath.Enabled = true;
                btnOrderAckEDIPath.Enabled = true;
            }
            else
            {
                // For any type other than the integration assembly, the EDI boxes are disabled and
                // emptied. SaveClient also stores nulls for them in that case.
                txtOrderAckEDIAssembly.Enabled = false;
                txtOrderAckEDIClass.Enabled = false;
                txtOrderAckEDIPath.Enabled = false;
                btnOrderAckEDIPath.Enabled = false;
                txtOrderAckEDIAssembly.Text = "";
                txtOrderAckEDIClass.Text = "";
                txtOrderAckEDIPath.Text = "";
            }
        }

        private void comboTaxCode_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            // Tax fields are re-enabled or disabled for the new code. On dealer systems, the
            // chosen code, or null, is also passed to the preferences control.
            EnableDisableTaxes();

            if (m_ConfigObject.DealerSystem)
            {
                ctlPreferences.SetTaxes(comboTaxCode.SelectedItem == null ? null : (ClientTaxCode)comboTaxCode.SelectedItem);
            }
        }

        private void TaxLostFocus( object sender, System.EventArgs e )
        {
            EnableDisableTaxes();
        }

        private void btnLockup_Click_1(object sender, System.EventArgs e)
        {
            FormClientsLockup frm = new FormClientsLockup(m_RDA, m_ConfigObject, Icon, m_gClientID);
            frm.ShowDialog(this);
        }

        private void chkHasCreditLimit_CheckedChanged(object sender, System.EventArgs e)
        {
            EnableCreditLimitInformation();
        }

        private void butCreditCard_Click(object sender, System.EventArgs e)
        {
            // Viewing card numbers depends on the "ViewCreditCardNumbers" security check, while
            // editing is always allowed. The stored card info is replaced only when the dialog
            // returns OK.
            bool bViewCreditCardNumbersSecurity = m_User.ValidateSecurity("ViewCreditCardNumbers");
            bool bCanEditCreditCardData = true;

            formCreditCardEntry frm = new GeneralUI.formCreditCardEntry(true, false, false,
                bCanEditCreditCardData, bViewCreditCardNumbersSecurity,
                this.m_oAppObject.AppConfig.UseCreditCardNameOnCard,
                this.m_oAppObject.AppConfig.CreditCardScannerEnabled,
                this.m_oAppObject.AppConfig.UseCreditCardAddressInfo);
            frm.CardInfo = this.m_oCreditCardInfo;
            frm.StartPosition = FormStartPosition.CenterParent;
            if (frm.ShowDialog() == DialogResult.OK)
            {
                m_oCreditCardInfo = frm.CardInfo;
            }
        }

        private void btnExtraFields_Click(object sender, System.EventArgs e)
        {
            // The dialog receives m_sExtraFields, the same array SaveClient copies its 25 values
            // from.
            FormClientExtraData frm = new FormClientExtraData(m_ConfigObject, Icon, m_sExtraFields);
            frm.ShowDialog(this);
            frm.Dispose();
        }

        private void formNewClient_Load(object sender, System.EventArgs e)
        {
            if (m_ConfigObject.UseClientPreferences)
            {
                // Default preferences are loaded only if none were loaded before the form
                // appeared. The loaded flag is set afterwards even when client preferences are
                // off.
                if (m_bPreferencesLoaded == false)
                {
                    LoadClientPreferences(new QuotingPreferences(), null);
                }

                UpdateMarginsForPreferences();
                ctlPreferences.SetMarkupType(radioDiscount.Checked ? MarkupTypes.Discount : MarkupTypes.Markup);
                if (m_ConfigObject.DealerSystem)
                {
                    ctlPreferences.SetTaxes(comboTaxCode.SelectedItem == null ? null : (ClientTaxCode)comboTaxCode.SelectedItem);
                }
            }

            m_bPreferencesLoaded = true;
        }

        private void btnAddContact_Click(object sender, EventArgs e)
        {
            // The new contact is listed only when the editor returns OK. The row's Tag holds the
            // contact object, which is how SaveClient collects it. ValidateClientContact runs
            // after the row is added.
            ClientContact newContact = new ClientContact();
            FormEditClientContact frm = new FormEditClientContact();
            frm.Initialize(newContact, true);
            frm.ShowDialog();
            if (frm.DialogResult == DialogResult.OK)
            {
                ListViewItem newItem = new ListViewItem(newContact.Name);
                newItem.SubItems.Add(newContact.Role);
                newItem.SubItems.Add(newContact.SendOrderAckToThisFax.ToString());
                newItem.Tag = newContact;
                listViewContacts.Items.Add(newItem);
                ValidateClientContact(newContact);
            }
        }
    }

}
