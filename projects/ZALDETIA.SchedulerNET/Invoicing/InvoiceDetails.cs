/*
 * Shows and edits the invoices of one sales order, or prepares one save across a list of sales
 * orders, inside a WinForms user control. Initialize must run once before any RefreshControl call,
 * because it stores the data access and configuration objects that every later step reads. It also
 * reads the user's permissions and shows or hides charge panels and line-item columns to match the
 * configuration. Each RefreshControl overload first resets every control to a blank state through
 * InitializeControls and InitializeSubsetControls. It then either fills the invoice combo box for
 * a single sales order or records a list of orders, and enables saving only when the user may
 * create invoices.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

using ZALDETIA.Errorhandler;
using TormeVex;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.GeneralUI;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    public partial class InvoiceDetails : UserControl
    {
        /// <summary>
        /// Data access, scheduler configuration and application object stay null until Initialize
        /// stores them.
        /// </summary>
        BaseDataAccess m_oDataAccess;
        SchedulerConfiguration m_oSchedulerConfig;
        ApplicationObject.clsApplicationObject m_clsAppObject;
        /// <summary>
        /// Permission flags filled by SetUserSecurity. They start false, so create, print and fax
        /// stay off when no application object is supplied.
        /// </summary>
        private bool m_bMPInvoiceCreate;
        private bool m_bMPInvoicePrint;
        private bool m_bMPInvoicePrintSummary;
        private bool m_bMPInvoiceFax;
        private bool m_bUseInsuranceCharges;
        /// <summary>
        /// Starts true, unlike the other flags, so charge and credit fields stay editable if
        /// SetUserSecurity finds no application object to read permissions from.
        /// </summary>
        bool m_MPInvoiceEditChargesCredit = true;

        /// <summary>
        /// The sales order last passed to RefreshControl(SalesOrder). A null order leaves the
        /// previous value in place.
        /// </summary>
        SalesOrder m_oSalesOrder;
        /// <summary>
        /// Cleared to null on every reset in InitializeSubsetControls, so no invoice from an
        /// earlier order survives a refresh.
        /// </summary>
        TormeVex.Invoicing.Invoice m_oCurrentInvoice;
        double m_fProportion = 1.0;
        bool m_bIsLastInvoice = true;

        /// <summary>
        /// Created empty at the end of Initialize's setup of the print buttons.
        /// </summary>
        ArrayList m_oReports;

        PackagingCollection m_oPackagings;

        double m_fSalesTax1Rate;
        double m_fSalesTax2Rate;

        const string PACKAGING_LIST_FILENAME = "PackagingList.xml";

        Icon m_oIcon;
        /// <summary>
        /// Initialize sets this field and m_clsAppObject to the same application object.
        /// </summary>
        ApplicationObject.clsApplicationObject m_oAppObject;

        /// <summary>
        /// DateTime.Today is evaluated when the control is constructed, so each reset puts the
        /// invoice date back to the day the control was created.
        /// </summary>
        DateTime m_dtNewDate = System.DateTime.Today;

        private bool m_isMultipleInvoices = false;
        /// <summary>
        /// Set by RefreshControl(List&lt;SalesOrder&gt;) only when the list has at least one order.
        /// An empty list keeps the earlier list.
        /// </summary>
        List<SalesOrder> m_oSalesOrderList;

        /// <summary>
        /// Defaults to the multiple-invoice filter, which lets saving and the "new" combo entry be
        /// offered without asking the database for uninvoiced work orders. It stays that way until
        /// InitializeControls(filter) replaces it.
        /// </summary>
        SearchSalesOrderFilterType m_searchFilterType = SearchSalesOrderFilterType.SearchMultipleInvoices;
        
        /// <summary>
        /// Created at the end of Initialize from the application configuration.
        /// </summary>
        private AProgrammingPoints m_oProgrammingPoints;

        private double _quoteOrClientTaxRate1;
        private double _quoteOrClientTaxRate2;

        /// <summary>
        /// Child controls built by InitializeComponent. Initialize hides several pnl panels and
        /// removes some ch columns from lvLineItems depending on configuration, so a column or
        /// panel named here may not be on screen.
        /// </summary>
        private IContainer components;
        private Label lblInvoice;
        private Label lblInvoicedOn;
        private ToolStrip adddelToolbar;
        private ToolStripButton btnSave;
        private ToolStripButton btnPrint;
        private ComboBox cbInvoices;
        private ContextMenu cmWorkOrderMenu;
        private MenuItem miEditQuantity;
        private ToolStripButton btnPrintInvoices;
        private CheckBox chbPrinted;
        private ToolStripButton btnRefresh;
        private ToolStripButton btnNextNewInvoice;
        private DateTimePicker dtpInvoiceDate;
        private ToolStripButton btnPrintSummary;
        private ToolStripButton btnFax;
        private ToolStripButton btnSendInvoices;
        private ToolTip ttToolTip;
        private Label lblExtraCharges;
        private TextBox txtExtraData;
        private Label lblExtraData;
        private Label lblSalesTax2;
        private Label lblSalesTax1;
        private Button btnPackagingList;
        private Label lblTax2;
        private TextBox txtExtraCharges;
        private TextBox txtSalesTax2;
        private TextBox txtSalesTax1;
        private TextBox txtSubTotal;
        private TextBox txtPackaging;
        private TextBox txtShippingNHandling;
        private TextBox txtTotalDue;
        private TextBox txtCredits;
        private TextBox txtSalesOrderSalesTax2;
        private TextBox txtSalesOrderPackaging;
        private TextBox txtSalesOrderSalesTax1;
        private TextBox txtSalesOrderShippingAndHandlingCharges;
        private Label lblNotesMemo;
        private TextBox txbMemo;
        private Label lblPackaging;
        private Button btnApplyCredit;
        private Label lblTotalCredit;
        private Label lblTotalDue;
        private Label lblShipping;
        private Label lblTax1;
        private Label lblSubtotal;
        private ListView lvLineItems;
        private ColumnHeader chQuantity;
        private ColumnHeader chQuantityShipped;
        private ColumnHeader chQuantityInvoiced;
        private ColumnHeader chQuantityInInvoice;
        private ColumnHeader chCurrentQuantityInvoiced;
        private ColumnHeader chLine;
        private ColumnHeader chDescription;
        private ColumnHeader chUnitPrice;
        private ColumnHeader chAmount;
        private ColumnHeader chExtraCharges;
        private ListView lvSalesInfo;
        private ColumnHeader chSalesPerson;
        private ColumnHeader chPONumber;
        private ColumnHeader chShipDate;
        private ColumnHeader chShippingMethod;
        private ColumnHeader chTerms;
        private TextBox txtInvoicedSalesTax2;
        private TextBox txtInvoicedPackaging;
        private TextBox txtInvoicedShippingAndHandlingCharges;
        private TextBox txtInvoicedSalesTax1;
        private Label lblMultipleInvoice;
        private TextBox txtMisc;
        private Label lblMisc;
        private TextBox txtSalesOrderMisc;
        private TextBox txtInvoicedMisc;
        private TextBox txtCashDeposits;
        private TextBox txtSalesOrderCashDeposits;
        private Label lblCashDeposits;
        private TextBox txtInvoicedCashDeposits;
        private Label lblSetupCharges;
        private TextBox txtSetupCharges;
        private TextBox txtSOSetupCharges;
        private TextBox txtInvSetupCharges;
        private Button btnSetupCharges;
        private ToolStripButton btnPrintNow;
        private Label lblSurtax;
        private TextBox txtSurTax;
        private TabControl tabInvoice;
        private TabPage tpCost;
        private TabPage tpExistingCosts;
        private TabPage tpAddresses;
        private SplitContainer splitInvoice;
        private TabPage tpNotes;
        private Panel pnlCurrentInvoiceLeft;
        private Panel pnlCashDeposit;
        private Panel pnlCredit;
        private Panel pnlSubtotal;
        private Panel pnlShipping;
        private Panel pnlSurtax;
        private Panel pnlSalesTax2;
        private Panel pnlSalesTax1;
        private Panel pnlMisc;
        private Panel pnlPackaging;
        private Panel pnlExtraCharges;
        private Panel pnlSetupCharges;
        private Panel pnlCurrentInvoiceRight;
        private Label lblExistingSalesTax2;
        private Label lblExistingSalesTax2Value;
        private Label lblExistingSurtax;
        private Label lblExistingCashDeposit;
        private Label lblExistingSalesTax1Value;
        private Label lblExistingSalesTax1;
        private Panel pnlExistingSalesOrder;
        private Panel pnlSOSalesTax1;
        private Panel pnlSOCashDeposit;
        private Label lblExistingSetupCharges;
        private Label lblExistingMisc;
        private Label lblExistingShipping;
        private Label lblExistingPackaging;
        private Panel pnlSOSurtax;
        private TextBox txtSOSurtax;
        private Panel pnlSOSetupCharges;
        private Panel pnlSOMisc;
        private Panel pnlSOPackaging;
        private Panel pnlSOShipping;
        private Panel pnlSOSalesTax2;
        private Label lblExistingSalesOrder;
        private Label lblExistingInvoiced;
        private TextBox txtInvSurtax;
        private GroupBox grpBillAddress;
        private Label lblBillAddress4;
        private Label lblBillFax;
        private Label lblBillPhone;
        private Label lblBillAddress3;
        private Label lblBillAddress2;
        private Label lblBillAddress1;
        private Label lblBillName;
        private GroupBox grpShipAddress;
        private Label lblShipAddress4;
        private Label lblShipFax;
        private Label lblShipPhone;
        private Label lblShipAddress3;
        private Label lblShipAddress2;
        private Label lblShipAddress1;
        private Label lblShipName;
        private Label lblSurtaxRate;
        private Label lblExistingSurtaxRate;
        private Panel pnlFreight;
        private Label lblFreightDealerSystem;
        private TextBox txtFreightDealerSystem;
        private Panel pnlLaborDealerSystem;
        private Label lblLaborDealerSystem;
        private TextBox txtLaborDealerSystem;
        private Panel pnlSOLaborDealerSystem;
        private TextBox txtInvoicedLaborDealerSystem;
        private TextBox txtSOLaborDealerSystem;
        private Label lblExistingLabor;
        private Panel pnlSOFreightDealerSystem;
        private TextBox txtInvoicedFreightDealerSystem;
        private TextBox txtSOFreightDealerSystem;
        private Label lblExistingFreight;
        private ColumnHeader chTaxExempt;
        private ToolStripButton btnFaxNow;
        private ColumnHeader chInvoicedInstallationCharges;
        private ColumnHeader chInvoiceInstallationCharges;
        private ColumnHeader chToBeInvoicedInstallationCharges;
        private Panel pnlInstallationCharges;
        private Label lblInstallationCharges;
        private TextBox txtInstallationCharges;
        private Panel pnlSOInstallationCharges;
        private TextBox txtInvInstallationCharges;
        private TextBox txtSOInstallationCharges;
        private Label lblSOInstallationCharges;
        private Panel pnlInsurance;
        private TextBox txtInsurance;
        private Label lblInsurance;
        private Button btnInsurance;
        private Panel pnlExistingInsurance;
        private TextBox txtInvInsurance;
        private TextBox txtSOInsurance;
        private Label lblExistingInsurance;
        private Panel pnlRetentionCharges;
        private Label lblRetentionCharges;
        private TextBox txtRetentionCharges;
        private ColumnHeader chUnitRetention;
        private Panel pnlDiscount;
        private Label lblDiscount;
        private TextBox txtDiscount;
        private Panel pnlSODiscount;
        private TextBox txtInvDiscount;
        private TextBox txtSODiscount;
        private Label lblExistingDiscount;
        private Panel panel1;
        private PanelNoScrollToControl SplitUpperPanel;

        public event SaveInvoiceEventHandler SaveInvoiceEvent;
        public event EventHandler GetNextSalesOrderEvent;

        public event Action NeedRefresh;

        /// <summary>
        /// Only builds the child controls. Configuration and data access are still null here, so
        /// Initialize has to follow before any refresh.
        /// </summary>
        public InvoiceDetails()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Stores the shared objects, reads permissions and adapts the layout to configuration. The
        /// insurance flag must be computed before SetUserSecurity runs, because
        /// SetSecurityToControl uses it to enable btnInsurance.
        /// </summary>
        public void Initialize(ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, 
            SchedulerConfiguration config, Icon Icon)
        {
            m_oAppObject = ClsAppObject;
            m_clsAppObject = ClsAppObject;
            m_oDataAccess = dataAccess;
            m_oSchedulerConfig = config;
            m_oIcon = Icon;
            // Insurance charges are used only when both the application setting and customer-price
            // invoicing are on.
            m_bUseInsuranceCharges = m_oAppObject.AppConfig.InsuranceCharges && m_oSchedulerConfig.UseCustomerPriceForInvoicing;

            // Asks the data access object to clear its invoice summary each time the control is
            // initialized.
            m_oDataAccess.ClearInvoiceSummary();

            SetupListView();

            SetUserSecurity();

            // Customer-price invoicing swaps the charge layout. Freight and labor panels show in
            // that mode, and shipping, packaging and misc panels show otherwise, for both the
            // current invoice and the existing sales-order side.
            this.pnlFreight.Visible = m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlLaborDealerSystem.Visible = m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlSOFreightDealerSystem.Visible = m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlSOLaborDealerSystem.Visible = m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlShipping.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlPackaging.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlMisc.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlSOShipping.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlSOPackaging.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlSOMisc.Visible = !m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlInstallationCharges.Visible = m_oAppObject.AppConfig.UseLineLevelInstallation;
            this.pnlSOInstallationCharges.Visible = m_oAppObject.AppConfig.UseLineLevelInstallation;
            // Retention needs both the retention setting and customer-price mode. This is the same
            // condition that keeps chUnitRetention further down.
            this.pnlRetentionCharges.Visible = m_oAppObject.AppConfig.EnableRetentionAndHeldItems && m_oSchedulerConfig.UseCustomerPriceForInvoicing;
            this.pnlInsurance.Visible = m_bUseInsuranceCharges;
            this.pnlExistingInsurance.Visible = m_bUseInsuranceCharges;
            this.pnlDiscount.Visible = m_oAppObject.AppConfig.AllowQuoteDiscounts;
            this.pnlSODiscount.Visible = m_oAppObject.AppConfig.AllowQuoteDiscounts;

            // A non-empty extra-data header shows the label and textbox. With an empty header they
            // keep their designer visibility, and InitializeSubsetControls clears the textbox only
            // while it is visible.
            if (m_oSchedulerConfig.InvoiceExtraDataHeader != "")
            {
                lblExtraData.Visible = true;
                lblExtraData.Text = m_oSchedulerConfig.InvoiceExtraDataHeader;
                txtExtraData.Visible = true;
            }

            // Without an extra-charges header the column is removed from the line-item list
            // entirely, not just hidden, and its panel is hidden.
            if (m_oSchedulerConfig.InvoiceExtraChargesHeader != "")
            {
                chExtraCharges.Text = m_oSchedulerConfig.InvoiceExtraChargesHeader;
            }
            else
            {
                lvLineItems.Columns.Remove(chExtraCharges);
                this.pnlExtraCharges.Visible = false;
            }

            lblMultipleInvoice.Visible = false;
            dtpInvoiceDate.Value = DateTime.Today;
            // The print-now and fax-now buttons appear only when invoice reports are printed by
            // the client. SetSecurityToControl still starts them disabled.
            btnPrintNow.Visible = m_oSchedulerConfig.PrintInvoiceReportByClient;
            m_oReports = new ArrayList();
            btnFaxNow.Visible = m_oSchedulerConfig.PrintInvoiceReportByClient;

            // With surtax off, both surtax panels are hidden, and SetSecurityToControl and
            // InitializeSubsetControls skip the surtax controls.
            if (!m_oSchedulerConfig.ShowSurtax)
            {
                pnlSurtax.Visible = false;
                pnlSOSurtax.Visible = false;
            }

            string strTaxExempt = m_clsAppObject.AppConfig.TaxExemptDisplayName;

            // Strips at most one trailing colon before using the name as a column header; for
            // example, "Tax Exempt:" becomes "Tax Exempt". The length check keeps an empty name
            // from indexing position -1.
            if (strTaxExempt.Length > 0)
            {
                if (strTaxExempt[strTaxExempt.Length - 1] == ':')
                {
                    strTaxExempt = strTaxExempt.Remove(strTaxExempt.Length - 1);
                }
            }

            chTaxExempt.Text = strTaxExempt;

            // Without line-level installation, all three installation-charge columns are removed
            // from the line-item list.
            if (!ClsAppObject.AppConfig.UseLineLevelInstallation)
            {
                lvLineItems.Columns.Remove(chInvoicedInstallationCharges);
                lvLineItems.Columns.Remove(chInvoiceInstallationCharges);
                lvLineItems.Columns.Remove(chToBeInvoicedInstallationCharges);
            }

            if (!ClsAppObject.AppConfig.EnableRetentionAndHeldItems || !m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                lvLineItems.Columns.Remove(chUnitRetention);
            }

            // Both cash-deposit labels take the configured plural name with a colon appended.
            lblCashDeposits.Text = m_clsAppObject.AppConfig.CashDepositsDisplayNamePlural + ":";
            lblExistingCashDeposit.Text = m_clsAppObject.AppConfig.CashDepositsDisplayNamePlural + ":";

            m_oProgrammingPoints = ProgrammingPointsHelper.CreateProgrammingPoints(m_oAppObject.AppConfig);
        }

        /** @brief Sets the security of Invoice module, and enables or disables menus,
     *         toolbar buttons, and Invoice screen controls accordingly.
    */
        private void SetUserSecurity()
        {
            // With no application object, the permission flags keep their field defaults, but the
            // controls are still updated from them below.
            if (m_clsAppObject != null)
            {
                m_bMPInvoiceCreate = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPInvoiceCreate");
                m_bMPInvoicePrint = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPInvoicePrint");
                m_bMPInvoicePrintSummary = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPInvoicePrintSummary");
                m_bMPInvoiceFax = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPInvoicePrint");
                m_MPInvoiceEditChargesCredit = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPInvoiceEditChargesCredit");
            }

            SetSecurityToControl();
            
        }

        /// <summary>
        /// Pushes the permission flags onto the controls. Buttons that act on one invoice (save,
        /// print, print now, next new, fax, fax now) always start disabled here, while the batch
        /// buttons follow their permission directly.
        /// </summary>
        private void SetSecurityToControl()
        {
            btnSave.Enabled = false;
            btnPrint.Enabled = false;
            btnPrintNow.Enabled = false;
            btnPrintInvoices.Enabled = m_bMPInvoicePrint;
            btnNextNewInvoice.Enabled = false;
            btnPrintSummary.Enabled = m_bMPInvoicePrintSummary;
            btnFax.Enabled = false;
            btnFaxNow.Enabled = false;
            btnSendInvoices.Enabled = m_bMPInvoiceFax;

            // Without the edit-charges permission, every charge and credit textbox becomes
            // read-only, and the setup-charge and credit buttons are disabled.
            txtSubTotal.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtCashDeposits.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtSalesTax1.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtSalesTax2.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtShippingNHandling.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtPackaging.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtMisc.ReadOnly = !m_MPInvoiceEditChargesCredit;
            txtDiscount.ReadOnly = !m_MPInvoiceEditChargesCredit;
            // Labor and freight boxes are only touched in customer-price mode. Otherwise they keep
            // whatever ReadOnly state they already have.
            if (m_oSchedulerConfig.UseCustomerPriceForInvoicing)
            {
                txtLaborDealerSystem.ReadOnly = !m_MPInvoiceEditChargesCredit;
                txtFreightDealerSystem.ReadOnly = !m_MPInvoiceEditChargesCredit;
            }
            btnSetupCharges.Enabled = m_MPInvoiceEditChargesCredit;
            btnApplyCredit.Enabled = m_MPInvoiceEditChargesCredit;
            if (m_oSchedulerConfig.ShowSurtax)
            {
                txtSurTax.ReadOnly = !m_MPInvoiceEditChargesCredit;
            }
            // The insurance button needs both the edit permission and insurance charges being in
            // use.
            btnInsurance.Enabled = m_MPInvoiceEditChargesCredit && m_bUseInsuranceCharges;
        }
        private void SetupListView()
        {
            // The optional FOB column is inserted at index 4 of the sales-info list. ListView
            // column insertion throws ArgumentOutOfRangeException if the list has fewer than four
            // columns at that point.
            if (m_oSchedulerConfig.FOBVisible)
            {
                ColumnHeader chFOB = new ColumnHeader();
                chFOB.Text = "FOB";
                chFOB.Width = 60;
                lvSalesInfo.Columns.Insert(4, chFOB);
            }

        }

      /// <summary>
      /// Returns the invoice area to its blank state: the date picker is reset, the current invoice
      /// is dropped, both lists are emptied, the credit, setup-charge and insurance buttons are
      /// hidden, and every amount box is set to "0". The amount boxes come in groups for the
      /// current invoice, the sales order (SO) and the already invoiced amounts.
      /// </summary>
      private void InitializeSubsetControls()
      {
         dtpInvoiceDate.Value = m_dtNewDate;
         dtpInvoiceDate.Enabled = true;

         m_oCurrentInvoice = null;

         chbPrinted.Checked = false;

         lblSalesTax1.Text = "";
         lblSalesTax2.Text = "";
         lblExistingSalesTax1Value.Text = "";
         lblExistingSalesTax2Value.Text = "";
         // Surtax rate labels and their tooltips are cleared only when surtax is shown.
         if (m_oSchedulerConfig.ShowSurtax)
         {
            lblSurtaxRate.Text = "";
            lblExistingSurtaxRate.Text = "";
            ttToolTip.SetToolTip(lblSurtaxRate, "");
            ttToolTip.SetToolTip(lblExistingSurtaxRate, "");
         }
         lvSalesInfo.Items.Clear();
         lvLineItems.Items.Clear();

         // The apply-credit button is disabled as well as hidden, so it stays unusable until
         // something enables it again.
         btnApplyCredit.Visible = false;
         btnApplyCredit.Enabled = false;

         btnSetupCharges.Visible = false;

             btnInsurance.Visible = false;

         // Amounts are reset as the text "0", not as empty strings, so the boxes always hold a
         // number.
         txtSubTotal.Text = "0";
         txtDiscount.Text = "0";
         txtCredits.Text = "0";
         txtSalesTax1.Text = "0";
         txtSalesTax2.Text = "0";
         txtShippingNHandling.Text = "0";
         txtPackaging.Text = "0";

         txtTotalDue.Text = "0";

         txbMemo.Text = "";

         txtSalesOrderSalesTax1.Text = "0";
         txtSalesOrderSalesTax2.Text = "0";
         txtSalesOrderShippingAndHandlingCharges.Text = "0";
         txtSalesOrderPackaging.Text = "0";

         txtInvoicedSalesTax1.Text = "0";
         txtInvoicedSalesTax2.Text = "0";
         txtInvoicedShippingAndHandlingCharges.Text = "0";
         txtInvoicedPackaging.Text = "0";

         txtSODiscount.Text = "0";
         txtInvDiscount.Text = "0";

         if (this.txtExtraData.Visible)
         {
            txtExtraData.Text = "";
         }
         txtExtraCharges.Text = "0";

         txtMisc.Text = "0";
         txtSalesOrderMisc.Text = "0";
         txtInvoicedMisc.Text = "0";

         txtCashDeposits.Text = "0";
         txtSalesOrderCashDeposits.Text = "0";
         txtInvoicedCashDeposits.Text = "0";

         txtSetupCharges.Text = "0";
         txtSOSetupCharges.Text = "0";
         txtInvSetupCharges.Text = "0";

         txtInsurance.Text = "0";
         txtSOInsurance.Text = "0";
         txtInvInsurance.Text = "0";

         txtSurTax.Text = "0";
         txtSOSurtax.Text = "0";
         txtInvSurtax.Text = "0";

         txtFreightDealerSystem.Text = "0";
         txtSOFreightDealerSystem.Text = "0";
         txtInvoicedFreightDealerSystem.Text = "0";
         txtLaborDealerSystem.Text = "0";
         txtSOLaborDealerSystem.Text = "0";
         txtInvoicedLaborDealerSystem.Text = "0";
         txtInstallationCharges.Text = "0";
         txtSOInstallationCharges.Text = "0";
         txtInvInstallationCharges.Text = "0";
         txtRetentionCharges.Text = "0";

      }

      /// <summary>
      /// Stores the search filter before resetting, so the next RefreshControl call decides about
      /// saving and the "new" entry under this filter.
      /// </summary>
      public void InitializeControls(SearchSalesOrderFilterType searchFilterType)
      {
          m_searchFilterType = searchFilterType;
          InitializeControls();
      }

        // Let's initializing all controls
        private void InitializeControls()
        {
            cbInvoices.Items.Clear();
            InitializeSubsetControls();
        }

        /** @brief Load information from database and updates invoice controls accordingly.
        */
        public void RefreshControl(List<SalesOrder> salesOrderList)
        {
            string strWorkOrderNos = string.Empty;            
            
            this.InitializeControls();

            try
            {
                // An empty list does nothing beyond the reset. Save keeps its current state and
                // the stored list is not replaced.
                if (salesOrderList.Count > 0)
                {
                    m_oSalesOrderList = salesOrderList;
                    foreach (SalesOrder oSalesOrder in salesOrderList)
                    {
                        // For QuoteIDs 101 and 205 this builds "101,205,", and the step below
                        // trims it to "101,205".
                        strWorkOrderNos = strWorkOrderNos + oSalesOrder.QuoteID.ToString() + ",";
                    }

                    // Removing the last comma is safe here because the loop appended at least one
                    // ID and comma.
                    strWorkOrderNos = strWorkOrderNos.Remove(strWorkOrderNos.LastIndexOf(","), 1);

                    if (m_bMPInvoiceCreate)
                    {
                        // The || short-circuits, so in multiple-invoice mode the database count is
                        // never queried.
                        if (this.m_searchFilterType == SearchSalesOrderFilterType.SearchMultipleInvoices
                            || m_oDataAccess.GetNumberOfUninvoicedWorkOrders(strWorkOrderNos) > 0)
                        {
                            btnSave.Enabled = m_bMPInvoiceCreate;
                        }
                    }
                }
            }
            catch (System.Exception exc)
            {
                ErrorHandler oErrorDlg = new ErrorHandler(exc);
                oErrorDlg.ShowDialog();
                oErrorDlg.Dispose();
            }
        }
        /// <summary>
        /// Loads one sales order: resets the controls, reapplies permissions, lists the order's
        /// invoices in the combo box and fully loads the first one. It then appends a "new" entry
        /// when the user may create invoices and the filter or the uninvoiced-work-order count
        /// allows it.
        /// </summary>
        public void RefreshControl(SalesOrder so)
        {
            this.Cursor = Cursors.WaitCursor;
            this.InitializeControls();
            // Reapplying security disables Save and the other single-invoice buttons that an
            // earlier refresh may have enabled.
            this.SetSecurityToControl();
            // A null order only resets the controls and keeps the previously stored m_oSalesOrder.
            if (so != null)
            {
                m_oSalesOrder = so;

                InvoiceList oInvoiceList = m_oDataAccess.GetInvoicesForSalesOrder(this.m_oSalesOrder.QuoteID);

                if (oInvoiceList.Count > 0)
                {
                    for (int iCounter = 0; iCounter < oInvoiceList.Count; iCounter++)
                    {
                        // The combo box holds the invoice objects themselves. A "new" entry, if
                        // added below, is a plain string at the end, so code reading SelectedItem
                        // has to allow for both types.
                        cbInvoices.Items.Add(oInvoiceList[iCounter]);
                    }
                    cbInvoices.SelectedIndex = 0;
                    // The list entries are fetched again with GetFullInvoice before loading, so
                    // LoadInput receives the full invoice of the first entry rather than the list
                    // item.
                    TormeVex.Invoicing.Invoice oInvoice = m_oDataAccess.GetFullInvoice(oInvoiceList[0].InvoiceID);
                    this.LoadInput(oInvoice);
                }

                if (m_bMPInvoiceCreate)
                {
                    if (m_searchFilterType == SearchSalesOrderFilterType.SearchMultipleInvoices 
                        || m_oDataAccess.GetNumberOfUninvoicedWorkOrders(m_oSalesOrder.QuoteID.ToString()) > 0)
                    {
                        // When the order has no invoices yet, "new" becomes the only combo entry,
                        // but it is not selected here.
                        cbInvoices.Items.Add("new");
                    }
                }
            }
            // The cursor is set back to the default only when the method reaches this line.
            this.Cursor = Cursors.Default;
        }
    }
}
