/*
 * Holds one partial declaration of the formNewClient Windows Forms dialog: its private state, its
 * help settings and the field for each of its controls, with no methods here. The state covers the
 * configuration, user, application and data-access objects, the client being edited, cached lists
 * of brands, warranties, discounts and duplicate clients, and flags that start false. The controls
 * sit in tabs for general data, addresses, pricing, preferences, custom fields, relationships, PK
 * vendors and groupings. Because the class is partial, its other declarations can read and write
 * every field declared here.
 */
#region Using directives

using System;
using System.Windows.Forms;
using System.Collections;
using CustomUIFramework = ZALDETIA.CustomUIFramework;
using ZALDETIA.ApplicationObject;
using ZALDETIA.ApplicationConfiguration;
using WeltaRia.WebCommon;
using TormeVex.Brands;
using TormeVex;



#endregion

namespace ZALDETIA.AdministrativeUI
{
    /// <summary>
    /// Summary description for formNewClient.
    /// </summary>
    public partial class formNewClient : System.Windows.Forms.Form
    {
        #region Private Members
        /// <summary>
        /// A HelpProvider links controls to a help file through its HelpNamespace and per-control
        /// settings; the two constants below give a compiled HTML Help file name and a topic path
        /// inside it.
        /// </summary>
        private HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "BrabeRen.chm";
        private const string HELP_FILE_TOPIC = "BrabeRen/Client_Management/Client_Form.htm";

        /// <summary>
        /// Two distinct integer codes, 0 for yes and 1 for no, for requiring quote verification.
        /// Because they are const, their values are copied into each use at compile time, so
        /// changing them means recompiling the code that uses them.
        /// </summary>
        private const int QUOTE_REQ_YES = 0;
        private const int QUOTE_REQ_NO = 1;

        /// <summary>
        /// Reference to the application configuration object; it stays null until another part of
        /// the class assigns it.
        /// </summary>
        private clsApplicationConfiguration m_ConfigObject;
		/// <summary>
		/// A C# bool field starts as false, so until it is set, code that reads it sees the client
		/// as not new.
		/// </summary>
		private bool m_IsNewClient;
		private ZALDETIA.User.clsUser m_User;
		
        /// <summary>
        /// The explicit null matches the default for a reference field, so any call through it
        /// before it is assigned throws a NullReferenceException.
        /// </summary>
        private ZALDETIA.IDataAccess.ARemoteDataAccessSQL m_RDA = null;

		/// <summary>
		/// The client record currently shown in the form; like every reference field here, it is
		/// null until assigned.
		/// </summary>
		private WeltaRia.WebCommon.ClientData m_CurrentEditClient;
		private TormeVex.DuplicateClientList m_oDuplicateClients;
		/// <summary>
		/// Guid is a value type, so this identifier can never be null; it holds the default Guid
		/// until code writes to it.
		/// </summary>
		private Guid m_gClientID;
		/// <summary>
		/// These three strings start as null, not empty, so code that reads them must allow for
		/// null until they are set.
		/// </summary>
		private String m_sComment;
		private String m_sTerms;
		private String m_sExtraData;
		/// <summary>
		/// Also a value-type Guid with a default value, separate from the shipping addresses listed
		/// in listViewShipping.
		/// </summary>
		private Guid m_gDefaultShipAddress;
		/// <summary>
		/// Starts false; it is one of two load flags here, the other being m_bGroupingsLoaded.
		/// </summary>
		private bool m_bPreferencesLoaded;
		private clsApplicationObject m_oAppObject;
		/// <summary>
		/// Cached brand and warranty lists, and beside them the identifier of the default sales
		/// representative.
		/// </summary>
		private CPBrandList m_lBrands;
        private WarrantyList m_lWarranties;
        private Guid m_gSalesRepID;
		/// <summary>
		/// Starts false, in the same way as m_bPreferencesLoaded.
		/// </summary>
		private bool m_bGroupingsLoaded;
		/// <summary>
		/// Credit card details, kept apart from the client record in m_CurrentEditClient.
		/// </summary>
		private TormeVex.CreditCardInfo m_oCreditCardInfo;

        /// <summary>
        /// List of client data for the user; it is null until assigned.
        /// </summary>
        private UserClientDataList m_ClientList;
        /// <summary>
        /// Starts false; the form also has a tabPKVendors page and a ctlPKVendors control.
        /// </summary>
        private bool m_bShowPKVendors;
        /// <summary>
        /// Two strings of configurator data whose names say they hold XML; both start as null.
        /// </summary>
        private String sConfiguratorNameValueXML;
        private String sConfiguratorXML;
        /// <summary>
        /// A non-generic ArrayList stores its items as object, so values read from it must be cast,
        /// and a wrong cast fails only at run time.
        /// </summary>
        private System.Collections.ArrayList alSecurity;
        /// <summary>
        /// Discounts for the current client; the form also has a listDiscounts view.
        /// </summary>
        private DiscountInfoList m_lCurrentClientDiscounts;
        /// <summary>
        /// Starts false until assigned.
        /// </summary>
        private bool m_IsCalnovioEnvironment;

