/*
 * A tabbed user control collects one contact's shipping, billing, job info, comment, preferences,
 * clients and general data on separate pages and merges them into one ClientsStruct. Callers set
 * FENMEROLocation, then AppObject, DataAccess, User, Quote and ProgrammingPoints, then call Init,
 * and afterwards exchange data through ContactsData. AppObject and the visibility setters remove
 * tab pages, which are found by the enum stored in each page's Tag. Child-control events are
 * raised again as this control's own events, and several handlers copy shipping data into billing
 * or job info. The flags m_bLoading and bBillingSameAsShipping carry state between loads and
 * edits.
 */
namespace ZALDETIA.Contacts
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;
    using System.Collections.Generic;
    using ZALDETIA.LocalDataAccess;
    using TormeVex;
    using ZALDETIA.User;
    using ZALDETIA.ApplicationObject;
    using WeltaRia.ProgrammingPoints;
    using TormeVex.Quotation;
    using TormeVex.NameValue;

    /// <summary>
    /// Owns the child controls and pages built in InitializeComponent, plus preferencesControl1 and
    /// clientsControl1, which are created on demand. The visibility flags decide which children
    /// take part in loading, saving and validation.
    /// </summary>
    public class ContactsControl : UserControl
    {
        #region ContactsControl

        /// <summary>
        /// Setting one of these flags to false removes the matching tab. Setting it to true only
        /// changes the flag and never re-adds a page that was removed. The job info and comment
        /// flags also gate HasJobInfoData and HasCommentData.
        /// </summary>
        bool bJobInfoVisible = true;
        bool bCommentVisible = true;
        bool m_bPreferencesVisible = true;
        bool bBillingVisible = true;
        bool bShippingVisible = true;
        /// <summary>
        /// Mirrors the billing control's same-as-shipping state. It is refreshed after each
        /// ContactsData load and by AddressSameAsShipping. SetShippingQuoteDirty reads it to keep
        /// billing copied from shipping.
        /// </summary>
        bool bBillingSameAsShipping;
        /// <summary>
        /// Bound in the constructor to the job info control's own EnableJobInfo method, so callers
        /// can enable or disable job info without holding a reference to that child.
        /// </summary>
        public Action<bool> EnableJobInfo;

        public ContactsControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // FindContactsControlTab casts every page's Tag to ContactsControlTab, so any page
            // placed in tabControlContacts needs such a tag. The tag lets a page be found by
            // identity after other pages are removed or reordered.
            tabPageShipping.Tag = ContactsControlTab.Shipping;
            tabPageBilling.Tag = ContactsControlTab.Billing;
            tabPageJobInfo.Tag = ContactsControlTab.JobInfo;
            tabPageComment.Tag = ContactsControlTab.Comment;
            tabPagePreferences.Tag = ContactsControlTab.Preferences;
            tabPageClients.Tag = ContactsControlTab.Clients;
            tabPageGeneral.Tag = ContactsControlTab.General;

            this.shippingControl1.QuoteSetDirty += new ShippingControl.OnQuoteSetDirtyHandler(SetShippingQuoteDirty);
            // This subscription is undone in GeneralVisible when General is set visible, and
            // redone when it is set hidden. The handler still runs once per shipping event if
            // GeneralVisible is set to false.
            this.shippingControl1.ContactOkToSave += new ShippingControl.OnContactOkToSave(ContactToSave);
            // General and shipping both report save readiness through the same ContactToSave
            // relay.
            this.generalControl1.ContactOkToSave += new GeneralControl.OnContactOkToSave(ContactToSave);
            // Every dirty notification except shipping's goes straight to SetQuoteDirty.
            // Shipping's handler also marks the PO status as revised and refreshes billing.
            this.billingControl1.QuoteSetDirty += new BillingControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
            this.jobInfoControl1.QuoteSetDirty += new JobInfoControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
            this.commentControl1.QuoteSetDirty += new CommentControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
            this.generalControl1.QuoteSetDirty += new GeneralControl.OnQuoteSetDirtyHandler(SetQuoteDirty);

            // These handlers copy shipping data into billing or job info, or forward field changes
            // and button clicks to this control's own events.
            this.shippingControl1.AddressSameAsShippingBaseonCompany += new ShippingControl.OnAddressSameAsShippingBaseonCompany(this.AddressSameAsShippingBaseOnCompany);
            this.billingControl1.AddressSameAsShipping += new BillingControl.OnAddressSameAsShipping(this.AddressSameAsShipping);
            this.jobInfoControl1.JobInfoSameAsShipping += new JobInfoControl.OnJobInfoSameAsShipping(this.JobInfoSameAsShipping);
            this.shippingControl1.ContactFieldChanged += new ShippingControl.OnContactFieldChanged(this.AContactFieldChanged);
            this.generalControl1.GeneralFieldChange += new GeneralControl.OnGeneralFieldChangedHandler(GeneralFieldChanged);
            this.generalControl1.SetRequiredDataValue += new GeneralControl.OnSetRequiredDataValue(this.SetRequiredDataFieldValue);
            this.shippingControl1.FindContactClicked += new EventHandler(this.OnFindContactClicked);
            this.shippingControl1.EditContactClicked += new EventHandler(this.OnEditContactClicked);
            this.EnableJobInfo = this.jobInfoControl1.EnableJobInfo;
            this.jobInfoControl1.JobInfoAddChange += new JobInfoControl.OnJobInfoAddChange(this.JobInfoAddChange);
            this.jobInfoControl1.JobInfoEdit += new JobInfoControl.OnJobInfoEdit(this.JobInfoEdit);
        }

        #endregion

        #region Public Delegates and Events

        /// <summary>
        /// Events raised again from child controls. Each relay method checks for subscribers first,
        /// so raising an event with none attached does nothing.
        /// </summary>
        public delegate void OnQuoteSetDirtyHandler();
        public event OnQuoteSetDirtyHandler QuoteSetDirty;
        public delegate void OnContactOkToSave(bool bSaveOK);
        public event OnContactOkToSave ContactOkToSave;
        public delegate void OnContactFieldChanged(string FieldName, string NewValue);
        public event OnContactFieldChanged ContactFieldChanged;
        public delegate void OnSetRequiredDataValue(RequiredDataFieldName FieldName, string Value);
        public event OnSetRequiredDataValue SetRequiredDataValue;
        public event EventHandler FindContactClicked;
        public event EventHandler EditContactClicked;

        #endregion

        #region Private Enums

        /// <summary>
        /// Identities stored in each TabPage.Tag. ReorderTabsOnSoldTo matches configuration strings
        /// to five of these names; Preferences and Clients have no string case there.
        /// </summary>
        internal enum ContactsControlTab
        {
            Shipping =  0,
            Billing  =  1,
            JobInfo  =  2,
            Comment  =  3,
            Preferences = 4,
            Clients = 5,
            General = 6
        }

        /// <summary>
        /// Chooses which configuration branch AppObject applies. Set FENMEROLocation before AppObject,
        /// because the setter reads m_eLocation once.
        /// </summary>
        public enum ControlLocation
        {
            PopupForm = 0,
            SoldToTab = 1
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Shipping always receives the owner. Job info is loaded from the owner only when
        /// UseProjectOwnerJobInfo is on and a non-Transfer quote is set, which is exactly the case
        /// in which ContactsData skips job info. With the option on and no quote set, neither path
        /// touches job info. The setter reads m_oAppObject.AppConfig, so AppObject must be set
        /// first.
        /// </summary>
        public ClientsStruct ProjectOwner
        {
            set
            {
                this.shippingControl1.ProjectOwner = value;
                if ( m_oAppObject.AppConfig.UseProjectOwnerJobInfo && (m_oQuote != null) && m_oQuote.QuoteType != QuoteTypes.Transfer)
                {
                   this.jobInfoControl1.LoadData(value);
                }
            }
        }

        /// <summary>
        /// Uses &amp;= rather than &amp;&amp; so that every participating validator runs and adds
        /// its own errors to errorList even after an earlier one fails. Example: shipping fails and
        /// general fails, so both add entries and the result is false. When PreferencesVisible is
        /// true, Init must already have created preferencesControl1.
        /// </summary>
        public bool ValidateSave(QuoteHeaderErrorList errorList)
        {
            bool bOK = shippingControl1.ValidateSave(errorList);
            if (m_bGeneralVisible)
            {
                bOK &= generalControl1.ValidateSave(errorList);
            }
            if (m_bPreferencesVisible)
            {
                bOK &= preferencesControl1.ValidateSave(errorList);
            }
            return bOK;
        }

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public ClientsStruct ContactsData
        {
            // Writes each participating child's fields into oCD and returns that same object. oCD
            // is the object last passed to the setter, or a new one on the first read, so the
            // caller and the earlier setter caller share one instance. Job info is saved only when
            // the project-owner option is off or the quote is a Transfer.
            get
            {
                if (oCD == null)
                {
                    oCD = new ClientsStruct();
                }

                this.shippingControl1.SaveData(ref oCD);
                this.billingControl1.SaveData(ref oCD);

                if ((!m_oAppObject.AppConfig.UseProjectOwnerJobInfo) || (m_oQuote != null && m_oQuote.QuoteType == QuoteTypes.Transfer))
                {
                    this.jobInfoControl1.SaveData(ref oCD);
                }
                this.commentControl1.SaveData(ref oCD);
                // When the Clients page is not in use, client associations come from the user's
                // server clients instead, through AssociateToDefaultClients.
                if (m_bClientsVisible)
                {
                    this.clientsControl1.SaveData(ref oCD);
                }
                else
                {
                    AssociateToDefaultClients(oCD);
                }
                // Preferences and General take part only while their flags are true.
                // m_bGeneralVisible starts false, so general data is ignored until GeneralVisible
                // is set to true.
                if (m_bPreferencesVisible)
                {
                    this.preferencesControl1.SaveData(ref oCD);
                }
                if (m_bGeneralVisible)
                {
                    this.generalControl1.SaveData(ref oCD);
                }
                return oCD;
            }

            // Stores the object by reference and passes it to each participating child, under the
            // same conditions the getter uses.
            set
            {
                oCD = value;
                // m_bLoading is true only for the first load after construction, or after
                // ResetConfigurations or Loading = true. It is cleared at the end of this setter.
                shippingControl1.LoadData(oCD, true, m_bLoading);
                billingControl1.LoadData(oCD);
                if ((!m_oAppObject.AppConfig.UseProjectOwnerJobInfo) || (m_oQuote != null && m_oQuote.QuoteType == QuoteTypes.Transfer))
                {
                    jobInfoControl1.LoadData(oCD);
                }
                commentControl1.LoadData(oCD);
                if (m_bClientsVisible)
                {
                    clientsControl1.LoadData(oCD);
                }
                if (m_bPreferencesVisible)
                {
                    preferencesControl1.LoadData(oCD);
                }
                if (m_bGeneralVisible)
                {
                    // ContactAdded is copied before LoadData so the general control has the
                    // current value while it loads.
                    generalControl1.ContactAdded = ContactAdded;
                    generalControl1.LoadData(oCD);
                }
                
                m_bLoading = false;
                // Read again after billing has loaded, so the same-as-shipping flag matches the
                // loaded data.
                bBillingSameAsShipping = billingControl1.BillingSameAsShipping;
            }
        }

        public bool JobInfoVisible
        {
            set
            {
                bJobInfoVisible = value;
                if (!bJobInfoVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.JobInfo);
                }
            }

            get { return bJobInfoVisible; }
        }

        public bool CommentVisible
        {
            set
            {
                bCommentVisible = value;
                if (!bCommentVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.Comment);
                }
            }

            get { return bCommentVisible; }
        }

        public bool PreferencesVisible
        {
            set
            {
                m_bPreferencesVisible = value;
                if (!m_bPreferencesVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.Preferences);
                }
            }

            get { return m_bPreferencesVisible; }
        }

        public bool BillingVisible
        {
            set
            {
                bBillingVisible = value;
                
                if (!bBillingVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.Billing);
                }
            }

            get { return bBillingVisible; }
        }

        /// <summary>
        /// Unlike the other visibility setters, this one also acts when set to true: it re-enables
        /// job info, although a Shipping page that was removed stays removed. AppObject assigns it
        /// on every call, so job info is enabled or disabled to match.
        /// </summary>
        public bool ShippingVisible
        {
            set
            {
                bShippingVisible = value;
                if (!bShippingVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.Shipping);
                    this.jobInfoControl1.EnableJobInfo(false);
                }
                else
                    this.jobInfoControl1.EnableJobInfo(true);
            }

            get { return bShippingVisible; }
        }

        public bool ClientsVisible
        {
            set
            {
                // The flag also decides, in AppObject, whether clientsControl1 is created, and in
                // ContactsData whether client IDs come from that control.
                m_bClientsVisible = value;
                if (!m_bClientsVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.Clients);
                }
            }
            get { return m_bClientsVisible; }
        }

        /// <summary>
        /// The handler is added when General is hidden and removed when it is shown. At most one
        /// subscription is kept. The -= is a no-op if no subscription exists.
        /// </summary>
        public bool GeneralVisible
        {
            set
            {
                // When true, the General page stays, ContactsData and ValidateSave include
                // generalControl1, and CreateContactCheckVisible routes the checkbox to the
                // general control.
                m_bGeneralVisible = value;
                if (!m_bGeneralVisible)
                {
                    RemoveContactsControlTab(ContactsControlTab.General);
                    this.shippingControl1.ContactOkToSave -= new ShippingControl.OnContactOkToSave(ContactToSave);
                    this.shippingControl1.ContactOkToSave += new ShippingControl.OnContactOkToSave(ContactToSave);
                }
                else
                {
                    this.shippingControl1.ContactOkToSave -= new ShippingControl.OnContactOkToSave(ContactToSave);
                }
            }
            get { return m_bGeneralVisible; }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Creates and attaches the preferences control on the first call only, then initializes it
        /// again on each call. It passes the data access and user from the DataAccess and User
        /// setters, the AppObject config and the current programming points. AppObject must be set
        /// first. Does nothing while PreferencesVisible is false.
        /// </summary>
        public void Init(bool DiscountCodesVisible, bool CustomerListPriceCodesVisible)
        {
            if (m_bPreferencesVisible)
            {
                //Build the preferences control at run time so it is only in memory when it is used.
                if (this.preferencesControl1 == null)
                {
                    this.preferencesControl1 = new PreferencesControl();
                    // Dock Fill sizes the control to its page once it is added, so the location
                    // and size below are replaced by the docked bounds.
                    this.preferencesControl1.Dock = System.Windows.Forms.DockStyle.Fill;
                    this.preferencesControl1.Location = new System.Drawing.Point(0, 24);
                    this.preferencesControl1.Name = "preferencesControl1";
                    this.preferencesControl1.Size = new System.Drawing.Size(424, 434);
                    this.preferencesControl1.TabIndex = 5;
                    this.preferencesControl1.QuoteSetDirty += new PreferencesControl.OnQuoteSetDirtyHandler(SetQuoteDirty);

                    // If the Preferences page was already removed, the control is still created
                    // and initialized but is shown nowhere.
                    System.Windows.Forms.TabPage oPreferencesPage = FindContactsControlTab(ContactsControlTab.Preferences);
                    if (oPreferencesPage != null)
                    {
                        oPreferencesPage.Controls.Add(this.preferencesControl1);
                    }
                }

                // Later ProgrammingPoints assignments do not reach this control, so set them
                // before Init.
                preferencesControl1.Initialize(oDataAccess, oUser, DiscountCodesVisible, CustomerListPriceCodesVisible, this.m_oAppObject.AppConfig, this.m_oAppObject,this.m_oProgrammingPoints);
            }
        }

        #region Helper methods

        void AContactFieldChanged(string FieldName, string NewValue)
        {
            if (this.ContactFieldChanged != null)
            {
                this.ContactFieldChanged(FieldName, NewValue);
            }
        }

        /// <summary>
        /// Runs when billing's same-as-shipping box changes. Checking the box copies the shipping
        /// fields into billing once, and later shipping edits are copied by SetShippingQuoteDirty.
        /// Unchecking it only clears the flag and leaves billing's current values in place.
        /// </summary>
        void AddressSameAsShipping(bool Checked)//Event handler
        {
            bBillingSameAsShipping = Checked;
            if (bBillingSameAsShipping)
            {
                ClientsStruct CustomerInfo = new ClientsStruct();
                this.shippingControl1.SaveDataForBilling(ref CustomerInfo);
                this.billingControl1.LoadDataForShipping(CustomerInfo);
            }
        }

        /// <summary>
        /// Copies shipping into billing without checking bBillingSameAsShipping.
        /// </summary>
        void AddressSameAsShippingBaseOnCompany()
        {
            ClientsStruct CustomerInfo = new ClientsStruct();
            this.shippingControl1.SaveDataForBilling(ref CustomerInfo);
            this.billingControl1.LoadDataForShipping(CustomerInfo);
        }
        /// <summary>
        /// Fills job info from shipping. Two-step users, and setups without a usable custom search,
        /// get a direct copy through LoadDataForShipping. Otherwise the plug-in runs with the
        /// shipping data and with whether job info already has data. If the plug-in reports
        /// failure, the method returns with job info unchanged and makes no fallback copy.
        /// </summary>
        void JobInfoSameAsShipping()
        {
            ClientsStruct CustomerInfo = new ClientsStruct();
            shippingControl1.SaveDataForBilling(ref CustomerInfo);

            bool InstallAtExists = jobInfoControl1.HasData();

            // Holding either of the two permission names makes the user count as two-step.
            bool bTwoStepUser = m_oAppObject.User.ValidateSecurity("TwoStepUser") || m_oAppObject.User.ValidateSecurity("TwoStep");

            CustomContactSearch.CustomContactSearchParameters oCustomSearchParams = new CustomContactSearch.CustomContactSearchParameters();
            oCustomSearchParams.AppObject = m_oAppObject;
            oCustomSearchParams.Quote = this.m_oQuote;
            oCustomSearchParams.CustomerInfo = CustomerInfo;
            oCustomSearchParams.InstallAtExists = InstallAtExists;
            oCustomSearchParams.Request = CustomContactSearch.RequestType.InstallAt;
            // bypass the custom lookup for two step users
            if (!bTwoStepUser && m_bCustomInstallLookup && m_oCustomSearch != null && m_oCustomSearch.RequestServicesAvailable(oCustomSearchParams))
            {
                m_oCustomSearch.DoRequest(oCustomSearchParams);
                if (!oCustomSearchParams.OptionalSuccessFlag)
                    return;
                CustomerInfo = oCustomSearchParams.CustomerInfo;
                jobInfoControl1.LoadData(CustomerInfo);
                return;
            }
            else
                jobInfoControl1.LoadDataForShipping(CustomerInfo);
        }

        /// <summary>
        /// Starts from an empty ClientsStruct with InstallAtExists false. Without a custom search
        /// plug-in that offers the InstallAtAdd request, the method does nothing. On success, job
        /// info is replaced by what the plug-in returns.
        /// </summary>
        void JobInfoAddChange()
        {
            ClientsStruct CustomerInfo = new ClientsStruct();

            CustomContactSearch.CustomContactSearchParameters oCustomSearchParams = new CustomContactSearch.CustomContactSearchParameters();
            oCustomSearchParams.AppObject = m_oAppObject;
            oCustomSearchParams.Quote = this.m_oQuote;
            oCustomSearchParams.CustomerInfo = CustomerInfo;
            oCustomSearchParams.InstallAtExists = false;
            oCustomSearchParams.Request = CustomContactSearch.RequestType.InstallAtAdd;
            if (m_bCustomInstallLookup && m_oCustomSearch != null && m_oCustomSearch.RequestServicesAvailable(oCustomSearchParams))
            {
                m_oCustomSearch.DoRequest(oCustomSearchParams);
                if (!oCustomSearchParams.OptionalSuccessFlag)
                    return;
                CustomerInfo = oCustomSearchParams.CustomerInfo;
                jobInfoControl1.LoadData(CustomerInfo);
            }
        }

        /// <summary>
        /// Same flow as JobInfoAddChange, using the InstallAtEdit request. CustomerInfo starts
        /// empty here too, so the plug-in does not receive the current job info fields through it.
        /// </summary>
        void JobInfoEdit()
        {
            ClientsStruct CustomerInfo = new ClientsStruct();

            CustomContactSearch.CustomContactSearchParameters oCustomSearchParams = new CustomContactSearch.CustomContactSearchParameters();
            oCustomSearchParams.AppObject = m_oAppObject;
            oCustomSearchParams.Quote = this.m_oQuote;
            oCustomSearchParams.CustomerInfo = CustomerInfo;
            oCustomSearchParams.InstallAtExists = false;
            oCustomSearchParams.Request = CustomContactSearch.RequestType.InstallAtEdit;
            if (m_bCustomInstallLookup && m_oCustomSearch != null && m_oCustomSearch.RequestServicesAvailable(oCustomSearchParams))
            {
                m_oCustomSearch.DoRequest(oCustomSearchParams);
                if (!oCustomSearchParams.OptionalSuccessFlag)
                    return;
                CustomerInfo = oCustomSearchParams.CustomerInfo;
                jobInfoControl1.LoadData(CustomerInfo);
            }
        }

        /// <summary>
        /// Applies only to non-manufacturer users when server contacts are enabled in config and by
        /// the UseServerContacts permission. In that case ClientIDs is cleared and refilled with
        /// the ID of each client returned for the user; otherwise ClientIDs stays as loaded.
        /// Example: a user with two server clients ends up with exactly those two IDs, replacing
        /// any earlier ones.
        /// </summary>
        void AssociateToDefaultClients(ClientsStruct oCD)
        {
            if (!m_oAppObject.User.Manufacturer && m_oAppObject.AppConfig.UseServerContacts && m_oAppObject.User.ValidateSecurity("UseServerContacts"))
            {
                oCD.ClientIDs.Clear();
                ArrayList oClientList = m_oAppObject.DataAccess.GetClientsForUser(m_oAppObject.User.UserID, m_oAppObject.User.Manufacturer, false);
                foreach (NameGUID ng in oClientList)
                {
                    oCD.ClientIDs.Add(ng.ID);
                }
            }
        }

        /// <summary>
        /// Has no effect when the page is already gone, so hiding a tab twice does nothing more.
        /// </summary>
        private void RemoveContactsControlTab( ContactsControlTab TabTypeToRemove)
        {
            System.Windows.Forms.TabPage oTabPage = FindContactsControlTab(TabTypeToRemove);
            if (oTabPage != null)
            {
                this.tabControlContacts.TabPages.Remove(oTabPage);
            }
        }

        /// <summary>
        /// Searches only the pages currently in the control, so a page that was removed is not
        /// found and the result is null.
        /// </summary>
        private System.Windows.Forms.TabPage FindContactsControlTab(ContactsControlTab TabTypeToFind)
        {
            System.Windows.Forms.TabPage oTabPageFound = null;
            foreach (System.Windows.Forms.TabPage oTabPage in this.tabControlContacts.TabPages)
            {
                if ( (ContactsControlTab)oTabPage.Tag == TabTypeToFind)
                {
                    oTabPageFound = oTabPage;
                    break;
                }
            }
            return oTabPageFound;
        }

        #endregion

        #region Event Handlers

        void SetQuoteDirty()
        {
            if(this.QuoteSetDirty != null )
                this.QuoteSetDirty();
        }

        /// <summary>
        /// The PO status is marked revised only when QuoteSetDirty has listeners. The billing copy
        /// runs either way while same-as-shipping is on. SetQuoteRevised reads m_oQuote, so Quote
        /// must be set before shipping edits raise this event with listeners attached.
        /// </summary>
        void SetShippingQuoteDirty()
        {
            if (this.QuoteSetDirty != null)
            {
                this.QuoteSetDirty();
                SetQuoteRevised();
            }
            if (bBillingSameAsShipping)
            {
                ClientsStruct CustomerInfo = new ClientsStruct();
                this.shippingControl1.SaveDataForBilling(ref CustomerInfo);
                this.billingControl1.LoadDataForShipping(CustomerInfo);
            }
        }

        /// <summary>
        /// Changes only quotes whose status is Unknown and whose POStatusCode is nonzero.
        /// POStatusCode is replaced by the ID of the code found in the PO header status list; if no
        /// such code is found, the value stays.
        /// </summary>
        void SetQuoteRevised()
        {
            //Tell the quote that we need to update the PO line items
            if (m_oQuote.Status == QuoteStatus.Unknown && m_oQuote.POStatusCode != 0)
            {
                POLineItemStatusCode oPOLineItemStatusCode = m_oAppObject.DataAccess.GetPOHeaderStatusCodes().FindStatusCode("RV"); //means revised
                if (oPOLineItemStatusCode != null)
                {
                    m_oQuote.POStatusCode = oPOLineItemStatusCode.ID;
                }
            }

        }

        void ContactToSave(bool bOKToSave)
        {
            //Event handler
            if (this.ContactOkToSave != null)
            {
                this.ContactOkToSave(bOKToSave);
            }
        }

        #endregion

        /// <summary>
        /// Checks shipping, and also preferences whenever preferencesControl1 has been created,
        /// regardless of PreferencesVisible. The general control is not checked here, unlike in
        /// ValidateSave. Both checks run even after the first one fails.
        /// </summary>
        public bool DataIsOK()
        {
            bool dataOk = true;

            if (!this.shippingControl1.DataIsOK())
            {
                dataOk = false;
            }

            if(this.preferencesControl1 != null )
            {
                if (!this.preferencesControl1.DataIsOK())
                {
                    dataOk = false;
                }
            }

            return dataOk;
        }

        /// <summary>
        /// Set-only. It applies naming, data sources, location-specific tab visibility and the
        /// plug-in. Run it after FENMEROLocation, and call it only once: tabs removed here are never
        /// restored, and the plug-in assembly is loaded again on each call.
        /// </summary>
        public ApplicationObject.clsApplicationObject AppObject
        {
            set
            {
                m_oAppObject = value;

                // The Shipping page is renamed, and billing, shipping and job info are told the
                // custom name, only when the configured name differs from the literal default.
                if (m_oAppObject.AppConfig.SystemNameShipping != "Shipping")
                {
                    System.Windows.Forms.TabPage oShippingPage = FindContactsControlTab(ContactsControlTab.Shipping);
                    if (oShippingPage != null)
                    {
                        oShippingPage.Text = m_oAppObject.AppConfig.SystemNameShipping;
                    }
                    this.billingControl1.ShippingName = m_oAppObject.AppConfig.SystemNameShipping;
                    this.shippingControl1.ShippingName = m_oAppObject.AppConfig.SystemNameShipping;
                    this.jobInfoControl1.ShippingName = m_oAppObject.AppConfig.SystemNameShipping;
                }

                this.shippingControl1.IntegrationIDName = m_oAppObject.AppConfig.SystemNameContactIntegrationID;
                this.shippingControl1.PostalCodeValidation = m_oAppObject.AppConfig.EnablePostalCodeValidation;

                // A null user or a non-manufacturer user reads contacts from the local source;
                // manufacturers use the remote SQL source. Billing follows the same rule below.
                if (m_oAppObject.User == null || !m_oAppObject.User.Manufacturer)
                    this.shippingControl1.DataAccess = m_oAppObject.LocalDataAccess;
                else
                    this.shippingControl1.DataAccess = m_oAppObject.RemoteDataAccessSQL;

                this.shippingControl1.ApplicationName = m_oAppObject.AppConfig.ApplicationName;

                this.billingControl1.PostalCodeValidation = m_oAppObject.AppConfig.EnablePostalCodeValidation;

                if (m_oAppObject.User == null || !m_oAppObject.User.Manufacturer)
                    this.billingControl1.DataAccess = m_oAppObject.LocalDataAccess;
                else
                    this.billingControl1.DataAccess = m_oAppObject.RemoteDataAccessSQL;

                this.billingControl1.ApplicationName = m_oAppObject.AppConfig.ApplicationName;
                
                this.jobInfoControl1.AppObject = m_oAppObject;
                
                this.billingControl1.AppObject = m_oAppObject;
                this.shippingControl1.AppObject = m_oAppObject;
                this.generalControl1.AppObject = m_oAppObject;

                this.shippingControl1.ContactName = m_oAppObject.AppConfig.SystemNameContactSingular;

                if (this.m_eLocation == ControlLocation.SoldToTab)
                {
                    // Reordering runs before the removals below; removal still works afterwards
                    // because pages are found by their Tag rather than by index.
                    ReorderTabsOnSoldTo();

                    // Job info stays visible if the config shows it or the user holds the override
                    // permission.
                    if (!m_oAppObject.AppConfig.ShowJobInfoTab && !m_oAppObject.User.ValidateSecurity("ShowJobInfoEvenIfHiddenByConfig"))
                        JobInfoVisible = false;

                    if (!m_oAppObject.AppConfig.ShowSoldToCommentsTab)
                        CommentVisible = false;

                    ClientsVisible = false;

                    if (m_oAppObject.AppConfig.UseProjectOwnerShippingInfo)
                        shippingControl1.ContactName = m_oAppObject.AppConfig.SystemNameProjectOwnerSingular;

                    shippingControl1.ShowName = m_oAppObject.AppConfig.SoldToTabShowName;
                    billingControl1.ShowName = m_oAppObject.AppConfig.SoldToTabShowName;

                    shippingControl1.ShowPhone = m_oAppObject.AppConfig.SoldToTabShowPhone;
                    billingControl1.ShowPhone = m_oAppObject.AppConfig.SoldToTabShowPhone;

                    shippingControl1.ShowFax = m_oAppObject.AppConfig.SoldToTabShowFax;
                    billingControl1.ShowFax = m_oAppObject.AppConfig.SoldToTabShowFax;

                    shippingControl1.ShowCustomerInfo = m_oAppObject.AppConfig.SoldToTabShowContactInfo;
                    billingControl1.ShowCustomerInfo = m_oAppObject.AppConfig.SoldToTabShowContactInfo;

                    shippingControl1.ShowIntegrationID = m_oAppObject.AppConfig.SoldToTabShowIntegrationID;

                    shippingControl1.PullFromContact = m_oAppObject.AppConfig.PullContactShippingAddressByDefault;

                    // Guards ReOrderControls so that a second AppObject assignment does not
                    // rearrange the child layouts again.
                    if (!m_bControlsReordered)
                    {
                        shippingControl1.ReOrderControls();
                        billingControl1.ReOrderControls();
                        m_bControlsReordered = true;
                    }

                    if (m_oAppObject.AppConfig.DisableContactBillingEdit)
                        billingControl1.AllowContactEdit = false;
                }
                else if (this.m_eLocation == ControlLocation.PopupForm)
                {
                    this.shippingControl1.AllowContactEdit = m_oAppObject.AppConfig.AllowContactEdit;
                    this.billingControl1.AllowContactEdit = m_oAppObject.AppConfig.AllowContactEdit;

                    // The Clients page is kept only when server contacts are enabled and the user
                    // holds both permissions; otherwise it is removed.
                    this.ClientsVisible = m_oAppObject.AppConfig.UseServerContacts && m_oAppObject.User.ValidateSecurity("UseServerContacts") && m_oAppObject.User.ValidateSecurity("ShowClientsForContacts");

                    if (m_oAppObject.AppConfig.DisableIntegrationIDOffline)
                        shippingControl1.ShowIntegrationID = ControlStateEnum.VisibleDisabled;

                    if (!String.IsNullOrEmpty(m_oAppObject.AppConfig.ContactsShippingTabName))
                    {
                        System.Windows.Forms.TabPage oShippingPage = FindContactsControlTab(ContactsControlTab.Shipping);
                        if (oShippingPage != null)
                        {
                            oShippingPage.Text = m_oAppObject.AppConfig.ContactsShippingTabName;
                        }
                    }
                    if (!String.IsNullOrEmpty(m_oAppObject.AppConfig.ContactsBillingTabName))
                    {
                        System.Windows.Forms.TabPage oBillingPage = FindContactsControlTab(ContactsControlTab.Billing);
                        if (oBillingPage != null)
                        {
                            oBillingPage.Text = m_oAppObject.AppConfig.ContactsBillingTabName;
                        }
                    }
                }

                // The clients control is built on demand and receives the programming points known
                // at this moment. The ProgrammingPoints setter updates it later if they change.
                if (m_bClientsVisible)
                {
                    if (clientsControl1 == null)
                    {
                        this.clientsControl1 = new ClientsControl();
                        this.clientsControl1.Dock = System.Windows.Forms.DockStyle.Fill;
                        this.clientsControl1.Location = new System.Drawing.Point(0, 24);
                        this.clientsControl1.Name = "clientsControl1";
                        this.clientsControl1.Size = new System.Drawing.Size(424, 434);
                        this.clientsControl1.TabIndex = 6;

                        this.clientsControl1.ProgrammingPoints = m_oProgrammingPoints;
                        this.clientsControl1.AppObject = m_oAppObject;

                        this.FindContactsControlTab(ContactsControlTab.Clients).Controls.Add(this.clientsControl1);
                    }
                }

                // Billing is shown unless the config hides it, or the user holds HideSoldToBilling
                // while on the SoldTo tab. Example: config off, permission held, PopupForm gives
                // visible; the same with SoldToTab gives hidden.
                this.BillingVisible = !m_oAppObject.AppConfig.HideSoldToBillingTab && !(m_oAppObject.User.ValidateSecurity("HideSoldToBilling")  && FENMEROLocation == ControlLocation.SoldToTab);
                this.shippingControl1.LotName = m_oAppObject.AppConfig.ShippingLotName;  
                // Shipping is hidden only when the HideSoldToShipping permission is held and the
                // location is SoldToTab.
                this.ShippingVisible = !m_oAppObject.User.ValidateSecurity("HideSoldToShipping") || FENMEROLocation != ControlLocation.SoldToTab;  

                if (!String.IsNullOrEmpty(m_oAppObject.AppConfig.JobInfoTabName))
                {
                    System.Windows.Forms.TabPage oJobInfoPage = FindContactsControlTab(ContactsControlTab.JobInfo);
                    if (oJobInfoPage != null)
                    {
                        oJobInfoPage.Text = m_oAppObject.AppConfig.JobInfoTabName;
                    }
                }
                
                // Custom install-at lookup needs the config switch plus non-empty assembly and
                // class names. When it stays false, m_oCustomSearch is not assigned here.
                m_bCustomInstallLookup = m_oAppObject.AppConfig.CustomInstallAt && m_oAppObject.AppConfig.CustomerSearchAssembly.Length > 0 && m_oAppObject.AppConfig.CustomerSearchClass.Length > 0;
                if (m_bCustomInstallLookup)
                {
                    // Assembly.Load resolves by assembly name and throws if the assembly is not
                    // found. CreateInstance ignores case in the class name and returns null when
                    // no such type exists, which raises the exception below. A type that does not
                    // implement ICustomContactSearch fails the cast with InvalidCastException.
                    System.Reflection.Assembly oReflectionAssembly = System.Reflection.Assembly.Load(m_oAppObject.AppConfig.CustomerSearchAssembly);
                    if (oReflectionAssembly != null)
                    {
                        m_oCustomSearch = (CustomContactSearch.ICustomContactSearch)oReflectionAssembly.CreateInstance(m_oAppObject.AppConfig.CustomerSearchClass, true);
                        if (m_oCustomSearch == null)
                            throw new ApplicationException("Could not create custom " + m_oAppObject.AppConfig.SystemNameContactSingular + " search " + m_oAppObject.AppConfig.CustomerSearchAssembly + "." + m_oAppObject.AppConfig.CustomerSearchClass);
                    }
                }
            }
        }

        /// <summary>
        /// Runs only when a non-empty tab order is configured. Captures the five orderable pages
        /// (null for any already removed), clears all pages, adds them in the configured order,
        /// then appends the rest. Unknown names are skipped. A name listed twice throws
        /// KeyNotFoundException, because its entry was removed on first use. Preferences and
        /// Clients are not captured, so they leave the control. Example: order [Billing, Shipping]
        /// gives Billing, Shipping, then the other captured pages.
        /// </summary>
        void ReorderTabsOnSoldTo()
        {
            if (this.m_oAppObject != null && m_oAppObject.AppConfig.SoldToAddressesTabOrder.Count > 0)
            {
                Dictionary<ContactsControlTab, System.Windows.Forms.TabPage> NamedControlLookup = new Dictionary<ContactsControlTab, TabPage>();
                NamedControlLookup.Add(ContactsControlTab.General, this.FindContactsControlTab(ContactsControlTab.General));
                NamedControlLookup.Add(ContactsControlTab.Shipping, this.FindContactsControlTab(ContactsControlTab.Shipping));
                NamedControlLookup.Add(ContactsControlTab.Billing, this.FindContactsControlTab(ContactsControlTab.Billing));
                NamedControlLookup.Add(ContactsControlTab.JobInfo, this.FindContactsControlTab(ContactsControlTab.JobInfo));
                NamedControlLookup.Add(ContactsControlTab.Comment, this.FindContactsControlTab(ContactsControlTab.Comment));

                tabControlContacts.TabPages.Clear();

                foreach (string NamedControl in m_oAppObject.AppConfig.SoldToAddressesTabOrder)
                {
                    System.Windows.Forms.TabPage TabPageToAdd = null;
                    switch (NamedControl)
                    {
                        case "General":
                            TabPageToAdd = NamedControlLookup[ContactsControlTab.General];
                            NamedControlLookup.Remove(ContactsControlTab.General);
                            break;
                        case "Shipping":
                            TabPageToAdd = NamedControlLookup[ContactsControlTab.Shipping];
                            NamedControlLookup.Remove(ContactsControlTab.Shipping);
                            break;
                        case "Billing":
                            TabPageToAdd = NamedControlLookup[ContactsControlTab.Billing];
                            NamedControlLookup.Remove(ContactsControlTab.Billing);
                            break;
                        case "JobInfo":
                            TabPageToAdd = NamedControlLookup[ContactsControlTab.JobInfo];
                            NamedControlLookup.Remove(ContactsControlTab.JobInfo);
                            break;
                        case "Comment":
                            TabPageToAdd = NamedControlLookup[ContactsControlTab.Comment];
                            NamedControlLookup.Remove(ContactsControlTab.Comment);
                            break;
                    }
                    if (TabPageToAdd != null)
                        tabControlContacts.TabPages.Add(TabPageToAdd);
                }
                foreach (TabPage oPageToReadd in NamedControlLookup.Values)
                {
                    if (oPageToReadd != null)
                        tabControlContacts.TabPages.Add(oPageToReadd);
                }
            }
        }

        /// <summary>
        /// Also pushes the location to shipping and billing, which keep their own copies.
        /// </summary>
        public ControlLocation FENMEROLocation
        {
            set
            {
                m_eLocation = value;
                this.shippingControl1.FENMEROLocation = value;
                this.billingControl1.FENMEROLocation = value;
            }
            get
            {
                return m_eLocation;
            }
        }
        /// <summary>
        /// Prepares for loading another contact. It restores shipping's PullFromContact default
        /// when AppObject is set, and raises m_bLoading so the next ContactsData assignment is
        /// treated as a first load.
        /// </summary>
        public void ResetConfigurations()
        {
            if (m_oAppObject != null)
            {
                this.shippingControl1.PullFromContact = m_oAppObject.AppConfig.PullContactShippingAddressByDefault;
            }
            m_bLoading = true;
        }

        /// <summary>
        /// Sets the loading flag directly, without the config reset that ResetConfigurations also
        /// does.
        /// </summary>
        public bool Loading
        {
            set { m_bLoading = value; }
        }

        public bool ContactCopyCheckVisible
        {
            set { this.shippingControl1.ContactCopyCheckVisible = value; }
        }

        /// <summary>
        /// Returns false whenever job info is hidden, even if its control holds data.
        /// </summary>
        public bool HasJobInfoData()
        {
            if (bJobInfoVisible && this.jobInfoControl1.HasData())
            {
                return true;
            }
            else
                return false;
        }

        /// <summary>
        /// Returns false whenever the comment tab is hidden, even if its control holds data.
        /// </summary>
        public bool HasCommentData()
        {
            if (bCommentVisible && this.commentControl1.HasData())
            {
                return true;
            }
            else
                return false;
        }


        /// <summary>
        /// Expose the children directly so callers can configure them beyond what this control
        /// forwards.
        /// </summary>
        public ShippingControl ShippingControl { get { return shippingControl1; } }
        public GeneralControl GeneralControl { get { return generalControl1; } }
        public JobInfoControl JobInfoControl { get { return jobInfoControl1; } }
        public BillingControl BillingControl { get { return billingControl1; } }
        /// <summary>
        /// Copied into generalControl1 during a ContactsData assignment while General is visible.
        /// Changes made after that are not pushed until the next load.
        /// </summary>
        public bool ContactAdded { get; set; }
        /// <summary>
        /// With General visible, the create-contact checkbox is shown only on the general control
        /// and forced hidden on shipping; otherwise shipping gets the value.
        /// </summary>
        public bool CreateContactCheckVisible
        {
            set
            {
                if(m_bGeneralVisible && generalControl1 != null)
                {
                    generalControl1.CreateContactCheckVisible = value;
                    shippingControl1.CreateContactCheckVisible = false;
                }
                else
                {
                    shippingControl1.CreateContactCheckVisible = value;
                } 
             }
        }
        public bool UseContactDataEnable { set { this.shippingControl1.UseContactDataEnable = value; } }

        public bool UseContactDataChecked { set { this.shippingControl1.UseContactDataChecked = value; } }

        /// <summary>
        /// Always reads shipping's checkbox, even when CreateContactCheckVisible placed the visible
        /// checkbox on General.
        /// </summary>
        public bool CreateContactChecked { get { return this.shippingControl1.CreateContactChecked; } }
  
        public bool NewQuoteWorkflowMode
        {
            get
            {
                return shippingControl1.NewQuoteWorkflowMode;
            }
            set
            {
                shippingControl1.NewQuoteWorkflowMode = value;
            }
        }

        /// <summary>
        /// Mirrors a general field edit into shipping and billing, passing the old value as well.
        /// </summary>
        void GeneralFieldChanged(clsContacts.GeneralFieldName FieldName, string Value, string OldValue)
        {
            shippingControl1.SetTextFromGeneral(FieldName, Value, OldValue);
            this.billingControl1.SetTextFromGeneral(FieldName, Value, OldValue);
        }

        void SetRequiredDataFieldValue(RequiredDataFieldName FieldName, string Value)
        {
            if (this.SetRequiredDataValue != null)
            {
                this.SetRequiredDataValue(FieldName, Value);
            }
        }

        /// <summary>
        /// Forwards the shipping control's sender unchanged, so subscribers see the child as the
        /// sender, not this control.
        /// </summary>
        void OnFindContactClicked(object sender, EventArgs e)
        {
            if (FindContactClicked != null)
            {
                FindContactClicked(sender, e);
            }
        }

        void OnEditContactClicked(object sender, EventArgs e)
        {
            if (EditContactClicked != null)
            {
                EditContactClicked(sender, e);
            }
        }

        bool m_bReadOnly = false;

        /// <summary>
        /// Sets Enabled on each child that exists at the moment of assignment. Preferences or
        /// clients controls created afterwards keep their own Enabled state until ReadOnly is set
        /// again.
        /// </summary>
        public bool ReadOnly
        {
            set
            {
                m_bReadOnly = value;
                if (shippingControl1 != null)
                    shippingControl1.Enabled = !m_bReadOnly;
                if (billingControl1 != null)
                    billingControl1.Enabled = !m_bReadOnly;
                if (jobInfoControl1 != null)
                    jobInfoControl1.Enabled = !m_bReadOnly;
                if (commentControl1 != null)
                    commentControl1.Enabled = !m_bReadOnly;
                if (preferencesControl1 != null)
                    preferencesControl1.Enabled = !m_bReadOnly;
                if (clientsControl1 != null)
                    clientsControl1.Enabled = !m_bReadOnly;
                if (generalControl1 != null)
                    generalControl1.Enabled = !m_bReadOnly;
            }
            get { return m_bReadOnly; }
        }

        #endregion

        #region Dispose

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Each -= builds a fresh delegate. Removal still matches the subscription made in the
            // constructor, because delegates with the same target and method compare equal.
            if (disposing && components != null)
            {
                this.shippingControl1.QuoteSetDirty -= new ShippingControl.OnQuoteSetDirtyHandler(SetShippingQuoteDirty);
                this.shippingControl1.ContactOkToSave -= new ShippingControl.OnContactOkToSave(ContactToSave);
                this.generalControl1.ContactOkToSave -= new GeneralControl.OnContactOkToSave(ContactToSave);
                this.billingControl1.QuoteSetDirty -= new BillingControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
                this.jobInfoControl1.QuoteSetDirty -= new JobInfoControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
                this.commentControl1.QuoteSetDirty -= new CommentControl.OnQuoteSetDirtyHandler(SetQuoteDirty);
                this.generalControl1.QuoteSetDirty -= new GeneralControl.OnQuoteSetDirtyHandler(SetQuoteDirty);

                this.shippingControl1.AddressSameAsShippingBaseonCompany -= new ShippingControl.OnAddressSameAsShippingBaseonCompany(this.AddressSameAsShippingBaseOnCompany);
                this.billingControl1.AddressSameAsShipping -= new BillingControl.OnAddressSameAsShipping(this.AddressSameAsShipping);
                this.jobInfoControl1.JobInfoSameAsShipping -= new JobInfoControl.OnJobInfoSameAsShipping(this.JobInfoSameAsShipping);
                this.shippingControl1.ContactFieldChanged -= new ShippingControl.OnContactFieldChanged(this.AContactFieldChanged);
                this.generalControl1.GeneralFieldChange -= new GeneralControl.OnGeneralFieldChangedHandler(GeneralFieldChanged);
                this.generalControl1.SetRequiredDataValue -= new GeneralControl.OnSetRequiredDataValue(this.SetRequiredDataFieldValue);

                this.shippingControl1.EditContactClicked -= new EventHandler(this.OnEditContactClicked);

                components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion


        #region Private Members

        /// <summary>
        /// Shared ClientsStruct. The ContactsData setter replaces it, and the getter writes into it
        /// in place.
        /// </summary>
        ClientsStruct oCD;
        /// <summary>
        /// Set through DataAccess and User and read only by Init for preferences, separately from
        /// the sources AppObject hands to the other children.
        /// </summary>
        clsDataAccess oDataAccess;
        clsUser oUser;

        private bool m_bClientsVisible = false;
        private bool m_bGeneralVisible = false;
        PreferencesControl preferencesControl1;
        private ApplicationObject.clsApplicationObject m_oAppObject = null;
        /// <summary>
        /// True until the first ContactsData assignment; its value is passed to shipping's
        /// LoadData.
        /// </summary>
        private bool m_bLoading = true;

        /// <summary>
        /// One-time guard so the child layouts are reordered at most once per instance.
        /// </summary>
        private bool m_bControlsReordered = false;
        private clsQuotation m_oQuote = null;
        /// <summary>
        /// Defaults to PopupForm, matching the value InitializeComponent gives shipping.
        /// </summary>
        private ControlLocation m_eLocation = ControlLocation.PopupForm;
        private AProgrammingPoints m_oProgrammingPoints = null;

        #endregion

        /// <summary>
        /// Computed in the AppObject setter and read by the job info search handlers before they
        /// use m_oCustomSearch.
        /// </summary>
        private bool m_bCustomInstallLookup = false;

        private System.ComponentModel.IContainer components = null;

        #region Designer Components

        private System.Windows.Forms.TabControl tabControlContacts;
        private System.Windows.Forms.TabPage tabPageShipping;
        private System.Windows.Forms.TabPage tabPageBilling;
        private System.Windows.Forms.TabPage tabPageJobInfo;
        private System.Windows.Forms.TabPage tabPageComment;
        private System.Windows.Forms.TabPage tabPagePreferences;
        private System.Windows.Forms.TabPage tabPageClients;
        private ShippingControl shippingControl1;
        private BillingControl billingControl1;
        private JobInfoControl jobInfoControl1;
        private CommentControl commentControl1;
    
        private ClientsControl clientsControl1;
        private System.Windows.Forms.TabPage tabPageGeneral;
        private GeneralControl generalControl1;
        /// <summary>
        /// Plug-in instance created from the configured assembly. When it is null, the job info
        /// handlers skip the custom search.
        /// </summary>
        private CustomContactSearch.ICustomContactSearch m_oCustomSearch;

        /// <summary>
        /// Builds the pages in the order General, Shipping, Billing, JobInfo, Comment, Preferences,
        /// Clients. The Preferences and Clients pages start empty and are filled by Init and
        /// AppObject.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ContactsControl));
            this.tabControlContacts = new System.Windows.Forms.TabControl();
            this.tabPageGeneral = new System.Windows.Forms.TabPage();
            this.generalControl1 = new ZALDETIA.Contacts.GeneralControl();
            this.tabPageShipping = new System.Windows.Forms.TabPage();
            this.shippingControl1 = new ZALDETIA.Contacts.ShippingControl();
            this.tabPageBilling = new System.Windows.Forms.TabPage();
            this.billingControl1 = new ZALDETIA.Contacts.BillingControl();
            this.tabPageJobInfo = new System.Windows.Forms.TabPage();
            this.jobInfoControl1 = new ZALDETIA.Contacts.JobInfoControl();
            this.tabPageComment = new System.Windows.Forms.TabPage();
            this.commentControl1 = new ZALDETIA.Contacts.CommentControl();
            this.tabPagePreferences = new System.Windows.Forms.TabPage();
            this.tabPageClients = new System.Windows.Forms.TabPage();
            this.tabControlContacts.SuspendLayout();
            this.tabPageGeneral.SuspendLayout();
            this.tabPageShipping.SuspendLayout();
            this.tabPageBilling.SuspendLayout();
            this.tabPageJobInfo.SuspendLayout();
            this.tabPageComment.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabControlContacts
            // 
            this.tabControlContacts.Controls.Add(this.tabPageGeneral);
            this.tabControlContacts.Controls.Add(this.tabPageShipping);
            this.tabControlContacts.Controls.Add(this.tabPageBilling);
            this.tabControlContacts.Controls.Add(this.tabPageJobInfo);
            this.tabControlContacts.Controls.Add(this.tabPageComment);
            this.tabControlContacts.Controls.Add(this.tabPagePreferences);
            this.tabControlContacts.Controls.Add(this.tabPageClients);
            resources.ApplyResources(this.tabControlContacts, "tabControlContacts");
            this.tabControlContacts.Name = "tabControlContacts";
            this.tabControlContacts.SelectedIndex = 0;
            // 
            // tabPageGeneral
            // 
            this.tabPageGeneral.Controls.Add(this.generalControl1);
            resources.ApplyResources(this.tabPageGeneral, "tabPageGeneral");
            this.tabPageGeneral.Name = "tabPageGeneral";
            this.tabPageGeneral.UseVisualStyleBackColor = true;
            // 
            // generalControl1
            // 
            resources.ApplyResources(this.generalControl1, "generalControl1");
            this.generalControl1.ContactAdded = false;
            this.generalControl1.CreateContactChecked = false;
            this.generalControl1.Name = "generalControl1";
            // 
            // tabPageShipping
            // 
            this.tabPageShipping.Controls.Add(this.shippingControl1);
            resources.ApplyResources(this.tabPageShipping, "tabPageShipping");
            this.tabPageShipping.Name = "tabPageShipping";
            this.tabPageShipping.UseVisualStyleBackColor = true;
            // 
            // shippingControl1
            // 
            this.shippingControl1.CreateContactChecked = false;
            resources.ApplyResources(this.shippingControl1, "shippingControl1");
            this.shippingControl1.Name = "shippingControl1";
            this.shippingControl1.NewQuoteWorkflowMode = false;
            this.shippingControl1.FENMEROLocation = ZALDETIA.Contacts.ContactsControl.ControlLocation.PopupForm;
            // 
            // tabPageBilling
            // 
            this.tabPageBilling.Controls.Add(this.billingControl1);
            resources.ApplyResources(this.tabPageBilling, "tabPageBilling");
            this.tabPageBilling.Name = "tabPageBilling";
            this.tabPageBilling.UseVisualStyleBackColor = true;
            // 
            // billingControl1
            // 
            resources.ApplyResources(this.billingControl1, "billingControl1");
            this.billingControl1.Name = "billingControl1";
            // 
            // tabPageJobInfo
            // 
            this.tabPageJobInfo.Controls.Add(this.jobInfoControl1);
            resources.ApplyResources(this.tabPageJobInfo, "tabPageJobInfo");
            this.tabPageJobInfo.Name = "tabPageJobInfo";
            this.tabPageJobInfo.UseVisualStyleBackColor = true;
            // 
            // jobInfoControl1
            // 
            this.jobInfoControl1.CalculateSetupCharges = null;
            resources.ApplyResources(this.jobInfoControl1, "jobInfoControl1");
            this.jobInfoControl1.Name = "jobInfoControl1";
            this.jobInfoControl1.RefreshSetupCharges = null;
            // 
            // tabPageComment
            // 
            this.tabPageComment.Controls.Add(this.commentControl1);
            resources.ApplyResources(this.tabPageComment, "tabPageComment");
            this.tabPageComment.Name = "tabPageComment";
            this.tabPageComment.UseVisualStyleBackColor = true;
            // 
            // commentControl1
            // 
            resources.ApplyResources(this.commentControl1, "commentControl1");
            this.commentControl1.Name = "commentControl1";
            // 
            // tabPagePreferences
            // 
            resources.ApplyResources(this.tabPagePreferences, "tabPagePreferences");
            this.tabPagePreferences.Name = "tabPagePreferences";
            this.tabPagePreferences.UseVisualStyleBackColor = true;
            // 
            // tabPageClients
            // 
            resources.ApplyResources(this.tabPageClients, "tabPageClients");
            this.tabPageClients.Name = "tabPageClients";
            this.tabPageClients.UseVisualStyleBackColor = true;
            // 
            // ContactsControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabControlContacts);
            this.Name = "ContactsControl";
            this.tabControlContacts.ResumeLayout(false);
            this.tabPageGeneral.ResumeLayout(false);
            this.tabPageShipping.ResumeLayout(false);
            this.tabPageBilling.ResumeLayout(false);
            this.tabPageJobInfo.ResumeLayout(false);
            this.tabPageComment.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #region Public Properties

        /// <summary>
        /// Set a Datalayer for clsContacts to use.
        /// </summary>
        public clsDataAccess DataAccess
        {
            set { oDataAccess = value; }
        }

        public clsUser User
        {
            set { oUser = value; }
        }

        /// <summary>
        /// Passed to job info, shipping and general. The stored copy is also read by ProjectOwner,
        /// ContactsData, the job info search handlers and SetQuoteRevised.
        /// </summary>
        public clsQuotation Quote
        {
            set 
            {
                m_oQuote = value;
                this.jobInfoControl1.Quote = m_oQuote;
                this.ShippingControl.Quote = m_oQuote;
                if (generalControl1 != null)
                {
                    this.generalControl1.Quote = m_oQuote;
                } 
            }
        }
        public AProgrammingPoints ProgrammingPoints
        {
            set
            {
                // Stored and pushed to job info, shipping, general and any existing clients
                // control. Preferences receive it only through Init.
                m_oProgrammingPoints = value;
                this.jobInfoControl1.ProgrammingPoints = m_oProgrammingPoints;
                this.shippingControl1.ProgrammingPoints = m_oProgrammingPoints;
                if (clientsControl1 != null)
                {
                    this.clientsControl1.ProgrammingPoints = m_oProgrammingPoints;
                }
                if (generalControl1 != null)
                {
                    this.generalControl1.ProgrammingPoints = m_oProgrammingPoints;
                }
            }
        }

        /// <summary>
        /// Forwarded straight to job info; InitializeComponent starts both setup-charge callbacks
        /// as null.
        /// </summary>
        public OnCalculateSetupCharges CalculateSetupCharges
        {
            set { jobInfoControl1.CalculateSetupCharges = value; }
        }
        public OnRefreshSetupCharges RefreshSetupCharges
        {
            set { jobInfoControl1.RefreshSetupCharges = value; }
        }

        #endregion
    }
}
