/*
 * Builds and fills the dialog used to create a new client or edit an existing one. The constructor
 * reads configuration and user security to decide which tabs, panels and buttons show, fills the
 * fixed-choice combo boxes with their default selections, and loads lists such as brands,
 * warranties, tax codes and sales territories through the data-access object. For an existing
 * client the caller then calls SetAllInfo, which copies a ClientData record into the controls and
 * form fields and tries to take an edit lock, making the form read-only if another user holds it.
 * For a new client the constructor alone prepares the form, with a fresh ID and configured
 * defaults. A few event handlers refresh dependent values when fields lose focus or selections
 * change, and Cancel closes the dialog with a Cancel result.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Reflection;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.User;
using ZALDETIA.IDataAccess;
using System.Linq;
using TormeVex;
using TormeVex.Brands;
using TormeVex.Quotation;
using System.Linq.Expressions;
using System.Security.Permissions;
using System.Windows.Interop;
using System.Windows.Media;
using System.Windows.Threading;
using ZALDETIA.AdministrativeUI.CustomUI;
using ZALDETIA.AdministrativeUI.AdministrativeUIresources;
using Strings = ZALDETIA.AdministrativeUI.AdministrativeUIresources.Strings;
using ZALDETIA.CommonUI;
using Timers = System.Timers;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.AdministrativeUI
{
    public partial class formNewClient : System.Windows.Forms.Form
    {
        /// <summary>
        /// Holds 25 client extra-field values; SetAllInfo copies them from the client record, so
        /// for a new client every slot stays null.
        /// </summary>
        private string[] m_sExtraFields = new string[25];
        private System.Collections.Generic.List<System.Guid> _deletedCompanyIDs = new List<Guid>();
        /// <summary>
        /// Starts true so a new client, which never requests a lock, counts as editable; SetAllInfo
        /// sets it false only when the lock request fails.
        /// </summary>
        private bool _lockObtained = true;
        public formNewClient(bool isNewClient, clsApplicationConfiguration ConfigObject, clsUser User, ARemoteDataAccessSQL RDA, System.Drawing.Icon icon, clsApplicationObject AppObject, AProgrammingPoints oProgrammingPoints)
        {
            // Must run first, because every control used below is created here.
            InitializeComponent();

            //setup the help parameters
            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);
            m_oAppObject = AppObject;
            m_ConfigObject = ConfigObject;
            m_User = User;
            m_RDA = RDA;

            m_oProgrammingPoints = oProgrammingPoints;

            if (icon != null)
            {
                Icon = icon;
            }

            // Cached once here and reused below and in SetAllInfo to gate the release-screens,
            // invoice-report and currency panels.
            m_IsCalnovioEnvironment = RDA.IsCalnovioEnvironment();

            // Each of these security checks removes a whole tab, so any later code that re-adds
            // tabs can override them.
            if (m_User.ValidateSecurity("HideClientGeneralTab"))
            {
                this.tabsClient.TabPages.Remove(tabGeneral);
            }
            if (m_User.ValidateSecurity("HideClientAddressesTab"))
            {
                this.tabsClient.TabPages.Remove(tabAddresses);
            }
            if (m_User.ValidateSecurity("HideClientPricingTab"))
            {
                this.tabsClient.TabPages.Remove(tabPricing);
            }
            if (m_User.ValidateSecurity("HideClientCustomTab"))
            {
                this.tabsClient.TabPages.Remove(tabCustom);
            }
            if (m_User.ValidateSecurity("ClientFormDisallowEditingIntegrationID"))
            {
                this.textIntegrationID.Enabled = false;
            }

            // Wired before SelectedIndex is set further down, so the first selection already runs
            // EnableDisableHoldDuration and the duration box starts in a state that matches the
            // combo.
            comboAutoOrderHold.SelectedIndexChanged += comboAutoOrderHold_SelectedIndexChanged;

            //Parse the XML from the Configurator
            alSecurity = ParseSecurityXML(sConfiguratorNameValueXML, true);

            //Retrieve all CP brands
            m_lBrands = m_RDA.GetCPBrands(true);
            // An empty or null brand list hides the association control instead of showing an
            // empty list; warranties below follow the same rule.
            if (m_lBrands == null || m_lBrands.Count == 0)
            {
                ctlBrandAssociations.Visible = false;
            }

            //Retrieve all warranties
            m_lWarranties = m_RDA.GetAllWarranties();
            if (m_lWarranties == null || m_lWarranties.Count == 0)
            {
                ctlWarrantyAssociation.Visible = false;
            }

            m_IsNewClient = isNewClient;

            //Set up controls for new client
            if (isNewClient)
            {
                // A new client gets its ID now so that controls such as PK vendors can be loaded
                // against it before saving; an edited client keeps Guid.Empty until SetAllInfo
                // assigns the real ID.
                m_gClientID = System.Guid.NewGuid();
                EnableCreditLimitInformation();
                this.radioMarkup.Checked = true;
                //Populate brand association data
                ctlBrandAssociations.Initialize(m_oAppObject, null, m_lBrands, false, true);
                ctlWarrantyAssociation.Initialize(m_oAppObject, null, m_lWarranties);
            }
            else
            {
                m_gClientID = System.Guid.Empty;
            }

            LoadClientTaxCodes();
            LoadSalesTerritories();

            //Setup these controls for New or Editing
            this.comboCreditHold.Items.Clear();
            // Index 0 is No and index 1 is Yes; SetAllInfo relies on this order when it maps
            // CreditHold, PrepayStatus and AutomaticOrderHold to indexes.
            this.comboCreditHold.Items.Add(AdministrativeUIresources.Strings.NoComoboxAnswer);
            this.comboCreditHold.Items.Add(AdministrativeUIresources.Strings.YesComoboxAnswer);
            this.comboCreditHold.SelectedIndex = 0;

            // Set the labels to match based on the configurations
            lblClientType.Text = m_ConfigObject.SystemNameClientSingular + " type:";

            this.comboClientType.Items.Clear();
            // Each enum value is shown as a readable string; SetAllInfo converts the text back
            // with ConvertFromReadableString to find the entry that matches the stored integer.
            foreach (DealerClientType dct in System.Enum.GetValues(typeof(DealerClientType)))
            {
                this.comboClientType.Items.Add(dct.ConvertToReadableString());
            }

            this.comboAutoOrderHold.Items.Clear();
            this.comboAutoOrderHold.Items.Add(AdministrativeUIresources.Strings.NoComoboxAnswer);
            this.comboAutoOrderHold.Items.Add(AdministrativeUIresources.Strings.YesComoboxAnswer);
            this.comboAutoOrderHold.SelectedIndex = 0;

            this.comboPrepay.Items.Clear();
            this.comboPrepay.Items.Add(AdministrativeUIresources.Strings.NoComoboxAnswer);
            this.comboPrepay.Items.Add(AdministrativeUIresources.Strings.YesComoboxAnswer);
            this.comboPrepay.SelectedIndex = 0;

            chkNeedsAttention.Checked = false;
            chkUsedForTesting.Checked = false;
            comboClientType.SelectedIndex = 0;

            // The groupings button stays visible only for a manufacturer user who also has the
            // ManageClientGroupings right.
            if (!AppObject.User.Manufacturer || !AppObject.User.ValidateSecurity("ManageClientGroupings"))
                btnManageGroupings.Visible = false;

            System.Array stats;
            stats = System.Enum.GetValues(typeof(StatusTypes));
            foreach (StatusTypes stat in stats)
            {
                comboStatus.Items.Add(stat);
            }
            comboStatus.SelectedIndex = 0;

            // Enum.GetValues returns a typed array of the enum, so the cast yields the values to
            // add in declaration order.
            foreach (var ack in Enum.GetValues(typeof(OrderAcknowledgementTypes)) as IEnumerable<OrderAcknowledgementTypes>)
            {
                comboOrderAck.Items.Add(ack);
            }
            // Only a new client gets a default acknowledgement here; an edited client's value is
            // selected from the record in SetAllInfo.
            if (isNewClient) comboOrderAck.SelectedIndex = 0;


            var delimitations = Enum.GetValues(typeof(FaxEmailMethods)).OfType<FaxEmailMethods>();
            foreach (var delimitation in delimitations)
            {
                cbbInvoiceMethod.Items.Add(delimitation);
            }
            // New clients default to HTML email; SetAllInfo sets the stored method for existing
            // clients.
            if (isNewClient) cbbInvoiceMethod.SelectedItem = FaxEmailMethods.HTML_Email;

            butReports.Enabled = m_User.Manufacturer;
            // This list is also handed to the relationships control further down, so it must be
            // loaded before that call.
            m_ClientList = RDA.GetClientListForUser(m_User.UserID, m_User.Manufacturer);

            //For handling the validation of taxes in the right order.
            this.textTax1.LostFocus += TaxLostFocus;
            this.textTax2.LostFocus += TaxLostFocus;

            string sClientCaption;
            sClientCaption = m_ConfigObject.SystemNameClientSingular;

            // The caption and name label change only when a singular client name is configured;
            // otherwise the designer text stays.
            if (sClientCaption != null && sClientCaption.Length > 0)
            {
                this.Text = sClientCaption;
                lblClientName.Text = sClientCaption + " name:";
            }

            m_gDefaultShipAddress = System.Guid.Empty;

            this.cmbContractAdjustments.Items.Clear();
            this.cmbContractAdjustments.Items.Add("No");
            this.cmbContractAdjustments.Items.Add("Yes");
            cmbContractAdjustments.SelectedIndex = 0;
            SetContractAdjusmentVisible(m_ConfigObject.ContractAdjustmentsEnabled);

            this.cmbPORequired.Items.Clear();
            this.cmbPORequired.Items.Add("No");
            this.cmbPORequired.Items.Add("Yes");
            cmbPORequired.SelectedIndex = 0;
            // The PO-required option shows when either contract adjustments or client PO
            // validation is enabled.
            SetPORequiredVisible(m_ConfigObject.ContractAdjustmentsEnabled || m_ConfigObject.UseClientPOValidation);

            this.cmbInstallation.Items.Clear();
            // The wording depends on configuration, but index 0 always means off and index 1 on,
            // which SetAllInfo relies on when it sets the index from GetClientInstallation.
            if (AppObject.AppConfig.QuoteLevelInstallationUseYesNo)
            {
                cmbInstallation.Items.Add("No");
                cmbInstallation.Items.Add("Yes");
            }
            else
            {
                cmbInstallation.Items.Add("False");
                cmbInstallation.Items.Add("True");
            }
            cmbInstallation.SelectedIndex = 0;
            SetInstallationVisible(m_ConfigObject.InstallationLinesEnabled);

            this.cmbReleaseScreensOption.SelectedIndex = 0;
            // Release-screen options appear only in the Calnovio environment and only when the
            // configuration enables separate release.
            this.pnlReleaseScreensOption.Visible = m_IsCalnovioEnvironment && m_ConfigObject.ReleaseScreensSeparatelyEnabled;

            if (m_ConfigObject.ServiceOrderEnabled && m_User.ValidateSecurity("EditServiceOrderPrice"))
            {
                this.btnLockup.Visible = true;
            }

            butPriceBooks.Visible = m_ConfigObject.EnablePriceBooks;

            // These state and ZIP labels can be replaced again below when billing replace text is
            // configured, since that block runs later.
            if (m_ConfigObject.SystemNameStateName != "")
            {
                this.lblBillState.Text = "Bill " + m_ConfigObject.SystemNameStateName + ":";
            }
            if (m_ConfigObject.SystemNameZipName != "")
            {
                this.lblBillZip.Text = "Bill " + m_ConfigObject.SystemNameZipName + ":";
            }

            this.textBillCounty.LostFocus += textBillCounty_LostFocus;

            if (m_ConfigObject.DisplayCustomUpcharge)
            {
                pnlCustomUpcharge.Visible = true;
                // Without configured text the label keeps its designer caption.
                if (m_ConfigObject.CustomUpchargeText.Length > 0)
                    lblCustomUpcharge.Text = m_ConfigObject.CustomUpchargeText;
            }

            this.pnlQuoteVerificationRequired.Visible = m_ConfigObject.EnableQuoteVerificationQueue;

            this.pnlClientType.Visible = m_ConfigObject.UseDealerClientType;

            List<string> integrationGroups = RDA.GetIntegrationGroups();
            // The integration group panel shows only when at least one group exists; SetAllInfo
            // selects a group only in that case.
            if (integrationGroups != null && integrationGroups.Count > 0)
            {
                pnlIntegrationGroup.Visible = true;
                cboIntegrationGroup.Items.AddRange(integrationGroups.ToArray());
            }
            else pnlIntegrationGroup.Visible = false;

            if (m_ConfigObject.EnableRetentionAndHeldItems)
            {
                pnlRetention.Visible = true;

                cmbRequiresRetention.Items.Clear();
                cmbRequiresRetention.Items.Add("No");
                cmbRequiresRetention.Items.Add("Yes");
                cmbRequiresRetention.SelectedIndex = 0;

                // Retention defaults to 0 percent and the Delivered method; InstalledOnDate is
                // offered only when the resource schedule module is on.
                txtDefaultRetentionPct.Text = "0";

                cmbDefaultDeliveryMethod.Items.Clear();
                cmbDefaultDeliveryMethod.Items.Add(HeldItemDeliveryMethods.Delivered);
                if (AppObject.AppConfig.ResourceScheduleModule)
                {
                    cmbDefaultDeliveryMethod.Items.Add(HeldItemDeliveryMethods.InstalledOnDate);
                }
                cmbDefaultDeliveryMethod.SelectedIndex = 0;
            }
            else
            {
                pnlRetention.Visible = false;
            }

            // With automated IDs the box is locked and a new ID is requested only while it is
            // empty; for an existing client SetAllInfo later overwrites it with the stored
            // IntegrationID.
            if (ConfigObject.UseAutomatedClientIntegrationID)
            {
                this.textIntegrationID.Enabled = false;
                if (textIntegrationID.Text == "")
                {
                    textIntegrationID.Text = RDA.GetNewClientIntegrationID();
                }
            }


            // The extra-fields button hides when no extra data fields are configured.
            if (ConfigObject.ClientsExtraDataFields.Count <= 0)
            {
                btnExtraFields.Visible = false;
            }

            btnExtraFields.Text = ConfigObject.ClientExtraFieldsButtonLabel;

            if (m_User.ValidateSecurity("MPInvoiceReportsByClient") && m_IsCalnovioEnvironment)
            {
                this.pnlInvoiceReport.Visible = true;
                // For an existing client m_gClientID is still Guid.Empty here, so SetAllInfo loads
                // the report again once the real ID is known.
                this.LoadClientInvoiceReport(m_gClientID);
            }

            if (m_ConfigObject.EnableShipmentCompletionReportSetup)
            {
                this.LoadShippingCompletionReports();
                this.pnlCompletionReport.Visible = true;
            }

            if (m_User.ValidateSecurity("SetCurrencyByClient") && m_IsCalnovioEnvironment && m_ConfigObject.UseMultipleCurrencies)
            {
                this.pnlCurrency.Visible = true;
                this.LoadCurrencies();
            }

            // The preferences tab needs the feature enabled and no hide right; a later block can
            // still bring it back as the only tab.
            if (!m_ConfigObject.UseClientPreferences || m_User.ValidateSecurity("HideClientPreferencesTab"))
            {
                this.tabsClient.TabPages.Remove(this.tabPreferences);
            }

            lblQuoteClientMarkupSC.Text = AppObject.AppConfig.QuoteClientMarkupSetupChargeName + "(%)";
            lblQuoteClientMarkupSC.Visible = AppObject.AppConfig.UseQuoteClientMarkupSetupCharge;
            textQuoteClientMarkupSC.Visible = AppObject.AppConfig.UseQuoteClientMarkupSetupCharge;

            // Dealer systems hide both tax fields and the discounts group.
            if (AppObject.AppConfig.DealerSystem)
            {
                lblTax1.Visible = false;
                textTax1.Visible = false;
                lblTax2.Visible = false;
                textTax2.Visible = false;
                gbxDiscounts.Visible = false;
            }

            m_gSalesRepID = System.Guid.Empty;
            if (!AppObject.AppConfig.ShowDefaultSalesRepForClient)
            {
                lblDefaultSalesRep.Visible = false;
                cboDefaultSalesRep.Visible = false;
            }

            //Initialize the relationship tab so that it knows all available clients
            ctlClientRelationships.Initialize(m_ClientList, User);

            if (!m_ConfigObject.ClientsCanHaveSubAccounts || this.m_User.ValidateSecurity("HideClientRelationshipsTab"))
            {
                this.tabsClient.TabPages.Remove(tabRelationships);
            }

            // The PK vendor tab shows only when vendor clients are used and at least one active PK
            // vendor exists.
            m_bShowPKVendors = ConfigObject.VendorPKUsesVendorClients && m_RDA.ActivePKVendorsExist(true);

            if (m_bShowPKVendors)
            {
                this.ctlPKVendors.Initialize(m_ConfigObject, m_RDA, this.Icon);
                if (isNewClient) this.ctlPKVendors.LoadClientData(m_gClientID);
            }
            else if (this.tabsClient.TabPages.Contains(this.tabPKVendors) || this.m_User.ValidateSecurity("HideClientPKVendorsTab"))
            {
                this.tabsClient.TabPages.Remove(tabPKVendors);
            }

            if (!m_RDA.HasActiveClientGroupings() || this.m_User.ValidateSecurity("HideClientGroupingsTab"))
            {
                this.tabsClient.TabPages.Remove(tabGroupings);
            }

            // Defaults for a new client come from configuration; credit hold is set by matching
            // the combo's Yes or No text.
            if (isNewClient)
            {
                chkAutoInvoice.Checked = m_ConfigObject.DefaultNewClientAutoInvoiceOn;
                chkAutoSendInvoice.Checked = m_ConfigObject.DefaultNewClientAutoSendInvoice;
                if (m_ConfigObject.DefaultNewClientCreditHoldOn)
                {
                    comboCreditHold.Text = AdministrativeUIresources.Strings.YesComoboxAnswer;
                }
                else
                {
                    comboCreditHold.Text = AdministrativeUIresources.Strings.NoComoboxAnswer;
                }
            }

            // When billing replace text is configured, every billing label is rebuilt from
            // resource format strings, overriding the state and ZIP labels set earlier; the
            // address lines pass 1, 2 and 3 as a second argument.
            if (m_ConfigObject.AddressReplaceTextForBilling != null && m_ConfigObject.AddressReplaceTextForBilling.Length > 0)
            {
                var replaceText = m_ConfigObject.AddressReplaceTextForBilling;

                this.lblBillTo.Text = string.Format(Strings.BillToReplaceLabel, replaceText);
                this.lblBillName.Text = string.Format(Strings.BillNameReplaceLabel, replaceText);
                this.lblBillAddr1.Text = string.Format(Strings.BillAddrReplaceLabel, replaceText, "1");
                this.lblBillAddr2.Text = string.Format(Strings.BillAddrReplaceLabel, replaceText, "2");
                this.lblBillAddr3.Text = string.Format(Strings.BillAddrReplaceLabel, replaceText, "3");
                this.lblBillCity.Text = string.Format(Strings.BillCityReplaceLabel, replaceText);
                this.lblBillCounty.Text = string.Format(Strings.BillCountyReplaceLabel, replaceText);
                this.lblBillState.Text = string.Format(Strings.BillStateReplaceLabel, replaceText);
                this.lblBillZip.Text = string.Format(Strings.BillZipReplaceLabel, replaceText);
                this.lblBillCountry.Text = string.Format(Strings.BillCountryReplaceLabel, replaceText);
                this.lblBillPhone.Text = string.Format(Strings.BillPhoneReplaceLabel, replaceText);
                this.lblBillFax.Text = string.Format(Strings.BillFaxReplaceLabel, replaceText);
                this.lblBillEmail.Text = string.Format(Strings.BillEmailReplaceLabel, replaceText);
                this.lblBillMobilePhone.Text = string.Format(Strings.BillMobilePhoneReplaceLabel, replaceText);
            }

            // View-only-preferences users see just the preferences tab; it is re-added even if the
            // hide right removed it above.
            if (m_oAppObject.User.ValidateSecurity("ViewClientPreferencesOnly") && m_ConfigObject.UseClientPreferences)
            {
                this.tabsClient.TabPages.Clear();
                this.tabsClient.TabPages.Add(this.tabPreferences);
            }

            if (m_ConfigObject.UseBrandFilteringByClient)
            {
                // Disable brand associations if a user is able to filter required brands at the client level, as they may not give
                // permission to specific subbrands anymore.
                ctlBrandAssociations.SetBrandChecklistToReadOnly();
            }

            // Custom tab content is loaded last among the controls, and the programming-point hook
            // runs after it so the hook receives a fully prepared form.
            LoadCustomTab();

            AfterInitializeClientInfoParameters oParameters = new AfterInitializeClientInfoParameters();
            oParameters.ClientInfo = this;

            m_oProgrammingPoints.AfterInitializeClientInfo(oParameters);
        }

        /// <summary>
        /// Called after the constructor for an existing client; several steps depend on order,
        /// since the client ID must be set before shipping, discounts and installation are loaded
        /// by ID.
        /// </summary>
        public void SetAllInfo(ParadigmPlus.WebCommon.ClientData Client)
        {
            m_CurrentEditClient = Client;

            if (m_bShowPKVendors)
            {
                this.ctlPKVendors.LoadClientData(Client.ClientID);
            }
            // Address fields are filled first, so the tax-code reload further down runs after the
            // billing address is in place.
            SetAddressInfo(Client);

            LoadCompanies(Client);

            // Replaces the configurator-based security list built in the constructor with this
            // client's own XML.
            alSecurity = ParseSecurityXML(Client.clientSecurityXML, true);

            this.textClientName.Text = Client.ClientName;
            this.textIntegrationID.Text = Client.IntegrationID;
            // Stored integers are cast to the enum so they match the enum values the constructor
            // put in these combos.
            comboStatus.SelectedItem = (StatusTypes)Client.Status;
            comboOrderAck.SelectedItem = (OrderAcknowledgementTypes)Client.OrderAckType;
            this.txtCustomUpcharge.Text = Client.CustomUpcharge.ToString();
            this.txtOrderIntegrationAssembly.Text = Client.OrderIntegrationAssembly;
            this.txtOrderIntegrationCaption.Text = Client.OrderIntegrationCaption;
            this.txtOrderIntegrationClass.Text = Client.OrderIntegrationClass;
            // Load extra fields
            int i;
            // Copies a fixed 25 values, so Client.ExtraFields needs at least 25 entries or the
            // loop throws.
            for (i = 0; i < 25; i++)
            {
                m_sExtraFields[i] = Client.ExtraFields[i];
            }

            // m_oCreditCardInfo must already exist, since only its properties are assigned here.
            m_oCreditCardInfo.CardNumber = Client.CreditCardNumber;
            m_oCreditCardInfo.ExpirationDate = Client.CreditCardExpirationDate;
            m_oCreditCardInfo.CardType = (CreditCardTypes)Client.CreditCardType;
            m_oCreditCardInfo.NameOnCard = Client.CreditCardNameOnCard;
            m_oCreditCardInfo.StreetAddress = Client.CreditCardStreetAddress;
            m_oCreditCardInfo.ZipCode = Client.CreditCardZipCode;

            if (m_ConfigObject.EnableQuoteVerificationQueue)
            {
                // A required verification selects index 0 and any other value index 1.
                if (Client.RequireQuoteVerification)
                {
                    cmbReqQuoteVerification.SelectedIndex = 0;
                }
                else
                {
                    cmbReqQuoteVerification.SelectedIndex = 1;
                }
            }

            LoadClientTaxCodes();
            chkShipToFax.Checked = Client.UseShipToFax;
            cbbInvoiceMethod.SelectedItem = (FaxEmailMethods)Client.InvoiceMethod;
            // A priority of -1 means none, so the box is left as it is.
            if (Client.ProductionPriority != -1)
            {
                this.textProductionPriority.Text = Client.ProductionPriority.ToString();
            }
            this.textCreditLimit.Text = Client.CreditLimit.ToString();
            chkHasCreditLimit.Checked = Client.ClientHasCreditLimit;
            // Called again now that the limit and its checkbox hold the loaded values; the
            // constructor calls it for new clients only.
            EnableCreditLimitInformation();

            if ((bool)Client.CreditHold)
            {
                comboCreditHold.SelectedIndex = 1;
            }
            else
            {
                comboCreditHold.SelectedIndex = 0;
            }
            if (Client.PrepayStatus)
            {
                comboPrepay.SelectedIndex = 1;
            }
            else
            {
                comboPrepay.SelectedIndex = 0;
            }
            chkUseCustomerListPriceCodes.Checked = Client.UseCustomerListPriceCodes;
            chkNeedsAttention.Checked = Client.NeedsAttention;
            chkUsedForTesting.Checked = Client.UsedForTesting;

            foreach (string item in comboClientType.Items)
            {
                if ((int)item.ConvertFromReadableString() == Client.DealerClientType)
                {
                    comboClientType.SelectedItem = item;
                    break;
                }
            }

            // A negative duration leaves the box blank; for example -1 shows nothing and 30 shows
            // "30". Changing the index also fires the handler that enables or disables the
            // duration box.
            if (Client.AutomaticOrderHold == true)
            {
                comboAutoOrderHold.SelectedIndex = 1;
                if (Client.AutomaticOrderHoldDuration < 0)
                {
                    textHoldDuration.Text = string.Empty;
                }
                else
                {
                    textHoldDuration.Text = Client.AutomaticOrderHoldDuration.ToString();
                }
            }
            else
            {
                textHoldDuration.Text = string.Empty;
                comboAutoOrderHold.SelectedIndex = 0;
            }

            m_sExtraData = Client.ExtraData;
            m_sComment = Client.Comment;
            m_sTerms = Client.ClientTerms;
            // -1 marks an unset tax or markup value, which leaves the text box as it is.
            if (Client.Tax1 != (double)-1) this.textTax1.Text = Client.Tax1.ToString();
            if (Client.Tax2 != (double)-1) this.textTax2.Text = Client.Tax2.ToString();

            if (Client.MaxMarkupAmt != (float)-1) textMaxMarkupAmt.Text = Client.MaxMarkupAmt.ToString();
            // Percentages are stored as fractions and shown times 100; for example 0.25 displays
            // as 25.
            if (Client.MaxMarkupPct != (float)-1) textMaxMarkupPct.Text = (Client.MaxMarkupPct * 100).ToString();
            if (Client.MinMarkupAmt != (float)-1) textMinMarkupAmt.Text = Client.MinMarkupAmt.ToString();
            if (Client.MinMarkupPct != (float)-1) textMinMarkupPct.Text = (Client.MinMarkupPct * 100).ToString();

            // A MarkupType of 0 selects markup and any other value selects discount.
            if (Client.MarkupType == 0) this.radioMarkup.Checked = true;
            else this.radioDiscount.Checked = true;

            // Searched in the list reloaded above; with no match the previous selection stays, and
            // EnableDisableTaxes then runs with whatever is selected.
            foreach (ClientTaxCode item in comboTaxCode.Items)
            {
                if (item.ID == Client.ClientTaxCodeID)
                {
                    comboTaxCode.SelectedItem = item;
                    break;
                }
            }
            EnableDisableTaxes();

            foreach (SalesTerritory item in cboSalesTerritory.Items)
            {
                if (item.ID == Client.SalesTerritoryID)
                {
                    cboSalesTerritory.SelectedItem = item;
                    break;
                }
            }
            // Must be set before the loads below, which use m_gClientID or the record's ID to
            // fetch shipping, discounts, installation and invoice reports.
            m_gClientID = Client.ClientID;
            LoadClientShipping(Client.ClientID);
            LoadClientDiscounts(Client.ClientID);
            // Only true changes the combo; the constructor already selected No, so false needs no
            // action. PORequired follows the same rule.
            if (Client.ContractAdjustments == true)
            {
                cmbContractAdjustments.SelectedIndex = 1;
            }

            if (Client.PORequired == true)
            {
                cmbPORequired.SelectedIndex = 1;
            }

            cmbInstallation.SelectedIndex = m_RDA.GetClientInstallation(m_gClientID);

            // so we can map between the numeric db values 0,1,3 and combo indexes 0,1,2
            int i_releaseValue = (int)m_CurrentEditClient.ReleaseScreensOption;
            switch (i_releaseValue)
            {
                case (int)ReleaseScreensOption.DoNotRelease:
                    {
                        this.cmbReleaseScreensOption.SelectedIndex = 0;
                        break;
                    }
                case (int)ReleaseScreensOption.UseSystemDefault:
                    {
                        this.cmbReleaseScreensOption.SelectedIndex = 1;
                        break;
                    }
                case 3: //hard coded since there is no 2 in ReleaseScreensOption enum
                    {
                        this.cmbReleaseScreensOption.SelectedIndex = 2;
                        break;
                    }
                default:
                    {
                        this.cmbReleaseScreensOption.SelectedIndex = 0;
                        break;
                    }
            }

            if (m_User.ValidateSecurity("MPInvoiceReportsByClient") && m_IsCalnovioEnvironment)
            {
                this.LoadClientInvoiceReport(m_gClientID);
            }

            if (m_ConfigObject.UseMultipleCurrencies)
            {
                // Selection by value works only after LoadCurrencies has bound the combo in the
                // constructor.
                cmbCurrency.SelectedValue = m_CurrentEditClient.CurrencyID;
            }

            m_bPreferencesLoaded = true;

            if (m_ConfigObject.UseClientPreferences)
            {
                // Preferences start from a fresh QuotingPreferences object and are overlaid with
                // the stored serialization only when one exists.
                var settings = new TormeVex.Preferences.QuotingPreferences();
                if (!string.IsNullOrEmpty(Client.SerializedQuotingPreferences))
                {
                    settings.LoadSerialization(Client.SerializedQuotingPreferences);
                }
                this.LoadClientPreferences(settings, m_CurrentEditClient);
            }

            textQuoteClientMarkupSC.Text = Client.QuoteClientMarkupSetupCharge.ToString();

            ctlBrandAssociations.Initialize(m_oAppObject, Client.BrandIDs, m_lBrands, Client.AutoAddNewBrands, true);
            ctlWarrantyAssociation.Initialize(m_oAppObject, Client.WarrantyIDs, m_lWarranties);

            if (cboIntegrationGroup.Items.Count > 0)
                cboIntegrationGroup.SelectedItem = Client.IntegrationGroup;

            LoadClientContacts();

            if (m_ConfigObject.EnableRetentionAndHeldItems)
            {
                // Convert.ToInt32 turns false into 0 (No) and true into 1 (Yes).
                cmbRequiresRetention.SelectedIndex = Convert.ToInt32(Client.RequiresRetention);
                // The fraction is rounded to six places and then shown as a percentage; for
                // example 0.125 displays as 12.5.
                txtDefaultRetentionPct.Text = ((float)Math.Round(Client.DefaultRetentionPct, 6) * 100).ToString();

                cmbDefaultDeliveryMethod.SelectedItem = (HeldItemDeliveryMethods)Client.DefaultHeldItemDeliveryMethod;
                nudRetentionBillDate.Value = Client.RetentionBillDateTimespan;
            }

            if (m_oAppObject.AppConfig.ShowDefaultSalesRepForClient)
            {
                LoadDefaultSalesReps();
                //load default sales rep and then look for it in the combobox of active sales reps
                //it wouldn't exist in the combo box if it's been deactivated
                foreach (SalesRep salesRep in this.cboDefaultSalesRep.Items)
                {
                    if (salesRep.SalesRepID == Client.SalesRepID)
                    {
                        this.cboDefaultSalesRep.SelectedItem = salesRep;
                        break;
                    }
                }
            }

            // Each EDI box is written only when the record holds a non-null value, otherwise the
            // designer text stays.
            if (Client.InvoiceEDIAssembly != null)
            {
                this.txtInvoiceEDIAssembly.Text = Client.InvoiceEDIAssembly;
            }
            if (Client.InvoiceEDIClass != null)
            {
                this.txtInvoiceEDIClass.Text = Client.InvoiceEDIClass;
            }
            if (Client.InvoiceEDIPath != null)
            {
                this.txtInvoiceEDIPath.Text = Client.InvoiceEDIPath;
            }
            if (Client.OrderAckEDIAssembly != null)
            {
                this.txtOrderAckEDIAssembly.Text = Client.OrderAckEDIAssembly;
            }
            if (Client.OrderAckEDIClass != null)
            {
                this.txtOrderAckEDIClass.Text = Client.OrderAckEDIClass;
            }
            if (Client.OrderAckEDIDirectory != null)
            {
                this.txtOrderAckEDIPath.Text = Client.OrderAckEDIDirectory;
            }
            chkAutoInvoice.Checked = Client.AutoInvoice;
            chkAutoSendInvoice.Checked = Client.AutoSendInvoice;

            chkAllowTwoStepCompanyDiscounts.Checked = Client.AllowTwoStepCompanyDiscounts;

            // When the check returns false, the control gets the client's TwoStep flag and parent,
            // and the copy-address button shows only when a parent exists; otherwise the tab is
            // removed if present or hidden by right.
            if (!m_RDA.ClientRelationshipExists(Client.ClientID, false, true))
            {
                ctlClientRelationships.TwoStep = Client.TwoStep;
                ctlClientRelationships.ParentID = Client.ParentID;
                btnCopyAddress.Visible = (Client.ParentID != Guid.Empty);
            }
            else if (this.tabsClient.TabPages.Contains(tabRelationships) || this.m_User.ValidateSecurity("HideClientRelationshipsTab"))
            {
                this.tabsClient.TabPages.Remove(tabRelationships);
            }
            if (m_bShowPKVendors)
            {
                this.ctlPKVendors.LoadClientData(m_CurrentEditClient.ClientID);
            }
            // The two-step discount checkbox shows only when the client has a user with two-step
            // security.
            this.chkAllowTwoStepCompanyDiscounts.Visible = m_RDA.ClientHasUserWithTwoStepSecurity(m_CurrentEditClient.ClientID);

            if (m_ConfigObject.EnableShipmentCompletionReportSetup)
            {
                this.LoadShippingCompletionReports();
            }

            // The event is published only when the custom region, its aggregator and at least one
            // subscriber exist, so no event is built otherwise.
            if (m_oCustomRegion != null && m_oCustomRegion.RegionEventAggregator != null
                && m_oCustomRegion.RegionEventAggregator.GetEvent<InitialClientCustomRegionEvent>().HasSubscribers)
            {
                InitialClientCustomRegionEventArgs regionEventArgs = new InitialClientCustomRegionEventArgs {
                    ClientID = Client.ClientID };

                m_oCustomRegion.RegionEventAggregator.GetEvent<InitialClientCustomRegionEvent>().Publish(regionEventArgs);
            }

            // An empty ID keeps the Guid.Empty set in the constructor.
            if (Client.DefaultShipAddressID != Guid.Empty)
            {
                this.m_gDefaultShipAddress = Client.DefaultShipAddressID;
            }

            var activeUserID = string.Empty;
            var lockTimeStamp = DateTime.MinValue;

            // New clients skip the lock request. For an existing client a failed request reports
            // who holds the lock and since when, disables Submit and makes the whole form
            // read-only.
            if (!m_IsNewClient && !m_RDA.GetClientLock(Client.ClientID, m_User.UserID, out activeUserID, out lockTimeStamp))
            {
                _lockObtained = false;
                btn_Submit.Enabled = false;
                MessageBox.Show(string.Format(Strings.ThisClientIsLockedByUserSinceTimeStamp, activeUserID, lockTimeStamp.ToString()));
                MakeFormReadOnly();
            }
        }

        /// <summary>
        /// Returns the new Guid for a new client; for an existing client it is Guid.Empty until
        /// SetAllInfo runs.
        /// </summary>
        public System.Guid ClientID
        {
            get
            {
                return m_gClientID;
            }
        }

	#region "Events"

        private void textMarginFields_Leave(object sender, EventArgs e)
        {
            // Leaving any margin field recalculates the margins shown for preferences.
            UpdateMarginsForPreferences();
        }

        private void textBillCounty_LostFocus(object sender, EventArgs e)
        {
            // Tax codes are reloaded on county change only when codes are limited by county.
            if (m_ConfigObject.LimitTaxCodesByCountyForManagement)
            {
                LoadClientTaxCodes();
            }
        }

        private void comboAutoOrderHold_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Keeps the hold-duration box in step with the Yes or No selection.
            EnableDisableHoldDuration();
        }

        #endregion

	#region Other Methods
        private void btn_Cancel_Click(object sender, System.EventArgs e)
        {
            // A caller using ShowDialog receives Cancel as the result.
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }
	#endregion
    }

}