		/// <summary>
		/// Programming-points object and custom region wrapper; both are null until assigned.
		/// </summary>
		private WeltaRia.ProgrammingPoints.AProgrammingPoints m_oProgrammingPoints;
		private CustomUIFramework.Regions.IRegionWrapper m_oCustomRegion;

        #endregion Private Members

        #region Windows Form Designer generated code
        /// <summary>
        /// Cancel and Submit buttons for the dialog.
        /// </summary>
        private System.Windows.Forms.Button btn_Cancel;
		private System.Windows.Forms.Button btn_Submit;
		/// <summary>
		/// An ErrorProvider shows an error icon next to a control while SetError has given it
		/// non-empty text; empty text clears the icon.
		/// </summary>
		private System.Windows.Forms.ErrorProvider errorProvider1;
		/// <summary>
		/// Three column headers declared outside the nested designer region.
		/// </summary>
		private System.Windows.Forms.ColumnHeader columnHeader3;
		private System.Windows.Forms.ColumnHeader columnHeader2;
		private System.Windows.Forms.ColumnHeader columnHeader1;

        #region Third-party Code
        /// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		/// <summary>
		/// One folder browser dialog that any handler on the form can reuse.
		/// </summary>
		private System.Windows.Forms.FolderBrowserDialog folderBrowserDialog1;
		/// <summary>
		/// Tab control holding the general, addresses, pricing, preferences, custom, relationships,
		/// PK vendors and groupings pages.
		/// </summary>
		private System.Windows.Forms.TabControl tabsClient;
		private System.Windows.Forms.TabPage tabGeneral;
		/// <summary>
		/// Order acknowledgement settings made of a path with its browse button, a class name and
		/// an assembly name; the invoice and order integration settings below follow the same
		/// pattern.
		/// </summary>
		private System.Windows.Forms.Button btnOrderAckEDIPath;
		private System.Windows.Forms.Label lblOrderAckEDIPath;
		private System.Windows.Forms.TextBox txtOrderAckEDIPath;
		private System.Windows.Forms.TextBox txtOrderAckEDIClass;
		private System.Windows.Forms.TextBox txtOrderAckEDIAssembly;
		private System.Windows.Forms.TextBox textClientName;
		private System.Windows.Forms.TextBox textIntegrationID;
		private System.Windows.Forms.TextBox textHoldDuration;
		private System.Windows.Forms.TextBox textProductionPriority;
		private System.Windows.Forms.Label lblOrderAckEDIClass;
		private System.Windows.Forms.Label lblOrderAckEDIAssembly;
		private System.Windows.Forms.ComboBox cboDefaultSalesRep;
		private System.Windows.Forms.Label lblDefaultSalesRep;
		private System.Windows.Forms.CheckBox chkNeedsAttention;
		private System.Windows.Forms.CheckBox chkUsedForTesting;
		/// <summary>
		/// Custom controls for warranty and brand associations, declared beside the m_lWarranties
		/// and m_lBrands lists.
		/// </summary>
		private ZALDETIA.GeneralUI.WarrantyAssociations ctlWarrantyAssociation;
		private System.Windows.Forms.ComboBox cboSalesTerritory;
		private System.Windows.Forms.Label lblSalesTerritory;
		private ZALDETIA.GeneralUI.BrandAssociations ctlBrandAssociations;
		/// <summary>
		/// Panel holding panels that can be shown one by one, each pairing a label with a combo
		/// box, such as client type and quote verification.
		/// </summary>
		private System.Windows.Forms.Panel pnlOptionallyVisibleFields;
		private System.Windows.Forms.Panel pnlClientType;
		private System.Windows.Forms.ComboBox comboClientType;
		private System.Windows.Forms.Label lblClientType;
		private System.Windows.Forms.Panel pnlQuoteVerificationRequired;
		private System.Windows.Forms.ComboBox cmbReqQuoteVerification;
		private System.Windows.Forms.Label lblReqQuoteVerification;
		private System.Windows.Forms.Button butReports;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.CheckBox chkShipToFax;
		private System.Windows.Forms.ComboBox comboOrderAck;
		private System.Windows.Forms.Label label13;
		private System.Windows.Forms.Label lblClientName;
		private System.Windows.Forms.ComboBox comboStatus;
		private System.Windows.Forms.Label label12;
		private System.Windows.Forms.Button butComment;
		private System.Windows.Forms.Button butTerms;
		private System.Windows.Forms.Button butNotes;
		private System.Windows.Forms.Label labelAutoOrderHoldTimeUnit;
		private System.Windows.Forms.Label labelHoldDuration;
		private System.Windows.Forms.Button butSalesPeople;
		private System.Windows.Forms.Label label19;
		private System.Windows.Forms.ComboBox comboAutoOrderHold;
		private System.Windows.Forms.Label label22;
		/// <summary>
		/// Addresses tab with a contacts group, the billing fields and a list of shipping
		/// addresses.
		/// </summary>
		private System.Windows.Forms.TabPage tabAddresses;
		private System.Windows.Forms.GroupBox gbxContacts;
		private System.Windows.Forms.Button btnDeleteContact;
		/// <summary>
		/// Contacts list with name, role and send-order-acknowledgement columns; the add, edit and
		/// delete buttons sit next to it.
		/// </summary>
		private System.Windows.Forms.ListView listViewContacts;
		private System.Windows.Forms.ColumnHeader colHeadContactName;
		private System.Windows.Forms.ColumnHeader colHeadContactRole;
		private System.Windows.Forms.ColumnHeader colSendOrderAck;
		private System.Windows.Forms.Button btnEditContact;
		private System.Windows.Forms.Button btnAddContact;
		private System.Windows.Forms.Label lblBillAddr1;
		private System.Windows.Forms.Label lblBillName;
		private System.Windows.Forms.Label lblBillAddr2;
		private System.Windows.Forms.TextBox txtEmail;
		private System.Windows.Forms.TextBox textBillingCountry;
		private System.Windows.Forms.TextBox textBillingName;
		private System.Windows.Forms.TextBox textBillingAddress1;
		private System.Windows.Forms.TextBox textBillingAddress2;
		private System.Windows.Forms.TextBox textBillingAddress3;
		private System.Windows.Forms.TextBox textBillingCity;
		private System.Windows.Forms.TextBox textBillingState;
		private System.Windows.Forms.TextBox textBillingZip;
		private System.Windows.Forms.TextBox textBillingPhone;
		private System.Windows.Forms.TextBox textBillCounty;
		private System.Windows.Forms.TextBox textBillingFax;
		private System.Windows.Forms.TextBox textBillingTo;
		private System.Windows.Forms.Label lblBillEmail;
		private System.Windows.Forms.Label lblBillAddr3;
		private System.Windows.Forms.Label lblBillCity;
		private System.Windows.Forms.Label lblBillState;
		private System.Windows.Forms.Label lblBillCountry;
		private System.Windows.Forms.Label lblBillZip;
		private System.Windows.Forms.Label lblBillPhone;
		private System.Windows.Forms.Label lblBillFax;
		private System.Windows.Forms.Label lblBillTo;
		private System.Windows.Forms.GroupBox gbxShipping;
		/// <summary>
		/// Shipping address list with two columns; butDefault sits beside the add, edit and delete
		/// buttons.
		/// </summary>
		private System.Windows.Forms.ListView listViewShipping;
		private System.Windows.Forms.ColumnHeader columnHeader7;
		private System.Windows.Forms.ColumnHeader columnHeader8;
		private System.Windows.Forms.Button butDefault;
		private System.Windows.Forms.Button butDelete;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Label lblBillCounty;
		/// <summary>
		/// Pricing tab holding invoice EDI settings, credit and payment controls, taxes, discounts
		/// and markup limits.
		/// </summary>
		private System.Windows.Forms.TabPage tabPricing;
		private System.Windows.Forms.Button btnChooseInvoiceEDIPath;
		private System.Windows.Forms.Label lblInvoiceEDIPath;
		private System.Windows.Forms.TextBox txtInvoiceEDIPath;
		private System.Windows.Forms.TextBox txtInvoiceEDIClass;
		private System.Windows.Forms.TextBox txtInvoiceEDIAssembly;
		private System.Windows.Forms.TextBox textQuoteClientMarkupSC;
		private System.Windows.Forms.TextBox textCreditLimit;
		private System.Windows.Forms.Label lblInvoiceEDIClass;
		private System.Windows.Forms.Label lblInvoiceEDIAssembly;
		private System.Windows.Forms.Button butPriceBooks;
		private System.Windows.Forms.Label lblQuoteClientMarkupSC;
		private System.Windows.Forms.CheckBox chkUseCustomerListPriceCodes;
		private System.Windows.Forms.Button butCreditCard;
		/// <summary>
		/// Tax group with a tax code combo box and two tax text boxes.
		/// </summary>
		private System.Windows.Forms.GroupBox gbClientTaxes;
		private System.Windows.Forms.ComboBox comboTaxCode;
		private System.Windows.Forms.Label label24;
		private System.Windows.Forms.Label lblTax1;
		private System.Windows.Forms.TextBox textTax1;
		private System.Windows.Forms.Label lblTax2;
		private System.Windows.Forms.TextBox textTax2;
		private System.Windows.Forms.GroupBox gbxDiscounts;
		private System.Windows.Forms.ListView listDiscounts;
		private System.Windows.Forms.ColumnHeader columnHeader4;
		private System.Windows.Forms.ColumnHeader columnHeader5;
		private System.Windows.Forms.ColumnHeader columnHeader6;
		private System.Windows.Forms.Button butDeleteDiscount;
		private System.Windows.Forms.Button butEditDiscount;
		private System.Windows.Forms.Button butAddDiscount;
		/// <summary>
		/// Radio buttons that share a GroupBox container clear each other automatically, so only
		/// one of radioDiscount and radioMarkup can be checked at a time. The min and max amount
		/// and percent boxes sit in the same group.
		/// </summary>
		private System.Windows.Forms.GroupBox gbMarkupType;
		private System.Windows.Forms.Label lblMaxMarkupAmt;
		private System.Windows.Forms.RadioButton radioDiscount;
		private System.Windows.Forms.Label lblMinMarkupPct;
		private System.Windows.Forms.Label lblMaxMarkupPct;
		private System.Windows.Forms.RadioButton radioMarkup;
		private System.Windows.Forms.Label lblMinMarkupAmt;
		private System.Windows.Forms.TextBox textMaxMarkupAmt;
		private System.Windows.Forms.TextBox textMinMarkupPct;
		private System.Windows.Forms.TextBox textMinMarkupAmt;
		private System.Windows.Forms.TextBox textMaxMarkupPct;
		private System.Windows.Forms.ComboBox comboCreditHold;
		private System.Windows.Forms.Label lblInvoiceMethod;
		private System.Windows.Forms.ComboBox comboPrepay;
		private System.Windows.Forms.Label label23;
		private System.Windows.Forms.Label lblCreditLimit;
		private System.Windows.Forms.Button butPayTerms;
		private System.Windows.Forms.CheckBox chkHasCreditLimit;
		private System.Windows.Forms.Label label20;
		private System.Windows.Forms.ComboBox cbbInvoiceMethod;
		private System.Windows.Forms.TabPage tabPreferences;
        /// <summary>
        /// Custom control on the preferences tab, declared beside the m_bPreferencesLoaded flag.
        /// </summary>
        private ZALDETIA.QuotePreferences.PreferencesDisplay ctlPreferences;
		/// <summary>
		/// Custom tab whose panels each wrap one optional setting, such as retention, integration
		/// group, currency, invoice report, release screens, upcharge, installation, contract
		/// adjustments, PO required and completion report.
		/// </summary>
		private System.Windows.Forms.TabPage tabCustom;
		private System.Windows.Forms.Panel pnlCustomFunctionalityFields;
		private System.Windows.Forms.Panel pnlRetention;
		private System.Windows.Forms.GroupBox gbxRetention;
		private System.Windows.Forms.ComboBox cmbDefaultDeliveryMethod;
		private System.Windows.Forms.Label lblDefaultDeliveryMethod;
		private System.Windows.Forms.Label lblRetentionDays;
		private System.Windows.Forms.Label lblRequiresRetention;
		private System.Windows.Forms.TextBox txtDefaultRetentionPct;
        /// <summary>
        /// NumericUpDown keeps its Value as a decimal between its Minimum and Maximum, so code that
        /// reads it must convert the value to any integer type it needs.
        /// </summary>
        private System.Windows.Forms.NumericUpDown nudRetentionBillDate;
        private System.Windows.Forms.Label lblRetentionTimespan;
        private System.Windows.Forms.ComboBox cmbRequiresRetention;
		private System.Windows.Forms.Label lblDefaultRetentionPct;
		private System.Windows.Forms.Panel pnlIntegrationGroup;
		private System.Windows.Forms.ComboBox cboIntegrationGroup;
		private System.Windows.Forms.Label lblIntegrationGroup;
		private System.Windows.Forms.Panel pnlCurrency;
		private System.Windows.Forms.Label lblCurrency;
		private System.Windows.Forms.ComboBox cmbCurrency;
		private System.Windows.Forms.Panel pnlInvoiceReport;
		private System.Windows.Forms.Label lblInvoiceReport;
		private System.Windows.Forms.ComboBox cmbInvoiceReport;
		private System.Windows.Forms.Panel pnlReleaseScreensOption;
		private System.Windows.Forms.ComboBox cmbReleaseScreensOption;
		private System.Windows.Forms.Label lblReleaseScreensOption;
		private System.Windows.Forms.Panel pnlCustomUpcharge;
		private System.Windows.Forms.TextBox txtCustomUpcharge;
		private System.Windows.Forms.Label lblCustomUpcharge;
		private System.Windows.Forms.Panel pnlInstallationDefault;
		private System.Windows.Forms.ComboBox cmbInstallation;
		private System.Windows.Forms.Label lblInstallation;
		private System.Windows.Forms.Panel pnlContractAdjustments;
		private System.Windows.Forms.Label lblContractAdjustments;
		private System.Windows.Forms.ComboBox cmbContractAdjustments;
		private System.Windows.Forms.Panel pnlPORequired;
		private System.Windows.Forms.Label lblPORequired;
		private System.Windows.Forms.ComboBox cmbPORequired;
		private System.Windows.Forms.Button btnExtraFields;
		/// <summary>
		/// Button placed on the custom tab next to btnExtraFields.
		/// </summary>
		private System.Windows.Forms.Button btnLockup;
		private System.Windows.Forms.TabPage tabRelationships;
		private System.Windows.Forms.Button btnCopyAddress;
		/// <summary>
		/// Relationships tab with a control for client relationships and a button for copying
		/// addresses.
		/// </summary>
		private ClientRelationships ctlClientRelationships;
		private System.Windows.Forms.CheckBox chkAutoSendInvoice;
		private System.Windows.Forms.CheckBox chkAutoInvoice;
		/// <summary>
		/// A single ToolTip component can supply tips for many controls through SetToolTip.
		/// </summary>
		private System.Windows.Forms.ToolTip ttTooltip;
		private System.Windows.Forms.TabPage tabPKVendors;
		/// <summary>
		/// PK vendors tab and its control, declared beside the m_bShowPKVendors flag.
		/// </summary>
		private ClientPKVendors ctlPKVendors;
		private System.Windows.Forms.Label lblOrderIntegrationCaption;
		private System.Windows.Forms.TextBox txtOrderIntegrationCaption;
		private System.Windows.Forms.TextBox txtOrderIntegrationClass;
		private System.Windows.Forms.TextBox txtOrderIntegrationAssembly;
		private System.Windows.Forms.Label lblOrderIntegrationClass;
		private System.Windows.Forms.Label lblOrderIntegrationAssembly;
		private System.Windows.Forms.CheckBox chkAllowTwoStepCompanyDiscounts;
		private System.Windows.Forms.Button butTreeTagNameValues;
		private System.Windows.Forms.Button butConfiguratorNameValues;
		/// <summary>
		/// Company group with a companies list and add, edit and delete buttons, laid out over two
		/// panels.
		/// </summary>
		private System.Windows.Forms.GroupBox groupCompany;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.ListBox listCompanies;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butDelCompany;
		private System.Windows.Forms.Button butEditCompanies;
		private System.Windows.Forms.Button butAddCompany;
		private System.Windows.Forms.Label lblBillMobilePhone;
		private System.Windows.Forms.TextBox textBillingMobilePhone;
		/// <summary>
		/// Groupings tab with a four-column list and a button for managing groupings, declared
		/// beside the m_bGroupingsLoaded flag.
		/// </summary>
		private System.Windows.Forms.TabPage tabGroupings;
		private System.Windows.Forms.ListView listViewGroupings;
		private System.Windows.Forms.ColumnHeader columnHeaderGroupingName;
		private System.Windows.Forms.ColumnHeader columnHeaderGroupingIntegrationID;
		private System.Windows.Forms.ColumnHeader columnHeaderGroupingType;
		private System.Windows.Forms.Button btnManageGroupings;
		private System.Windows.Forms.ColumnHeader columnHeaderGroupingIntegrationID2;
		/// <summary>
		/// Completion report panel holding a combo box for the report and one for how it is sent.
		/// </summary>
		private System.Windows.Forms.Panel pnlCompletionReport;
		private System.Windows.Forms.Label lblSendCompRptBy;
		private System.Windows.Forms.ComboBox cbCompReportType;
		private System.Windows.Forms.Label lblSelectCompReport;
		private System.Windows.Forms.ComboBox cbCompletionReport;
        #endregion

        #endregion
    }
}
