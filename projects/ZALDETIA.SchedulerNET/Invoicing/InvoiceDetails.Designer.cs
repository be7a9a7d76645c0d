using System;
using System.Windows.Forms;
using System.Drawing;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    public partial class InvoiceDetails :  UserControl
    {
        #region Windows Form Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(InvoiceDetails));
            this.cmWorkOrderMenu = new System.Windows.Forms.ContextMenu();
            this.miEditQuantity = new System.Windows.Forms.MenuItem();
            this.adddelToolbar = new System.Windows.Forms.ToolStrip();
            this.btnSave = new System.Windows.Forms.ToolStripButton();
            this.btnPrint = new System.Windows.Forms.ToolStripButton();
            this.btnPrintNow = new System.Windows.Forms.ToolStripButton();
            this.btnPrintInvoices = new System.Windows.Forms.ToolStripButton();
            this.btnFax = new System.Windows.Forms.ToolStripButton();
            this.btnFaxNow = new System.Windows.Forms.ToolStripButton();
            this.btnSendInvoices = new System.Windows.Forms.ToolStripButton();
            this.btnRefresh = new System.Windows.Forms.ToolStripButton();
            this.btnNextNewInvoice = new System.Windows.Forms.ToolStripButton();
            this.btnPrintSummary = new System.Windows.Forms.ToolStripButton();
            this.ttToolTip = new System.Windows.Forms.ToolTip(this.components);
            this.dtpInvoiceDate = new System.Windows.Forms.DateTimePicker();
            this.tabInvoice = new System.Windows.Forms.TabControl();
            this.tpCost = new System.Windows.Forms.TabPage();
            this.pnlCurrentInvoiceRight = new System.Windows.Forms.Panel();
            this.pnlRetentionCharges = new System.Windows.Forms.Panel();
            this.lblRetentionCharges = new System.Windows.Forms.Label();
            this.txtRetentionCharges = new System.Windows.Forms.TextBox();
            this.pnlInsurance = new System.Windows.Forms.Panel();
            this.txtInsurance = new System.Windows.Forms.TextBox();
            this.lblInsurance = new System.Windows.Forms.Label();
            this.btnInsurance = new System.Windows.Forms.Button();
            this.pnlInstallationCharges = new System.Windows.Forms.Panel();
            this.lblInstallationCharges = new System.Windows.Forms.Label();
            this.txtInstallationCharges = new System.Windows.Forms.TextBox();
            this.pnlExtraCharges = new System.Windows.Forms.Panel();
            this.txtExtraCharges = new System.Windows.Forms.TextBox();
            this.lblExtraCharges = new System.Windows.Forms.Label();
            this.pnlSetupCharges = new System.Windows.Forms.Panel();
            this.txtSetupCharges = new System.Windows.Forms.TextBox();
            this.lblSetupCharges = new System.Windows.Forms.Label();
            this.btnSetupCharges = new System.Windows.Forms.Button();
            this.pnlLaborDealerSystem = new System.Windows.Forms.Panel();
            this.lblLaborDealerSystem = new System.Windows.Forms.Label();
            this.txtLaborDealerSystem = new System.Windows.Forms.TextBox();
            this.pnlFreight = new System.Windows.Forms.Panel();
            this.lblFreightDealerSystem = new System.Windows.Forms.Label();
            this.txtFreightDealerSystem = new System.Windows.Forms.TextBox();
            this.pnlMisc = new System.Windows.Forms.Panel();
            this.lblMisc = new System.Windows.Forms.Label();
            this.txtMisc = new System.Windows.Forms.TextBox();
            this.pnlPackaging = new System.Windows.Forms.Panel();
            this.lblPackaging = new System.Windows.Forms.Label();
            this.txtPackaging = new System.Windows.Forms.TextBox();
            this.btnPackagingList = new System.Windows.Forms.Button();
            this.pnlShipping = new System.Windows.Forms.Panel();
            this.lblShipping = new System.Windows.Forms.Label();
            this.txtShippingNHandling = new System.Windows.Forms.TextBox();
            this.pnlCurrentInvoiceLeft = new System.Windows.Forms.Panel();
            this.pnlDiscount = new System.Windows.Forms.Panel();
            this.lblDiscount = new System.Windows.Forms.Label();
            this.txtDiscount = new System.Windows.Forms.TextBox();
            this.pnlSurtax = new System.Windows.Forms.Panel();
            this.lblSurtaxRate = new System.Windows.Forms.Label();
            this.txtSurTax = new System.Windows.Forms.TextBox();
            this.lblSurtax = new System.Windows.Forms.Label();
            this.pnlSalesTax2 = new System.Windows.Forms.Panel();
            this.txtSalesTax2 = new System.Windows.Forms.TextBox();
            this.lblTax2 = new System.Windows.Forms.Label();
            this.lblSalesTax2 = new System.Windows.Forms.Label();
            this.pnlSalesTax1 = new System.Windows.Forms.Panel();
            this.txtSalesTax1 = new System.Windows.Forms.TextBox();
            this.lblSalesTax1 = new System.Windows.Forms.Label();
            this.lblTax1 = new System.Windows.Forms.Label();
            this.pnlCashDeposit = new System.Windows.Forms.Panel();
            this.txtCashDeposits = new System.Windows.Forms.TextBox();
            this.lblCashDeposits = new System.Windows.Forms.Label();
            this.pnlCredit = new System.Windows.Forms.Panel();
            this.txtCredits = new System.Windows.Forms.TextBox();
            this.lblTotalCredit = new System.Windows.Forms.Label();
            this.pnlSubtotal = new System.Windows.Forms.Panel();
            this.lblSubtotal = new System.Windows.Forms.Label();
            this.txtSubTotal = new System.Windows.Forms.TextBox();
            this.txtTotalDue = new System.Windows.Forms.TextBox();
            this.lblTotalDue = new System.Windows.Forms.Label();
            this.tpExistingCosts = new System.Windows.Forms.TabPage();
            this.lblExistingInvoiced = new System.Windows.Forms.Label();
            this.lblExistingSalesOrder = new System.Windows.Forms.Label();
            this.pnlExistingSalesOrder = new System.Windows.Forms.Panel();
            this.pnlExistingInsurance = new System.Windows.Forms.Panel();
            this.txtInvInsurance = new System.Windows.Forms.TextBox();
            this.txtSOInsurance = new System.Windows.Forms.TextBox();
            this.lblExistingInsurance = new System.Windows.Forms.Label();
            this.pnlSOInstallationCharges = new System.Windows.Forms.Panel();
            this.txtInvInstallationCharges = new System.Windows.Forms.TextBox();
            this.txtSOInstallationCharges = new System.Windows.Forms.TextBox();
            this.lblSOInstallationCharges = new System.Windows.Forms.Label();
            this.pnlSOSurtax = new System.Windows.Forms.Panel();
            this.lblExistingSurtaxRate = new System.Windows.Forms.Label();
            this.txtInvSurtax = new System.Windows.Forms.TextBox();
            this.txtSOSurtax = new System.Windows.Forms.TextBox();
            this.lblExistingSurtax = new System.Windows.Forms.Label();
            this.pnlSODiscount = new System.Windows.Forms.Panel();
            this.txtInvDiscount = new System.Windows.Forms.TextBox();
            this.txtSODiscount = new System.Windows.Forms.TextBox();
            this.lblExistingDiscount = new System.Windows.Forms.Label();
            this.pnlSOSetupCharges = new System.Windows.Forms.Panel();
            this.txtInvSetupCharges = new System.Windows.Forms.TextBox();
            this.txtSOSetupCharges = new System.Windows.Forms.TextBox();
            this.lblExistingSetupCharges = new System.Windows.Forms.Label();
            this.pnlSOLaborDealerSystem = new System.Windows.Forms.Panel();
            this.txtInvoicedLaborDealerSystem = new System.Windows.Forms.TextBox();
            this.txtSOLaborDealerSystem = new System.Windows.Forms.TextBox();
            this.lblExistingLabor = new System.Windows.Forms.Label();
            this.pnlSOFreightDealerSystem = new System.Windows.Forms.Panel();
            this.txtInvoicedFreightDealerSystem = new System.Windows.Forms.TextBox();
            this.txtSOFreightDealerSystem = new System.Windows.Forms.TextBox();
            this.lblExistingFreight = new System.Windows.Forms.Label();
            this.pnlSOMisc = new System.Windows.Forms.Panel();
            this.txtInvoicedMisc = new System.Windows.Forms.TextBox();
            this.txtSalesOrderMisc = new System.Windows.Forms.TextBox();
            this.lblExistingMisc = new System.Windows.Forms.Label();
            this.pnlSOPackaging = new System.Windows.Forms.Panel();
            this.txtInvoicedPackaging = new System.Windows.Forms.TextBox();
            this.txtSalesOrderPackaging = new System.Windows.Forms.TextBox();
            this.lblExistingPackaging = new System.Windows.Forms.Label();
            this.pnlSOShipping = new System.Windows.Forms.Panel();
            this.txtInvoicedShippingAndHandlingCharges = new System.Windows.Forms.TextBox();
            this.txtSalesOrderShippingAndHandlingCharges = new System.Windows.Forms.TextBox();
            this.lblExistingShipping = new System.Windows.Forms.Label();
            this.pnlSOSalesTax2 = new System.Windows.Forms.Panel();
            this.txtInvoicedSalesTax2 = new System.Windows.Forms.TextBox();
            this.txtSalesOrderSalesTax2 = new System.Windows.Forms.TextBox();
            this.lblExistingSalesTax2Value = new System.Windows.Forms.Label();
            this.lblExistingSalesTax2 = new System.Windows.Forms.Label();
            this.pnlSOSalesTax1 = new System.Windows.Forms.Panel();
            this.txtInvoicedSalesTax1 = new System.Windows.Forms.TextBox();
            this.txtSalesOrderSalesTax1 = new System.Windows.Forms.TextBox();
            this.lblExistingSalesTax1Value = new System.Windows.Forms.Label();
            this.lblExistingSalesTax1 = new System.Windows.Forms.Label();
            this.pnlSOCashDeposit = new System.Windows.Forms.Panel();
            this.txtInvoicedCashDeposits = new System.Windows.Forms.TextBox();
            this.lblExistingCashDeposit = new System.Windows.Forms.Label();
            this.txtSalesOrderCashDeposits = new System.Windows.Forms.TextBox();
            this.tpAddresses = new System.Windows.Forms.TabPage();
            this.grpShipAddress = new System.Windows.Forms.GroupBox();
            this.lblShipAddress4 = new System.Windows.Forms.Label();
            this.lblShipFax = new System.Windows.Forms.Label();
            this.lblShipPhone = new System.Windows.Forms.Label();
            this.lblShipAddress3 = new System.Windows.Forms.Label();
            this.lblShipAddress2 = new System.Windows.Forms.Label();
            this.lblShipAddress1 = new System.Windows.Forms.Label();
            this.lblShipName = new System.Windows.Forms.Label();
            this.grpBillAddress = new System.Windows.Forms.GroupBox();
            this.lblBillAddress4 = new System.Windows.Forms.Label();
            this.lblBillFax = new System.Windows.Forms.Label();
            this.lblBillPhone = new System.Windows.Forms.Label();
            this.lblBillAddress3 = new System.Windows.Forms.Label();
            this.lblBillAddress2 = new System.Windows.Forms.Label();
            this.lblBillAddress1 = new System.Windows.Forms.Label();
            this.lblBillName = new System.Windows.Forms.Label();
            this.tpNotes = new System.Windows.Forms.TabPage();
            this.txbMemo = new System.Windows.Forms.TextBox();
            this.lblNotesMemo = new System.Windows.Forms.Label();
            this.lblExtraData = new System.Windows.Forms.Label();
            this.txtExtraData = new System.Windows.Forms.TextBox();
            this.splitInvoice = new System.Windows.Forms.SplitContainer();
            this.SplitUpperPanel = new ZALDETIA.SchedulerNET.Invoicing.PanelNoScrollToControl();
            this.lvLineItems = new System.Windows.Forms.ListView();
            this.chQuantity = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chQuantityShipped = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chQuantityInvoiced = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chQuantityInInvoice = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chCurrentQuantityInvoiced = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chLine = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chDescription = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chUnitPrice = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chAmount = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chUnitRetention = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chInvoicedInstallationCharges = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chInvoiceInstallationCharges = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chToBeInvoicedInstallationCharges = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chTaxExempt = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chExtraCharges = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.lvSalesInfo = new System.Windows.Forms.ListView();
            this.chSalesPerson = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chPONumber = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chShipDate = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chShippingMethod = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.chTerms = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.panel1 = new System.Windows.Forms.Panel();
            this.cbInvoices = new System.Windows.Forms.ComboBox();
            this.lblInvoicedOn = new System.Windows.Forms.Label();
            this.lblMultipleInvoice = new System.Windows.Forms.Label();
            this.chbPrinted = new System.Windows.Forms.CheckBox();
            this.lblInvoice = new System.Windows.Forms.Label();
            this.btnApplyCredit = new System.Windows.Forms.Button();
            this.adddelToolbar.SuspendLayout();
            this.tabInvoice.SuspendLayout();
            this.tpCost.SuspendLayout();
            this.pnlCurrentInvoiceRight.SuspendLayout();
            this.pnlRetentionCharges.SuspendLayout();
            this.pnlInsurance.SuspendLayout();
            this.pnlInstallationCharges.SuspendLayout();
            this.pnlExtraCharges.SuspendLayout();
            this.pnlSetupCharges.SuspendLayout();
            this.pnlLaborDealerSystem.SuspendLayout();
            this.pnlFreight.SuspendLayout();
            this.pnlMisc.SuspendLayout();
            this.pnlPackaging.SuspendLayout();
            this.pnlShipping.SuspendLayout();
            this.pnlCurrentInvoiceLeft.SuspendLayout();
            this.pnlDiscount.SuspendLayout();
            this.pnlSurtax.SuspendLayout();
            this.pnlSalesTax2.SuspendLayout();
            this.pnlSalesTax1.SuspendLayout();
            this.pnlCashDeposit.SuspendLayout();
            this.pnlCredit.SuspendLayout();
            this.pnlSubtotal.SuspendLayout();
            this.tpExistingCosts.SuspendLayout();
            this.pnlExistingSalesOrder.SuspendLayout();
            this.pnlExistingInsurance.SuspendLayout();
            this.pnlSOInstallationCharges.SuspendLayout();
            this.pnlSOSurtax.SuspendLayout();
            this.pnlSODiscount.SuspendLayout();
            this.pnlSOSetupCharges.SuspendLayout();
            this.pnlSOLaborDealerSystem.SuspendLayout();
            this.pnlSOFreightDealerSystem.SuspendLayout();
            this.pnlSOMisc.SuspendLayout();
            this.pnlSOPackaging.SuspendLayout();
            this.pnlSOShipping.SuspendLayout();
            this.pnlSOSalesTax2.SuspendLayout();
            this.pnlSOSalesTax1.SuspendLayout();
            this.pnlSOCashDeposit.SuspendLayout();
            this.tpAddresses.SuspendLayout();
            this.grpShipAddress.SuspendLayout();
            this.grpBillAddress.SuspendLayout();
            this.tpNotes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitInvoice)).BeginInit();
            this.splitInvoice.Panel1.SuspendLayout();
            this.splitInvoice.Panel2.SuspendLayout();
            this.splitInvoice.SuspendLayout();
            this.SplitUpperPanel.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmWorkOrderMenu
            // 
            this.cmWorkOrderMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miEditQuantity});
            this.cmWorkOrderMenu.Popup += new System.EventHandler(this.cmWorkOrderMenu_Popup);
            // 
            // miEditQuantity
            // 
            this.miEditQuantity.Index = 0;
            this.miEditQuantity.Text = "Edit";
            this.miEditQuantity.Click += new System.EventHandler(this.miEditQuantity_Click);
            // 
            // adddelToolbar
            // 
            this.adddelToolbar.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.adddelToolbar.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.adddelToolbar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnSave,
            this.btnPrint,
            this.btnPrintNow,
            this.btnPrintInvoices,
            this.btnFax,
            this.btnFaxNow,
            this.btnSendInvoices,
            this.btnRefresh,
            this.btnNextNewInvoice,
            this.btnPrintSummary});
            this.adddelToolbar.Location = new System.Drawing.Point(0, 0);
            this.adddelToolbar.Name = "adddelToolbar";
            this.adddelToolbar.Size = new System.Drawing.Size(768, 27);
            this.adddelToolbar.TabIndex = 0;
            // 
            // btnSave
            // 
            this.btnSave.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPInvoice;
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(55, 24);
            this.btnSave.Text = "Save";
            this.btnSave.ToolTipText = "Save Invoice";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnPrint
            // 
            this.btnPrint.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnPrint.Name = "btnPrint";
            this.btnPrint.Size = new System.Drawing.Size(56, 24);
            this.btnPrint.Text = "Print";
            this.btnPrint.ToolTipText = "Print Invoice";
            this.btnPrint.Click += new System.EventHandler(this.btnPrint_Click);
            // 
            // btnPrintNow
            // 
            this.btnPrintNow.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnPrintNow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnPrintNow.Name = "btnPrintNow";
            this.btnPrintNow.Size = new System.Drawing.Size(84, 24);
            this.btnPrintNow.Text = "Print Now";
            this.btnPrintNow.ToolTipText = "Print Invoice for this Client";
            this.btnPrintNow.Visible = false;
            this.btnPrintNow.Click += new System.EventHandler(this.btnPrintNow_Click);
            // 
            // btnPrintInvoices
            // 
            this.btnPrintInvoices.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnPrintInvoices.Name = "btnPrintInvoices";
            this.btnPrintInvoices.Size = new System.Drawing.Size(102, 24);
            this.btnPrintInvoices.Text = "Print Invoices";
            this.btnPrintInvoices.ToolTipText = "Print multiple invoices";
            this.btnPrintInvoices.Click += new System.EventHandler(this.btnPrintInvoices_Click);
            // 
            // btnFax
            // 
            this.btnFax.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnFax.Name = "btnFax";
            this.btnFax.Size = new System.Drawing.Size(49, 24);
            this.btnFax.Text = "Fax";
            this.btnFax.ToolTipText = "Fax";
            this.btnFax.Click += new System.EventHandler(this.btnFax_Click);
            // 
            // btnFaxNow
            // 
            this.btnFaxNow.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnFaxNow.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.btnFaxNow.Name = "btnFaxNow";
            this.btnFaxNow.Size = new System.Drawing.Size(77, 24);
            this.btnFaxNow.Text = "Fax Now";
            this.btnFaxNow.ToolTipText = "Fax Invoice for this Client";
            this.btnFaxNow.Visible = false;
            this.btnFaxNow.Click += new System.EventHandler(this.btnFaxNow_Click);
            // 
            // btnSendInvoices
            // 
            this.btnSendInvoices.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnSendInvoices.Name = "btnSendInvoices";
            this.btnSendInvoices.Size = new System.Drawing.Size(103, 24);
            this.btnSendInvoices.Text = "Send Invoices";
            this.btnSendInvoices.ToolTipText = "Send multiple invoices";
            this.btnSendInvoices.Click += new System.EventHandler(this.btnSendnvoices_Click);
            // 
            // btnRefresh
            // 
            this.btnRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.btnRefresh.Name = "btnRefresh";
            this.btnRefresh.Size = new System.Drawing.Size(70, 24);
            this.btnRefresh.Text = "Refresh";
            this.btnRefresh.ToolTipText = "Refresh Current Invoice";
            this.btnRefresh.Click += new System.EventHandler(this.btnRefresh_Click);
            // 
            // btnNextNewInvoice
            // 
            this.btnNextNewInvoice.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPInvoiceNext;
            this.btnNextNewInvoice.Name = "btnNextNewInvoice";
            this.btnNextNewInvoice.Size = new System.Drawing.Size(106, 24);
            this.btnNextNewInvoice.Text = "Save and Next";
            this.btnNextNewInvoice.ToolTipText = "Save Current Invoice and Create Next Available Invoice";
            this.btnNextNewInvoice.Click += new System.EventHandler(this.btnNextNewInvoice_Click);
            // 
            // btnPrintSummary
            // 
            this.btnPrintSummary.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.btnPrintSummary.Name = "btnPrintSummary";
            this.btnPrintSummary.Size = new System.Drawing.Size(110, 24);
            this.btnPrintSummary.Text = "Print Summary";
            this.btnPrintSummary.Click += new System.EventHandler(this.btnPrintSummary_Click);
            // 
            // dtpInvoiceDate
            // 
            this.dtpInvoiceDate.Location = new System.Drawing.Point(84, 54);
            this.dtpInvoiceDate.Name = "dtpInvoiceDate";
            this.dtpInvoiceDate.Size = new System.Drawing.Size(188, 20);
            this.dtpInvoiceDate.TabIndex = 3;
            this.ttToolTip.SetToolTip(this.dtpInvoiceDate, "This date will be used when new invoice(s) is saved");
            this.dtpInvoiceDate.ValueChanged += new System.EventHandler(this.dtpInvoiceDate_ValueChanged);
            // 
            // tabInvoice
            // 
            this.tabInvoice.Controls.Add(this.tpCost);
            this.tabInvoice.Controls.Add(this.tpExistingCosts);
            this.tabInvoice.Controls.Add(this.tpAddresses);
            this.tabInvoice.Controls.Add(this.tpNotes);
            this.tabInvoice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabInvoice.Location = new System.Drawing.Point(0, 0);
            this.tabInvoice.Name = "tabInvoice";
            this.tabInvoice.SelectedIndex = 0;
            this.tabInvoice.Size = new System.Drawing.Size(768, 392);
            this.tabInvoice.TabIndex = 0;
            // 
            // tpCost
            // 
            this.tpCost.AutoScroll = true;
            this.tpCost.Controls.Add(this.pnlCurrentInvoiceRight);
            this.tpCost.Controls.Add(this.pnlCurrentInvoiceLeft);
            this.tpCost.Controls.Add(this.txtTotalDue);
            this.tpCost.Controls.Add(this.lblTotalDue);
            this.tpCost.Location = new System.Drawing.Point(4, 22);
            this.tpCost.Name = "tpCost";
            this.tpCost.Padding = new System.Windows.Forms.Padding(3);
            this.tpCost.Size = new System.Drawing.Size(760, 366);
            this.tpCost.TabIndex = 0;
            this.tpCost.Text = "Current Invoice Costs";
            this.tpCost.UseVisualStyleBackColor = true;
            // 
            // pnlCurrentInvoiceRight
            // 
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlRetentionCharges);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlInsurance);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlInstallationCharges);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlExtraCharges);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlSetupCharges);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlLaborDealerSystem);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlFreight);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlMisc);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlPackaging);
            this.pnlCurrentInvoiceRight.Controls.Add(this.pnlShipping);
            this.pnlCurrentInvoiceRight.Location = new System.Drawing.Point(275, 6);
            this.pnlCurrentInvoiceRight.Name = "pnlCurrentInvoiceRight";
            this.pnlCurrentInvoiceRight.Size = new System.Drawing.Size(223, 277);
            this.pnlCurrentInvoiceRight.TabIndex = 3;
            // 
            // pnlRetentionCharges
            // 
            this.pnlRetentionCharges.Controls.Add(this.lblRetentionCharges);
            this.pnlRetentionCharges.Controls.Add(this.txtRetentionCharges);
            this.pnlRetentionCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlRetentionCharges.Location = new System.Drawing.Point(0, 225);
            this.pnlRetentionCharges.Name = "pnlRetentionCharges";
            this.pnlRetentionCharges.Size = new System.Drawing.Size(223, 25);
            this.pnlRetentionCharges.TabIndex = 64;
            // 
            // lblRetentionCharges
            // 
            this.lblRetentionCharges.AutoSize = true;
            this.lblRetentionCharges.Location = new System.Drawing.Point(3, 6);
            this.lblRetentionCharges.Name = "lblRetentionCharges";
            this.lblRetentionCharges.Size = new System.Drawing.Size(97, 13);
            this.lblRetentionCharges.TabIndex = 44;
            this.lblRetentionCharges.Text = "Retention charges:";
            // 
            // txtRetentionCharges
            // 
            this.txtRetentionCharges.Location = new System.Drawing.Point(117, 3);
            this.txtRetentionCharges.Name = "txtRetentionCharges";
            this.txtRetentionCharges.ReadOnly = true;
            this.txtRetentionCharges.Size = new System.Drawing.Size(99, 20);
            this.txtRetentionCharges.TabIndex = 6;
            // 
            // pnlInsurance
            // 
            this.pnlInsurance.Controls.Add(this.txtInsurance);
            this.pnlInsurance.Controls.Add(this.lblInsurance);
            this.pnlInsurance.Controls.Add(this.btnInsurance);
            this.pnlInsurance.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlInsurance.Location = new System.Drawing.Point(0, 200);
            this.pnlInsurance.Name = "pnlInsurance";
            this.pnlInsurance.Size = new System.Drawing.Size(223, 25);
            this.pnlInsurance.TabIndex = 8;
            // 
            // txtInsurance
            // 
            this.txtInsurance.Location = new System.Drawing.Point(117, 3);
            this.txtInsurance.Name = "txtInsurance";
            this.txtInsurance.ReadOnly = true;
            this.txtInsurance.Size = new System.Drawing.Size(99, 20);
            this.txtInsurance.TabIndex = 2;
            this.txtInsurance.TabStop = false;
            // 
            // lblInsurance
            // 
            this.lblInsurance.AutoSize = true;
            this.lblInsurance.Location = new System.Drawing.Point(3, 6);
            this.lblInsurance.Name = "lblInsurance";
            this.lblInsurance.Size = new System.Drawing.Size(57, 13);
            this.lblInsurance.TabIndex = 0;
            this.lblInsurance.Text = "Insurance:";
            // 
            // btnInsurance
            // 
            this.btnInsurance.Image = ((System.Drawing.Image)(resources.GetObject("btnInsurance.Image")));
            this.btnInsurance.Location = new System.Drawing.Point(88, 1);
            this.btnInsurance.Name = "btnInsurance";
            this.btnInsurance.Size = new System.Drawing.Size(24, 23);
            this.btnInsurance.TabIndex = 1;
            this.btnInsurance.Click += new System.EventHandler(this.btnInsurance_Click);
            // 
            // pnlInstallationCharges
            // 
            this.pnlInstallationCharges.Controls.Add(this.lblInstallationCharges);
            this.pnlInstallationCharges.Controls.Add(this.txtInstallationCharges);
            this.pnlInstallationCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlInstallationCharges.Location = new System.Drawing.Point(0, 175);
            this.pnlInstallationCharges.Name = "pnlInstallationCharges";
            this.pnlInstallationCharges.Size = new System.Drawing.Size(223, 25);
            this.pnlInstallationCharges.TabIndex = 7;
            // 
            // lblInstallationCharges
            // 
            this.lblInstallationCharges.AutoSize = true;
            this.lblInstallationCharges.Location = new System.Drawing.Point(3, 6);
            this.lblInstallationCharges.Name = "lblInstallationCharges";
            this.lblInstallationCharges.Size = new System.Drawing.Size(101, 13);
            this.lblInstallationCharges.TabIndex = 0;
            this.lblInstallationCharges.Text = "Installation charges:";
            // 
            // txtInstallationCharges
            // 
            this.txtInstallationCharges.Location = new System.Drawing.Point(117, 3);
            this.txtInstallationCharges.Name = "txtInstallationCharges";
            this.txtInstallationCharges.ReadOnly = true;
            this.txtInstallationCharges.Size = new System.Drawing.Size(99, 20);
            this.txtInstallationCharges.TabIndex = 1;
            // 
            // pnlExtraCharges
            // 
            this.pnlExtraCharges.Controls.Add(this.txtExtraCharges);
            this.pnlExtraCharges.Controls.Add(this.lblExtraCharges);
            this.pnlExtraCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlExtraCharges.Location = new System.Drawing.Point(0, 150);
            this.pnlExtraCharges.Name = "pnlExtraCharges";
            this.pnlExtraCharges.Size = new System.Drawing.Size(223, 25);
            this.pnlExtraCharges.TabIndex = 6;
            // 
            // txtExtraCharges
            // 
            this.txtExtraCharges.Location = new System.Drawing.Point(117, 3);
            this.txtExtraCharges.Name = "txtExtraCharges";
            this.txtExtraCharges.ReadOnly = true;
            this.txtExtraCharges.Size = new System.Drawing.Size(99, 20);
            this.txtExtraCharges.TabIndex = 1;
            this.txtExtraCharges.TabStop = false;
            // 
            // lblExtraCharges
            // 
            this.lblExtraCharges.AutoSize = true;
            this.lblExtraCharges.Location = new System.Drawing.Point(3, 6);
            this.lblExtraCharges.Name = "lblExtraCharges";
            this.lblExtraCharges.Size = new System.Drawing.Size(75, 13);
            this.lblExtraCharges.TabIndex = 0;
            this.lblExtraCharges.Text = "Extra charges:";
            // 
            // pnlSetupCharges
            // 
            this.pnlSetupCharges.Controls.Add(this.txtSetupCharges);
            this.pnlSetupCharges.Controls.Add(this.lblSetupCharges);
            this.pnlSetupCharges.Controls.Add(this.btnSetupCharges);
            this.pnlSetupCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSetupCharges.Location = new System.Drawing.Point(0, 125);
            this.pnlSetupCharges.Name = "pnlSetupCharges";
            this.pnlSetupCharges.Size = new System.Drawing.Size(223, 25);
            this.pnlSetupCharges.TabIndex = 5;
            // 
            // txtSetupCharges
            // 
            this.txtSetupCharges.Location = new System.Drawing.Point(117, 3);
            this.txtSetupCharges.Name = "txtSetupCharges";
            this.txtSetupCharges.ReadOnly = true;
            this.txtSetupCharges.Size = new System.Drawing.Size(99, 20);
            this.txtSetupCharges.TabIndex = 2;
            this.txtSetupCharges.TabStop = false;
            // 
            // lblSetupCharges
            // 
            this.lblSetupCharges.AutoSize = true;
            this.lblSetupCharges.Location = new System.Drawing.Point(3, 6);
            this.lblSetupCharges.Name = "lblSetupCharges";
            this.lblSetupCharges.Size = new System.Drawing.Size(79, 13);
            this.lblSetupCharges.TabIndex = 0;
            this.lblSetupCharges.Text = "Setup charges:";
            // 
            // btnSetupCharges
            // 
            this.btnSetupCharges.Image = ((System.Drawing.Image)(resources.GetObject("btnSetupCharges.Image")));
            this.btnSetupCharges.Location = new System.Drawing.Point(88, 1);
            this.btnSetupCharges.Name = "btnSetupCharges";
            this.btnSetupCharges.Size = new System.Drawing.Size(24, 23);
            this.btnSetupCharges.TabIndex = 1;
            this.btnSetupCharges.Click += new System.EventHandler(this.btnSetupCharges_Click);
            // 
            // pnlLaborDealerSystem
            // 
            this.pnlLaborDealerSystem.Controls.Add(this.lblLaborDealerSystem);
            this.pnlLaborDealerSystem.Controls.Add(this.txtLaborDealerSystem);
            this.pnlLaborDealerSystem.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlLaborDealerSystem.Location = new System.Drawing.Point(0, 100);
            this.pnlLaborDealerSystem.Name = "pnlLaborDealerSystem";
            this.pnlLaborDealerSystem.Size = new System.Drawing.Size(223, 25);
            this.pnlLaborDealerSystem.TabIndex = 4;
            // 
            // lblLaborDealerSystem
            // 
            this.lblLaborDealerSystem.AutoSize = true;
            this.lblLaborDealerSystem.Location = new System.Drawing.Point(3, 6);
            this.lblLaborDealerSystem.Name = "lblLaborDealerSystem";
            this.lblLaborDealerSystem.Size = new System.Drawing.Size(37, 13);
            this.lblLaborDealerSystem.TabIndex = 0;
            this.lblLaborDealerSystem.Text = "Labor:";
            // 
            // txtLaborDealerSystem
            // 
            this.txtLaborDealerSystem.Location = new System.Drawing.Point(117, 3);
            this.txtLaborDealerSystem.Name = "txtLaborDealerSystem";
            this.txtLaborDealerSystem.Size = new System.Drawing.Size(99, 20);
            this.txtLaborDealerSystem.TabIndex = 1;
            this.txtLaborDealerSystem.TextChanged += new System.EventHandler(this.txtLaborDealerSystem_TextChanged);
            // 
            // pnlFreight
            // 
            this.pnlFreight.Controls.Add(this.lblFreightDealerSystem);
            this.pnlFreight.Controls.Add(this.txtFreightDealerSystem);
            this.pnlFreight.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlFreight.Location = new System.Drawing.Point(0, 75);
            this.pnlFreight.Name = "pnlFreight";
            this.pnlFreight.Size = new System.Drawing.Size(223, 25);
            this.pnlFreight.TabIndex = 3;
            // 
            // lblFreightDealerSystem
            // 
            this.lblFreightDealerSystem.AutoSize = true;
            this.lblFreightDealerSystem.Location = new System.Drawing.Point(3, 6);
            this.lblFreightDealerSystem.Name = "lblFreightDealerSystem";
            this.lblFreightDealerSystem.Size = new System.Drawing.Size(42, 13);
            this.lblFreightDealerSystem.TabIndex = 0;
            this.lblFreightDealerSystem.Text = "Freight:";
            // 
            // txtFreightDealerSystem
            // 
            this.txtFreightDealerSystem.Location = new System.Drawing.Point(117, 3);
            this.txtFreightDealerSystem.Name = "txtFreightDealerSystem";
            this.txtFreightDealerSystem.Size = new System.Drawing.Size(99, 20);
            this.txtFreightDealerSystem.TabIndex = 1;
            this.txtFreightDealerSystem.TextChanged += new System.EventHandler(this.txtFreightDealerSystem_TextChanged);
            // 
            // pnlMisc
            // 
            this.pnlMisc.Controls.Add(this.lblMisc);
            this.pnlMisc.Controls.Add(this.txtMisc);
            this.pnlMisc.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlMisc.Location = new System.Drawing.Point(0, 50);
            this.pnlMisc.Name = "pnlMisc";
            this.pnlMisc.Size = new System.Drawing.Size(223, 25);
            this.pnlMisc.TabIndex = 2;
            // 
            // lblMisc
            // 
            this.lblMisc.AutoSize = true;
            this.lblMisc.Location = new System.Drawing.Point(3, 6);
            this.lblMisc.Name = "lblMisc";
            this.lblMisc.Size = new System.Drawing.Size(77, 13);
            this.lblMisc.TabIndex = 0;
            this.lblMisc.Text = "Miscellaneous:";
            // 
            // txtMisc
            // 
            this.txtMisc.Location = new System.Drawing.Point(117, 3);
            this.txtMisc.Name = "txtMisc";
            this.txtMisc.Size = new System.Drawing.Size(99, 20);
            this.txtMisc.TabIndex = 1;
            this.txtMisc.TextChanged += new System.EventHandler(this.txtMisc_TextChanged);
            // 
            // pnlPackaging
            // 
            this.pnlPackaging.Controls.Add(this.lblPackaging);
            this.pnlPackaging.Controls.Add(this.txtPackaging);
            this.pnlPackaging.Controls.Add(this.btnPackagingList);
            this.pnlPackaging.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlPackaging.Location = new System.Drawing.Point(0, 25);
            this.pnlPackaging.Name = "pnlPackaging";
            this.pnlPackaging.Size = new System.Drawing.Size(223, 25);
            this.pnlPackaging.TabIndex = 1;
            // 
            // lblPackaging
            // 
            this.lblPackaging.AutoSize = true;
            this.lblPackaging.Location = new System.Drawing.Point(3, 6);
            this.lblPackaging.Name = "lblPackaging";
            this.lblPackaging.Size = new System.Drawing.Size(61, 13);
            this.lblPackaging.TabIndex = 0;
            this.lblPackaging.Text = "Packaging:";
            // 
            // txtPackaging
            // 
            this.txtPackaging.Location = new System.Drawing.Point(117, 3);
            this.txtPackaging.Name = "txtPackaging";
            this.txtPackaging.Size = new System.Drawing.Size(99, 20);
            this.txtPackaging.TabIndex = 2;
            this.txtPackaging.TextChanged += new System.EventHandler(this.txtPackaging_TextChanged);
            // 
            // btnPackagingList
            // 
            this.btnPackagingList.Image = ((System.Drawing.Image)(resources.GetObject("btnPackagingList.Image")));
            this.btnPackagingList.Location = new System.Drawing.Point(88, 1);
            this.btnPackagingList.Name = "btnPackagingList";
            this.btnPackagingList.Size = new System.Drawing.Size(24, 23);
            this.btnPackagingList.TabIndex = 1;
            this.btnPackagingList.Visible = false;
            this.btnPackagingList.Click += new System.EventHandler(this.btnPackagingList_Click);
            // 
            // pnlShipping
            // 
            this.pnlShipping.Controls.Add(this.lblShipping);
            this.pnlShipping.Controls.Add(this.txtShippingNHandling);
            this.pnlShipping.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlShipping.Location = new System.Drawing.Point(0, 0);
            this.pnlShipping.Name = "pnlShipping";
            this.pnlShipping.Size = new System.Drawing.Size(223, 25);
            this.pnlShipping.TabIndex = 0;
            // 
            // lblShipping
            // 
            this.lblShipping.AutoSize = true;
            this.lblShipping.Location = new System.Drawing.Point(3, 6);
            this.lblShipping.Name = "lblShipping";
            this.lblShipping.Size = new System.Drawing.Size(51, 13);
            this.lblShipping.TabIndex = 0;
            this.lblShipping.Text = "Shipping:";
            // 
            // txtShippingNHandling
            // 
            this.txtShippingNHandling.Location = new System.Drawing.Point(117, 3);
            this.txtShippingNHandling.Name = "txtShippingNHandling";
            this.txtShippingNHandling.Size = new System.Drawing.Size(99, 20);
            this.txtShippingNHandling.TabIndex = 1;
            this.txtShippingNHandling.TextChanged += new System.EventHandler(this.txtShippingNHandling_TextChanged);
            // 
            // pnlCurrentInvoiceLeft
            // 
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlDiscount);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlSurtax);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlSalesTax2);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlSalesTax1);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlCashDeposit);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlCredit);
            this.pnlCurrentInvoiceLeft.Controls.Add(this.pnlSubtotal);
            this.pnlCurrentInvoiceLeft.Location = new System.Drawing.Point(6, 6);
            this.pnlCurrentInvoiceLeft.Name = "pnlCurrentInvoiceLeft";
            this.pnlCurrentInvoiceLeft.Size = new System.Drawing.Size(262, 190);
            this.pnlCurrentInvoiceLeft.TabIndex = 0;
            // 
            // pnlDiscount
            // 
            this.pnlDiscount.Controls.Add(this.lblDiscount);
            this.pnlDiscount.Controls.Add(this.txtDiscount);
            this.pnlDiscount.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlDiscount.Location = new System.Drawing.Point(0, 150);
            this.pnlDiscount.Name = "pnlDiscount";
            this.pnlDiscount.Size = new System.Drawing.Size(262, 25);
            this.pnlDiscount.TabIndex = 6;
            // 
            // lblDiscount
            // 
            this.lblDiscount.AutoSize = true;
            this.lblDiscount.Location = new System.Drawing.Point(3, 6);
            this.lblDiscount.Name = "lblDiscount";
            this.lblDiscount.Size = new System.Drawing.Size(52, 13);
            this.lblDiscount.TabIndex = 0;
            this.lblDiscount.Text = "Discount:";
            // 
            // txtDiscount
            // 
            this.txtDiscount.Location = new System.Drawing.Point(161, 2);
            this.txtDiscount.Name = "txtDiscount";
            this.txtDiscount.Size = new System.Drawing.Size(99, 20);
            this.txtDiscount.TabIndex = 1;
            this.txtDiscount.TextChanged += new System.EventHandler(this.txtDiscount_TextChanged);
            this.txtDiscount.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.KeyPressedDecimal);
            // 
            // pnlSurtax
            // 
            this.pnlSurtax.Controls.Add(this.lblSurtaxRate);
            this.pnlSurtax.Controls.Add(this.txtSurTax);
            this.pnlSurtax.Controls.Add(this.lblSurtax);
            this.pnlSurtax.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSurtax.Location = new System.Drawing.Point(0, 125);
            this.pnlSurtax.Name = "pnlSurtax";
            this.pnlSurtax.Size = new System.Drawing.Size(262, 25);
            this.pnlSurtax.TabIndex = 5;
            // 
            // lblSurtaxRate
            // 
            this.lblSurtaxRate.AutoSize = true;
            this.lblSurtaxRate.Location = new System.Drawing.Point(73, 6);
            this.lblSurtaxRate.Name = "lblSurtaxRate";
            this.lblSurtaxRate.Size = new System.Drawing.Size(42, 13);
            this.lblSurtaxRate.TabIndex = 1;
            this.lblSurtaxRate.Text = "(2.00%)";
            // 
            // txtSurTax
            // 
            this.txtSurTax.Location = new System.Drawing.Point(161, 3);
            this.txtSurTax.Name = "txtSurTax";
            this.txtSurTax.Size = new System.Drawing.Size(99, 20);
            this.txtSurTax.TabIndex = 2;
            this.txtSurTax.TabStop = false;
            // 
            // lblSurtax
            // 
            this.lblSurtax.AutoSize = true;
            this.lblSurtax.Location = new System.Drawing.Point(3, 6);
            this.lblSurtax.Name = "lblSurtax";
            this.lblSurtax.Size = new System.Drawing.Size(40, 13);
            this.lblSurtax.TabIndex = 0;
            this.lblSurtax.Text = "Surtax:";
            // 
            // pnlSalesTax2
            // 
            this.pnlSalesTax2.Controls.Add(this.txtSalesTax2);
            this.pnlSalesTax2.Controls.Add(this.lblTax2);
            this.pnlSalesTax2.Controls.Add(this.lblSalesTax2);
            this.pnlSalesTax2.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSalesTax2.Location = new System.Drawing.Point(0, 100);
            this.pnlSalesTax2.Name = "pnlSalesTax2";
            this.pnlSalesTax2.Size = new System.Drawing.Size(262, 25);
            this.pnlSalesTax2.TabIndex = 4;
            // 
            // txtSalesTax2
            // 
            this.txtSalesTax2.Location = new System.Drawing.Point(161, 2);
            this.txtSalesTax2.Name = "txtSalesTax2";
            this.txtSalesTax2.Size = new System.Drawing.Size(99, 20);
            this.txtSalesTax2.TabIndex = 2;
            this.txtSalesTax2.TextChanged += new System.EventHandler(this.txtSalesTax2_TextChanged);
            // 
            // lblTax2
            // 
            this.lblTax2.AutoSize = true;
            this.lblTax2.Location = new System.Drawing.Point(3, 6);
            this.lblTax2.Name = "lblTax2";
            this.lblTax2.Size = new System.Drawing.Size(62, 13);
            this.lblTax2.TabIndex = 0;
            this.lblTax2.Text = "Sales tax 2:";
            // 
            // lblSalesTax2
            // 
            this.lblSalesTax2.AutoSize = true;
            this.lblSalesTax2.Location = new System.Drawing.Point(73, 6);
            this.lblSalesTax2.Name = "lblSalesTax2";
            this.lblSalesTax2.Size = new System.Drawing.Size(42, 13);
            this.lblSalesTax2.TabIndex = 1;
            this.lblSalesTax2.Text = "(2.00%)";
            // 
            // pnlSalesTax1
            // 
            this.pnlSalesTax1.Controls.Add(this.txtSalesTax1);
            this.pnlSalesTax1.Controls.Add(this.lblSalesTax1);
            this.pnlSalesTax1.Controls.Add(this.lblTax1);
            this.pnlSalesTax1.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSalesTax1.Location = new System.Drawing.Point(0, 75);
            this.pnlSalesTax1.Name = "pnlSalesTax1";
            this.pnlSalesTax1.Size = new System.Drawing.Size(262, 25);
            this.pnlSalesTax1.TabIndex = 3;
            // 
            // txtSalesTax1
            // 
            this.txtSalesTax1.Location = new System.Drawing.Point(161, 4);
            this.txtSalesTax1.Name = "txtSalesTax1";
            this.txtSalesTax1.Size = new System.Drawing.Size(99, 20);
            this.txtSalesTax1.TabIndex = 2;
            this.txtSalesTax1.TextChanged += new System.EventHandler(this.txtSalesTax1_TextChanged);
            // 
            // lblSalesTax1
            // 
            this.lblSalesTax1.AutoSize = true;
            this.lblSalesTax1.Location = new System.Drawing.Point(73, 6);
            this.lblSalesTax1.Name = "lblSalesTax1";
            this.lblSalesTax1.Size = new System.Drawing.Size(42, 13);
            this.lblSalesTax1.TabIndex = 1;
            this.lblSalesTax1.Text = "(5.00%)";
            // 
            // lblTax1
            // 
            this.lblTax1.AutoSize = true;
            this.lblTax1.Location = new System.Drawing.Point(3, 6);
            this.lblTax1.Name = "lblTax1";
            this.lblTax1.Size = new System.Drawing.Size(62, 13);
            this.lblTax1.TabIndex = 0;
            this.lblTax1.Text = "Sales tax 1:";
            // 
            // pnlCashDeposit
            // 
            this.pnlCashDeposit.Controls.Add(this.txtCashDeposits);
            this.pnlCashDeposit.Controls.Add(this.lblCashDeposits);
            this.pnlCashDeposit.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlCashDeposit.Location = new System.Drawing.Point(0, 50);
            this.pnlCashDeposit.Name = "pnlCashDeposit";
            this.pnlCashDeposit.Size = new System.Drawing.Size(262, 25);
            this.pnlCashDeposit.TabIndex = 2;
            // 
            // txtCashDeposits
            // 
            this.txtCashDeposits.Location = new System.Drawing.Point(161, 4);
            this.txtCashDeposits.Name = "txtCashDeposits";
            this.txtCashDeposits.Size = new System.Drawing.Size(99, 20);
            this.txtCashDeposits.TabIndex = 1;
            this.txtCashDeposits.TextChanged += new System.EventHandler(this.txtCashDeposits_TextChanged);
            this.txtCashDeposits.Leave += new System.EventHandler(this.txtCashDeposits_Leave);
            // 
            // lblCashDeposits
            // 
            this.lblCashDeposits.AutoSize = true;
            this.lblCashDeposits.Location = new System.Drawing.Point(3, 6);
            this.lblCashDeposits.Name = "lblCashDeposits";
            this.lblCashDeposits.Size = new System.Drawing.Size(71, 13);
            this.lblCashDeposits.TabIndex = 0;
            this.lblCashDeposits.Text = "Cash deposit:";
            // 
            // pnlCredit
            // 
            this.pnlCredit.Controls.Add(this.txtCredits);
            this.pnlCredit.Controls.Add(this.lblTotalCredit);
            this.pnlCredit.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlCredit.Location = new System.Drawing.Point(0, 25);
            this.pnlCredit.Name = "pnlCredit";
            this.pnlCredit.Size = new System.Drawing.Size(262, 25);
            this.pnlCredit.TabIndex = 1;
            // 
            // txtCredits
            // 
            this.txtCredits.Location = new System.Drawing.Point(161, 3);
            this.txtCredits.Name = "txtCredits";
            this.txtCredits.ReadOnly = true;
            this.txtCredits.Size = new System.Drawing.Size(99, 20);
            this.txtCredits.TabIndex = 1;
            this.txtCredits.TabStop = false;
            this.txtCredits.TextChanged += new System.EventHandler(this.txtCredits_TextChanged);
            // 
            // lblTotalCredit
            // 
            this.lblTotalCredit.AutoSize = true;
            this.lblTotalCredit.Location = new System.Drawing.Point(3, 6);
            this.lblTotalCredit.Name = "lblTotalCredit";
            this.lblTotalCredit.Size = new System.Drawing.Size(63, 13);
            this.lblTotalCredit.TabIndex = 0;
            this.lblTotalCredit.Text = "Total credit:";
            // 
            // pnlSubtotal
            // 
            this.pnlSubtotal.Controls.Add(this.lblSubtotal);
            this.pnlSubtotal.Controls.Add(this.txtSubTotal);
            this.pnlSubtotal.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSubtotal.Location = new System.Drawing.Point(0, 0);
            this.pnlSubtotal.Name = "pnlSubtotal";
            this.pnlSubtotal.Size = new System.Drawing.Size(262, 25);
            this.pnlSubtotal.TabIndex = 0;
            // 
            // lblSubtotal
            // 
            this.lblSubtotal.AutoSize = true;
            this.lblSubtotal.Location = new System.Drawing.Point(3, 6);
            this.lblSubtotal.Name = "lblSubtotal";
            this.lblSubtotal.Size = new System.Drawing.Size(49, 13);
            this.lblSubtotal.TabIndex = 0;
            this.lblSubtotal.Text = "Subtotal:";
            // 
            // txtSubTotal
            // 
            this.txtSubTotal.Location = new System.Drawing.Point(161, 2);
            this.txtSubTotal.Name = "txtSubTotal";
            this.txtSubTotal.Size = new System.Drawing.Size(99, 20);
            this.txtSubTotal.TabIndex = 1;
            this.txtSubTotal.TextChanged += new System.EventHandler(this.txtSubTotal_TextChanged);
            // 
            // txtTotalDue
            // 
            this.txtTotalDue.Location = new System.Drawing.Point(167, 218);
            this.txtTotalDue.Name = "txtTotalDue";
            this.txtTotalDue.ReadOnly = true;
            this.txtTotalDue.Size = new System.Drawing.Size(99, 20);
            this.txtTotalDue.TabIndex = 2;
            this.txtTotalDue.TabStop = false;
            // 
            // lblTotalDue
            // 
            this.lblTotalDue.AutoSize = true;
            this.lblTotalDue.Location = new System.Drawing.Point(6, 221);
            this.lblTotalDue.Name = "lblTotalDue";
            this.lblTotalDue.Size = new System.Drawing.Size(55, 13);
            this.lblTotalDue.TabIndex = 1;
            this.lblTotalDue.Text = "Total due:";
            // 
            // tpExistingCosts
            // 
            this.tpExistingCosts.AutoScroll = true;
            this.tpExistingCosts.Controls.Add(this.lblExistingInvoiced);
            this.tpExistingCosts.Controls.Add(this.lblExistingSalesOrder);
            this.tpExistingCosts.Controls.Add(this.pnlExistingSalesOrder);
            this.tpExistingCosts.Location = new System.Drawing.Point(4, 22);
            this.tpExistingCosts.Name = "tpExistingCosts";
            this.tpExistingCosts.Padding = new System.Windows.Forms.Padding(3);
            this.tpExistingCosts.Size = new System.Drawing.Size(760, 366);
            this.tpExistingCosts.TabIndex = 1;
            this.tpExistingCosts.Text = "Existing Costs";
            this.tpExistingCosts.UseVisualStyleBackColor = true;
            // 
            // lblExistingInvoiced
            // 
            this.lblExistingInvoiced.AutoSize = true;
            this.lblExistingInvoiced.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblExistingInvoiced.Location = new System.Drawing.Point(256, 3);
            this.lblExistingInvoiced.Name = "lblExistingInvoiced";
            this.lblExistingInvoiced.Size = new System.Drawing.Size(56, 13);
            this.lblExistingInvoiced.TabIndex = 67;
            this.lblExistingInvoiced.Text = "Invoiced";
            // 
            // lblExistingSalesOrder
            // 
            this.lblExistingSalesOrder.AutoSize = true;
            this.lblExistingSalesOrder.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold | System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblExistingSalesOrder.Location = new System.Drawing.Point(165, 3);
            this.lblExistingSalesOrder.Name = "lblExistingSalesOrder";
            this.lblExistingSalesOrder.Size = new System.Drawing.Size(73, 13);
            this.lblExistingSalesOrder.TabIndex = 65;
            this.lblExistingSalesOrder.Text = "Sales Order";
            // 
            // pnlExistingSalesOrder
            // 
            this.pnlExistingSalesOrder.Controls.Add(this.pnlExistingInsurance);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOInstallationCharges);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOSurtax);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSODiscount);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOSetupCharges);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOLaborDealerSystem);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOFreightDealerSystem);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOMisc);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOPackaging);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOShipping);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOSalesTax2);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOSalesTax1);
            this.pnlExistingSalesOrder.Controls.Add(this.pnlSOCashDeposit);
            this.pnlExistingSalesOrder.Location = new System.Drawing.Point(7, 19);
            this.pnlExistingSalesOrder.Name = "pnlExistingSalesOrder";
            this.pnlExistingSalesOrder.Size = new System.Drawing.Size(340, 344);
            this.pnlExistingSalesOrder.TabIndex = 64;
            // 
            // pnlExistingInsurance
            // 
            this.pnlExistingInsurance.Controls.Add(this.txtInvInsurance);
            this.pnlExistingInsurance.Controls.Add(this.txtSOInsurance);
            this.pnlExistingInsurance.Controls.Add(this.lblExistingInsurance);
            this.pnlExistingInsurance.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlExistingInsurance.Location = new System.Drawing.Point(0, 302);
            this.pnlExistingInsurance.Name = "pnlExistingInsurance";
            this.pnlExistingInsurance.Size = new System.Drawing.Size(340, 25);
            this.pnlExistingInsurance.TabIndex = 11;
            // 
            // txtInvInsurance
            // 
            this.txtInvInsurance.Location = new System.Drawing.Point(251, 3);
            this.txtInvInsurance.Name = "txtInvInsurance";
            this.txtInvInsurance.ReadOnly = true;
            this.txtInvInsurance.Size = new System.Drawing.Size(82, 20);
            this.txtInvInsurance.TabIndex = 51;
            this.txtInvInsurance.TabStop = false;
            // 
            // txtSOInsurance
            // 
            this.txtSOInsurance.Location = new System.Drawing.Point(160, 3);
            this.txtSOInsurance.Name = "txtSOInsurance";
            this.txtSOInsurance.ReadOnly = true;
            this.txtSOInsurance.Size = new System.Drawing.Size(82, 20);
            this.txtSOInsurance.TabIndex = 51;
            this.txtSOInsurance.TabStop = false;
            // 
            // lblExistingInsurance
            // 
            this.lblExistingInsurance.AutoSize = true;
            this.lblExistingInsurance.Location = new System.Drawing.Point(3, 6);
            this.lblExistingInsurance.Name = "lblExistingInsurance";
            this.lblExistingInsurance.Size = new System.Drawing.Size(57, 13);
            this.lblExistingInsurance.TabIndex = 63;
            this.lblExistingInsurance.Text = "Insurance:";
            // 
            // pnlSOInstallationCharges
            // 
            this.pnlSOInstallationCharges.Controls.Add(this.txtInvInstallationCharges);
            this.pnlSOInstallationCharges.Controls.Add(this.txtSOInstallationCharges);
            this.pnlSOInstallationCharges.Controls.Add(this.lblSOInstallationCharges);
            this.pnlSOInstallationCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOInstallationCharges.Location = new System.Drawing.Point(0, 277);
            this.pnlSOInstallationCharges.Name = "pnlSOInstallationCharges";
            this.pnlSOInstallationCharges.Size = new System.Drawing.Size(340, 25);
            this.pnlSOInstallationCharges.TabIndex = 10;
            // 
            // txtInvInstallationCharges
            // 
            this.txtInvInstallationCharges.Location = new System.Drawing.Point(251, 3);
            this.txtInvInstallationCharges.Name = "txtInvInstallationCharges";
            this.txtInvInstallationCharges.ReadOnly = true;
            this.txtInvInstallationCharges.Size = new System.Drawing.Size(82, 20);
            this.txtInvInstallationCharges.TabIndex = 51;
            this.txtInvInstallationCharges.TabStop = false;
            // 
            // txtSOInstallationCharges
            // 
            this.txtSOInstallationCharges.Location = new System.Drawing.Point(160, 3);
            this.txtSOInstallationCharges.Name = "txtSOInstallationCharges";
            this.txtSOInstallationCharges.ReadOnly = true;
            this.txtSOInstallationCharges.Size = new System.Drawing.Size(82, 20);
            this.txtSOInstallationCharges.TabIndex = 51;
            this.txtSOInstallationCharges.TabStop = false;
            // 
            // lblSOInstallationCharges
            // 
            this.lblSOInstallationCharges.AutoSize = true;
            this.lblSOInstallationCharges.Location = new System.Drawing.Point(3, 6);
            this.lblSOInstallationCharges.Name = "lblSOInstallationCharges";
            this.lblSOInstallationCharges.Size = new System.Drawing.Size(101, 13);
            this.lblSOInstallationCharges.TabIndex = 63;
            this.lblSOInstallationCharges.Text = "Installation charges:";
            // 
            // pnlSOSurtax
            // 
            this.pnlSOSurtax.Controls.Add(this.lblExistingSurtaxRate);
            this.pnlSOSurtax.Controls.Add(this.txtInvSurtax);
            this.pnlSOSurtax.Controls.Add(this.txtSOSurtax);
            this.pnlSOSurtax.Controls.Add(this.lblExistingSurtax);
            this.pnlSOSurtax.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOSurtax.Location = new System.Drawing.Point(0, 252);
            this.pnlSOSurtax.Name = "pnlSOSurtax";
            this.pnlSOSurtax.Size = new System.Drawing.Size(340, 25);
            this.pnlSOSurtax.TabIndex = 7;
            // 
            // lblExistingSurtaxRate
            // 
            this.lblExistingSurtaxRate.AutoSize = true;
            this.lblExistingSurtaxRate.Location = new System.Drawing.Point(71, 6);
            this.lblExistingSurtaxRate.Name = "lblExistingSurtaxRate";
            this.lblExistingSurtaxRate.Size = new System.Drawing.Size(42, 13);
            this.lblExistingSurtaxRate.TabIndex = 68;
            this.lblExistingSurtaxRate.Text = "(2.00%)";
            // 
            // txtInvSurtax
            // 
            this.txtInvSurtax.Location = new System.Drawing.Point(251, 3);
            this.txtInvSurtax.Name = "txtInvSurtax";
            this.txtInvSurtax.ReadOnly = true;
            this.txtInvSurtax.Size = new System.Drawing.Size(82, 20);
            this.txtInvSurtax.TabIndex = 53;
            this.txtInvSurtax.TabStop = false;
            // 
            // txtSOSurtax
            // 
            this.txtSOSurtax.Location = new System.Drawing.Point(160, 3);
            this.txtSOSurtax.Name = "txtSOSurtax";
            this.txtSOSurtax.ReadOnly = true;
            this.txtSOSurtax.Size = new System.Drawing.Size(82, 20);
            this.txtSOSurtax.TabIndex = 52;
            this.txtSOSurtax.TabStop = false;
            // 
            // lblExistingSurtax
            // 
            this.lblExistingSurtax.AutoSize = true;
            this.lblExistingSurtax.Location = new System.Drawing.Point(3, 6);
            this.lblExistingSurtax.Name = "lblExistingSurtax";
            this.lblExistingSurtax.Size = new System.Drawing.Size(40, 13);
            this.lblExistingSurtax.TabIndex = 58;
            this.lblExistingSurtax.Text = "Surtax:";
            // 
            // pnlSODiscount
            // 
            this.pnlSODiscount.Controls.Add(this.txtInvDiscount);
            this.pnlSODiscount.Controls.Add(this.txtSODiscount);
            this.pnlSODiscount.Controls.Add(this.lblExistingDiscount);
            this.pnlSODiscount.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSODiscount.Location = new System.Drawing.Point(0, 227);
            this.pnlSODiscount.Name = "pnlSODiscount";
            this.pnlSODiscount.Size = new System.Drawing.Size(340, 25);
            this.pnlSODiscount.TabIndex = 12;
            // 
            // txtInvDiscount
            // 
            this.txtInvDiscount.Location = new System.Drawing.Point(251, 3);
            this.txtInvDiscount.Name = "txtInvDiscount";
            this.txtInvDiscount.ReadOnly = true;
            this.txtInvDiscount.Size = new System.Drawing.Size(82, 20);
            this.txtInvDiscount.TabIndex = 51;
            this.txtInvDiscount.TabStop = false;
            // 
            // txtSODiscount
            // 
            this.txtSODiscount.Location = new System.Drawing.Point(160, 3);
            this.txtSODiscount.Name = "txtSODiscount";
            this.txtSODiscount.ReadOnly = true;
            this.txtSODiscount.Size = new System.Drawing.Size(82, 20);
            this.txtSODiscount.TabIndex = 51;
            this.txtSODiscount.TabStop = false;
            // 
            // lblExistingDiscount
            // 
            this.lblExistingDiscount.AutoSize = true;
            this.lblExistingDiscount.Location = new System.Drawing.Point(3, 6);
            this.lblExistingDiscount.Name = "lblExistingDiscount";
            this.lblExistingDiscount.Size = new System.Drawing.Size(52, 13);
            this.lblExistingDiscount.TabIndex = 63;
            this.lblExistingDiscount.Text = "Discount:";
            // 
            // pnlSOSetupCharges
            // 
            this.pnlSOSetupCharges.Controls.Add(this.txtInvSetupCharges);
            this.pnlSOSetupCharges.Controls.Add(this.txtSOSetupCharges);
            this.pnlSOSetupCharges.Controls.Add(this.lblExistingSetupCharges);
            this.pnlSOSetupCharges.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOSetupCharges.Location = new System.Drawing.Point(0, 202);
            this.pnlSOSetupCharges.Name = "pnlSOSetupCharges";
            this.pnlSOSetupCharges.Size = new System.Drawing.Size(340, 25);
            this.pnlSOSetupCharges.TabIndex = 6;
            // 
            // txtInvSetupCharges
            // 
            this.txtInvSetupCharges.Location = new System.Drawing.Point(251, 3);
            this.txtInvSetupCharges.Name = "txtInvSetupCharges";
            this.txtInvSetupCharges.ReadOnly = true;
            this.txtInvSetupCharges.Size = new System.Drawing.Size(82, 20);
            this.txtInvSetupCharges.TabIndex = 51;
            this.txtInvSetupCharges.TabStop = false;
            // 
            // txtSOSetupCharges
            // 
            this.txtSOSetupCharges.Location = new System.Drawing.Point(160, 3);
            this.txtSOSetupCharges.Name = "txtSOSetupCharges";
            this.txtSOSetupCharges.ReadOnly = true;
            this.txtSOSetupCharges.Size = new System.Drawing.Size(82, 20);
            this.txtSOSetupCharges.TabIndex = 51;
            this.txtSOSetupCharges.TabStop = false;
            // 
            // lblExistingSetupCharges
            // 
            this.lblExistingSetupCharges.AutoSize = true;
            this.lblExistingSetupCharges.Location = new System.Drawing.Point(3, 6);
            this.lblExistingSetupCharges.Name = "lblExistingSetupCharges";
            this.lblExistingSetupCharges.Size = new System.Drawing.Size(79, 13);
            this.lblExistingSetupCharges.TabIndex = 63;
            this.lblExistingSetupCharges.Text = "Setup charges:";
            // 
            // pnlSOLaborDealerSystem
            // 
            this.pnlSOLaborDealerSystem.Controls.Add(this.txtInvoicedLaborDealerSystem);
            this.pnlSOLaborDealerSystem.Controls.Add(this.txtSOLaborDealerSystem);
            this.pnlSOLaborDealerSystem.Controls.Add(this.lblExistingLabor);
            this.pnlSOLaborDealerSystem.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOLaborDealerSystem.Location = new System.Drawing.Point(0, 177);
            this.pnlSOLaborDealerSystem.Name = "pnlSOLaborDealerSystem";
            this.pnlSOLaborDealerSystem.Size = new System.Drawing.Size(340, 25);
            this.pnlSOLaborDealerSystem.TabIndex = 9;
            // 
            // txtInvoicedLaborDealerSystem
            // 
            this.txtInvoicedLaborDealerSystem.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedLaborDealerSystem.Name = "txtInvoicedLaborDealerSystem";
            this.txtInvoicedLaborDealerSystem.ReadOnly = true;
            this.txtInvoicedLaborDealerSystem.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedLaborDealerSystem.TabIndex = 51;
            this.txtInvoicedLaborDealerSystem.TabStop = false;
            // 
            // txtSOLaborDealerSystem
            // 
            this.txtSOLaborDealerSystem.Location = new System.Drawing.Point(160, 3);
            this.txtSOLaborDealerSystem.Name = "txtSOLaborDealerSystem";
            this.txtSOLaborDealerSystem.ReadOnly = true;
            this.txtSOLaborDealerSystem.Size = new System.Drawing.Size(82, 20);
            this.txtSOLaborDealerSystem.TabIndex = 51;
            this.txtSOLaborDealerSystem.TabStop = false;
            // 
            // lblExistingLabor
            // 
            this.lblExistingLabor.AutoSize = true;
            this.lblExistingLabor.Location = new System.Drawing.Point(3, 6);
            this.lblExistingLabor.Name = "lblExistingLabor";
            this.lblExistingLabor.Size = new System.Drawing.Size(37, 13);
            this.lblExistingLabor.TabIndex = 63;
            this.lblExistingLabor.Text = "Labor:";
            // 
            // pnlSOFreightDealerSystem
            // 
            this.pnlSOFreightDealerSystem.Controls.Add(this.txtInvoicedFreightDealerSystem);
            this.pnlSOFreightDealerSystem.Controls.Add(this.txtSOFreightDealerSystem);
            this.pnlSOFreightDealerSystem.Controls.Add(this.lblExistingFreight);
            this.pnlSOFreightDealerSystem.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOFreightDealerSystem.Location = new System.Drawing.Point(0, 152);
            this.pnlSOFreightDealerSystem.Name = "pnlSOFreightDealerSystem";
            this.pnlSOFreightDealerSystem.Size = new System.Drawing.Size(340, 25);
            this.pnlSOFreightDealerSystem.TabIndex = 8;
            // 
            // txtInvoicedFreightDealerSystem
            // 
            this.txtInvoicedFreightDealerSystem.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedFreightDealerSystem.Name = "txtInvoicedFreightDealerSystem";
            this.txtInvoicedFreightDealerSystem.ReadOnly = true;
            this.txtInvoicedFreightDealerSystem.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedFreightDealerSystem.TabIndex = 51;
            this.txtInvoicedFreightDealerSystem.TabStop = false;
            // 
            // txtSOFreightDealerSystem
            // 
            this.txtSOFreightDealerSystem.Location = new System.Drawing.Point(160, 3);
            this.txtSOFreightDealerSystem.Name = "txtSOFreightDealerSystem";
            this.txtSOFreightDealerSystem.ReadOnly = true;
            this.txtSOFreightDealerSystem.Size = new System.Drawing.Size(82, 20);
            this.txtSOFreightDealerSystem.TabIndex = 51;
            this.txtSOFreightDealerSystem.TabStop = false;
            // 
            // lblExistingFreight
            // 
            this.lblExistingFreight.AutoSize = true;
            this.lblExistingFreight.Location = new System.Drawing.Point(3, 6);
            this.lblExistingFreight.Name = "lblExistingFreight";
            this.lblExistingFreight.Size = new System.Drawing.Size(42, 13);
            this.lblExistingFreight.TabIndex = 63;
            this.lblExistingFreight.Text = "Freight:";
            // 
            // pnlSOMisc
            // 
            this.pnlSOMisc.Controls.Add(this.txtInvoicedMisc);
            this.pnlSOMisc.Controls.Add(this.txtSalesOrderMisc);
            this.pnlSOMisc.Controls.Add(this.lblExistingMisc);
            this.pnlSOMisc.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOMisc.Location = new System.Drawing.Point(0, 127);
            this.pnlSOMisc.Name = "pnlSOMisc";
            this.pnlSOMisc.Size = new System.Drawing.Size(340, 25);
            this.pnlSOMisc.TabIndex = 5;
            // 
            // txtInvoicedMisc
            // 
            this.txtInvoicedMisc.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedMisc.Name = "txtInvoicedMisc";
            this.txtInvoicedMisc.ReadOnly = true;
            this.txtInvoicedMisc.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedMisc.TabIndex = 4;
            this.txtInvoicedMisc.TabStop = false;
            // 
            // txtSalesOrderMisc
            // 
            this.txtSalesOrderMisc.Location = new System.Drawing.Point(160, 3);
            this.txtSalesOrderMisc.Name = "txtSalesOrderMisc";
            this.txtSalesOrderMisc.ReadOnly = true;
            this.txtSalesOrderMisc.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderMisc.TabIndex = 4;
            this.txtSalesOrderMisc.TabStop = false;
            // 
            // lblExistingMisc
            // 
            this.lblExistingMisc.AutoSize = true;
            this.lblExistingMisc.Location = new System.Drawing.Point(3, 6);
            this.lblExistingMisc.Name = "lblExistingMisc";
            this.lblExistingMisc.Size = new System.Drawing.Size(77, 13);
            this.lblExistingMisc.TabIndex = 61;
            this.lblExistingMisc.Text = "Miscellaneous:";
            // 
            // pnlSOPackaging
            // 
            this.pnlSOPackaging.Controls.Add(this.txtInvoicedPackaging);
            this.pnlSOPackaging.Controls.Add(this.txtSalesOrderPackaging);
            this.pnlSOPackaging.Controls.Add(this.lblExistingPackaging);
            this.pnlSOPackaging.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOPackaging.Location = new System.Drawing.Point(0, 102);
            this.pnlSOPackaging.Name = "pnlSOPackaging";
            this.pnlSOPackaging.Size = new System.Drawing.Size(340, 25);
            this.pnlSOPackaging.TabIndex = 4;
            // 
            // txtInvoicedPackaging
            // 
            this.txtInvoicedPackaging.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedPackaging.Name = "txtInvoicedPackaging";
            this.txtInvoicedPackaging.ReadOnly = true;
            this.txtInvoicedPackaging.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedPackaging.TabIndex = 3;
            this.txtInvoicedPackaging.TabStop = false;
            // 
            // txtSalesOrderPackaging
            // 
            this.txtSalesOrderPackaging.Location = new System.Drawing.Point(160, 3);
            this.txtSalesOrderPackaging.Name = "txtSalesOrderPackaging";
            this.txtSalesOrderPackaging.ReadOnly = true;
            this.txtSalesOrderPackaging.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderPackaging.TabIndex = 3;
            this.txtSalesOrderPackaging.TabStop = false;
            // 
            // lblExistingPackaging
            // 
            this.lblExistingPackaging.AutoSize = true;
            this.lblExistingPackaging.Location = new System.Drawing.Point(3, 6);
            this.lblExistingPackaging.Name = "lblExistingPackaging";
            this.lblExistingPackaging.Size = new System.Drawing.Size(61, 13);
            this.lblExistingPackaging.TabIndex = 60;
            this.lblExistingPackaging.Text = "Packaging:";
            // 
            // pnlSOShipping
            // 
            this.pnlSOShipping.Controls.Add(this.txtInvoicedShippingAndHandlingCharges);
            this.pnlSOShipping.Controls.Add(this.txtSalesOrderShippingAndHandlingCharges);
            this.pnlSOShipping.Controls.Add(this.lblExistingShipping);
            this.pnlSOShipping.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOShipping.Location = new System.Drawing.Point(0, 77);
            this.pnlSOShipping.Name = "pnlSOShipping";
            this.pnlSOShipping.Size = new System.Drawing.Size(340, 25);
            this.pnlSOShipping.TabIndex = 3;
            // 
            // txtInvoicedShippingAndHandlingCharges
            // 
            this.txtInvoicedShippingAndHandlingCharges.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedShippingAndHandlingCharges.Name = "txtInvoicedShippingAndHandlingCharges";
            this.txtInvoicedShippingAndHandlingCharges.ReadOnly = true;
            this.txtInvoicedShippingAndHandlingCharges.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedShippingAndHandlingCharges.TabIndex = 2;
            this.txtInvoicedShippingAndHandlingCharges.TabStop = false;
            // 
            // txtSalesOrderShippingAndHandlingCharges
            // 
            this.txtSalesOrderShippingAndHandlingCharges.Location = new System.Drawing.Point(160, 3);
            this.txtSalesOrderShippingAndHandlingCharges.Name = "txtSalesOrderShippingAndHandlingCharges";
            this.txtSalesOrderShippingAndHandlingCharges.ReadOnly = true;
            this.txtSalesOrderShippingAndHandlingCharges.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderShippingAndHandlingCharges.TabIndex = 2;
            this.txtSalesOrderShippingAndHandlingCharges.TabStop = false;
            // 
            // lblExistingShipping
            // 
            this.lblExistingShipping.AutoSize = true;
            this.lblExistingShipping.Location = new System.Drawing.Point(3, 6);
            this.lblExistingShipping.Name = "lblExistingShipping";
            this.lblExistingShipping.Size = new System.Drawing.Size(51, 13);
            this.lblExistingShipping.TabIndex = 59;
            this.lblExistingShipping.Text = "Shipping:";
            // 
            // pnlSOSalesTax2
            // 
            this.pnlSOSalesTax2.Controls.Add(this.txtInvoicedSalesTax2);
            this.pnlSOSalesTax2.Controls.Add(this.txtSalesOrderSalesTax2);
            this.pnlSOSalesTax2.Controls.Add(this.lblExistingSalesTax2Value);
            this.pnlSOSalesTax2.Controls.Add(this.lblExistingSalesTax2);
            this.pnlSOSalesTax2.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOSalesTax2.Location = new System.Drawing.Point(0, 52);
            this.pnlSOSalesTax2.Name = "pnlSOSalesTax2";
            this.pnlSOSalesTax2.Size = new System.Drawing.Size(340, 25);
            this.pnlSOSalesTax2.TabIndex = 2;
            // 
            // txtInvoicedSalesTax2
            // 
            this.txtInvoicedSalesTax2.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedSalesTax2.Name = "txtInvoicedSalesTax2";
            this.txtInvoicedSalesTax2.ReadOnly = true;
            this.txtInvoicedSalesTax2.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedSalesTax2.TabIndex = 1;
            this.txtInvoicedSalesTax2.TabStop = false;
            // 
            // txtSalesOrderSalesTax2
            // 
            this.txtSalesOrderSalesTax2.Location = new System.Drawing.Point(160, 3);
            this.txtSalesOrderSalesTax2.Name = "txtSalesOrderSalesTax2";
            this.txtSalesOrderSalesTax2.ReadOnly = true;
            this.txtSalesOrderSalesTax2.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderSalesTax2.TabIndex = 1;
            this.txtSalesOrderSalesTax2.TabStop = false;
            // 
            // lblExistingSalesTax2Value
            // 
            this.lblExistingSalesTax2Value.AutoSize = true;
            this.lblExistingSalesTax2Value.Location = new System.Drawing.Point(71, 6);
            this.lblExistingSalesTax2Value.Name = "lblExistingSalesTax2Value";
            this.lblExistingSalesTax2Value.Size = new System.Drawing.Size(42, 13);
            this.lblExistingSalesTax2Value.TabIndex = 57;
            this.lblExistingSalesTax2Value.Text = "(2.00%)";
            // 
            // lblExistingSalesTax2
            // 
            this.lblExistingSalesTax2.AutoSize = true;
            this.lblExistingSalesTax2.Location = new System.Drawing.Point(3, 6);
            this.lblExistingSalesTax2.Name = "lblExistingSalesTax2";
            this.lblExistingSalesTax2.Size = new System.Drawing.Size(62, 13);
            this.lblExistingSalesTax2.TabIndex = 56;
            this.lblExistingSalesTax2.Text = "Sales tax 2:";
            // 
            // pnlSOSalesTax1
            // 
            this.pnlSOSalesTax1.Controls.Add(this.txtInvoicedSalesTax1);
            this.pnlSOSalesTax1.Controls.Add(this.txtSalesOrderSalesTax1);
            this.pnlSOSalesTax1.Controls.Add(this.lblExistingSalesTax1Value);
            this.pnlSOSalesTax1.Controls.Add(this.lblExistingSalesTax1);
            this.pnlSOSalesTax1.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOSalesTax1.Location = new System.Drawing.Point(0, 25);
            this.pnlSOSalesTax1.Name = "pnlSOSalesTax1";
            this.pnlSOSalesTax1.Size = new System.Drawing.Size(340, 27);
            this.pnlSOSalesTax1.TabIndex = 1;
            // 
            // txtInvoicedSalesTax1
            // 
            this.txtInvoicedSalesTax1.Location = new System.Drawing.Point(251, 4);
            this.txtInvoicedSalesTax1.Name = "txtInvoicedSalesTax1";
            this.txtInvoicedSalesTax1.ReadOnly = true;
            this.txtInvoicedSalesTax1.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedSalesTax1.TabIndex = 0;
            this.txtInvoicedSalesTax1.TabStop = false;
            // 
            // txtSalesOrderSalesTax1
            // 
            this.txtSalesOrderSalesTax1.Location = new System.Drawing.Point(160, 4);
            this.txtSalesOrderSalesTax1.Name = "txtSalesOrderSalesTax1";
            this.txtSalesOrderSalesTax1.ReadOnly = true;
            this.txtSalesOrderSalesTax1.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderSalesTax1.TabIndex = 0;
            this.txtSalesOrderSalesTax1.TabStop = false;
            // 
            // lblExistingSalesTax1Value
            // 
            this.lblExistingSalesTax1Value.AutoSize = true;
            this.lblExistingSalesTax1Value.Location = new System.Drawing.Point(71, 7);
            this.lblExistingSalesTax1Value.Name = "lblExistingSalesTax1Value";
            this.lblExistingSalesTax1Value.Size = new System.Drawing.Size(42, 13);
            this.lblExistingSalesTax1Value.TabIndex = 55;
            this.lblExistingSalesTax1Value.Text = "(5.00%)";
            // 
            // lblExistingSalesTax1
            // 
            this.lblExistingSalesTax1.AutoSize = true;
            this.lblExistingSalesTax1.Location = new System.Drawing.Point(3, 7);
            this.lblExistingSalesTax1.Name = "lblExistingSalesTax1";
            this.lblExistingSalesTax1.Size = new System.Drawing.Size(62, 13);
            this.lblExistingSalesTax1.TabIndex = 54;
            this.lblExistingSalesTax1.Text = "Sales tax 1:";
            // 
            // pnlSOCashDeposit
            // 
            this.pnlSOCashDeposit.Controls.Add(this.txtInvoicedCashDeposits);
            this.pnlSOCashDeposit.Controls.Add(this.lblExistingCashDeposit);
            this.pnlSOCashDeposit.Controls.Add(this.txtSalesOrderCashDeposits);
            this.pnlSOCashDeposit.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSOCashDeposit.Location = new System.Drawing.Point(0, 0);
            this.pnlSOCashDeposit.Name = "pnlSOCashDeposit";
            this.pnlSOCashDeposit.Size = new System.Drawing.Size(340, 25);
            this.pnlSOCashDeposit.TabIndex = 0;
            // 
            // txtInvoicedCashDeposits
            // 
            this.txtInvoicedCashDeposits.Location = new System.Drawing.Point(251, 3);
            this.txtInvoicedCashDeposits.Name = "txtInvoicedCashDeposits";
            this.txtInvoicedCashDeposits.ReadOnly = true;
            this.txtInvoicedCashDeposits.Size = new System.Drawing.Size(82, 20);
            this.txtInvoicedCashDeposits.TabIndex = 0;
            this.txtInvoicedCashDeposits.TabStop = false;
            // 
            // lblExistingCashDeposit
            // 
            this.lblExistingCashDeposit.AutoSize = true;
            this.lblExistingCashDeposit.Location = new System.Drawing.Point(3, 3);
            this.lblExistingCashDeposit.Name = "lblExistingCashDeposit";
            this.lblExistingCashDeposit.Size = new System.Drawing.Size(71, 13);
            this.lblExistingCashDeposit.TabIndex = 53;
            this.lblExistingCashDeposit.Text = "Cash deposit:";
            // 
            // txtSalesOrderCashDeposits
            // 
            this.txtSalesOrderCashDeposits.Location = new System.Drawing.Point(160, 3);
            this.txtSalesOrderCashDeposits.Name = "txtSalesOrderCashDeposits";
            this.txtSalesOrderCashDeposits.ReadOnly = true;
            this.txtSalesOrderCashDeposits.Size = new System.Drawing.Size(82, 20);
            this.txtSalesOrderCashDeposits.TabIndex = 0;
            this.txtSalesOrderCashDeposits.TabStop = false;
            // 
            // tpAddresses
            // 
            this.tpAddresses.AutoScroll = true;
            this.tpAddresses.Controls.Add(this.grpShipAddress);
            this.tpAddresses.Controls.Add(this.grpBillAddress);
            this.tpAddresses.Location = new System.Drawing.Point(4, 22);
            this.tpAddresses.Name = "tpAddresses";
            this.tpAddresses.Padding = new System.Windows.Forms.Padding(3);
            this.tpAddresses.Size = new System.Drawing.Size(760, 366);
            this.tpAddresses.TabIndex = 2;
            this.tpAddresses.Text = "Addresses";
            this.tpAddresses.UseVisualStyleBackColor = true;
            // 
            // grpShipAddress
            // 
            this.grpShipAddress.Controls.Add(this.lblShipAddress4);
            this.grpShipAddress.Controls.Add(this.lblShipFax);
            this.grpShipAddress.Controls.Add(this.lblShipPhone);
            this.grpShipAddress.Controls.Add(this.lblShipAddress3);
            this.grpShipAddress.Controls.Add(this.lblShipAddress2);
            this.grpShipAddress.Controls.Add(this.lblShipAddress1);
            this.grpShipAddress.Controls.Add(this.lblShipName);
            this.grpShipAddress.Location = new System.Drawing.Point(285, 6);
            this.grpShipAddress.Name = "grpShipAddress";
            this.grpShipAddress.Size = new System.Drawing.Size(272, 200);
            this.grpShipAddress.TabIndex = 6;
            this.grpShipAddress.TabStop = false;
            this.grpShipAddress.Text = "Ship to Address";
            // 
            // lblShipAddress4
            // 
            this.lblShipAddress4.Location = new System.Drawing.Point(16, 120);
            this.lblShipAddress4.Name = "lblShipAddress4";
            this.lblShipAddress4.Size = new System.Drawing.Size(248, 23);
            this.lblShipAddress4.TabIndex = 4;
            this.lblShipAddress4.Text = "Address4";
            // 
            // lblShipFax
            // 
            this.lblShipFax.Location = new System.Drawing.Point(16, 168);
            this.lblShipFax.Name = "lblShipFax";
            this.lblShipFax.Size = new System.Drawing.Size(248, 23);
            this.lblShipFax.TabIndex = 6;
            this.lblShipFax.Text = "Fax";
            // 
            // lblShipPhone
            // 
            this.lblShipPhone.Location = new System.Drawing.Point(16, 144);
            this.lblShipPhone.Name = "lblShipPhone";
            this.lblShipPhone.Size = new System.Drawing.Size(248, 23);
            this.lblShipPhone.TabIndex = 5;
            this.lblShipPhone.Text = "Phone";
            // 
            // lblShipAddress3
            // 
            this.lblShipAddress3.Location = new System.Drawing.Point(16, 96);
            this.lblShipAddress3.Name = "lblShipAddress3";
            this.lblShipAddress3.Size = new System.Drawing.Size(248, 23);
            this.lblShipAddress3.TabIndex = 3;
            this.lblShipAddress3.Text = "Address3";
            // 
            // lblShipAddress2
            // 
            this.lblShipAddress2.Location = new System.Drawing.Point(16, 72);
            this.lblShipAddress2.Name = "lblShipAddress2";
            this.lblShipAddress2.Size = new System.Drawing.Size(248, 23);
            this.lblShipAddress2.TabIndex = 2;
            this.lblShipAddress2.Text = "Address2";
            // 
            // lblShipAddress1
            // 
            this.lblShipAddress1.Location = new System.Drawing.Point(16, 48);
            this.lblShipAddress1.Name = "lblShipAddress1";
            this.lblShipAddress1.Size = new System.Drawing.Size(248, 23);
            this.lblShipAddress1.TabIndex = 1;
            this.lblShipAddress1.Text = "Address1";
            // 
            // lblShipName
            // 
            this.lblShipName.Location = new System.Drawing.Point(16, 25);
            this.lblShipName.Name = "lblShipName";
            this.lblShipName.Size = new System.Drawing.Size(248, 23);
            this.lblShipName.TabIndex = 0;
            this.lblShipName.Text = "Name";
            // 
            // grpBillAddress
            // 
            this.grpBillAddress.Controls.Add(this.lblBillAddress4);
            this.grpBillAddress.Controls.Add(this.lblBillFax);
            this.grpBillAddress.Controls.Add(this.lblBillPhone);
            this.grpBillAddress.Controls.Add(this.lblBillAddress3);
            this.grpBillAddress.Controls.Add(this.lblBillAddress2);
            this.grpBillAddress.Controls.Add(this.lblBillAddress1);
            this.grpBillAddress.Controls.Add(this.lblBillName);
            this.grpBillAddress.Location = new System.Drawing.Point(7, 6);
            this.grpBillAddress.Name = "grpBillAddress";
            this.grpBillAddress.Size = new System.Drawing.Size(272, 200);
            this.grpBillAddress.TabIndex = 5;
            this.grpBillAddress.TabStop = false;
            this.grpBillAddress.Text = "Bill to Address";
            // 
            // lblBillAddress4
            // 
            this.lblBillAddress4.Location = new System.Drawing.Point(16, 120);
            this.lblBillAddress4.Name = "lblBillAddress4";
            this.lblBillAddress4.Size = new System.Drawing.Size(248, 23);
            this.lblBillAddress4.TabIndex = 4;
            this.lblBillAddress4.Text = "Address4";
            // 
            // lblBillFax
            // 
            this.lblBillFax.Location = new System.Drawing.Point(16, 168);
            this.lblBillFax.Name = "lblBillFax";
            this.lblBillFax.Size = new System.Drawing.Size(248, 23);
            this.lblBillFax.TabIndex = 6;
            this.lblBillFax.Text = "Fax";
            // 
            // lblBillPhone
            // 
            this.lblBillPhone.Location = new System.Drawing.Point(16, 144);
            this.lblBillPhone.Name = "lblBillPhone";
            this.lblBillPhone.Size = new System.Drawing.Size(248, 23);
            this.lblBillPhone.TabIndex = 5;
            this.lblBillPhone.Text = "Phone";
            // 
            // lblBillAddress3
            // 
            this.lblBillAddress3.Location = new System.Drawing.Point(16, 96);
            this.lblBillAddress3.Name = "lblBillAddress3";
            this.lblBillAddress3.Size = new System.Drawing.Size(248, 23);
            this.lblBillAddress3.TabIndex = 3;
            this.lblBillAddress3.Text = "Address3";
            // 
            // lblBillAddress2
            // 
            this.lblBillAddress2.Location = new System.Drawing.Point(16, 72);
            this.lblBillAddress2.Name = "lblBillAddress2";
            this.lblBillAddress2.Size = new System.Drawing.Size(248, 23);
            this.lblBillAddress2.TabIndex = 2;
            this.lblBillAddress2.Text = "Address2";
            // 
            // lblBillAddress1
            // 
            this.lblBillAddress1.Location = new System.Drawing.Point(16, 48);
            this.lblBillAddress1.Name = "lblBillAddress1";
            this.lblBillAddress1.Size = new System.Drawing.Size(248, 23);
            this.lblBillAddress1.TabIndex = 1;
            this.lblBillAddress1.Text = "Address1";
            // 
            // lblBillName
            // 
            this.lblBillName.Location = new System.Drawing.Point(16, 25);
            this.lblBillName.Name = "lblBillName";
            this.lblBillName.Size = new System.Drawing.Size(248, 23);
            this.lblBillName.TabIndex = 0;
            this.lblBillName.Text = "Name";
            // 
            // tpNotes
            // 
            this.tpNotes.AutoScroll = true;
            this.tpNotes.Controls.Add(this.txbMemo);
            this.tpNotes.Controls.Add(this.lblNotesMemo);
            this.tpNotes.Controls.Add(this.lblExtraData);
            this.tpNotes.Controls.Add(this.txtExtraData);
            this.tpNotes.Location = new System.Drawing.Point(4, 22);
            this.tpNotes.Name = "tpNotes";
            this.tpNotes.Padding = new System.Windows.Forms.Padding(3);
            this.tpNotes.Size = new System.Drawing.Size(760, 366);
            this.tpNotes.TabIndex = 3;
            this.tpNotes.Text = "Notes";
            this.tpNotes.UseVisualStyleBackColor = true;
            // 
            // txbMemo
            // 
            this.txbMemo.AcceptsReturn = true;
            this.txbMemo.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txbMemo.Location = new System.Drawing.Point(6, 27);
            this.txbMemo.Multiline = true;
            this.txbMemo.Name = "txbMemo";
            this.txbMemo.Size = new System.Drawing.Size(748, 81);
            this.txbMemo.TabIndex = 0;
            // 
            // lblNotesMemo
            // 
            this.lblNotesMemo.Location = new System.Drawing.Point(6, 7);
            this.lblNotesMemo.Name = "lblNotesMemo";
            this.lblNotesMemo.Size = new System.Drawing.Size(100, 16);
            this.lblNotesMemo.TabIndex = 31;
            this.lblNotesMemo.Text = "Memo:";
            // 
            // lblExtraData
            // 
            this.lblExtraData.AutoSize = true;
            this.lblExtraData.Location = new System.Drawing.Point(6, 111);
            this.lblExtraData.Name = "lblExtraData";
            this.lblExtraData.Size = new System.Drawing.Size(57, 13);
            this.lblExtraData.TabIndex = 34;
            this.lblExtraData.Text = "ExtraData:";
            this.lblExtraData.Visible = false;
            // 
            // txtExtraData
            // 
            this.txtExtraData.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtExtraData.Location = new System.Drawing.Point(6, 131);
            this.txtExtraData.Multiline = true;
            this.txtExtraData.Name = "txtExtraData";
            this.txtExtraData.Size = new System.Drawing.Size(748, 91);
            this.txtExtraData.TabIndex = 1;
            this.txtExtraData.Visible = false;
            // 
            // splitInvoice
            // 
            this.splitInvoice.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitInvoice.Location = new System.Drawing.Point(0, 27);
            this.splitInvoice.Name = "splitInvoice";
            this.splitInvoice.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitInvoice.Panel1
            // 
            this.splitInvoice.Panel1.Controls.Add(this.SplitUpperPanel);
            // 
            // splitInvoice.Panel2
            // 
            this.splitInvoice.Panel2.Controls.Add(this.tabInvoice);
            this.splitInvoice.Size = new System.Drawing.Size(768, 778);
            this.splitInvoice.SplitterDistance = 382;
            this.splitInvoice.TabIndex = 1;
            // 
            // SplitUpperPanel
            // 
            this.SplitUpperPanel.AutoScroll = true;
            this.SplitUpperPanel.AutoScrollMinSize = new System.Drawing.Size(0, 605);
            this.SplitUpperPanel.Controls.Add(this.lvLineItems);
            this.SplitUpperPanel.Controls.Add(this.lvSalesInfo);
            this.SplitUpperPanel.Controls.Add(this.panel1);
            this.SplitUpperPanel.Controls.Add(this.btnApplyCredit);
            this.SplitUpperPanel.Dock = System.Windows.Forms.DockStyle.Fill;
            this.SplitUpperPanel.Location = new System.Drawing.Point(0, 0);
            this.SplitUpperPanel.Name = "SplitUpperPanel";
            this.SplitUpperPanel.Size = new System.Drawing.Size(768, 382);
            this.SplitUpperPanel.TabIndex = 6;
            // 
            // lvLineItems
            // 
            this.lvLineItems.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chQuantity,
            this.chQuantityShipped,
            this.chQuantityInvoiced,
            this.chQuantityInInvoice,
            this.chCurrentQuantityInvoiced,
            this.chLine,
            this.chDescription,
            this.chUnitPrice,
            this.chAmount,
            this.chUnitRetention,
            this.chInvoicedInstallationCharges,
            this.chInvoiceInstallationCharges,
            this.chToBeInvoicedInstallationCharges,
            this.chTaxExempt,
            this.chExtraCharges});
            this.lvLineItems.ContextMenu = this.cmWorkOrderMenu;
            this.lvLineItems.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvLineItems.FullRowSelect = true;
            this.lvLineItems.HideSelection = false;
            this.lvLineItems.Location = new System.Drawing.Point(0, 183);
            this.lvLineItems.MinimumSize = new System.Drawing.Size(4, 213);
            this.lvLineItems.MultiSelect = false;
            this.lvLineItems.Name = "lvLineItems";
            this.lvLineItems.ShowItemToolTips = true;
            this.lvLineItems.Size = new System.Drawing.Size(751, 422);
            this.lvLineItems.TabIndex = 7;
            this.lvLineItems.TabStop = false;
            this.lvLineItems.UseCompatibleStateImageBehavior = false;
            this.lvLineItems.View = System.Windows.Forms.View.Details;
            this.lvLineItems.DoubleClick += new System.EventHandler(this.lvLineItems_DoubleClick);
            // 
            // chQuantity
            // 
            this.chQuantity.Text = "Qty";
            this.chQuantity.Width = 40;
            // 
            // chQuantityShipped
            // 
            this.chQuantityShipped.Text = "Shipped";
            this.chQuantityShipped.Width = 55;
            // 
            // chQuantityInvoiced
            // 
            this.chQuantityInvoiced.Text = "Invoiced";
            // 
            // chQuantityInInvoice
            // 
            this.chQuantityInInvoice.Text = "In Invoice";
            this.chQuantityInInvoice.Width = 65;
            // 
            // chCurrentQuantityInvoiced
            // 
            this.chCurrentQuantityInvoiced.Text = "To Be Invoiced";
            this.chCurrentQuantityInvoiced.Width = 90;
            // 
            // chLine
            // 
            this.chLine.Text = "LIM";
            this.chLine.Width = 50;
            // 
            // chDescription
            // 
            this.chDescription.Text = "Description";
            this.chDescription.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.chDescription.Width = 150;
            // 
            // chUnitPrice
            // 
            this.chUnitPrice.Text = "Unit Price";
            this.chUnitPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.chUnitPrice.Width = 65;
            // 
            // chAmount
            // 
            this.chAmount.Text = "Amount";
            this.chAmount.Width = 65;
            // 
            // chUnitRetention
            // 
            this.chUnitRetention.Text = "Unit Retention";
            this.chUnitRetention.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.chUnitRetention.Width = 82;
            // 
            // chInvoicedInstallationCharges
            // 
            this.chInvoicedInstallationCharges.Text = "Invoiced Install Charges";
            this.chInvoicedInstallationCharges.Width = 65;
            // 
            // chInvoiceInstallationCharges
            // 
            this.chInvoiceInstallationCharges.Text = "Install Charges In This Invoice";
            // 
            // chToBeInvoicedInstallationCharges
            // 
            this.chToBeInvoicedInstallationCharges.Text = "Install Charges To Be Invoiced";
            this.chToBeInvoicedInstallationCharges.Width = 65;
            // 
            // chTaxExempt
            // 
            this.chTaxExempt.Text = "Tax Exempt";
            this.chTaxExempt.Width = 75;
            // 
            // chExtraCharges
            // 
            this.chExtraCharges.Text = "Extra Charges";
            // 
            // lvSalesInfo
            // 
            this.lvSalesInfo.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chSalesPerson,
            this.chPONumber,
            this.chShipDate,
            this.chShippingMethod,
            this.chTerms});
            this.lvSalesInfo.Dock = System.Windows.Forms.DockStyle.Top;
            this.lvSalesInfo.FullRowSelect = true;
            this.lvSalesInfo.GridLines = true;
            this.lvSalesInfo.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lvSalesInfo.HideSelection = false;
            this.lvSalesInfo.Location = new System.Drawing.Point(0, 100);
            this.lvSalesInfo.MultiSelect = false;
            this.lvSalesInfo.Name = "lvSalesInfo";
            this.lvSalesInfo.Size = new System.Drawing.Size(751, 83);
            this.lvSalesInfo.TabIndex = 6;
            this.lvSalesInfo.TabStop = false;
            this.lvSalesInfo.UseCompatibleStateImageBehavior = false;
            this.lvSalesInfo.View = System.Windows.Forms.View.Details;
            this.lvSalesInfo.DoubleClick += new System.EventHandler(this.lvSalesInfo_DoubleClick);
            // 
            // chSalesPerson
            // 
            this.chSalesPerson.Text = "Sales Person";
            this.chSalesPerson.Width = 120;
            // 
            // chPONumber
            // 
            this.chPONumber.Text = "PO Number";
            this.chPONumber.Width = 100;
            // 
            // chShipDate
            // 
            this.chShipDate.Text = "Actual Ship Date";
            this.chShipDate.Width = 100;
            // 
            // chShippingMethod
            // 
            this.chShippingMethod.Text = "Ship VIA";
            this.chShippingMethod.Width = 100;
            // 
            // chTerms
            // 
            this.chTerms.Text = "Terms";
            this.chTerms.Width = 160;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.dtpInvoiceDate);
            this.panel1.Controls.Add(this.cbInvoices);
            this.panel1.Controls.Add(this.lblInvoicedOn);
            this.panel1.Controls.Add(this.lblMultipleInvoice);
            this.panel1.Controls.Add(this.chbPrinted);
            this.panel1.Controls.Add(this.lblInvoice);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Margin = new System.Windows.Forms.Padding(2);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(751, 100);
            this.panel1.TabIndex = 9;
            // 
            // cbInvoices
            // 
            this.cbInvoices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbInvoices.Location = new System.Drawing.Point(84, 16);
            this.cbInvoices.MaxDropDownItems = 100;
            this.cbInvoices.Name = "cbInvoices";
            this.cbInvoices.Size = new System.Drawing.Size(188, 21);
            this.cbInvoices.TabIndex = 1;
            this.cbInvoices.SelectionChangeCommitted += new System.EventHandler(this.cbInvoices_SelectionChangeCommitted);
            // 
            // lblInvoicedOn
            // 
            this.lblInvoicedOn.Location = new System.Drawing.Point(8, 54);
            this.lblInvoicedOn.Name = "lblInvoicedOn";
            this.lblInvoicedOn.Size = new System.Drawing.Size(72, 21);
            this.lblInvoicedOn.TabIndex = 2;
            this.lblInvoicedOn.Text = "Invoiced on:";
            this.lblInvoicedOn.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblMultipleInvoice
            // 
            this.lblMultipleInvoice.AutoSize = true;
            this.lblMultipleInvoice.ForeColor = System.Drawing.Color.Red;
            this.lblMultipleInvoice.Location = new System.Drawing.Point(464, 58);
            this.lblMultipleInvoice.Name = "lblMultipleInvoice";
            this.lblMultipleInvoice.Size = new System.Drawing.Size(129, 13);
            this.lblMultipleInvoice.TabIndex = 5;
            this.lblMultipleInvoice.Text = "Multiple Invoices selected";
            this.lblMultipleInvoice.TextAlign = System.Drawing.ContentAlignment.BottomLeft;
            // 
            // chbPrinted
            // 
            this.chbPrinted.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.chbPrinted.Location = new System.Drawing.Point(276, 54);
            this.chbPrinted.Name = "chbPrinted";
            this.chbPrinted.Size = new System.Drawing.Size(97, 21);
            this.chbPrinted.TabIndex = 4;
            this.chbPrinted.Text = "Printed/Faxed:";
            // 
            // lblInvoice
            // 
            this.lblInvoice.Location = new System.Drawing.Point(8, 16);
            this.lblInvoice.Name = "lblInvoice";
            this.lblInvoice.Size = new System.Drawing.Size(72, 21);
            this.lblInvoice.TabIndex = 0;
            this.lblInvoice.Text = "Invoice #:";
            this.lblInvoice.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnApplyCredit
            // 
            this.btnApplyCredit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnApplyCredit.Enabled = false;
            this.btnApplyCredit.Location = new System.Drawing.Point(518, 1789);
            this.btnApplyCredit.Name = "btnApplyCredit";
            this.btnApplyCredit.Size = new System.Drawing.Size(88, 23);
            this.btnApplyCredit.TabIndex = 8;
            this.btnApplyCredit.Text = "Use Credit ...";
            this.btnApplyCredit.Visible = false;
            this.btnApplyCredit.Click += new System.EventHandler(this.btnApplyCredit_Click);
            // 
            // InvoiceDetails
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.splitInvoice);
            this.Controls.Add(this.adddelToolbar);
            this.Name = "InvoiceDetails";
            this.Size = new System.Drawing.Size(768, 805);
            this.adddelToolbar.ResumeLayout(false);
            this.adddelToolbar.PerformLayout();
            this.tabInvoice.ResumeLayout(false);
            this.tpCost.ResumeLayout(false);
            this.tpCost.PerformLayout();
            this.pnlCurrentInvoiceRight.ResumeLayout(false);
            this.pnlRetentionCharges.ResumeLayout(false);
            this.pnlRetentionCharges.PerformLayout();
            this.pnlInsurance.ResumeLayout(false);
            this.pnlInsurance.PerformLayout();
            this.pnlInstallationCharges.ResumeLayout(false);
            this.pnlInstallationCharges.PerformLayout();
            this.pnlExtraCharges.ResumeLayout(false);
            this.pnlExtraCharges.PerformLayout();
            this.pnlSetupCharges.ResumeLayout(false);
            this.pnlSetupCharges.PerformLayout();
            this.pnlLaborDealerSystem.ResumeLayout(false);
            this.pnlLaborDealerSystem.PerformLayout();
            this.pnlFreight.ResumeLayout(false);
            this.pnlFreight.PerformLayout();
            this.pnlMisc.ResumeLayout(false);
            this.pnlMisc.PerformLayout();
            this.pnlPackaging.ResumeLayout(false);
            this.pnlPackaging.PerformLayout();
            this.pnlShipping.ResumeLayout(false);
            this.pnlShipping.PerformLayout();
            this.pnlCurrentInvoiceLeft.ResumeLayout(false);
            this.pnlDiscount.ResumeLayout(false);
            this.pnlDiscount.PerformLayout();
            this.pnlSurtax.ResumeLayout(false);
            this.pnlSurtax.PerformLayout();
            this.pnlSalesTax2.ResumeLayout(false);
            this.pnlSalesTax2.PerformLayout();
            this.pnlSalesTax1.ResumeLayout(false);
            this.pnlSalesTax1.PerformLayout();
            this.pnlCashDeposit.ResumeLayout(false);
            this.pnlCashDeposit.PerformLayout();
            this.pnlCredit.ResumeLayout(false);
            this.pnlCredit.PerformLayout();
            this.pnlSubtotal.ResumeLayout(false);
            this.pnlSubtotal.PerformLayout();
            this.tpExistingCosts.ResumeLayout(false);
            this.tpExistingCosts.PerformLayout();
            this.pnlExistingSalesOrder.ResumeLayout(false);
            this.pnlExistingInsurance.ResumeLayout(false);
            this.pnlExistingInsurance.PerformLayout();
            this.pnlSOInstallationCharges.ResumeLayout(false);
            this.pnlSOInstallationCharges.PerformLayout();
            this.pnlSOSurtax.ResumeLayout(false);
            this.pnlSOSurtax.PerformLayout();
            this.pnlSODiscount.ResumeLayout(false);
            this.pnlSODiscount.PerformLayout();
            this.pnlSOSetupCharges.ResumeLayout(false);
            this.pnlSOSetupCharges.PerformLayout();
            this.pnlSOLaborDealerSystem.ResumeLayout(false);
            this.pnlSOLaborDealerSystem.PerformLayout();
            this.pnlSOFreightDealerSystem.ResumeLayout(false);
            this.pnlSOFreightDealerSystem.PerformLayout();
            this.pnlSOMisc.ResumeLayout(false);
            this.pnlSOMisc.PerformLayout();
            this.pnlSOPackaging.ResumeLayout(false);
            this.pnlSOPackaging.PerformLayout();
            this.pnlSOShipping.ResumeLayout(false);
            this.pnlSOShipping.PerformLayout();
            this.pnlSOSalesTax2.ResumeLayout(false);
            this.pnlSOSalesTax2.PerformLayout();
            this.pnlSOSalesTax1.ResumeLayout(false);
            this.pnlSOSalesTax1.PerformLayout();
            this.pnlSOCashDeposit.ResumeLayout(false);
            this.pnlSOCashDeposit.PerformLayout();
            this.tpAddresses.ResumeLayout(false);
            this.grpShipAddress.ResumeLayout(false);
            this.grpBillAddress.ResumeLayout(false);
            this.tpNotes.ResumeLayout(false);
            this.tpNotes.PerformLayout();
            this.splitInvoice.Panel1.ResumeLayout(false);
            this.splitInvoice.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitInvoice)).EndInit();
            this.splitInvoice.ResumeLayout(false);
            this.SplitUpperPanel.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
    }

}
