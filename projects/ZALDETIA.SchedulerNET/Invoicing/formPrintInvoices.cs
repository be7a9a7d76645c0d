/*
 * Lets a user pick invoices from a filtered, checkable list and either print them or, in send
 * mode, send them through reports or by EDI. The constructor's flag fixes the mode for the life of
 * the form, and Initialize must then be called with a data-access object, which loads the sort
 * keys, the filter combos and the first list. Each search reads the filter controls, asks the
 * data-access object for matching invoice infos, sorts them by the configured keys and rebuilds
 * the rows, with each row's Tag holding its InvoiceInfo. The print/send button sends EDI invoices
 * grouped per client and hands the rest to a report chooser. The chooser's print, view and fax
 * callbacks write each invoice's XML to a temporary file for the reports. The button then marks
 * the handled invoices as printed and reloads the list.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.IO;
using System.Windows.Forms;
using System.Data.SqlClient;
using TormeVex;
using TormeVex.Invoicing;
using TormeVex.TerminalServer;
using ZALDETIA.User;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>
    /// Summary description for formPrintInvoices.
    /// </summary>
    public class formPrintInvoices : System.Windows.Forms.Form
    {
        /// <summary>
        /// The constructor points this provider at a topic in the compiled help file and turns on
        /// the form's help button, so F1 and the help button both open that topic.
        /// </summary>
        private System.Windows.Forms.HelpProvider hpHelpProvider;
        private const string HELP_FILE_NAME = "CalnoVio.chm";
        private const string HELP_FILE_TOPIC = "CalnoVio/Invoicing_Module/Print_Invoices_Form.htm";

        /// <summary>
        /// Set only by Initialize. Searches, report lookups and status updates all go through it,
        /// so Initialize has to run before the list, search or print/send buttons are used.
        /// </summary>
        private BaseDataAccess m_oDataAccess;
        
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.Windows.Forms.TextBox txtInvoiceNumber;
        private System.Windows.Forms.GroupBox gbxSearchOption;
        private System.Windows.Forms.ListView lvInvoices;
        private System.Windows.Forms.ColumnHeader chInvoiceNumber;
        private System.Windows.Forms.ComboBox cboInvoiceType;
        private System.Windows.Forms.ColumnHeader chPrintedFaxed;
        private System.Windows.Forms.Label lblCheckInvoices;
        private System.Windows.Forms.ColumnHeader chDestination;
        private System.Windows.Forms.Button btnPrintSend;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Label lblCheckNote;
        private System.Drawing.Icon m_oIcon;
        /// <summary>
        /// Fixed by the constructor. It decides which columns exist, which status enum fills the
        /// type combo, whether rows without a destination can be checked, and whether EDI sending
        /// and faxing run.
        /// </summary>
        private bool m_isFax;
        private ZALDETIA.ApplicationObject.clsApplicationObject m_oAppObject;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.ToolStripContainer toolStripContainer1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.TextBox txtSalesOrderNumber;
        private System.Windows.Forms.CheckBox cbxClientName;
        private System.Windows.Forms.CheckBox cbxQuoteType;
        private System.Windows.Forms.CheckBox cbxSalesOrderNumber;
        private System.Windows.Forms.CheckBox cbxInvoiceNumber;
        private System.Windows.Forms.CheckBox cbxInvoiceType;
        private System.Windows.Forms.ComboBox cboClientNumber;
        private System.Windows.Forms.ComboBox cboClientName;
        private System.Windows.Forms.ComboBox cboQuoteType;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbSearch;
        private System.Windows.Forms.ToolStripButton tsbClear;
        private System.Windows.Forms.CheckBox cbxClientNumber;
        private System.Windows.Forms.ColumnHeader chQuoteType;
        private System.Windows.Forms.ColumnHeader chClientName;
        private System.Windows.Forms.ColumnHeader chClientNumber;
        private System.Windows.Forms.ColumnHeader chSalesOrderNumber;
        /// <summary>
        /// Handed unchanged to every InvoiceReportingLogic that this form creates.
        /// </summary>
        private Invoice m_oCurrentInvoice = null;
        private System.Windows.Forms.CheckBox cbxCheckAll;
        private System.Windows.Forms.DateTimePicker dtpInvoiceDateTo;
        private System.Windows.Forms.DateTimePicker dtpInvoiceDateFrom;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ColumnHeader chInvoiceDate;
        private System.Windows.Forms.GroupBox groupBox1;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        /// <summary>
        /// InitializeComponent has to run before the help setup and the mode-specific text below,
        /// because both touch controls that it creates.
        /// </summary>
        public formPrintInvoices(Icon icon, ZALDETIA.ApplicationObject.clsApplicationObject clsAppObject, Invoice m_oCurrentInvoice, bool isFax)
        {
            this.m_isFax = isFax;
            m_oIcon = icon;
            this.Icon = icon;
            m_oAppObject = clsAppObject;
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            hpHelpProvider = new HelpProvider();
            this.HelpButton = true;
            hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
            hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
            hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
            hpHelpProvider.SetShowHelp(this, true);

            // In print mode the Destination column is removed, so the rows built in
            // InitializeListView leave out the destination cell to keep cells under the right
            // headers. The form then shrinks by that column's width, 150 pixels in the designer.
            if (!this.m_isFax)
            {
                this.Text = "Print Invoices";
                this.btnPrintSend.Text = "&Print";
                this.lblCheckInvoices.Text = "Check invoices to be printed:";
                this.chPrintedFaxed.Text = "Printed";
                this.lvInvoices.Columns.Remove(chDestination);
                this.Width = this.Width - chDestination.Width;
            }
            else
            {
                this.Text = "Send Invoices";
                this.btnPrintSend.Text = "&Send";
                this.lblCheckInvoices.Text = "Check invoices to be sent:";
                this.chPrintedFaxed.Text = "Sent";
                // Only send mode shows this red note; it matches the rule in lvInvoices_ItemCheck
                // that refuses to check rows with no destination.
                this.lblCheckNote.Text = "Note: Destination is required for sending";
            }
        }
        

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Only an explicit dispose releases the designer's component container; finalizer
            // calls skip it and go straight to the base class.
            if (disposing)
            {
                if(components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

		#region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.cboInvoiceType = new System.Windows.Forms.ComboBox();
            this.gbxSearchOption = new System.Windows.Forms.GroupBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.dtpInvoiceDateFrom = new System.Windows.Forms.DateTimePicker();
            this.label2 = new System.Windows.Forms.Label();
            this.dtpInvoiceDateTo = new System.Windows.Forms.DateTimePicker();
            this.label1 = new System.Windows.Forms.Label();
            this.cbxClientNumber = new System.Windows.Forms.CheckBox();
            this.txtSalesOrderNumber = new System.Windows.Forms.TextBox();
            this.cbxClientName = new System.Windows.Forms.CheckBox();
            this.cbxQuoteType = new System.Windows.Forms.CheckBox();
            this.cbxSalesOrderNumber = new System.Windows.Forms.CheckBox();
            this.cbxInvoiceNumber = new System.Windows.Forms.CheckBox();
            this.cbxInvoiceType = new System.Windows.Forms.CheckBox();
            this.cboClientNumber = new System.Windows.Forms.ComboBox();
            this.cboClientName = new System.Windows.Forms.ComboBox();
            this.cboQuoteType = new System.Windows.Forms.ComboBox();
            this.txtInvoiceNumber = new System.Windows.Forms.TextBox();
            this.lblCheckNote = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnPrintSend = new System.Windows.Forms.Button();
            this.lblCheckInvoices = new System.Windows.Forms.Label();
            this.lvInvoices = new System.Windows.Forms.ListView();
            this.chInvoiceNumber = new System.Windows.Forms.ColumnHeader();
            this.chDestination = new System.Windows.Forms.ColumnHeader();
            this.chPrintedFaxed = new System.Windows.Forms.ColumnHeader();
            this.chQuoteType = new System.Windows.Forms.ColumnHeader();
            this.chClientName = new System.Windows.Forms.ColumnHeader();
            this.chClientNumber = new System.Windows.Forms.ColumnHeader();
            this.chSalesOrderNumber = new System.Windows.Forms.ColumnHeader();
            this.chInvoiceDate = new System.Windows.Forms.ColumnHeader();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbSearch = new System.Windows.Forms.ToolStripButton();
            this.tsbClear = new System.Windows.Forms.ToolStripButton();
            this.panel2 = new System.Windows.Forms.Panel();
            this.cbxCheckAll = new System.Windows.Forms.CheckBox();
            this.gbxSearchOption.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.toolStripContainer1.ContentPanel.SuspendLayout();
            this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.SuspendLayout();
            // 
            // cboInvoiceType
            // 
            this.cboInvoiceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboInvoiceType.Enabled = false;
            this.cboInvoiceType.Location = new System.Drawing.Point(12, 42);
            this.cboInvoiceType.Name = "cboInvoiceType";
            this.cboInvoiceType.Size = new System.Drawing.Size(170, 21);
            this.cboInvoiceType.TabIndex = 0;
            // 
            // gbxSearchOption
            // 
            this.gbxSearchOption.Controls.Add(this.groupBox1);
            this.gbxSearchOption.Controls.Add(this.cbxClientNumber);
            this.gbxSearchOption.Controls.Add(this.txtSalesOrderNumber);
            this.gbxSearchOption.Controls.Add(this.cbxClientName);
            this.gbxSearchOption.Controls.Add(this.cbxQuoteType);
            this.gbxSearchOption.Controls.Add(this.cbxSalesOrderNumber);
            this.gbxSearchOption.Controls.Add(this.cbxInvoiceNumber);
            this.gbxSearchOption.Controls.Add(this.cbxInvoiceType);
            this.gbxSearchOption.Controls.Add(this.cboClientNumber);
            this.gbxSearchOption.Controls.Add(this.cboClientName);
            this.gbxSearchOption.Controls.Add(this.cboQuoteType);
            this.gbxSearchOption.Controls.Add(this.cboInvoiceType);
            this.gbxSearchOption.Controls.Add(this.txtInvoiceNumber);
            this.gbxSearchOption.Dock = System.Windows.Forms.DockStyle.Fill;
            this.gbxSearchOption.Location = new System.Drawing.Point(0, 0);
            this.gbxSearchOption.Name = "gbxSearchOption";
            this.gbxSearchOption.Size = new System.Drawing.Size(196, 412);
            this.gbxSearchOption.TabIndex = 21;
            this.gbxSearchOption.TabStop = false;
            this.gbxSearchOption.Text = "Search Options:";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.dtpInvoiceDateFrom);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.dtpInvoiceDateTo);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Location = new System.Drawing.Point(12, 268);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(170, 68);
            this.groupBox1.TabIndex = 16;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Invoice Date";
            // 
            // dtpInvoiceDateFrom
            // 
            this.dtpInvoiceDateFrom.Checked = false;
            this.dtpInvoiceDateFrom.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpInvoiceDateFrom.Location = new System.Drawing.Point(43, 16);
            this.dtpInvoiceDateFrom.Name = "dtpInvoiceDateFrom";
            this.dtpInvoiceDateFrom.ShowCheckBox = true;
            this.dtpInvoiceDateFrom.Size = new System.Drawing.Size(121, 20);
            this.dtpInvoiceDateFrom.TabIndex = 12;
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(6, 38);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(23, 13);
            this.label2.TabIndex = 15;
            this.label2.Text = "To:";
            // 
            // dtpInvoiceDateTo
            // 
            this.dtpInvoiceDateTo.Checked = false;
            this.dtpInvoiceDateTo.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            this.dtpInvoiceDateTo.Location = new System.Drawing.Point(43, 42);
            this.dtpInvoiceDateTo.Name = "dtpInvoiceDateTo";
            this.dtpInvoiceDateTo.ShowCheckBox = true;
            this.dtpInvoiceDateTo.Size = new System.Drawing.Size(121, 20);
            this.dtpInvoiceDateTo.TabIndex = 13;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(4, 16);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(33, 13);
            this.label1.TabIndex = 14;
            this.label1.Text = "From:";
            // 
            // cbxClientNumber
            // 
            this.cbxClientNumber.AutoSize = true;
            this.cbxClientNumber.Location = new System.Drawing.Point(12, 217);
            this.cbxClientNumber.Name = "cbxClientNumber";
            this.cbxClientNumber.Size = new System.Drawing.Size(95, 17);
            this.cbxClientNumber.TabIndex = 10;
            this.cbxClientNumber.Text = "Client Number:";
            this.cbxClientNumber.UseVisualStyleBackColor = true;
            this.cbxClientNumber.CheckedChanged += new System.EventHandler(this.cbxClientNumber_CheckedChanged);
            // 
            // txtSalesOrderNumber
            // 
            this.txtSalesOrderNumber.Enabled = false;
            this.txtSalesOrderNumber.Location = new System.Drawing.Point(12, 141);
            this.txtSalesOrderNumber.Name = "txtSalesOrderNumber";
            this.txtSalesOrderNumber.Size = new System.Drawing.Size(170, 20);
            this.txtSalesOrderNumber.TabIndex = 9;
            // 
            // cbxClientName
            // 
            this.cbxClientName.AutoSize = true;
            this.cbxClientName.Location = new System.Drawing.Point(12, 167);
            this.cbxClientName.Name = "cbxClientName";
            this.cbxClientName.Size = new System.Drawing.Size(86, 17);
            this.cbxClientName.TabIndex = 8;
            this.cbxClientName.Text = "Client Name:";
            this.cbxClientName.UseVisualStyleBackColor = true;
            this.cbxClientName.CheckedChanged += new System.EventHandler(this.cbxClientName_CheckedChanged);
            // 
            // cbxQuoteType
            // 
            this.cbxQuoteType.AutoSize = true;
            this.cbxQuoteType.Location = new System.Drawing.Point(12, 342);
            this.cbxQuoteType.Name = "cbxQuoteType";
            this.cbxQuoteType.Size = new System.Drawing.Size(85, 17);
            this.cbxQuoteType.TabIndex = 7;
            this.cbxQuoteType.Text = "Quote Type:";
            this.cbxQuoteType.UseVisualStyleBackColor = true;
            this.cbxQuoteType.CheckedChanged += new System.EventHandler(this.cbxQuoteType_CheckedChanged);
            // 
            // cbxSalesOrderNumber
            // 
            this.cbxSalesOrderNumber.AutoSize = true;
            this.cbxSalesOrderNumber.Location = new System.Drawing.Point(12, 118);
            this.cbxSalesOrderNumber.Name = "cbxSalesOrderNumber";
            this.cbxSalesOrderNumber.Size = new System.Drawing.Size(124, 17);
            this.cbxSalesOrderNumber.TabIndex = 6;
            this.cbxSalesOrderNumber.Text = "Sales Order Number:";
            this.cbxSalesOrderNumber.UseVisualStyleBackColor = true;
            this.cbxSalesOrderNumber.CheckedChanged += new System.EventHandler(this.cbxSalesOrderNumber_CheckedChanged);
            // 
            // cbxInvoiceNumber
            // 
            this.cbxInvoiceNumber.AutoSize = true;
            this.cbxInvoiceNumber.Location = new System.Drawing.Point(12, 69);
            this.cbxInvoiceNumber.Name = "cbxInvoiceNumber";
            this.cbxInvoiceNumber.Size = new System.Drawing.Size(104, 17);
            this.cbxInvoiceNumber.TabIndex = 5;
            this.cbxInvoiceNumber.Text = "Invoice Number:";
            this.cbxInvoiceNumber.UseVisualStyleBackColor = true;
            this.cbxInvoiceNumber.CheckedChanged += new System.EventHandler(this.cbxInvoiceNumber_CheckedChanged);
            // 
            // cbxInvoiceType
            // 
            this.cbxInvoiceType.AutoSize = true;
            this.cbxInvoiceType.Location = new System.Drawing.Point(12, 19);
            this.cbxInvoiceType.Name = "cbxInvoiceType";
            this.cbxInvoiceType.Size = new System.Drawing.Size(91, 17);
            this.cbxInvoiceType.TabIndex = 4;
            this.cbxInvoiceType.Text = "Invoice Type:";
            this.cbxInvoiceType.UseVisualStyleBackColor = true;
            this.cbxInvoiceType.CheckedChanged += new System.EventHandler(this.cbxInvoiceType_CheckedChanged);
            // 
            // cboClientNumber
            // 
            this.cboClientNumber.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboClientNumber.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboClientNumber.Enabled = false;
            this.cboClientNumber.FormattingEnabled = true;
            this.cboClientNumber.Location = new System.Drawing.Point(12, 241);
            this.cboClientNumber.Name = "cboClientNumber";
            this.cboClientNumber.Size = new System.Drawing.Size(170, 21);
            this.cboClientNumber.TabIndex = 3;
            // 
            // cboClientName
            // 
            this.cboClientName.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboClientName.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cboClientName.Enabled = false;
            this.cboClientName.FormattingEnabled = true;
            this.cboClientName.Location = new System.Drawing.Point(12, 190);
            this.cboClientName.Name = "cboClientName";
            this.cboClientName.Size = new System.Drawing.Size(170, 21);
            this.cboClientName.TabIndex = 2;
            // 
            // cboQuoteType
            // 
            this.cboQuoteType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboQuoteType.Enabled = false;
            this.cboQuoteType.FormattingEnabled = true;
            this.cboQuoteType.Items.AddRange(new object[] {
            "All",
            "Normal",
            "Service"});
            this.cboQuoteType.Location = new System.Drawing.Point(12, 365);
            this.cboQuoteType.Name = "cboQuoteType";
            this.cboQuoteType.Size = new System.Drawing.Size(170, 21);
            this.cboQuoteType.TabIndex = 1;
            // 
            // txtInvoiceNumber
            // 
            this.txtInvoiceNumber.Enabled = false;
            this.txtInvoiceNumber.Location = new System.Drawing.Point(12, 92);
            this.txtInvoiceNumber.Name = "txtInvoiceNumber";
            this.txtInvoiceNumber.Size = new System.Drawing.Size(170, 20);
            this.txtInvoiceNumber.TabIndex = 0;
            // 
            // lblCheckNote
            // 
            this.lblCheckNote.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCheckNote.ForeColor = System.Drawing.Color.Red;
            this.lblCheckNote.Location = new System.Drawing.Point(83, 12);
            this.lblCheckNote.Name = "lblCheckNote";
            this.lblCheckNote.Size = new System.Drawing.Size(548, 16);
            this.lblCheckNote.TabIndex = 10;
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(721, 8);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(72, 23);
            this.btnCancel.TabIndex = 1;
            this.btnCancel.Text = "&Close";
            this.btnCancel.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnPrintSend
            // 
            this.btnPrintSend.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnPrintSend.Location = new System.Drawing.Point(643, 8);
            this.btnPrintSend.Name = "btnPrintSend";
            this.btnPrintSend.Size = new System.Drawing.Size(72, 23);
            this.btnPrintSend.TabIndex = 0;
            this.btnPrintSend.Text = "Print/Send";
            this.btnPrintSend.Click += new System.EventHandler(this.btnPrintSend_Click);
            // 
            // lblCheckInvoices
            // 
            this.lblCheckInvoices.Dock = System.Windows.Forms.DockStyle.Top;
            this.lblCheckInvoices.Location = new System.Drawing.Point(0, 0);
            this.lblCheckInvoices.Name = "lblCheckInvoices";
            this.lblCheckInvoices.Size = new System.Drawing.Size(805, 16);
            this.lblCheckInvoices.TabIndex = 9;
            this.lblCheckInvoices.Text = "Check Invoices to be printed/faxed:";
            // 
            // lvInvoices
            // 
            this.lvInvoices.CheckBoxes = true;
            this.lvInvoices.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chInvoiceNumber,
            this.chDestination,
            this.chPrintedFaxed,
            this.chQuoteType,
            this.chClientName,
            this.chClientNumber,
            this.chSalesOrderNumber,
            this.chInvoiceDate});
            this.lvInvoices.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvInvoices.FullRowSelect = true;
            this.lvInvoices.Location = new System.Drawing.Point(0, 16);
            this.lvInvoices.MultiSelect = false;
            this.lvInvoices.Name = "lvInvoices";
            this.lvInvoices.Size = new System.Drawing.Size(805, 378);
            this.lvInvoices.TabIndex = 8;
            this.lvInvoices.UseCompatibleStateImageBehavior = false;
            this.lvInvoices.View = System.Windows.Forms.View.Details;
            this.lvInvoices.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lvInvoices_ColumnClick);
            this.lvInvoices.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvInvoices_ItemCheck);
            // Mono ignores the NewValue lvInvoices_ItemCheck sets: a check that handler refuses is taken back here.
            this.lvInvoices.ItemChecked += (s, e) => { ItemCheckEventArgs a = new ItemCheckEventArgs(e.Item.Index, e.Item.Checked ? CheckState.Checked : CheckState.Unchecked, CheckState.Unchecked); lvInvoices_ItemCheck(s, a); if (a.NewValue == CheckState.Unchecked) e.Item.Checked = false; };
            // 
            // chInvoiceNumber
            // 
            this.chInvoiceNumber.Text = "Invoice Number";
            this.chInvoiceNumber.Width = 110;
            // 
            // chDestination
            // 
            this.chDestination.Text = "Destination";
            this.chDestination.Width = 150;
            // 
            // chPrintedFaxed
            // 
            this.chPrintedFaxed.Text = "Printed/Faxed";
            this.chPrintedFaxed.Width = 80;
            // 
            // chQuoteType
            // 
            this.chQuoteType.Text = "Quote Type";
            this.chQuoteType.Width = 80;
            // 
            // chClientName
            // 
            this.chClientName.Text = "Client Name";
            this.chClientName.Width = 100;
            // 
            // chClientNumber
            // 
            this.chClientNumber.Text = "Client Number";
            this.chClientNumber.Width = 100;
            // 
            // chSalesOrderNumber
            // 
            this.chSalesOrderNumber.Text = "SO #";
            this.chSalesOrderNumber.Width = 80;
            // 
            // chInvoiceDate
            // 
            this.chInvoiceDate.Text = "Invoice Date";
            this.chInvoiceDate.Width = 80;
            // 
            // splitContainer1
            // 
            this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.splitContainer1.Location = new System.Drawing.Point(0, 0);
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.toolStripContainer1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.lvInvoices);
            this.splitContainer1.Panel2.Controls.Add(this.panel2);
            this.splitContainer1.Panel2.Controls.Add(this.lblCheckInvoices);
            this.splitContainer1.Size = new System.Drawing.Size(1005, 437);
            this.splitContainer1.SplitterDistance = 196;
            this.splitContainer1.TabIndex = 24;
            // 
            // toolStripContainer1
            // 
            // 
            // toolStripContainer1.ContentPanel
            // 
            this.toolStripContainer1.ContentPanel.Controls.Add(this.gbxSearchOption);
            this.toolStripContainer1.ContentPanel.Size = new System.Drawing.Size(196, 412);
            this.toolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStripContainer1.Location = new System.Drawing.Point(0, 0);
            this.toolStripContainer1.Name = "toolStripContainer1";
            this.toolStripContainer1.Size = new System.Drawing.Size(196, 437);
            this.toolStripContainer1.TabIndex = 22;
            this.toolStripContainer1.Text = "toolStripContainer1";
            // 
            // toolStripContainer1.TopToolStripPanel
            // 
            this.toolStripContainer1.TopToolStripPanel.BackColor = System.Drawing.SystemColors.Control;
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip1);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbSearch,
            this.tsbClear});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(196, 25);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 0;
            // 
            // tsbSearch
            // 
            this.tsbSearch.BackColor = System.Drawing.SystemColors.Control;
            this.tsbSearch.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearch;
            this.tsbSearch.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbSearch.Name = "tsbSearch";
            this.tsbSearch.Size = new System.Drawing.Size(62, 22);
            this.tsbSearch.Text = "Search";
            this.tsbSearch.Click += new System.EventHandler(this.tsbSearch_Click);
            // 
            // tsbClear
            // 
            this.tsbClear.BackColor = System.Drawing.SystemColors.Control;
            this.tsbClear.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPClear;
            this.tsbClear.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbClear.Name = "tsbClear";
            this.tsbClear.Size = new System.Drawing.Size(54, 22);
            this.tsbClear.Text = "Clear";
            this.tsbClear.Click += new System.EventHandler(this.tsbClear_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.cbxCheckAll);
            this.panel2.Controls.Add(this.btnCancel);
            this.panel2.Controls.Add(this.lblCheckNote);
            this.panel2.Controls.Add(this.btnPrintSend);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.panel2.Location = new System.Drawing.Point(0, 394);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(805, 43);
            this.panel2.TabIndex = 10;
            // 
            // cbxCheckAll
            // 
            this.cbxCheckAll.AutoSize = true;
            this.cbxCheckAll.Checked = true;
            this.cbxCheckAll.CheckState = System.Windows.Forms.CheckState.Checked;
            this.cbxCheckAll.Location = new System.Drawing.Point(6, 11);
            this.cbxCheckAll.Name = "cbxCheckAll";
            this.cbxCheckAll.Size = new System.Drawing.Size(71, 17);
            this.cbxCheckAll.TabIndex = 11;
            this.cbxCheckAll.Text = "Check All";
            this.cbxCheckAll.UseVisualStyleBackColor = true;
            this.cbxCheckAll.CheckedChanged += new System.EventHandler(this.cbxCheckAll_CheckedChanged);
            // 
            // formPrintInvoices
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1005, 437);
            this.Controls.Add(this.splitContainer1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "formPrintInvoices";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Print/Fax Invoices";
            this.gbxSearchOption.ResumeLayout(false);
            this.gbxSearchOption.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.toolStripContainer1.ContentPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.PerformLayout();
            this.toolStripContainer1.ResumeLayout(false);
            this.toolStripContainer1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.ResumeLayout(false);

        }
		#endregion
        
       /// <summary>
       /// Filled in InitializeCommon by splitting a comma-separated setting. For example
       /// "ClientName, InvoiceDate" gives two keys, which SortInvoices trims and lowercases before
       /// matching.
       /// </summary>
       private string[] m_sSortOrder;
       /// <summary>
       /// Copied from the reporting logic at the end of OnPrintReports. btnPrintSend_Click reads it
       /// to decide whether print-mode invoices get marked as printed.
       /// </summary>
       private bool HasSelectedPrinter = false;

        /// <summary>
        /// A class for custom sorting in a ListView column.
        /// </summary>
        private class ListViewComparer : IComparer
        {
            private int m_iColumnIndex;
            private System.Windows.Forms.SortOrder m_bSortAscending;
            private Type m_oColumnType;

            public int ColumnIndex
            {
                get { return m_iColumnIndex; }
                set { m_iColumnIndex = value; }
            }

            public System.Windows.Forms.SortOrder SortAscending
            {
                get { return m_bSortAscending; }
                set { m_bSortAscending = value; }
            }

            public Type ColumnType
            {
                get { return m_oColumnType; }
                set { m_oColumnType = value; }
            }

            /// <summary>
            /// Compares one column's text of two rows. A descending order is handled by swapping
            /// which row feeds param1 and param2, not by negating the result. Anything that is not
            /// a ListViewItem compares as equal.
            /// </summary>
            public int Compare(object obj1, object obj2)
            {
                if (!(obj1 is ListViewItem) || !(obj2 is ListViewItem))
                {
                    return 0;
                }

                ListViewItem item1 = (ListViewItem)obj1;
                ListViewItem item2 = (ListViewItem)obj2;

                string param1 = string.Empty;
                string param2 = string.Empty;

                if (m_bSortAscending == System.Windows.Forms.SortOrder.Ascending)
                {
                    param1 = item1.SubItems[m_iColumnIndex].Text;
                    param2 = item2.SubItems[m_iColumnIndex].Text;
                }
                else
                {	
                    param1 = item2.SubItems[m_iColumnIndex].Text;
                    param2 = item1.SubItems[m_iColumnIndex].Text;
                }

                // Each text is split at '-' into a prefix and a suffix, and only the first two
                // pieces count. Text with no dash keeps the whole text as its prefix and an empty
                // suffix.
                char chrSep = System.Convert.ToChar("-");
                string[] oParam1 = param1.Split(chrSep);
                string[] oParam2 = param2.Split(chrSep);

                string strParamX = param1;
                string strParamXProper = string.Empty;
                string strParamX2 = param2;
                string strParamX2Proper = string.Empty;

                if (oParam1.Length > 1)
                {
                    strParamX = oParam1[0].ToString().Trim();
                    strParamXProper = oParam1[1].ToString().Trim();
                }

                if (oParam2.Length > 1)
                {
                    strParamX2 = oParam2[0].ToString().Trim();
                    strParamX2Proper = oParam2[1].ToString().Trim();
                }

                // When neither text has a suffix, the whole texts are compared as culture-aware
                // strings, so "10" sorts before "9".
                if (strParamXProper == string.Empty && strParamX2Proper == string.Empty)
                    return strParamX.CompareTo(strParamX2);

                // The prefixes are compared as numbers when both parse, and a tie moves on to the
                // suffixes. For example, "100-2" against "100-10" gives 100 = 100, then 2 < 10, so
                // "100-2" comes first, where a string comparison would put "100-10" first.
                try
                {
                    int iParamX = System.Convert.ToInt32(strParamX);
                    int iParamX2 = System.Convert.ToInt32(strParamX2);

                    if (iParamX.CompareTo(iParamX2) == 0)
                    {
                        try
                        {
                            int iParamXProper = System.Convert.ToInt32(strParamXProper);
                            int iParamX2Proper = System.Convert.ToInt32(strParamX2Proper);

                            return iParamXProper.CompareTo(iParamX2Proper);
                        }
                        catch
                        {
                            // Reached when a suffix does not parse, including an empty suffix from
                            // a text without a dash, which makes Convert.ToInt32 throw a
                            // FormatException. The suffixes are then compared as text, and the
                            // empty one sorts first.
                            return strParamXProper.CompareTo(strParamX2Proper);
                        }
                    }
                    else
                    {
                        return iParamX.CompareTo(iParamX2); 
                    }
                }
                catch
                {
                    // The prefixes are not both numbers. For example, "INV-7" against "INV-12" has
                    // equal text prefixes, so the suffixes decide numerically and 7 < 12 puts
                    // "INV-7" first.
                    if(strParamX.CompareTo(strParamX2) == 0)
                    {
                        try
                        {
                            int iParamXProper = System.Convert.ToInt32(strParamXProper);
                            int iParamX2Proper = System.Convert.ToInt32(strParamX2Proper);

                            return iParamXProper.CompareTo(iParamX2Proper);
                        }
                        catch
                        {
                            return strParamXProper.CompareTo(strParamX2Proper);
                        }
                    }
                    
                    return strParamX.CompareTo(strParamX2);
                }
            }
        }

        /// <summary>
        /// Picks the starting status filter from the mode: NotPrinted when printing, NotSent when
        /// sending.
        /// </summary>
        public void Initialize(BaseDataAccess da)
        {
            if (!m_isFax) Initialize(da, PrintInfoStatus.NotPrinted);
            else Initialize(da, SentInfoStatus.NotSent);
        }

        #region Private Methods

        //These are the initializing routines for the Printing of invoices module
        public void Initialize(BaseDataAccess da, PrintInfoStatus status)
        {
            // Stored first, because InitializeCommon reads the configuration and client list
            // through it.
            m_oDataAccess = da;
            // The order matters. InitializeCommon checks cbxInvoiceType, whose handler selects an
            // index only once the combo holds items; on the first call the combo is still empty,
            // so nothing gets selected there. The combo is then filled with a default selected,
            // the caller's status replaces that default, and the list loads last because the
            // search reads all these controls.
            InitializeCommon();
            InitializeComboPrintBox();
            this.cboInvoiceType.SelectedItem = status;
            InitializeListView();
        }

        //This is the initializing routine for the Fax of invoices module
        public void Initialize(BaseDataAccess da, SentInfoStatus status)
        {
            m_oDataAccess = da;
            InitializeCommon();
            // Same sequence as the print overload, except that the type combo holds SentInfoStatus
            // values.
            InitializeComboFaxBox();
            this.cboInvoiceType.SelectedItem = status;
            InitializeListView();
        }

        private void InitializeCommon()
        {
            // Read once per Initialize; changing the setting later has no effect on an open form.
            m_sSortOrder = m_oDataAccess.SchedulerConfiguration.PrintFaxInvoicesSortOrder.Split(',');

            // When quote types are hidden, the column is removed here. InitializeListView checks
            // the same setting and skips the quote-type cell, which keeps the later cells under
            // their headers.
            if (!m_oDataAccess.SchedulerConfiguration.PrintFaxInvoicesShowQuoteType)
            {
                lvInvoices.Columns.Remove(chQuoteType);
                this.Width = this.Width - chQuoteType.Width;
                cbxQuoteType.Visible = false;
                cboQuoteType.Visible = false;
            }

            cbxInvoiceType.Checked = true;
            // Added after the designer's three choices, All, Normal and Service, as a fourth
            // choice. GetInvoicesSearch recognises it by comparing the combo text with this same
            // configured name.
            cboQuoteType.Items.Add(this.m_oDataAccess.SchedulerConfiguration.ReturnDisplayName);

            DataSet dsClients = m_oDataAccess.GetClients();
            DataTable dtClientNames = new DataTable();
            if (dsClients.Tables.Count > 0) dtClientNames = dsClients.Tables[0];

            // The number combo binds to a copy of the table behind its own BindingSource sorted by
            // IntegrationID. Two combos bound to the same table in one binding context would share
            // a current position, so picking a name would also move the number combo; the copy
            // keeps them apart and lets the number list use its own order.
            DataTable dtClientNumbers = dsClients.Tables[0].Copy();
            BindingSource bsClientNumbers = new BindingSource();
            bsClientNumbers.DataSource = dtClientNumbers;
            bsClientNumbers.Sort = "IntegrationID";

            cboClientName.BeginUpdate();
            cboClientName.DataSource = dtClientNames;
            cboClientName.DisplayMember = "ClientName";
            cboClientName.ValueMember = "ClientID";
            cboClientName.EndUpdate();
            // Binding selects the first row, so the selection is cleared to leave no client
            // preselected.
            cboClientName.SelectedIndex = -1;

            cboClientNumber.BeginUpdate();
            cboClientNumber.DataSource = bsClientNumbers;
            cboClientNumber.DisplayMember = "IntegrationID";
            cboClientNumber.ValueMember = "ClientID";
            cboClientNumber.EndUpdate();
            cboClientNumber.SelectedIndex = -1;
        }

        private void InitializeComboPrintBox()
        {
            // Enum.GetValues returns the values in order of their underlying numbers, so combo
            // indexes follow that order. The handlers that select index 2 pick the third of these
            // values.
            foreach (PrintInfoStatus infoStatus in Enum.GetValues(typeof(PrintInfoStatus)))
            {
                cboInvoiceType.Items.Add(infoStatus);
            }
            this.cboInvoiceType.SelectedItem = PrintInfoStatus.NotPrinted;
        }

        private void InitializeComboFaxBox()
        {
            foreach (SentInfoStatus infoStatus in Enum.GetValues(typeof(SentInfoStatus)))
            {
                cboInvoiceType.Items.Add(infoStatus);
            }
            this.cboInvoiceType.SelectedItem = SentInfoStatus.NotSent;
        }

        /// <summary>
        /// BeginUpdate and EndUpdate bracket the clear and refill so the control redraws once.
        /// Every search and every print/send run rebuilds all rows from scratch, which drops any
        /// checks the user made by hand.
        /// </summary>
        private void InitializeListView()
        {
            this.lvInvoices.BeginUpdate();
            this.lvInvoices.Items.Clear();
            string strDestination;
            string strPrintedFaxed;
            string[] items;

            List<InvoiceInfo> invoiceInfos = GetInvoicesSearch();
            if (invoiceInfos != null)
            {
                for (int iInvoiceIndex = 0; iInvoiceIndex < invoiceInfos.Count; iInvoiceIndex++)
                {
                    InvoiceInfo info = invoiceInfos[iInvoiceIndex];
                    // The destination follows the invoice method: the email address, the fax
                    // number, the literal "EDI", or empty for any other method. An empty
                    // destination is what lvInvoices_ItemCheck refuses to check in send mode.
                    if (info.InvoiceMethod.Equals(InvoiceMethod.Email)) strDestination = info.Email;
                    else if (info.InvoiceMethod == InvoiceMethod.Fax) strDestination = info.Fax;
                    else if (info.InvoiceMethod == InvoiceMethod.EDI) strDestination = "EDI";
                    else strDestination = string.Empty;

                    // Both modes fill this column from the Printed flag; only the header text
                    // differs between "Printed" and "Sent".
                    if (info.Printed) strPrintedFaxed = "Yes";
                    else strPrintedFaxed = "No";

                    // The cells follow the column order left after the constructor: number and
                    // printed flag in print mode, and number, destination and printed flag in send
                    // mode.
                    if (!m_isFax) items = new string[2] { info.InvoiceNumber, strPrintedFaxed };
                    else items = new string[3] { info.InvoiceNumber, strDestination, strPrintedFaxed };

                    ListViewItem item = new ListViewItem(items);
                    // The click handlers and report callbacks read the InvoiceInfo back from the
                    // Tag, so every row has to carry one.
                    item.Tag = info;
                    if (m_oDataAccess.SchedulerConfiguration.PrintFaxInvoicesShowQuoteType)
                    {
                        ListViewItem.ListViewSubItem quoteType = new ListViewItem.ListViewSubItem(item, info.QuoteType);
                        item.SubItems.Add(quoteType);
                    }
                    ListViewItem.ListViewSubItem clientName = new ListViewItem.ListViewSubItem(item, info.ClientName);
                    item.SubItems.Add(clientName);
                    ListViewItem.ListViewSubItem clientNumber = new ListViewItem.ListViewSubItem(item, info.ClientNumber);
                    item.SubItems.Add(clientNumber);
                    ListViewItem.ListViewSubItem salesOrderNumber = new ListViewItem.ListViewSubItem(item, info.SalesOrderNumber);
                    item.SubItems.Add(salesOrderNumber);

                    // A DateTime.MinValue date is shown as "Not Found". Any other date uses the
                    // current culture's short date pattern.
                    string invoiceDate = "Not Found";
                    if (info.InvoiceDate != DateTime.MinValue) invoiceDate = info.InvoiceDate.ToString("d");

                    ListViewItem.ListViewSubItem invoiceDateItem = new ListViewItem.ListViewSubItem(item, invoiceDate);
                    item.SubItems.Add(invoiceDateItem);

                    //Auto Check enabled should not consider the SelectedItem.ToBe... because this will auto check all the InvoiceMethod = Both
                    if (!info.Printed)
                    {
                        // Only unprinted invoices are checked automatically. In print mode every
                        // unprinted row is checked. In send mode a row is checked only for the
                        // Email method with an address or the Fax method with a number, so
                        // unprinted EDI rows start unchecked even though their destination is
                        // filled.
                        if ((info.InvoiceMethod.Equals(InvoiceMethod.Email) && info.Email.Length > 0) ||
                            (info.InvoiceMethod.Equals(InvoiceMethod.Fax) && info.Fax.Length > 0) ||
                            (!m_isFax)
                            )
                        {
                            item.Checked = true;
                        }
                    }

                    // Red marks an Email invoice with no address in either mode, and a Fax invoice
                    // with no number in send mode only.
                    if ((info.InvoiceMethod.Equals(InvoiceMethod.Email) && info.Email.Length == 0) || (info.InvoiceMethod.Equals(InvoiceMethod.Fax) && info.Fax.Length == 0 && m_isFax))
                    {
                        item.ForeColor = Color.Red;
                    }
                    this.lvInvoices.Items.Add(item);
                }
            }
            this.lvInvoices.EndUpdate();
            this.lvInvoices.Refresh();
        }

        /// <summary>
        /// Filters that are off or left blank stay as empty strings or DateTime.MinValue, and
        /// everything is passed on to GetInvoiceInfos in one call.
        /// </summary>
        private List<InvoiceInfo> GetInvoicesSearch()
        {
            List<InvoiceInfo> invoiceInfos = new List<InvoiceInfo>();
            string strInvoiceNumber = "";
            string strSONumber = "";
            string strQuoteType = "";
            string strClientName = "";
            string strClientNumber = "";
            DateTime dtmFrom = DateTime.MinValue;
            DateTime dtmTo = DateTime.MinValue;

            // When the type filter is off, the status passed is the enum value 0; otherwise the
            // combo's selected item is cast to PrintInfoStatus in both modes.
            PrintInfoStatus status = (PrintInfoStatus)0;
            if (cbxInvoiceType.Checked) status = (PrintInfoStatus)cboInvoiceType.SelectedItem;

            // A filter counts only when its box is checked and its text is not blank after
            // trimming.
            if (cbxInvoiceNumber.Checked && txtInvoiceNumber.Text.Trim().Length > 0)
                strInvoiceNumber = SQLHelper.MakeSQLStatementSafeQuotesAllowed(txtInvoiceNumber.Text.Trim());

            if (cbxSalesOrderNumber.Checked && txtSalesOrderNumber.Text.Trim().Length > 0)
                strSONumber = SQLHelper.MakeSQLStatementSafeQuotesAllowed(txtSalesOrderNumber.Text.Trim());

            // "Normal" maps to "-1", "Service" and the configured return name map to their
            // QuoteType numbers, and "All" leaves the filter empty. The configured name is tested
            // first, so it wins if it matches one of the fixed names.
            if (cbxQuoteType.Checked && cboQuoteType.Text.Trim().Length > 0)
            {
                if (cboQuoteType.Text == m_oDataAccess.SchedulerConfiguration.ReturnDisplayName) strQuoteType = ((int)QuoteType.ReturnDisplay).ToString();
                else if (cboQuoteType.Text == "Service") strQuoteType = ((int)QuoteType.Service).ToString();
                else if (cboQuoteType.Text == "Normal") strQuoteType = "-1";
            }

            // After the wildcard-aware escaping, a typed '*' becomes the SQL '%' wildcard, for
            // example "Smi*" becomes "Smi%", and doubled single quotes are collapsed back to one.
            if (cbxClientName.Checked && cboClientName.Text.Trim().Length > 0)
            {
                strClientName = cboClientName.Text.Trim();
                strClientName = SQLHelper.MakeSQLSafeWithWildcards(strClientName.Trim());
                strClientName = strClientName.Replace("*", "%");
                strClientName = strClientName.Replace("''", "'");
            }

            if (cbxClientNumber.Checked && cboClientNumber.Text.Trim().Length > 0)
                strClientNumber = SQLHelper.MakeSQLStatementSafeQuotesAllowed(cboClientNumber.Text.Trim());

            // The From bound is the chosen day at midnight. The To bound is midnight of the next
            // day, so picking 5 March sends 6 March 00:00 and leaves the whole of 5 March below
            // the bound.
            if (dtpInvoiceDateFrom.Checked) dtmFrom = dtpInvoiceDateFrom.Value.Date;
            if (dtpInvoiceDateTo.Checked) dtmTo = dtpInvoiceDateTo.Value.Date.AddDays(1);

            Cursor = Cursors.WaitCursor;

            List<InvoiceInfo> invoiceInfoByConfig = m_oDataAccess.GetInvoiceInfos(status, strInvoiceNumber, strSONumber, strQuoteType, strClientName, strClientNumber, m_isFax, dtmFrom, dtmTo);

            // The sort runs on the client after the query, using the keys from m_sSortOrder.
            invoiceInfoByConfig.Sort(delegate(InvoiceInfo oInv1, InvoiceInfo oInv2) { return SortInvoices(oInv1, oInv2); });

            Cursor = Cursors.Default;
            return invoiceInfoByConfig;
        }

        /// <summary>
        /// Walks the configured keys in order, and the first key that differs decides the result.
        /// With keys "clientname,invoicedate", two invoices for the same client are ordered by
        /// date. A key that matches no case leaves the result at 0, so the next key is tried. If
        /// every key ties the result is 0, and because List.Sort is not stable, tied invoices can
        /// come out in any order.
        /// </summary>
        private int SortInvoices(InvoiceInfo oInv1, InvoiceInfo oInv2)
        {
            int iResult = 0;

            foreach(string sSortType in m_sSortOrder)
            {
                switch (sSortType.Trim().ToLower())
                {
                    case "quotetype":
                        iResult = oInv1.QuoteType.CompareTo(oInv2.QuoteType);
                        break;
                    case "clientname":
                        iResult = oInv1.ClientName.CompareTo(oInv2.ClientName);
                        break;
                    case "clientnumber":
                        iResult = oInv1.ClientNumber.CompareTo(oInv2.ClientNumber);
                        break;
                    case "salesordernumber":
                        iResult = oInv1.SalesOrderNumber.CompareTo(oInv2.SalesOrderNumber);
                        break;
                    case "invoicenumber":
                        iResult = oInv1.InvoiceNumber.CompareTo(oInv2.InvoiceNumber);
                        break;
                    case "invoicedate":
                        iResult = oInv1.InvoiceDate.CompareTo(oInv2.InvoiceDate);
                        break;
                }
                if (iResult != 0)
                    break;
            }

            return iResult; 
        }

        /// <summary>
        /// Used to place each client's EDI invoices next to each other before btnPrintSend_Click
        /// groups them.
        /// </summary>
        private int SortInvoicesByClientID(InvoiceInfo Inv1, InvoiceInfo Inv2)
        {
            return Inv1.ClientID.CompareTo(Inv2.ClientID);
        }

        //this is the event handler for when the user selects the button to faxt the invoices
        private void OnFaxReports(ArrayList faxes)
        {
            //this will retrieve a list of all the report to fax
            ArrayList alReports = m_oDataAccess.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.Invoice);
            // Scheduled invoice reports and default invoice reports are combined into one list for
            // the reporting logic.
            alReports.AddRange(m_oDataAccess.GetAllScheduleDefaultActiveReports(null, SchedulerActiveReportTypes.Invoice));
            
            //this list will contain all the reports that were created by this action.  These reports will need to be deleted
            List<string> sourceFilePaths = new List<string>();

            // One reporting logic object serves the whole batch of checked rows.
            InvoiceReportingLogic invoiceReportingLogic = new InvoiceReportingLogic(alReports, true, m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice, m_oDataAccess);
            foreach (ListViewItem item in this.lvInvoices.Items)
            {
                //we will only print the invoices where the user has marked the item as to be printed
                if (item.Checked)
                {
                    InvoiceInfo info = (InvoiceInfo)item.Tag;
                    // EDI invoices are skipped here because btnPrintSend_Click has already sent
                    // them with SendClientEDI.
                    if (info.InvoiceMethod != InvoiceMethod.EDI)
                    {
                        // The reporting logic is given this invoice's ID, number and method before
                        // its data file is added and faxed.
                        invoiceReportingLogic.UpdateInvoiceInfo(info.InvoiceID, info.InvoiceNumber, info.InvoiceMethod);

                        string sInvoiceXMl = m_oDataAccess.GetFullInvoice(info.InvoiceID).GenerateXML();

                        string xmlFilePath = string.Empty;
                        // The XML goes to the terminal-server directory when the shared-folder
                        // setting is on and the session is a terminal session; otherwise it goes
                        // next to the assembly that holds InvoiceDetails. The file is named after
                        // the InvoiceID plus ".xml".
                        if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
                        {
                            xmlFilePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + info.InvoiceID.ToString() + ".xml";
                        }
                        else
                        {
                            // Forward slashes are turned into backslashes so that
                            // LastIndexOf("\\") finds where the folder name ends. For example
                            // "A/B/lib.dll" becomes "A\B", and the file path becomes "A\B\" plus
                            // the ID plus ".xml".
                            string sExeLocation = (typeof(InvoiceDetails)).Assembly.Location.Replace('/', '\\');

                            xmlFilePath = sExeLocation.Substring(0, sExeLocation.LastIndexOf("\\")) + "\\" + info.InvoiceID.ToString() + ".xml";
                        }
                        // The writer is closed before the reports read the file, so all of the XML
                        // is on disk by then.
                        StreamWriter writerXML = new StreamWriter(xmlFilePath);
                        writerXML.Write(sInvoiceXMl);
                        writerXML.Flush();
                        writerXML.Close();

                        // With per-client reports on, the report list comes from the client's
                        // assigned report IDs, and IDs for which GetActiveReport returns null are
                        // left out.
                        if (m_oDataAccess.SchedulerConfiguration.PrintInvoiceReportByClient)
                        {
                            ArrayList assignedClientReport = new ArrayList();
                            foreach (int iReportID in m_oDataAccess.GetClientToMPInvoiceReports(info.ClientID))
                            {
                                ActiveReport report = m_oDataAccess.GetActiveReport(iReportID);
                                if (report != null) assignedClientReport.Add(report);
                            }

                            invoiceReportingLogic.AddDataSourcePath(xmlFilePath, assignedClientReport);
                        }
                        else invoiceReportingLogic.AddDataSourcePath(xmlFilePath);

                        // Unlike printing, faxing runs once per invoice inside the loop.
                        if (m_oDataAccess.SchedulerConfiguration.PrintInvoiceReportByClient) invoiceReportingLogic.FaxReportsByClientWithoutCreatingData();
                        else invoiceReportingLogic.FaxReportsWithoutCreatingData(faxes);

                        // Paths are collected and removed only after every checked row has been
                        // faxed, and only files that still exist are deleted.
                        sourceFilePaths.Add(xmlFilePath);
                    }//if
                }//if
            }

            //All reports have been printed, so the source Reports should be deleted
            foreach (string sFile in sourceFilePaths)
            {
                if (System.IO.File.Exists(sFile))
                {
                    System.IO.File.Delete(sFile);
                }
            }
        }

        //this is the event handler for when the user selects the button to print the invoices
        private void OnPrintReports(ArrayList reports)
        {
            // Built the same way as in OnFaxReports, so printing and faxing draw on the same
            // report list.
            ArrayList alReports = m_oDataAccess.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.Invoice);
            alReports.AddRange(m_oDataAccess.GetAllScheduleDefaultActiveReports(null, SchedulerActiveReportTypes.Invoice));

            InvoiceReportingLogic invoiceReportingLogic = new InvoiceReportingLogic(alReports, true, m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice, m_oDataAccess);
           
            foreach (ListViewItem item in this.lvInvoices.Items)
            {
                //we will only print the invoices where the user has marked the item as to be printed
                if (item.Checked)
                {
                    InvoiceInfo info = (InvoiceInfo)item.Tag;
                    // EDI rows get no XML file and no print job here.
                    if (info.InvoiceMethod != InvoiceMethod.EDI)
                    {
                        string sInvoiceXMl = m_oDataAccess.GetFullInvoice(info.InvoiceID).GenerateXML();
                        string xmlFilePath = string.Empty;
                        if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
                        {
                            xmlFilePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + info.InvoiceID.ToString() + ".xml";
                        }
                        else
                        {
                            string sExeLocation = (typeof(InvoiceDetails)).Assembly.Location.Replace('/', '\\');

                            xmlFilePath = sExeLocation.Substring(0, sExeLocation.LastIndexOf("\\")) + "\\" + info.InvoiceID.ToString() + ".xml";
                        }
                        StreamWriter writerXML = new StreamWriter(xmlFilePath);
                        writerXML.Write(sInvoiceXMl);
                        writerXML.Flush();
                        writerXML.Close();

                        if (m_oDataAccess.SchedulerConfiguration.PrintInvoiceReportByClient)
                        {
                            ArrayList assignedClientReport = new ArrayList();
                            foreach (int iReportID in m_oDataAccess.GetClientToMPInvoiceReports(info.ClientID))
                            {
                                ActiveReport report = m_oDataAccess.GetActiveReport(iReportID);
                                if (report != null) assignedClientReport.Add(report);
                            }

                            invoiceReportingLogic.AddDataSourcePath(xmlFilePath, assignedClientReport);
                        }
                        else invoiceReportingLogic.AddDataSourcePath(xmlFilePath);

                        // When a save folder is configured, a copy of the XML is saved there under
                        // the invoice number rather than the ID. The user is asked before an
                        // existing copy is overwritten, and answering No skips only the copy; the
                        // invoice is still printed.
                        if (m_oDataAccess.SchedulerConfiguration.InvoicePrintFilePath.Length > 0)
                        {
                            if (System.IO.Directory.Exists(m_oDataAccess.SchedulerConfiguration.InvoicePrintFilePath))
                            {
                                string fileName = m_oDataAccess.SchedulerConfiguration.InvoicePrintFilePath + "\\" + info.InvoiceNumber + ".xml";
                                DialogResult saveResult = DialogResult.Yes;
                                if (System.IO.File.Exists(fileName))
                                {
                                    saveResult = MessageBox.Show("A file already exists for Invoice number " + info.InvoiceNumber + ". Do you want to overwrite this file? ", "Invoice Save", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
                                }
                                if (saveResult == DialogResult.Yes)
                                {
                                    System.IO.File.Copy(xmlFilePath, fileName, true);
                                }
                            }
                            else
                            {
                                // The folder is checked for each checked row, so a missing folder
                                // shows this warning once for every invoice.
                                MessageBox.Show("The directory specified for the Invoice saving does not exist.", "Invoice Save", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                            }
                        }
                    }//if
                }//if
            }

            // One print call after the loop covers every data source added. The per-client path
            // passes null because each source already carries its own reports.
            if (m_oDataAccess.SchedulerConfiguration.PrintInvoiceReportByClient) invoiceReportingLogic.PrintReportsWithoutCreatingData(null);
            else invoiceReportingLogic.PrintReportsWithoutCreatingData(reports);

            // Captured so that btnPrintSend_Click marks invoices as printed only when a printer
            // was chosen.
            HasSelectedPrinter = invoiceReportingLogic.HasSelectedPrinter;
        }

        private void OnViewReports(IActiveReport reports)
        {
            // This callback gets the same combined report list as printing and faxing.
            ArrayList alReports = m_oDataAccess.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.Invoice);
            alReports.AddRange(m_oDataAccess.GetAllScheduleDefaultActiveReports(null, SchedulerActiveReportTypes.Invoice));

            //this list will contain all the reports that were created by this action.  These reports will need to be deleted
            List<string> sourceFilePaths = new List<string>();

            InvoiceReportingLogic invoiceReportingLogic = new InvoiceReportingLogic(alReports, true, m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice, m_oDataAccess);
            foreach (ListViewItem item in this.lvInvoices.Items)
            {
                //we will only view the invoices where the user has marked the item
                if (item.Checked)
                {
                    // There is no EDI check here, so every checked row, EDI included, gets an XML
                    // file for viewing.
                    InvoiceInfo info = (InvoiceInfo)item.Tag;
                    string sInvoiceXMl = m_oDataAccess.GetFullInvoice(info.InvoiceID).GenerateXML();

                    string xmlFilePath = string.Empty;
                    if (m_oDataAccess.SchedulerConfiguration.SharedAppFolderForTerminalServices && TerminalServer.IsTerminalSession())
                    {
                        xmlFilePath = m_oAppObject.AppConfig.TerminalServerDatabaseDirectory + "\\" + info.InvoiceID.ToString() + ".xml";
                    }
                    else
                    {
                        string sExeLocation = (typeof(InvoiceDetails)).Assembly.Location.Replace('/', '\\');

                        xmlFilePath = sExeLocation.Substring(0, sExeLocation.LastIndexOf("\\")) + "\\" + info.InvoiceID.ToString() + ".xml";
                    }
                    StreamWriter writerXML = new StreamWriter(xmlFilePath);
                    writerXML.Write(sInvoiceXMl);
                    writerXML.Flush();
                    writerXML.Close();

                    invoiceReportingLogic.AddDataSourcePath(xmlFilePath);

                    sourceFilePaths.Add(xmlFilePath);
                }
            }

            // The viewer runs once for all files, and the temporary XML files are deleted only
            // after it returns.
            invoiceReportingLogic.ViewReportWithoutCreatingData(reports);
            //All reports have been viewed, so the source Reports should be deleted
            foreach (string sFile in sourceFilePaths)
            {
                if (System.IO.File.Exists(sFile))
                {
                    System.IO.File.Delete(sFile);
                }
            }
        }

        #endregion

        #region Event Handlers

        private void btnPrintSend_Click(object sender, System.EventArgs e)
        {
            // Does nothing when no row is checked.
            if (this.lvInvoices.CheckedItems.Count > 0)
            {
                this.Cursor = Cursors.WaitCursor;
                List<InvoiceInfo> EDIinvoices = new List<InvoiceInfo>();

                // EDI invoices are collected only in send mode. In print mode the list stays
                // empty, so all checked rows go to the report chooser.
                if (m_isFax)
                {
                    foreach (ListViewItem item in this.lvInvoices.CheckedItems)
                    {
                        InvoiceInfo info = (InvoiceInfo)item.Tag;
                        if (info.InvoiceMethod == InvoiceMethod.EDI)
                        {
                            EDIinvoices.Add(info);
                        }
                    }
                    if (EDIinvoices.Count > 0)
                    {
                        Guid currentClientID=Guid.Empty;
                        List<InvoiceInfo> EDItempInvoices = new List<InvoiceInfo>();
                        // Sorting by ClientID puts each client's invoices in one run, so
                        // SendClientEDI gets one call per client. For clients A, A, B: rows 0 and
                        // 1 collect A, row 2 sends [A, A], starts [B], and because it is the last
                        // row sends [B] too.
                        EDIinvoices.Sort(delegate(InvoiceInfo Inv1, InvoiceInfo Inv2) { return SortInvoicesByClientID(Inv1, Inv2); });
                        currentClientID = EDIinvoices[0].ClientID;
                        for (int j = 0; j < EDIinvoices.Count; j++)
                        {
                            if (currentClientID == EDIinvoices[j].ClientID)
                            {
                                EDItempInvoices.Add(EDIinvoices[j]);
                                if (j == EDIinvoices.Count - 1)
                                {
                                    m_oDataAccess.SendClientEDI(EDItempInvoices);
                                }
                            }
                            else
                            {                                
                                m_oDataAccess.SendClientEDI(EDItempInvoices);
                                currentClientID = EDIinvoices[j].ClientID;
                                EDItempInvoices.Clear();
                                EDItempInvoices.Add(EDIinvoices[j]);
                                if (j == EDIinvoices.Count - 1)
                                {
                                    m_oDataAccess.SendClientEDI(EDItempInvoices);
                                }
                            }
                        }
                    }
                }
                // The chooser opens only when some checked rows are not EDI. For example, 5
                // checked rows with 2 EDI leave 3, and the title becomes "... for 3 invoice(s)".
                if (EDIinvoices.Count < this.lvInvoices.CheckedItems.Count)
                {
                    ArrayList alReports =
                        m_oDataAccess.GetAllScheduleActiveReports(false, null, SchedulerActiveReportTypes.Invoice);

                    alReports.AddRange(
                        m_oDataAccess.GetAllScheduleDefaultActiveReports(null, SchedulerActiveReportTypes.Invoice)
                        );

                    InvoiceReportingLogic invoiceReportingLogic =
                        new InvoiceReportingLogic(alReports, true, m_oDataAccess.SchedulerConfiguration, m_oIcon, m_oAppObject, m_oCurrentInvoice,
                                                  m_oDataAccess);

                    ReportChooser chooser;

                    if (!m_isFax)
                    {
                        // The two boolean flags are swapped between print and send mode.
                        chooser = new ReportChooser(alReports, true, false);
                    }
                    else
                    {
                        chooser = new ReportChooser(alReports, false, true);
                    }
                    chooser.Text = chooser.Text + " for " + (this.lvInvoices.CheckedItems.Count - EDIinvoices.Count).ToString() + " invoice(s)";
                    // The chooser raises these events, and this form's callbacks build the XML
                    // files and run the reports.
                    chooser.PrintReports += new ReportChooser.OnPrintReportsHandler(this.OnPrintReports);
                    chooser.ViewReport += new ReportChooser.OnViewReportHandler(this.OnViewReports);
                    chooser.FaxReports += new ReportChooser.OnFaxReportsHandler(this.OnFaxReports);

                    bool bContinue = false;

                    // With per-client reports the chooser is never shown; it prints or faxes
                    // straight away, and the run always counts as confirmed. Otherwise only an OK
                    // from the dialog continues.
                    if (m_oDataAccess.SchedulerConfiguration.PrintInvoiceReportByClient)
                    {
                        if (!m_isFax) chooser.printReports(true);
                        else chooser.faxReports(true);

                        bContinue = true;
                    }
                    else bContinue = chooser.ShowDialog(this) == DialogResult.OK;

                    //printed or sent invoices get their status updated in the database immediately
                    if ((HasSelectedPrinter && !m_isFax) || m_isFax)
                    {
                        //invoices with the EDI method are not updated here
                        if (bContinue && this.lvInvoices.CheckedItems.Count > 0)
                        {
                            // One connection is opened for all the status updates and disposed
                            // when the loop ends. Only non-EDI invoices are marked, and in print
                            // mode only when OnPrintReports recorded a chosen printer.
                            using (SqlConnection fenmeroConnection = m_oDataAccess.GetFENMEROConn())
                            {
                                foreach (ListViewItem lItem in this.lvInvoices.CheckedItems)
                                {
                                    InvoiceInfo info = (InvoiceInfo)lItem.Tag;
                                    if (info.InvoiceMethod != InvoiceMethod.EDI) m_oDataAccess.SetInvoiceAsPrinted((IPrintableInvoice)info, fenmeroConnection);
                                }
                            }
                        }
                    }
                    ((Form)chooser).Close();
                    ((Form)chooser).Dispose();
                    chooser = null;

                    //All reports have been printed, so the source Reports should be deleted
                    invoiceReportingLogic.DeleteSourceFiles();
                    // The temporary files are removed through this object before it is released.
                    invoiceReportingLogic = null;
                }
                // The list is rebuilt after each run so the printed or sent column reflects the
                // updated statuses.
                InitializeListView();
                this.Cursor = Cursors.Default;
            }
        }

        private void btnClose_Click(object sender, System.EventArgs e)
        {
            this.Close();
        }

        private void lvInvoices_ColumnClick(object sender, System.Windows.Forms.ColumnClickEventArgs e)
        {
            
        }

        /// <summary>
        /// In send mode a row whose destination cell is empty cannot be checked; any state change
        /// on it is forced to Unchecked. In print mode cell 1 holds the printed flag and nothing is
        /// refused.
        /// </summary>
        private void lvInvoices_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            ListViewItem item = lvInvoices.Items[e.Index];
            if (m_isFax)
            {
                if (item.SubItems[1].Text.Length <= 0)
                {
                    e.NewValue = CheckState.Unchecked;
                }
            }
        }

        private void tsbSearch_Click(object sender, EventArgs e)
        {
            InitializeListView();
        }

        /// <summary>
        /// Resets the filters without running a new search. Unchecking each filter box fires its
        /// handler, which disables and blanks its input; the invoice-type box stays as it is, and
        /// its combo moves back to the third status.
        /// </summary>
        private void tsbClear_Click(object sender, EventArgs e)
        {
            cbxClientName.Checked = false;
            cbxClientNumber.Checked = false;
            cbxInvoiceNumber.Checked = false;
            cbxQuoteType.Checked = false;
            cbxSalesOrderNumber.Checked = false;

            txtInvoiceNumber.Text = "";
            txtSalesOrderNumber.Text = "";

            cboClientName.SelectedIndex = -1;
            cboClientName.Text = "";
            cboClientNumber.SelectedIndex = -1;
            cboClientNumber.Text = "";
            cboQuoteType.SelectedIndex = -1;
            cboQuoteType.Text = "";
            cboInvoiceType.SelectedIndex = 2;

            // Both pickers are set to today and then unchecked, so the next search ignores the
            // dates and a later check starts from today.
            dtpInvoiceDateFrom.Value = DateTime.Now.Date;
            dtpInvoiceDateTo.Value = DateTime.Now.Date;
            dtpInvoiceDateFrom.Checked = false;
            dtpInvoiceDateTo.Checked = false;
        }

        private void cbxInvoiceType_CheckedChanged(object sender, EventArgs e)
        {
            // This also runs when InitializeCommon checks the box during Initialize; at that point
            // the combo is still empty and no index is selected.
            cboInvoiceType.Enabled = cbxInvoiceType.Checked;
            if(cboInvoiceType.Items.Count >= 2) cboInvoiceType.SelectedIndex = 2; 
        }

        private void cbxInvoiceNumber_CheckedChanged(object sender, EventArgs e)
        {
            // The text is blanked on every toggle, so turning a filter back on starts empty. The
            // same holds for the other filter handlers below.
            txtInvoiceNumber.Enabled = cbxInvoiceNumber.Checked;
            txtInvoiceNumber.Text = "";
        }

        private void cbxSalesOrderNumber_CheckedChanged(object sender, EventArgs e)
        {
            txtSalesOrderNumber.Enabled = cbxSalesOrderNumber.Checked;
            txtSalesOrderNumber.Text = "";
        }

        private void cbxQuoteType_CheckedChanged(object sender, EventArgs e)
        {
            cboQuoteType.Enabled = cbxQuoteType.Checked;
            cboQuoteType.Text = "";
        }

        private void cbxClientName_CheckedChanged(object sender, EventArgs e)
        {
            cboClientName.Enabled = cbxClientName.Checked;
            cboClientName.Text = "";
            cboClientName.SelectedIndex = -1;
        }

        private void cbxClientNumber_CheckedChanged(object sender, EventArgs e)
        {
            cboClientNumber.Enabled = cbxClientNumber.Checked;
            cboClientNumber.Text = "";
            cboClientNumber.SelectedIndex = -1;
        }

        /// <summary>
        /// Setting each row raises ItemCheck, so in send mode rows with no destination stay
        /// unchecked. The box starts checked, but it only affects rows already in the list; rows
        /// loaded later follow the auto-check rule in InitializeListView.
        /// </summary>
        private void cbxCheckAll_CheckedChanged(object sender, EventArgs e)
        {
            foreach (ListViewItem item in lvInvoices.Items)
            {
                item.Checked = cbxCheckAll.Checked;
            }
        }

        #endregion

        //scale the remaining controls when the form is displayed
        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            // The framework scales the controls first, then the helper is given the same factor
            // for the remaining controls.
            base.ScaleControl(factor, specified);
            UIHelper.ScaleRemainingControls(this, factor);
        }
    }
}
