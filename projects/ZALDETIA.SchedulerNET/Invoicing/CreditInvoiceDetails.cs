/*
 * A user control that edits one client's credit memo. RefreshControl either lists the client's
 * saved memos in a combo (search-bar mode) or asks the data layer for a new credit invoice, then
 * LoadInput copies that invoice into the date picker, bill-to labels, credit lists, total and memo
 * box. The user moves credits between the two list views, and each move recomputes the total from
 * the on-memo list. Saving checks the number, writes the controls back into the invoice through
 * SaveInput, may reserve an auto number, stores the invoice, adds it to the summary, clears the
 * controls and raises SaveInvoiceEvent. m_oCurrentInvoice, m_eSearchType and m_dtNewDate carry
 * state between these steps.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using TormeVex;
using TormeVex.Invoicing;
using ZALDETIA.ApplicationConfiguration;

namespace ZALDETIA.SchedulerNET.Invoicing{
	/// <summary>
	/// Credit memo editor. Credits move between the available and on-memo lists, and only the
	/// on-memo list is saved. Initialize must run before RefreshControl.
	/// </summary>
	public class CreditInvoiceDetails : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Its User is passed to the permission lookups, and the object itself is handed to the
		/// print and send dialog.
		/// </summary>
		ZALDETIA.ApplicationObject.clsApplicationObject m_clsAppObject;
		/// <summary>
		/// Permission flags that SetSecurityToControl maps onto the Save, Print Invoices and Send
		/// Invoices buttons.
		/// </summary>
		bool m_bMPCreditPrint;
		bool m_bMPCreditCreate;
		bool m_bMPCreditFax;

		/// <summary>
		/// Raised only after a successful save, with arguments (this, false, true, null). It is
		/// skipped when nothing is subscribed.
		/// </summary>
		public event SaveInvoiceEventHandler SaveInvoiceEvent;

		private BaseDataAccess m_oDataAccess;
		private SchedulerConfiguration m_oSchedulerConfig;
		/// <summary>
		/// Set by RefreshControl. Only its ClientID is read here, to fetch or create memos.
		/// </summary>
		private ClientInfo m_oClient;
		/// <summary>
		/// The invoice on screen. It is null until LoadInput or a combo selection sets it, and
		/// btnSave_Click does nothing while it is null.
		/// </summary>
		private	TormeVex.Invoicing.Invoice m_oCurrentInvoice;
		/// <summary>
		/// Chooses which number control is visible, which list the loaded credits start in, and
		/// whether an auto number is shown.
		/// </summary>
		private SearchClientFilterType m_eSearchType = SearchClientFilterType._noSearch;
		private System.Windows.Forms.ToolStrip adddelToolStrip;
		private System.Windows.Forms.ToolStripButton btnSave;
		private System.Windows.Forms.ToolStripButton btnPrint;
		private System.Windows.Forms.ToolStripButton btnPrintInvoices;
		private System.Windows.Forms.ToolStripButton btnRefresh;
		private System.Windows.Forms.ToolStripButton btnNextNewInvoice;
		private System.Windows.Forms.ToolStripButton btnPrintSummary;
		private System.Windows.Forms.DateTimePicker dtpInvoiceDate;
		private System.Windows.Forms.CheckBox chbPrinted;
		private System.Windows.Forms.GroupBox gbxBillTo;
		private System.Windows.Forms.Label lblBillAddress4;
		private System.Windows.Forms.Label lblBillFax;
		private System.Windows.Forms.Label lblBillPhone;
		private System.Windows.Forms.Label lblBillAddress3;
		private System.Windows.Forms.Label lblBillAddress2;
		private System.Windows.Forms.Label lblBillAddress1;
		private System.Windows.Forms.Label lblBillName;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.GroupBox gbxBillTo2;
		private System.Windows.Forms.TextBox txbBillZipCode;
		private System.Windows.Forms.TextBox txbBillState;
		private System.Windows.Forms.TextBox txbBillFax;
		private System.Windows.Forms.TextBox txbBillPhone;
		private System.Windows.Forms.TextBox txbBillCity;
		private System.Windows.Forms.TextBox txbBillAddress3;
		private System.Windows.Forms.TextBox txbBillAddress2;
		private System.Windows.Forms.TextBox txbBillAddress1;
		private System.Windows.Forms.TextBox txbBillName;
		private System.Windows.Forms.TextBox txbInvoiceNumber;
		private System.Windows.Forms.ColumnHeader chDescription1;
		private System.Windows.Forms.ColumnHeader chQuoteNumber1;
		private System.Windows.Forms.ColumnHeader chAmount1;
		private System.Windows.Forms.ListView lvAvailableCredits;
		private System.Windows.Forms.ListView lvCreditsInInvoice;
		private System.Windows.Forms.ColumnHeader chDescription2;
		private System.Windows.Forms.ColumnHeader chQuoteNumber2;
		private System.Windows.Forms.ColumnHeader chAmount2;
		private System.Windows.Forms.Button btnAddToInvoice;
		private System.Windows.Forms.Button btnRemoveFromInvoice;
		private System.Windows.Forms.TextBox txbMemo;
		private System.Windows.Forms.TextBox txtCredits;
		private System.Windows.Forms.Label label2;

		/// <summary>
		/// Designer container, disposed in Dispose when disposing is true.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private System.Windows.Forms.ColumnHeader chCreditType1;
		private System.Windows.Forms.ColumnHeader chCreditType2;
		private System.Windows.Forms.ComboBox cbInvoices;
		private System.Windows.Forms.ToolStripButton btnSendInvoices;
		/// <summary>
		/// Passed on to the print and send dialog.
		/// </summary>
		private System.Drawing.Icon m_oIcon;
		private System.Windows.Forms.GroupBox gbxMemo;

		//code relating to new invoice date
		private DateTime m_dtNewDate = System.DateTime.Today;

		/// <summary>
		/// Builds the controls only. No data is loaded and no permissions are applied until
		/// Initialize runs.
		/// </summary>
		public CreditInvoiceDetails()
		{
			InitializeComponent();
		}

		#region Component Designer generated code
		/// <summary>
		/// txbInvoiceNumber and cbInvoices sit at the same position (80, 32), and
		/// InitializeControls shows only one of them. Double-clicking either list view runs the
		/// same handler as the arrow button that moves items out of that list.
		/// </summary>
		private void InitializeComponent()
		{
			this.adddelToolStrip = new System.Windows.Forms.ToolStrip();
			this.btnSave = new System.Windows.Forms.ToolStripButton();
			this.btnPrint = new System.Windows.Forms.ToolStripButton();
			this.btnPrintInvoices = new System.Windows.Forms.ToolStripButton();
			this.btnRefresh = new System.Windows.Forms.ToolStripButton();
			this.btnNextNewInvoice = new System.Windows.Forms.ToolStripButton();
			this.btnPrintSummary = new System.Windows.Forms.ToolStripButton();
			this.btnSendInvoices = new System.Windows.Forms.ToolStripButton();
			this.dtpInvoiceDate = new System.Windows.Forms.DateTimePicker();
			this.chbPrinted = new System.Windows.Forms.CheckBox();
			this.gbxBillTo = new System.Windows.Forms.GroupBox();
			this.lblBillAddress4 = new System.Windows.Forms.Label();
			this.lblBillFax = new System.Windows.Forms.Label();
			this.lblBillPhone = new System.Windows.Forms.Label();
			this.lblBillAddress3 = new System.Windows.Forms.Label();
			this.lblBillAddress2 = new System.Windows.Forms.Label();
			this.lblBillAddress1 = new System.Windows.Forms.Label();
			this.lblBillName = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.gbxBillTo2 = new System.Windows.Forms.GroupBox();
			this.txbBillZipCode = new System.Windows.Forms.TextBox();
			this.txbBillState = new System.Windows.Forms.TextBox();
			this.txbBillFax = new System.Windows.Forms.TextBox();
			this.txbBillPhone = new System.Windows.Forms.TextBox();
			this.txbBillCity = new System.Windows.Forms.TextBox();
			this.txbBillAddress3 = new System.Windows.Forms.TextBox();
			this.txbBillAddress2 = new System.Windows.Forms.TextBox();
			this.txbBillAddress1 = new System.Windows.Forms.TextBox();
			this.txbBillName = new System.Windows.Forms.TextBox();
			this.txbInvoiceNumber = new System.Windows.Forms.TextBox();
			this.lvAvailableCredits = new System.Windows.Forms.ListView();
			this.chDescription1 = new System.Windows.Forms.ColumnHeader();
			this.chQuoteNumber1 = new System.Windows.Forms.ColumnHeader();
			this.chCreditType1 = new System.Windows.Forms.ColumnHeader();
			this.chAmount1 = new System.Windows.Forms.ColumnHeader();
			this.lvCreditsInInvoice = new System.Windows.Forms.ListView();
			this.chDescription2 = new System.Windows.Forms.ColumnHeader();
			this.chQuoteNumber2 = new System.Windows.Forms.ColumnHeader();
			this.chCreditType2 = new System.Windows.Forms.ColumnHeader();
			this.chAmount2 = new System.Windows.Forms.ColumnHeader();
			this.btnAddToInvoice = new System.Windows.Forms.Button();
			this.btnRemoveFromInvoice = new System.Windows.Forms.Button();
			this.txbMemo = new System.Windows.Forms.TextBox();
			this.txtCredits = new System.Windows.Forms.TextBox();
			this.label2 = new System.Windows.Forms.Label();
			this.cbInvoices = new System.Windows.Forms.ComboBox();
			this.gbxMemo = new System.Windows.Forms.GroupBox();
			this.adddelToolStrip.SuspendLayout();
			this.gbxBillTo.SuspendLayout();
			this.gbxBillTo2.SuspendLayout();
			this.gbxMemo.SuspendLayout();
			this.SuspendLayout();
			// 
			// adddelToolStrip
			// 
			this.adddelToolStrip.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.adddelToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnSave,
            this.btnPrint,
            this.btnPrintInvoices,
            this.btnRefresh,
            this.btnNextNewInvoice,
            this.btnPrintSummary,
            this.btnSendInvoices});
			this.adddelToolStrip.Location = new System.Drawing.Point(0, 0);
			this.adddelToolStrip.Name = "adddelToolStrip";
			this.adddelToolStrip.Size = new System.Drawing.Size(643, 25);
			this.adddelToolStrip.TabIndex = 19;
			// 
			// btnSave
			// 
			this.btnSave.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPInvoice;
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new System.Drawing.Size(51, 22);
			this.btnSave.Text = "Save";
			this.btnSave.ToolTipText = "Save invoice";
			this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
			// 
			// btnPrint
			// 
			this.btnPrint.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
			this.btnPrint.Name = "btnPrint";
			this.btnPrint.Size = new System.Drawing.Size(52, 22);
			this.btnPrint.Text = "Print";
			this.btnPrint.ToolTipText = "Print invoice";
			this.btnPrint.Visible = false;
			// 
			// btnPrintInvoices
			// 
			this.btnPrintInvoices.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
			this.btnPrintInvoices.Name = "btnPrintInvoices";
			this.btnPrintInvoices.Size = new System.Drawing.Size(98, 22);
			this.btnPrintInvoices.Text = "Print Invoices";
			this.btnPrintInvoices.ToolTipText = "Print multiple invoices";
			this.btnPrintInvoices.Click += new System.EventHandler(this.btnPrintInvoices_Click);
			// 
			// btnRefresh
			// 
			this.btnRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
			this.btnRefresh.Name = "btnRefresh";
			this.btnRefresh.Size = new System.Drawing.Size(66, 22);
			this.btnRefresh.Text = "Refresh";
			this.btnRefresh.ToolTipText = "Refresh current invoice";
			this.btnRefresh.Visible = false;
			// 
			// btnNextNewInvoice
			// 
			this.btnNextNewInvoice.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPInvoiceNext;
			this.btnNextNewInvoice.Name = "btnNextNewInvoice";
			this.btnNextNewInvoice.Size = new System.Drawing.Size(101, 22);
			this.btnNextNewInvoice.Text = "Save and Next";
			this.btnNextNewInvoice.ToolTipText = "Save current invoice and create next available invoice";
			this.btnNextNewInvoice.Visible = false;
			// 
			// btnPrintSummary
			// 
			this.btnPrintSummary.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
			this.btnPrintSummary.Name = "btnPrintSummary";
			this.btnPrintSummary.Size = new System.Drawing.Size(106, 22);
			this.btnPrintSummary.Text = "Print Summary";
			this.btnPrintSummary.Visible = false;
			// 
			// btnSendInvoices
			// 
			this.btnSendInvoices.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
			this.btnSendInvoices.Name = "btnSendInvoices";
			this.btnSendInvoices.Size = new System.Drawing.Size(99, 22);
			this.btnSendInvoices.Text = "Send Invoices";
			this.btnSendInvoices.ToolTipText = "Send multiple invoices";
			this.btnSendInvoices.Click += new System.EventHandler(this.btnSendInvoices_Click);
			// 
			// dtpInvoiceDate
			// 
			this.dtpInvoiceDate.Location = new System.Drawing.Point(80, 60);
			this.dtpInvoiceDate.Name = "dtpInvoiceDate";
			this.dtpInvoiceDate.Size = new System.Drawing.Size(188, 20);
			this.dtpInvoiceDate.TabIndex = 40;
			this.dtpInvoiceDate.ValueChanged += new System.EventHandler(this.dtpInvoiceDate_ValueChanged);
			// 
			// chbPrinted
			// 
			this.chbPrinted.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.chbPrinted.Location = new System.Drawing.Point(188, 32);
			this.chbPrinted.Name = "chbPrinted";
			this.chbPrinted.Size = new System.Drawing.Size(64, 24);
			this.chbPrinted.TabIndex = 37;
			this.chbPrinted.Text = "Printed:";
			// 
			// gbxBillTo
			// 
			this.gbxBillTo.Controls.Add(this.lblBillAddress4);
			this.gbxBillTo.Controls.Add(this.lblBillFax);
			this.gbxBillTo.Controls.Add(this.lblBillPhone);
			this.gbxBillTo.Controls.Add(this.lblBillAddress3);
			this.gbxBillTo.Controls.Add(this.lblBillAddress2);
			this.gbxBillTo.Controls.Add(this.lblBillAddress1);
			this.gbxBillTo.Controls.Add(this.lblBillName);
			this.gbxBillTo.Location = new System.Drawing.Point(0, 0);
			this.gbxBillTo.Name = "gbxBillTo";
			this.gbxBillTo.Size = new System.Drawing.Size(272, 200);
			this.gbxBillTo.TabIndex = 38;
			this.gbxBillTo.TabStop = false;
			this.gbxBillTo.Text = "Bill To:";
			// 
			// lblBillAddress4
			// 
			this.lblBillAddress4.Location = new System.Drawing.Point(16, 120);
			this.lblBillAddress4.Name = "lblBillAddress4";
			this.lblBillAddress4.Size = new System.Drawing.Size(248, 23);
			this.lblBillAddress4.TabIndex = 7;
			// 
			// lblBillFax
			// 
			this.lblBillFax.Location = new System.Drawing.Point(16, 168);
			this.lblBillFax.Name = "lblBillFax";
			this.lblBillFax.Size = new System.Drawing.Size(248, 23);
			this.lblBillFax.TabIndex = 6;
			// 
			// lblBillPhone
			// 
			this.lblBillPhone.Location = new System.Drawing.Point(16, 144);
			this.lblBillPhone.Name = "lblBillPhone";
			this.lblBillPhone.Size = new System.Drawing.Size(248, 23);
			this.lblBillPhone.TabIndex = 5;
			// 
			// lblBillAddress3
			// 
			this.lblBillAddress3.Location = new System.Drawing.Point(16, 96);
			this.lblBillAddress3.Name = "lblBillAddress3";
			this.lblBillAddress3.Size = new System.Drawing.Size(248, 23);
			this.lblBillAddress3.TabIndex = 4;
			// 
			// lblBillAddress2
			// 
			this.lblBillAddress2.Location = new System.Drawing.Point(16, 72);
			this.lblBillAddress2.Name = "lblBillAddress2";
			this.lblBillAddress2.Size = new System.Drawing.Size(248, 23);
			this.lblBillAddress2.TabIndex = 3;
			// 
			// lblBillAddress1
			// 
			this.lblBillAddress1.Location = new System.Drawing.Point(16, 48);
			this.lblBillAddress1.Name = "lblBillAddress1";
			this.lblBillAddress1.Size = new System.Drawing.Size(248, 23);
			this.lblBillAddress1.TabIndex = 2;
			// 
			// lblBillName
			// 
			this.lblBillName.Location = new System.Drawing.Point(16, 24);
			this.lblBillName.Name = "lblBillName";
			this.lblBillName.Size = new System.Drawing.Size(248, 23);
			this.lblBillName.TabIndex = 0;
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(8, 60);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(68, 23);
			this.label3.TabIndex = 36;
			this.label3.Text = "Invoiced on:";
			this.label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(8, 32);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(68, 23);
			this.label1.TabIndex = 34;
			this.label1.Text = "Invoice #:";
			this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// gbxBillTo2
			// 
			this.gbxBillTo2.Controls.Add(this.gbxBillTo);
			this.gbxBillTo2.Controls.Add(this.txbBillZipCode);
			this.gbxBillTo2.Controls.Add(this.txbBillState);
			this.gbxBillTo2.Controls.Add(this.txbBillFax);
			this.gbxBillTo2.Controls.Add(this.txbBillPhone);
			this.gbxBillTo2.Controls.Add(this.txbBillCity);
			this.gbxBillTo2.Controls.Add(this.txbBillAddress3);
			this.gbxBillTo2.Controls.Add(this.txbBillAddress2);
			this.gbxBillTo2.Controls.Add(this.txbBillAddress1);
			this.gbxBillTo2.Controls.Add(this.txbBillName);
			this.gbxBillTo2.Location = new System.Drawing.Point(4, 88);
			this.gbxBillTo2.Name = "gbxBillTo2";
			this.gbxBillTo2.Size = new System.Drawing.Size(272, 200);
			this.gbxBillTo2.TabIndex = 39;
			this.gbxBillTo2.TabStop = false;
			this.gbxBillTo2.Text = "Bill To:";
			// 
			// txbBillZipCode
			// 
			this.txbBillZipCode.Location = new System.Drawing.Point(184, 120);
			this.txbBillZipCode.Name = "txbBillZipCode";
			this.txbBillZipCode.Size = new System.Drawing.Size(80, 20);
			this.txbBillZipCode.TabIndex = 8;
			// 
			// txbBillState
			// 
			this.txbBillState.Location = new System.Drawing.Point(136, 120);
			this.txbBillState.Name = "txbBillState";
			this.txbBillState.Size = new System.Drawing.Size(48, 20);
			this.txbBillState.TabIndex = 7;
			// 
			// txbBillFax
			// 
			this.txbBillFax.Location = new System.Drawing.Point(8, 168);
			this.txbBillFax.Name = "txbBillFax";
			this.txbBillFax.Size = new System.Drawing.Size(256, 20);
			this.txbBillFax.TabIndex = 6;
			// 
			// txbBillPhone
			// 
			this.txbBillPhone.Location = new System.Drawing.Point(8, 144);
			this.txbBillPhone.Name = "txbBillPhone";
			this.txbBillPhone.Size = new System.Drawing.Size(256, 20);
			this.txbBillPhone.TabIndex = 5;
			// 
			// txbBillCity
			// 
			this.txbBillCity.Location = new System.Drawing.Point(8, 120);
			this.txbBillCity.Name = "txbBillCity";
			this.txbBillCity.Size = new System.Drawing.Size(128, 20);
			this.txbBillCity.TabIndex = 4;
			// 
			// txbBillAddress3
			// 
			this.txbBillAddress3.Location = new System.Drawing.Point(8, 96);
			this.txbBillAddress3.Name = "txbBillAddress3";
			this.txbBillAddress3.Size = new System.Drawing.Size(256, 20);
			this.txbBillAddress3.TabIndex = 3;
			// 
			// txbBillAddress2
			// 
			this.txbBillAddress2.Location = new System.Drawing.Point(8, 72);
			this.txbBillAddress2.Name = "txbBillAddress2";
			this.txbBillAddress2.Size = new System.Drawing.Size(256, 20);
			this.txbBillAddress2.TabIndex = 2;
			// 
			// txbBillAddress1
			// 
			this.txbBillAddress1.Location = new System.Drawing.Point(8, 48);
			this.txbBillAddress1.Name = "txbBillAddress1";
			this.txbBillAddress1.Size = new System.Drawing.Size(256, 20);
			this.txbBillAddress1.TabIndex = 1;
			// 
			// txbBillName
			// 
			this.txbBillName.Location = new System.Drawing.Point(8, 24);
			this.txbBillName.Name = "txbBillName";
			this.txbBillName.Size = new System.Drawing.Size(256, 20);
			this.txbBillName.TabIndex = 0;
			// 
			// txbInvoiceNumber
			// 
			this.txbInvoiceNumber.Location = new System.Drawing.Point(80, 32);
			this.txbInvoiceNumber.Name = "txbInvoiceNumber";
			this.txbInvoiceNumber.Size = new System.Drawing.Size(102, 20);
			this.txbInvoiceNumber.TabIndex = 41;
			// 
			// lvAvailableCredits
			// 
			this.lvAvailableCredits.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chDescription1,
            this.chQuoteNumber1,
            this.chCreditType1,
            this.chAmount1});
			this.lvAvailableCredits.FullRowSelect = true;
			this.lvAvailableCredits.HideSelection = false;
			this.lvAvailableCredits.Location = new System.Drawing.Point(4, 292);
			this.lvAvailableCredits.MultiSelect = false;
			this.lvAvailableCredits.Name = "lvAvailableCredits";
			this.lvAvailableCredits.Size = new System.Drawing.Size(296, 168);
			this.lvAvailableCredits.TabIndex = 42;
			this.lvAvailableCredits.UseCompatibleStateImageBehavior = false;
			this.lvAvailableCredits.View = System.Windows.Forms.View.Details;
			this.lvAvailableCredits.DoubleClick += new System.EventHandler(this.btnAddToInvoice_Click);
			// 
			// chDescription1
			// 
			this.chDescription1.Text = "Description";
			this.chDescription1.Width = 100;
			// 
			// chQuoteNumber1
			// 
			this.chQuoteNumber1.Text = "Sales Order #";
			this.chQuoteNumber1.Width = 80;
			// 
			// chCreditType1
			// 
			this.chCreditType1.Text = "Credit Type";
			// 
			// chAmount1
			// 
			this.chAmount1.Text = "Amount";
			// 
			// lvCreditsInInvoice
			// 
			this.lvCreditsInInvoice.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chDescription2,
            this.chQuoteNumber2,
            this.chCreditType2,
            this.chAmount2});
			this.lvCreditsInInvoice.FullRowSelect = true;
			this.lvCreditsInInvoice.HideSelection = false;
			this.lvCreditsInInvoice.Location = new System.Drawing.Point(344, 292);
			this.lvCreditsInInvoice.MultiSelect = false;
			this.lvCreditsInInvoice.Name = "lvCreditsInInvoice";
			this.lvCreditsInInvoice.Size = new System.Drawing.Size(296, 168);
			this.lvCreditsInInvoice.TabIndex = 43;
			this.lvCreditsInInvoice.UseCompatibleStateImageBehavior = false;
			this.lvCreditsInInvoice.View = System.Windows.Forms.View.Details;
			this.lvCreditsInInvoice.DoubleClick += new System.EventHandler(this.btnRemoveFromInvoice_Click);
			// 
			// chDescription2
			// 
			this.chDescription2.Text = "Description";
			this.chDescription2.Width = 100;
			// 
			// chQuoteNumber2
			// 
			this.chQuoteNumber2.Text = "Sales Order #";
			this.chQuoteNumber2.Width = 80;
			// 
			// chCreditType2
			// 
			this.chCreditType2.Text = "Credit Type";
			// 
			// chAmount2
			// 
			this.chAmount2.Text = "Amount";
			// 
			// btnAddToInvoice
			// 
			this.btnAddToInvoice.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnAddToInvoice.Location = new System.Drawing.Point(304, 328);
			this.btnAddToInvoice.Name = "btnAddToInvoice";
			this.btnAddToInvoice.Size = new System.Drawing.Size(35, 35);
			this.btnAddToInvoice.TabIndex = 44;
			this.btnAddToInvoice.Text = ">";
			this.btnAddToInvoice.Click += new System.EventHandler(this.btnAddToInvoice_Click);
			// 
			// btnRemoveFromInvoice
			// 
			this.btnRemoveFromInvoice.Font = new System.Drawing.Font("Microsoft Sans Serif", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnRemoveFromInvoice.Location = new System.Drawing.Point(304, 368);
			this.btnRemoveFromInvoice.Name = "btnRemoveFromInvoice";
			this.btnRemoveFromInvoice.Size = new System.Drawing.Size(35, 35);
			this.btnRemoveFromInvoice.TabIndex = 45;
			this.btnRemoveFromInvoice.Text = "<";
			this.btnRemoveFromInvoice.Click += new System.EventHandler(this.btnRemoveFromInvoice_Click);
			// 
			// txbMemo
			// 
			this.txbMemo.AcceptsReturn = true;
			this.txbMemo.Dock = System.Windows.Forms.DockStyle.Fill;
			this.txbMemo.Location = new System.Drawing.Point(3, 16);
			this.txbMemo.Multiline = true;
			this.txbMemo.Name = "txbMemo";
			this.txbMemo.Size = new System.Drawing.Size(290, 181);
			this.txbMemo.TabIndex = 46;
			// 
			// txtCredits
			// 
			this.txtCredits.Location = new System.Drawing.Point(560, 464);
			this.txtCredits.Name = "txtCredits";
			this.txtCredits.ReadOnly = true;
			this.txtCredits.Size = new System.Drawing.Size(80, 20);
			this.txtCredits.TabIndex = 22;
			this.txtCredits.TabStop = false;
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(488, 464);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(68, 23);
			this.label2.TabIndex = 52;
			this.label2.Text = "Total credit:";
			this.label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			// 
			// cbInvoices
			// 
			this.cbInvoices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbInvoices.Location = new System.Drawing.Point(80, 32);
			this.cbInvoices.MaxDropDownItems = 100;
			this.cbInvoices.Name = "cbInvoices";
			this.cbInvoices.Size = new System.Drawing.Size(104, 21);
			this.cbInvoices.TabIndex = 55;
			this.cbInvoices.SelectionChangeCommitted += new System.EventHandler(this.cbInvoices_SelectionChangeCommitted);
			// 
			// gbxMemo
			// 
			this.gbxMemo.Controls.Add(this.txbMemo);
			this.gbxMemo.Location = new System.Drawing.Point(344, 88);
			this.gbxMemo.Name = "gbxMemo";
			this.gbxMemo.Size = new System.Drawing.Size(296, 200);
			this.gbxMemo.TabIndex = 57;
			this.gbxMemo.TabStop = false;
			this.gbxMemo.Text = "Memo";
			// 
			// CreditInvoiceDetails
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.gbxMemo);
			this.Controls.Add(this.dtpInvoiceDate);
			this.Controls.Add(this.cbInvoices);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.btnRemoveFromInvoice);
			this.Controls.Add(this.btnAddToInvoice);
			this.Controls.Add(this.gbxBillTo2);
			this.Controls.Add(this.lvCreditsInInvoice);
			this.Controls.Add(this.lvAvailableCredits);
			this.Controls.Add(this.txbInvoiceNumber);
			this.Controls.Add(this.chbPrinted);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.adddelToolStrip);
			this.Controls.Add(this.txtCredits);
			this.Name = "CreditInvoiceDetails";
			this.Size = new System.Drawing.Size(643, 492);
			this.adddelToolStrip.ResumeLayout(false);
			this.adddelToolStrip.PerformLayout();
			this.gbxBillTo.ResumeLayout(false);
			this.gbxBillTo2.ResumeLayout(false);
			this.gbxBillTo2.PerformLayout();
			this.gbxMemo.ResumeLayout(false);
			this.gbxMemo.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();

		}
		#endregion

		protected override void Dispose( bool disposing )
		{
			// Only the designer container is disposed here. The base class then disposes the child
			// controls.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Config is stored before InitializeControls runs, because that method reads
		/// AutoIncrementCreditMemo from it.
		/// </summary>
		public void Initialize(ZALDETIA.ApplicationObject.clsApplicationObject ClsAppObject, BaseDataAccess dataAccess, SchedulerConfiguration config, System.Drawing.Icon Icon)
		{
			m_clsAppObject = ClsAppObject;
			m_oDataAccess = dataAccess;
			m_oSchedulerConfig = config;
			m_oIcon = Icon;

			// Initialize always starts in the non-search state, so the number text box is shown
			// and the combo is hidden.
			m_eSearchType = SearchClientFilterType._noSearch;
			InitializeControls(m_eSearchType);
			SetUserSecurity();
		}
		/// <summary>
		/// The flags default to false. Without an application object they keep those values, so
		/// Save, Print Invoices and Send Invoices stay disabled.
		/// </summary>
		private void SetUserSecurity()
		{
			// The first call applies the flags as they stand, and the second applies them again
			// after the lookup.
			SetSecurityToControl();
			if (m_clsAppObject != null)
			{
				// Each flag comes from a per-user lookup keyed by a permission name.
				m_bMPCreditCreate = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPCreditCreate");
				m_bMPCreditPrint = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPCreditPrint");
				m_bMPCreditFax = BaseDataAccess.GetUserSecurity(m_clsAppObject.User, "MPCreditPrint");
			}
			SetSecurityToControl();
		}

		private void SetSecurityToControl()
		{
			btnSave.Enabled = m_bMPCreditCreate;
			btnPrintInvoices.Enabled = m_bMPCreditPrint;
			btnSendInvoices.Enabled = m_bMPCreditFax;
		}



		#region Public Methods

		/// <summary>
		/// Resets every field to an empty state. It runs on Initialize, at the start of each
		/// RefreshControl and after a successful save.
		/// </summary>
		public void InitializeControls(SearchClientFilterType searchType)
		{
			if (searchType == SearchClientFilterType._searchBar)
			{
				txbInvoiceNumber.Visible = false; 
				cbInvoices.Visible = true;
			}
			else
			{
				txbInvoiceNumber.Visible = true; 
				cbInvoices.Visible = false;
			}
			// With auto-increment on, the number box is read-only and LoadInput fills it.
			txbInvoiceNumber.ReadOnly = m_oSchedulerConfig.AutoIncrementCreditMemo;
			txbInvoiceNumber.Text = "";
			// Reuses the date the user last picked for a new memo, not today's date.
			dtpInvoiceDate.Value = m_dtNewDate;
			dtpInvoiceDate.Enabled = true;
			chbPrinted.Checked = false;
			
			lblBillName.Text = "";
			lblBillAddress1.Text = "";
			lblBillAddress2.Text = "";
			lblBillAddress3.Text = "";
			lblBillAddress4.Text = "";
			lblBillPhone.Text = "";
			lblBillFax.Text = "";

			// Both lists are emptied and the total is reset to "0", so a blank control shows no
			// credits.
			lvCreditsInInvoice.Items.Clear();
			lvAvailableCredits.Items.Clear();
			txtCredits.Text = "0";
			txbMemo.Text = "";

			// Emptying the combo matters to SaveInvoice, which refuses to save while the combo
			// holds any memos.
			cbInvoices.Items.Clear();
		}

		//The refresh control
		public void RefreshControl(ClientInfo client, 
			string SalesOrder, SearchClientFilterType searchType)
		{
			// The wait cursor stays on until the lookup and LoadInput finish.
			this.Cursor = Cursors.WaitCursor;
			m_oClient = client;
			m_eSearchType = searchType;
			InitializeControls(searchType);

			// Search-bar mode lists the client's saved memos. Otherwise a new memo is built for
			// the client and sales order.
			if (searchType == SearchClientFilterType._searchBar)
			{
				// If the lookup returns null or an empty list, nothing is loaded and
				// m_oCurrentInvoice keeps whatever it held before.
				InvoiceList invoices = m_oDataAccess.GetCreditMemoForClient(m_oClient.ClientID);
				if (invoices != null)
				{
					// The Invoice objects themselves are stored as combo items, and
					// cbInvoices_SelectionChangeCommitted casts them back.
					for (int i = 0; i < invoices.Count; i++)
					{
						cbInvoices.Items.Add(invoices[i]);
					}
					if (cbInvoices.Items.Count > 0)
					{
						// Setting SelectedIndex in code does not raise SelectionChangeCommitted,
						// so the first memo is loaded explicitly.
						cbInvoices.SelectedIndex = 0;
						LoadInput(invoices[0]);
					}
				}
			}
			else
			{
				// If the data layer returns null, the controls stay blank as InitializeControls
				// left them.
				TormeVex.Invoicing.Invoice invoice = m_oDataAccess.CreateNewCreditInvoiceForClient(m_oClient.ClientID, SalesOrder);
				if (invoice != null)
				{
					LoadInput(invoice);
				}
			}
			this.Cursor = Cursors.Default;
		}

		//Load the control with the details from an invoice object
		private void LoadInput(TormeVex.Invoicing.Invoice invoice)
		{
			// A null invoice leaves the one already shown in place.
			if (invoice == null && m_oCurrentInvoice != null)
				return;
			m_oCurrentInvoice = invoice;

			//Initialize the ui with the details.
			InitializeCommonInfo();
			// The lists are rebuilt from the invoice's CreditMemos, and the total below is taken
			// from the invoice, not recomputed from the lists.
			InitializeCreditListViews();

			//Auto incremement the invoice number control
			if (m_eSearchType == SearchClientFilterType._noSearch && m_oSchedulerConfig.AutoIncrementCreditMemo)
			{
				// This number is only shown here. The number actually used is reserved by
				// UpdateAutoNumber at save and may differ.
				txbInvoiceNumber.Text = m_oDataAccess.GetAutoNumber();
			}

			//Take the total credits from the invoice
			txtCredits.Text = Decimal.Round((decimal)m_oCurrentInvoice.Credits, 2).ToString();

			// Values such as 10.125 are shown as 10.12, because Decimal.Round rounds midpoints to
			// even.
			chbPrinted.Checked = m_oCurrentInvoice.Printed;

			//set memo box
			if (m_oCurrentInvoice.Memo != null)
			{
				txbMemo.Text = m_oCurrentInvoice.Memo;
			}
			else
			{
				txbMemo.Text = "";
			}
		}

		/// <summary>
		/// Copies the invoice date and the BillTo fields into the read-only labels. A null field
		/// becomes an empty label.
		/// </summary>
		private void InitializeCommonInfo()
		{	
			//Initialize Invoice Date
			if (m_oCurrentInvoice.HasBeenSaved)
			{
				// Disabled before the value is set, so ValueChanged does not copy a saved memo's
				// date into m_dtNewDate.
				dtpInvoiceDate.Enabled = false;
				dtpInvoiceDate.Value = m_oCurrentInvoice.InvoiceDate;
			}
			else
			{
				dtpInvoiceDate.Enabled = true;
				dtpInvoiceDate.Value = m_dtNewDate;
			}

			if(m_oCurrentInvoice.BillTo.Name != null)
			{
				lblBillName.Text = m_oCurrentInvoice.BillTo.Name;
			}
			else
			{
				lblBillName.Text = "";
			}

			if(m_oCurrentInvoice.BillTo.Address1 != null)
			{
				lblBillAddress1.Text = m_oCurrentInvoice.BillTo.Address1;
			}
			else
			{
				lblBillAddress1.Text = "";
			}

			if(m_oCurrentInvoice.BillTo.Address2 != null)
			{
				lblBillAddress2.Text = m_oCurrentInvoice.BillTo.Address2;
			}
			else
			{
				lblBillAddress2.Text = "";
			}

			if(m_oCurrentInvoice.BillTo.Address3 != null)
			{
				lblBillAddress3.Text = m_oCurrentInvoice.BillTo.Address3;
			}
			else
			{
				lblBillAddress3.Text = "";
			}

			// The city line is shown only when city, state and zip are all present. Otherwise it
			// is blank.
			if(m_oCurrentInvoice.BillTo.City != null 
				&& m_oCurrentInvoice.BillTo.State != null
				&& m_oCurrentInvoice.BillTo.ZipCode != null)
			{
				// For example, City "Austin", State "TX" and ZipCode "78701" give "Austin, TX
				// 78701".
				lblBillAddress4.Text = m_oCurrentInvoice.BillTo.City + ", " +
					m_oCurrentInvoice.BillTo.State + " " +
					m_oCurrentInvoice.BillTo.ZipCode;
			}
			else
			{
				lblBillAddress4.Text = "";
			}

			if(m_oCurrentInvoice.BillTo.Phone != null)
			{
				lblBillPhone.Text = m_oCurrentInvoice.BillTo.Phone;
			}
			else
			{
				lblBillPhone.Text = "";
			}

			if(m_oCurrentInvoice.BillTo.Fax != null)
			{
				lblBillFax.Text = m_oCurrentInvoice.BillTo.Fax;
			}
			else
			{
				lblBillFax.Text = "";
			}
		}

		/// <summary>
		/// Each credit becomes a row with description, order number, type name and amount rounded
		/// to two places.
		/// </summary>
		private void InitializeCreditListViews()
		{
			lvCreditsInInvoice.Items.Clear();
			lvAvailableCredits.Items.Clear();
			if (m_oCurrentInvoice.CreditMemos != null)
			{
				for (int i = 0; i < m_oCurrentInvoice.CreditMemos.Count; i++)
				{
					CreditMemoItem memo = m_oCurrentInvoice.CreditMemos[i];
					ListViewItem item = new ListViewItem(memo.Description);
					item.SubItems.Add(memo.OrderNumber);
					item.SubItems.Add(memo.CreditMemoTypeName);
					item.SubItems.Add(Decimal.Round((decimal)memo.Amount, 2).ToString());
					// The Tag holds the CreditMemoItem, which CalculateTotalCredits and SaveInput
					// cast back from each row.
					item.Tag = memo;
					// A saved memo's credits are already on it. For a new memo they start as
					// available and are added only when the user moves them.
					if (m_eSearchType == SearchClientFilterType._searchBar)
						lvCreditsInInvoice.Items.Add(item);
					else
						lvAvailableCredits.Items.Add(item);
				}
			}
		}

		//Save function of this control 
		private void SaveInput()
		{
			m_oCurrentInvoice.InvoiceNumber = txbInvoiceNumber.Text.Trim();
			m_oCurrentInvoice.InvoiceDate = dtpInvoiceDate.Value;
			// Credits are parsed back from the displayed, already rounded total, not from
			// CalculateTotalCredits.
			m_oCurrentInvoice.Credits = Convert.ToDouble(txtCredits.Text);
			// For example, the text "25.5" parses to 25.5 and stays 25.5 after rounding to two
			// places.
			m_oCurrentInvoice.Credits = (double)Decimal.Round((decimal)m_oCurrentInvoice.Credits, 2);
			// Credit memos store negative totals. For example, credits of 25.50 give SubTotal and
			// GrandTotal of -25.50.
			m_oCurrentInvoice.SubTotal = -m_oCurrentInvoice.Credits;
			m_oCurrentInvoice.GrandTotal = -m_oCurrentInvoice.Credits;
			m_oCurrentInvoice.Printed = chbPrinted.Checked;
			m_oCurrentInvoice.Memo = txbMemo.Text;

			// Rebuilt from the on-memo list, so credits moved back to available are dropped.
			m_oCurrentInvoice.CreditMemos = new CreditMemoItemCollection();
			// Items are added in the on-memo list's display order.
			for (int i=0; i<lvCreditsInInvoice.Items.Count; i++)
			{
				m_oCurrentInvoice.CreditMemos.Add(lvCreditsInInvoice.Items[i].Tag);
			}
		}

		//the calculate function for the total invoice cost,
		//occurs after invoice has been filled
		private double CalculateTotalCredits()
		{
			// Summed unrounded in double. Rounding happens only where the total is displayed.
			double totalCredits = 0;
			// For example, amounts 10.005 and 5.5 sum to 15.505, and the caller displays that as
			// 15.5 after rounding.
			for (int i = 0; i < lvCreditsInInvoice.Items.Count; i++)
			{
				CreditMemoItem memo = (CreditMemoItem)lvCreditsInInvoice.Items[i].Tag;
				totalCredits += memo.Amount;
			}
			return totalCredits;
		}

		//if the save is successful, returns true, otherwise false
		private bool SaveInvoice()
		{
			// Saving is refused while saved memos are listed in the search-bar combo.
			if (cbInvoices.Items.Count > 0)
				return false;

			// Starts as the shown number and is passed by ref to UpdateAutoNumber, which may
			// replace it.
			string newNumber = string.Empty;
			newNumber = txbInvoiceNumber.Text;
			
			this.Cursor = Cursors.WaitCursor;
			
			// The number checks run before SaveInput, so an empty or duplicate number changes
			// nothing on the invoice object.
			if (txbInvoiceNumber.Text == string.Empty)
			{
				ZALDETIABox.Show("Invoice Number cannot be empty.", "Invoice Number", MessageBoxButtons.OK);
				this.Cursor = Cursors.Default;
				return false;
			}
			else if (m_oDataAccess.CheckDuplicateInvoiceNumber(newNumber))
			{
				ZALDETIABox.Show("This invoice number has been used.", "Invoice Number", MessageBoxButtons.OK);
				this.Cursor = Cursors.Default;
				return false;
			}
			
			//save current input data
			SaveInput();

			//can not save an empty invoice
			if (lvCreditsInInvoice.Items.Count == 0)
			{
				// SaveInput has already written the controls into m_oCurrentInvoice by this point,
				// so the invoice object keeps those values even though the save is refused.
				ZALDETIABox.Show("Please add credits to invoice.", "Empty Invoice", MessageBoxButtons.OK);
				this.Cursor = Cursors.Default;
				return false;
			}

			// A non-empty message means the memo was integrated. The user may cancel rather than
			// overwrite it.
			string Msg = m_oDataAccess.CheckInvoiceIntegrationStatus(m_oCurrentInvoice);
			// A null or empty message skips the prompt. Answering Yes continues the save.
			if (Msg != null && Msg !="" && ZALDETIABox.Show("Invoice has been integrated. Do you want to overwrite it?",
				"Save Invoice?", MessageBoxButtons.YesNo) == DialogResult.No)
			{
				this.Cursor = Cursors.Default;
				return false;
			}

			if (m_oSchedulerConfig.AutoIncrementCreditMemo)
			{
				// The reserved number can change through ref newNumber. SaveInput runs again so
				// the invoice carries it.
				if (!m_oDataAccess.UpdateAutoNumber(CurrentTab.Creditmemo, true, ref newNumber))
				{
					// When the reservation fails, nothing is saved. SaveInput has already copied
					// the on-screen values onto the invoice.
					ZALDETIABox.Show("This invoice number has been used.", "Invoice Number", MessageBoxButtons.OK);
					this.Cursor = Cursors.Default;
					return false;
				}
				else
				{
					// The box shows the reserved number, and SaveInput copies it into the invoice.
					txbInvoiceNumber.Text = newNumber;
					SaveInput();
				}
			}

			//Save the invoice with the currect configuration.
			BaseDataAccess.SaveInvoiceResult result;
			// The result decides below whether the save went through or has to be reloaded.
			m_oDataAccess.SaveInvoice(m_oCurrentInvoice, out result, false);

			//Save to local summary table if necessary
			if (result == BaseDataAccess.SaveInvoiceResult.SaveCancelled)
			{
				ZALDETIABox.Show("Someone else has updated the invoice. Data will be refreshed.", 
					"Invalid Update", MessageBoxButtons.OK);
				// Reloads the stored copy by InvoiceID. If that lookup returns null, LoadInput
				// keeps the current invoice on screen.
				LoadInput(m_oDataAccess.GetFullInvoice(m_oCurrentInvoice.InvoiceID));
				this.Cursor = Cursors.Default;
				return false;
			}
			else
			{
				// The saved invoice is added to the summary before the controls are cleared.
				m_oDataAccess.AddInvoiceToSummary(m_oCurrentInvoice);
				// Passed as the event's third argument after the controls are cleared.
				bool NoMoreData = true;	//New Invoice after save

				//Clear fields and load new invoice
				InitializeControls(m_eSearchType);
				
				if (SaveInvoiceEvent != null)
					SaveInvoiceEvent(this, false, NoMoreData, null);
			}
			this.Cursor = Cursors.Default;
			return true;
		}


		#endregion

		#region Event Handlers

		/// <summary>
		/// Fires only on user selection, so programmatic index changes do not reload.
		/// </summary>
		private void cbInvoices_SelectionChangeCommitted(object sender, System.EventArgs e)
		{
			// Combo items are the Invoice objects RefreshControl added, so the cast matches them.
			TormeVex.Invoicing.Invoice invoice = (TormeVex.Invoicing.Invoice)cbInvoices.SelectedItem;
			m_oCurrentInvoice = invoice;
			LoadInput(m_oCurrentInvoice);
		}

		private void btnAddToInvoice_Click(object sender, System.EventArgs e)
		{
			// With nothing selected, the click or double-click does nothing.
			if (lvAvailableCredits.SelectedItems.Count > 0)
			{
				// MultiSelect is off, so at most one item moves. Its Tag keeps the CreditMemoItem
				// that SaveInput collects.
				ListViewItem item = lvAvailableCredits.SelectedItems[0];
				lvAvailableCredits.Items.Remove(item);
				lvCreditsInInvoice.Items.Add(item);
				double totalCredits =CalculateTotalCredits();
				// The total is recomputed from the whole on-memo list after each move. It is not
				// adjusted by the moved amount.
				txtCredits.Text = Decimal.Round((decimal)totalCredits, 2).ToString();
			}
		}

		private void btnRemoveFromInvoice_Click(object sender, System.EventArgs e)
		{
			if (lvCreditsInInvoice.SelectedItems.Count > 0)
			{
				ListViewItem item = lvCreditsInInvoice.SelectedItems[0];
				lvCreditsInInvoice.Items.Remove(item);
				lvAvailableCredits.Items.Add(item);
				double totalCredits = CalculateTotalCredits();
				txtCredits.Text = Decimal.Round((decimal)totalCredits, 2).ToString();
			}
		}

		private void btnSave_Click(object sender, System.EventArgs e)
		{
			// Before any invoice is loaded there is nothing to save, so the click is ignored.
			if (m_oCurrentInvoice != null)
			{
				SaveInvoice();
			}
		}

		/// <summary>
		/// Print and send open the same dialog. They differ only in the last constructor argument
		/// and the status passed to Initialize.
		/// </summary>
		private void btnPrintInvoices_Click(object sender, System.EventArgs e)
		{
			// Use formPrintInvoices to print all "credit" invoices
			formPrintInvoices prtInvoices = new formPrintInvoices(m_oIcon, m_clsAppObject, m_oCurrentInvoice, false); 
			// The print dialog starts from credit invoices that are not yet printed.
			prtInvoices.Initialize(m_oDataAccess, PrintInfoStatus.NotPrintedCreditInvoice);
			prtInvoices.ShowDialog((IWin32Window)this);
		}

		private void btnSendInvoices_Click(object sender, System.EventArgs e)
		{
			// send all "credit" invoices
			formPrintInvoices prtInvoices = new formPrintInvoices(m_oIcon, m_clsAppObject, m_oCurrentInvoice, true); 
			// The send dialog starts from credit invoices that are not yet sent.
			prtInvoices.Initialize(m_oDataAccess, SentInfoStatus.NotSentCreditInvoice);
			prtInvoices.ShowDialog((IWin32Window)this);
		}
		#endregion

		/// <summary>
		/// m_dtNewDate is the date InitializeControls and InitializeCommonInfo give to each unsaved
		/// memo, so a date the user picks carries over to the next new memo.
		/// </summary>
		private void dtpInvoiceDate_ValueChanged(object sender, EventArgs e)
		{
			// only need to capture value of date picker if it is enabled, indicating
			// the user has changed the value since a new invoice was last saved
			if (dtpInvoiceDate.Enabled == true)
				m_dtNewDate = dtpInvoiceDate.Value;
		}
	}
}
