namespace ZALDETIA.SchedulerNET
{
    partial class FormPurchaseOrderSearch
    {
        private System.ComponentModel.IContainer components;

        private System.Windows.Forms.Label lblPONumber;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblVendor;
        private System.Windows.Forms.Label lblRcvLocation;
        private System.Windows.Forms.DateTimePicker dtpPurchaseEndDate;
        private System.Windows.Forms.DateTimePicker dtpPurchaseStartDate;
        private System.Windows.Forms.TextBox txtPONumber;
        private System.Windows.Forms.Label lblType;
        private System.Windows.Forms.Label lblSONumber;
        private System.Windows.Forms.TextBox txtSONumber;
        private ZALDETIA.Controls.AutoCompleteComboBox comboAutoVendor;
        private ZALDETIA.Controls.AutoCompleteComboBox comboRcvLocation;
        private ZALDETIA.Controls.AutoCompleteComboBox comboAutoStatus;
        private ZALDETIA.Controls.AutoCompleteComboBox comboAutoType;
        private System.Windows.Forms.Label lblPartNumber;
        private System.Windows.Forms.TextBox txtPartNumber;
        private System.Windows.Forms.ContextMenuStrip cmPrint;
        private System.Windows.Forms.ToolStripMenuItem miPrint;
        private System.Windows.Forms.ToolStripMenuItem miPrintPart;
        private System.Windows.Forms.Label lblComment;
        private System.Windows.Forms.TextBox txtComment;
        private System.Windows.Forms.Label lblPurchaseTo;
        private System.Windows.Forms.DataGridView dgvSearch;
        private System.Windows.Forms.ToolStrip tsSearch;
        private System.Windows.Forms.ToolStripButton btnEdit;
        private System.Windows.Forms.ToolStripButton btnPrintParts;
        private System.Windows.Forms.SplitContainer splitPOSearch;
        private System.Windows.Forms.ToolStrip toolStripSearch;
        private System.Windows.Forms.ToolStripButton btnSearch;
        private System.Windows.Forms.ToolStripButton btnClear;
        private System.Windows.Forms.GroupBox gbxPurchaseDate;
        private System.Windows.Forms.Label lblPurchaseFrom;
        private System.Windows.Forms.ToolStripMenuItem miEdit;
        private System.Windows.Forms.TextBox txtVendorInvoice;
        private System.Windows.Forms.Label lblVendorInvoice;
        private System.Windows.Forms.TextBox txtClientName;
        private System.Windows.Forms.Panel pnlClientFilterOptions;
        private System.Windows.Forms.TextBox txtClientNumber;
        private System.Windows.Forms.Label lblClientNumber;
        private System.Windows.Forms.Label lblClientName;
        private System.Windows.Forms.TextBox txtPOComment;
        private System.Windows.Forms.Label lblPOComment;
        private System.Windows.Forms.GroupBox gbxExpectedDate;
        private System.Windows.Forms.Label lblExpectedFrom;
        private System.Windows.Forms.DateTimePicker dtpExpectedStartDate;
        private System.Windows.Forms.Label lblExpectedTo;
        private System.Windows.Forms.DateTimePicker dtpExpectedEndDate;
        private System.Windows.Forms.GroupBox gbxHoldDate;
        private System.Windows.Forms.Label lblHoldFrom;
        private System.Windows.Forms.DateTimePicker dtpHoldStartDate;
        private System.Windows.Forms.Label lblHoldTo;
        private System.Windows.Forms.DateTimePicker dtpHoldEndDate;
        private System.Windows.Forms.Label lblOutstanding;
        private System.Windows.Forms.Panel pnlOutstandingFilter;
        private System.Windows.Forms.ComboBox cboOutstanding;
        private System.Windows.Forms.Label lblBranch;
        private System.Windows.Forms.ToolStripButton btnPrintFaxPurchaseOrders;
        private System.Windows.Forms.ToolStripSplitButton btnPrint;
        private System.Windows.Forms.ToolStripMenuItem tsmiPrintCombined;
        private System.Windows.Forms.ToolStripMenuItem tsmiPrintIndividual;
        private System.Windows.Forms.Label lblVendorShipment;
        private System.Windows.Forms.TextBox txtVendorShipment;
        private System.Windows.Forms.Panel pnlAwaitingAcceptanceFilter;
        private System.Windows.Forms.ComboBox cboAwaitingAcceptance;
        private System.Windows.Forms.Label lblAwaitingAcceptance;
        private System.Windows.Forms.ToolStripButton btnVendorEDI;
        private System.Windows.Forms.ToolStripMenuItem miVendorEDI;
        private System.Windows.Forms.Panel pnlConfirmedFilter;
        private System.Windows.Forms.ComboBox cboConfirmed;
        private System.Windows.Forms.Label lblConfirmed;
        private System.Windows.Forms.Panel pnlGeneralFilterOptions;
        private System.Windows.Forms.Panel pnlPurchaseDateFilter;
        private System.Windows.Forms.Panel pnlExpectedDateFilter;
        private System.Windows.Forms.Panel pnlHoldDateFilter;
        private System.Windows.Forms.TextBox txtWONumber;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlMfgBranch;
        private System.Windows.Forms.Panel pnlShippingBranch;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private ZALDETIA.Controls.PropControl.CheckBoxComboBox chkcomboShipBranch;
        private ZALDETIA.Controls.PropControl.CheckBoxComboBox chkcomboMfgBranch;
        private ZALDETIA.Controls.PropControl.CheckBoxComboBox chkcomboRcvBranch;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPONumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendor;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorInvoice;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorShipment;
        private System.Windows.Forms.DataGridViewTextBoxColumn chReceivingLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn chReceivingBranch;
        private System.Windows.Forms.DataGridViewTextBoxColumn chExpDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStatus;
        private System.Windows.Forms.DataGridViewTextBoxColumn chAwaitingAcceptance;
        private System.Windows.Forms.DataGridViewTextBoxColumn chSent;
        private System.Windows.Forms.DataGridViewTextBoxColumn chShipMethod;
        private System.Windows.Forms.DataGridViewTextBoxColumn chShipCost;
        private System.Windows.Forms.DataGridViewTextBoxColumn chFOB;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPurchaseDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chSONumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chType;
        private System.Windows.Forms.DataGridViewTextBoxColumn chComment;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPOComment;
        private System.Windows.Forms.DataGridViewTextBoxColumn chClientName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chClientNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorHoldDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chConfirmed;
        private System.Windows.Forms.DataGridViewTextBoxColumn chShippingBranch;
        private System.Windows.Forms.DataGridViewTextBoxColumn chManufacturingBranch;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPurchaseOrderSearch));
            ZALDETIA.Controls.PropControl.CheckBoxProperties checkBoxProperties1 = new ZALDETIA.Controls.PropControl.CheckBoxProperties();
            ZALDETIA.Controls.PropControl.CheckBoxProperties checkBoxProperties2 = new ZALDETIA.Controls.PropControl.CheckBoxProperties();
            ZALDETIA.Controls.PropControl.CheckBoxProperties checkBoxProperties3 = new ZALDETIA.Controls.PropControl.CheckBoxProperties();
            this.txtPartNumber = new System.Windows.Forms.TextBox();
            this.lblPartNumber = new System.Windows.Forms.Label();
            this.comboAutoType = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.comboAutoStatus = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.comboRcvLocation = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.comboAutoVendor = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.txtSONumber = new System.Windows.Forms.TextBox();
            this.lblSONumber = new System.Windows.Forms.Label();
            this.lblType = new System.Windows.Forms.Label();
            this.txtPONumber = new System.Windows.Forms.TextBox();
            this.lblPurchaseTo = new System.Windows.Forms.Label();
            this.dtpPurchaseEndDate = new System.Windows.Forms.DateTimePicker();
            this.dtpPurchaseStartDate = new System.Windows.Forms.DateTimePicker();
            this.lblRcvLocation = new System.Windows.Forms.Label();
            this.lblVendor = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.lblPONumber = new System.Windows.Forms.Label();
            this.lblComment = new System.Windows.Forms.Label();
            this.txtComment = new System.Windows.Forms.TextBox();
            this.dgvSearch = new System.Windows.Forms.DataGridView();
            this.cmPrint = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.miEdit = new System.Windows.Forms.ToolStripMenuItem();
            this.miPrint = new System.Windows.Forms.ToolStripMenuItem();
            this.miPrintPart = new System.Windows.Forms.ToolStripMenuItem();
            this.miVendorEDI = new System.Windows.Forms.ToolStripMenuItem();
            this.tsSearch = new System.Windows.Forms.ToolStrip();
            this.btnEdit = new System.Windows.Forms.ToolStripButton();
            this.btnPrint = new System.Windows.Forms.ToolStripSplitButton();
            this.tsmiPrintCombined = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmiPrintIndividual = new System.Windows.Forms.ToolStripMenuItem();
            this.btnPrintParts = new System.Windows.Forms.ToolStripButton();
            this.btnVendorEDI = new System.Windows.Forms.ToolStripButton();
            this.btnPrintFaxPurchaseOrders = new System.Windows.Forms.ToolStripButton();
            this.splitPOSearch = new System.Windows.Forms.SplitContainer();
            this.pnlHoldDateFilter = new System.Windows.Forms.Panel();
            this.gbxHoldDate = new System.Windows.Forms.GroupBox();
            this.lblHoldFrom = new System.Windows.Forms.Label();
            this.dtpHoldStartDate = new System.Windows.Forms.DateTimePicker();
            this.lblHoldTo = new System.Windows.Forms.Label();
            this.dtpHoldEndDate = new System.Windows.Forms.DateTimePicker();
            this.pnlExpectedDateFilter = new System.Windows.Forms.Panel();
            this.gbxExpectedDate = new System.Windows.Forms.GroupBox();
            this.lblExpectedFrom = new System.Windows.Forms.Label();
            this.dtpExpectedStartDate = new System.Windows.Forms.DateTimePicker();
            this.lblExpectedTo = new System.Windows.Forms.Label();
            this.dtpExpectedEndDate = new System.Windows.Forms.DateTimePicker();
            this.pnlPurchaseDateFilter = new System.Windows.Forms.Panel();
            this.gbxPurchaseDate = new System.Windows.Forms.GroupBox();
            this.lblPurchaseFrom = new System.Windows.Forms.Label();
            this.pnlMfgBranch = new System.Windows.Forms.Panel();
            this.chkcomboMfgBranch = new ZALDETIA.Controls.PropControl.CheckBoxComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.pnlShippingBranch = new System.Windows.Forms.Panel();
            this.chkcomboShipBranch = new ZALDETIA.Controls.PropControl.CheckBoxComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.pnlAwaitingAcceptanceFilter = new System.Windows.Forms.Panel();
            this.cboAwaitingAcceptance = new System.Windows.Forms.ComboBox();
            this.lblAwaitingAcceptance = new System.Windows.Forms.Label();
            this.pnlOutstandingFilter = new System.Windows.Forms.Panel();
            this.cboOutstanding = new System.Windows.Forms.ComboBox();
            this.lblOutstanding = new System.Windows.Forms.Label();
            this.pnlConfirmedFilter = new System.Windows.Forms.Panel();
            this.cboConfirmed = new System.Windows.Forms.ComboBox();
            this.lblConfirmed = new System.Windows.Forms.Label();
            this.chkcomboRcvBranch = new ZALDETIA.Controls.PropControl.CheckBoxComboBox();
            this.lblBranch = new System.Windows.Forms.Label();
            this.pnlClientFilterOptions = new System.Windows.Forms.Panel();
            this.txtClientNumber = new System.Windows.Forms.TextBox();
            this.lblClientNumber = new System.Windows.Forms.Label();
            this.lblClientName = new System.Windows.Forms.Label();
            this.txtClientName = new System.Windows.Forms.TextBox();
            this.pnlGeneralFilterOptions = new System.Windows.Forms.Panel();
            this.label1 = new System.Windows.Forms.Label();
            this.txtWONumber = new System.Windows.Forms.TextBox();
            this.lblVendorShipment = new System.Windows.Forms.Label();
            this.txtVendorShipment = new System.Windows.Forms.TextBox();
            this.txtPOComment = new System.Windows.Forms.TextBox();
            this.lblPOComment = new System.Windows.Forms.Label();
            this.txtVendorInvoice = new System.Windows.Forms.TextBox();
            this.lblVendorInvoice = new System.Windows.Forms.Label();
            this.toolStripSearch = new System.Windows.Forms.ToolStrip();
            this.btnSearch = new System.Windows.Forms.ToolStripButton();
            this.btnClear = new System.Windows.Forms.ToolStripButton();
            this.chPONumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendor = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorInvoice = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorShipment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chReceivingLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chReceivingBranch = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chExpDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chStatus = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAwaitingAcceptance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSent = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chShipMethod = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chShipCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chFOB = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPurchaseDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chSONumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPOComment = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chClientName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chClientNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVendorHoldDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chConfirmed = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chShippingBranch = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chManufacturingBranch = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSearch)).BeginInit();
            this.cmPrint.SuspendLayout();
            this.tsSearch.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitPOSearch)).BeginInit();
            this.splitPOSearch.Panel1.SuspendLayout();
            this.splitPOSearch.Panel2.SuspendLayout();
            this.splitPOSearch.SuspendLayout();
            this.pnlHoldDateFilter.SuspendLayout();
            this.gbxHoldDate.SuspendLayout();
            this.pnlExpectedDateFilter.SuspendLayout();
            this.gbxExpectedDate.SuspendLayout();
            this.pnlPurchaseDateFilter.SuspendLayout();
            this.gbxPurchaseDate.SuspendLayout();
            this.pnlMfgBranch.SuspendLayout();
            this.pnlShippingBranch.SuspendLayout();
            this.pnlAwaitingAcceptanceFilter.SuspendLayout();
            this.pnlOutstandingFilter.SuspendLayout();
            this.pnlConfirmedFilter.SuspendLayout();
            this.pnlClientFilterOptions.SuspendLayout();
            this.pnlGeneralFilterOptions.SuspendLayout();
            this.toolStripSearch.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtPartNumber
            // 
            resources.ApplyResources(this.txtPartNumber, "txtPartNumber");
            this.txtPartNumber.Name = "txtPartNumber";
            this.txtPartNumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // lblPartNumber
            // 
            resources.ApplyResources(this.lblPartNumber, "lblPartNumber");
            this.lblPartNumber.Name = "lblPartNumber";
            // 
            // comboAutoType
            // 
            resources.ApplyResources(this.comboAutoType, "comboAutoType");
            this.comboAutoType.LimitToList = true;
            this.comboAutoType.Name = "comboAutoType";
            this.comboAutoType.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Normal;
            this.comboAutoType.SelectedIndexChanged += new System.EventHandler(this.comboAutoType_SelectedIndexChanged);
            this.comboAutoType.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // comboAutoStatus
            // 
            resources.ApplyResources(this.comboAutoStatus, "comboAutoStatus");
            this.comboAutoStatus.LimitToList = true;
            this.comboAutoStatus.Name = "comboAutoStatus";
            this.comboAutoStatus.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Normal;
            this.comboAutoStatus.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // comboRcvLocation
            // 
            resources.ApplyResources(this.comboRcvLocation, "comboRcvLocation");
            this.comboRcvLocation.LimitToList = true;
            this.comboRcvLocation.Name = "comboRcvLocation";
            this.comboRcvLocation.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Normal;
            this.comboRcvLocation.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // comboAutoVendor
            // 
            resources.ApplyResources(this.comboAutoVendor, "comboAutoVendor");
            this.comboAutoVendor.LimitToList = true;
            this.comboAutoVendor.Name = "comboAutoVendor";
            this.comboAutoVendor.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Normal;
            this.comboAutoVendor.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // txtSONumber
            // 
            resources.ApplyResources(this.txtSONumber, "txtSONumber");
            this.txtSONumber.Name = "txtSONumber";
            this.txtSONumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // lblSONumber
            // 
            resources.ApplyResources(this.lblSONumber, "lblSONumber");
            this.lblSONumber.Name = "lblSONumber";
            // 
            // lblType
            // 
            resources.ApplyResources(this.lblType, "lblType");
            this.lblType.Name = "lblType";
            // 
            // txtPONumber
            // 
            resources.ApplyResources(this.txtPONumber, "txtPONumber");
            this.txtPONumber.Name = "txtPONumber";
            this.txtPONumber.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // lblPurchaseTo
            // 
            resources.ApplyResources(this.lblPurchaseTo, "lblPurchaseTo");
            this.lblPurchaseTo.Name = "lblPurchaseTo";
            // 
            // dtpPurchaseEndDate
            // 
            resources.ApplyResources(this.dtpPurchaseEndDate, "dtpPurchaseEndDate");
            this.dtpPurchaseEndDate.Checked = false;
            this.dtpPurchaseEndDate.Name = "dtpPurchaseEndDate";
            this.dtpPurchaseEndDate.ShowCheckBox = true;
            this.dtpPurchaseEndDate.ValueChanged += new System.EventHandler(this.dtEndDate_ValueChanged);
            this.dtpPurchaseEndDate.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // dtpPurchaseStartDate
            // 
            resources.ApplyResources(this.dtpPurchaseStartDate, "dtpPurchaseStartDate");
            this.dtpPurchaseStartDate.Checked = false;
            this.dtpPurchaseStartDate.Name = "dtpPurchaseStartDate";
            this.dtpPurchaseStartDate.ShowCheckBox = true;
            this.dtpPurchaseStartDate.ValueChanged += new System.EventHandler(this.dtStartDate_ValueChanged);
            this.dtpPurchaseStartDate.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // lblRcvLocation
            // 
            resources.ApplyResources(this.lblRcvLocation, "lblRcvLocation");
            this.lblRcvLocation.Name = "lblRcvLocation";
            // 
            // lblVendor
            // 
            resources.ApplyResources(this.lblVendor, "lblVendor");
            this.lblVendor.Name = "lblVendor";
            // 
            // lblStatus
            // 
            resources.ApplyResources(this.lblStatus, "lblStatus");
            this.lblStatus.Name = "lblStatus";
            // 
            // lblPONumber
            // 
            resources.ApplyResources(this.lblPONumber, "lblPONumber");
            this.lblPONumber.Name = "lblPONumber";
            // 
            // lblComment
            // 
            resources.ApplyResources(this.lblComment, "lblComment");
            this.lblComment.Name = "lblComment";
            // 
            // txtComment
            // 
            resources.ApplyResources(this.txtComment, "txtComment");
            this.txtComment.Name = "txtComment";
            this.txtComment.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // dgvSearch
            // 
            this.dgvSearch.AllowUserToAddRows = false;
            this.dgvSearch.AllowUserToDeleteRows = false;
            this.dgvSearch.AllowUserToResizeRows = false;
            this.dgvSearch.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvSearch.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvSearch.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chPONumber,
            this.chVendor,
            this.chVendorInvoice,
            this.chVendorShipment,
            this.chReceivingLocation,
            this.chReceivingBranch,
            this.chExpDate,
            this.chStatus,
            this.chAwaitingAcceptance,
            this.chSent,
            this.chShipMethod,
            this.chShipCost,
            this.chFOB,
            this.chPurchaseDate,
            this.chSONumber,
            this.chType,
            this.chComment,
            this.chPOComment,
            this.chClientName,
            this.chClientNumber,
            this.chVendorHoldDate,
            this.chConfirmed,
            this.chShippingBranch,
            this.chManufacturingBranch});
            this.dgvSearch.ContextMenuStrip = this.cmPrint;
            resources.ApplyResources(this.dgvSearch, "dgvSearch");
            this.dgvSearch.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgvSearch.Name = "dgvSearch";
            this.dgvSearch.ReadOnly = true;
            this.dgvSearch.RowHeadersVisible = false;
            this.dgvSearch.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvSearch.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvSearch_CellDoubleClick);
            this.dgvSearch.CellMouseDown += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvSearch_CellMouseDown);
            this.dgvSearch.SelectionChanged += new System.EventHandler(this.dgvSearch_SelectionChanged);
            this.dgvSearch.SortCompare += new System.Windows.Forms.DataGridViewSortCompareEventHandler(this.dgvSearch_SortCompare);
            // 
            // cmPrint
            // 
            this.cmPrint.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.miEdit,
            this.miPrint,
            this.miPrintPart,
            this.miVendorEDI});
            this.cmPrint.Name = "cmPrint";
            resources.ApplyResources(this.cmPrint, "cmPrint");
            // 
            // miEdit
            // 
            this.miEdit.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPEdit;
            this.miEdit.Name = "miEdit";
            resources.ApplyResources(this.miEdit, "miEdit");
            this.miEdit.Click += new System.EventHandler(this.miEdit_Click);
            // 
            // miPrint
            // 
            this.miPrint.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.miPrint.Name = "miPrint";
            resources.ApplyResources(this.miPrint, "miPrint");
            this.miPrint.Click += new System.EventHandler(this.miPrint_Click);
            // 
            // miPrintPart
            // 
            this.miPrintPart.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            this.miPrintPart.Name = "miPrintPart";
            resources.ApplyResources(this.miPrintPart, "miPrintPart");
            this.miPrintPart.Click += new System.EventHandler(this.miPrintPart_Click);
            // 
            // miVendorEDI
            // 
            this.miVendorEDI.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPExportData;
            this.miVendorEDI.Name = "miVendorEDI";
            resources.ApplyResources(this.miVendorEDI, "miVendorEDI");
            this.miVendorEDI.Click += new System.EventHandler(this.CreatePurchaseOrderIntegrationFiles);
            // 
            // tsSearch
            // 
            this.tsSearch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsSearch.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnEdit,
            this.btnPrint,
            this.btnPrintParts,
            this.btnVendorEDI,
            this.btnPrintFaxPurchaseOrders});
            resources.ApplyResources(this.tsSearch, "tsSearch");
            this.tsSearch.Name = "tsSearch";
            // 
            // btnEdit
            // 
            this.btnEdit.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPEdit;
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnPrint
            // 
            this.btnPrint.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmiPrintCombined,
            this.tsmiPrintIndividual});
            this.btnPrint.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            resources.ApplyResources(this.btnPrint, "btnPrint");
            this.btnPrint.Name = "btnPrint";
            this.btnPrint.ButtonClick += new System.EventHandler(this.btnPrint_Click);
            // 
            // tsmiPrintCombined
            // 
            this.tsmiPrintCombined.Name = "tsmiPrintCombined";
            resources.ApplyResources(this.tsmiPrintCombined, "tsmiPrintCombined");
            this.tsmiPrintCombined.Click += new System.EventHandler(this.tsmiPrintCombined_Click);
            // 
            // tsmiPrintIndividual
            // 
            this.tsmiPrintIndividual.Name = "tsmiPrintIndividual";
            resources.ApplyResources(this.tsmiPrintIndividual, "tsmiPrintIndividual");
            this.tsmiPrintIndividual.Click += new System.EventHandler(this.tsmiPrintIndividual_Click);
            // 
            // btnPrintParts
            // 
            this.btnPrintParts.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            resources.ApplyResources(this.btnPrintParts, "btnPrintParts");
            this.btnPrintParts.Name = "btnPrintParts";
            this.btnPrintParts.Click += new System.EventHandler(this.miPrintPart_Click);
            // 
            // btnVendorEDI
            // 
            this.btnVendorEDI.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPExportData;
            resources.ApplyResources(this.btnVendorEDI, "btnVendorEDI");
            this.btnVendorEDI.Name = "btnVendorEDI";
            this.btnVendorEDI.Click += new System.EventHandler(this.CreatePurchaseOrderIntegrationFiles);
            // 
            // btnPrintFaxPurchaseOrders
            // 
            this.btnPrintFaxPurchaseOrders.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPPrintedFlag;
            resources.ApplyResources(this.btnPrintFaxPurchaseOrders, "btnPrintFaxPurchaseOrders");
            this.btnPrintFaxPurchaseOrders.Name = "btnPrintFaxPurchaseOrders";
            this.btnPrintFaxPurchaseOrders.Click += new System.EventHandler(this.btnPrintFaxPurchaseOrders_Click);
            // 
            // splitPOSearch
            // 
            resources.ApplyResources(this.splitPOSearch, "splitPOSearch");
            this.splitPOSearch.Name = "splitPOSearch";
            // 
            // splitPOSearch.Panel1
            // 
            this.splitPOSearch.Panel1.Controls.Add(this.pnlHoldDateFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlExpectedDateFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlPurchaseDateFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlMfgBranch);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlShippingBranch);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlAwaitingAcceptanceFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlOutstandingFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlConfirmedFilter);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlClientFilterOptions);
            this.splitPOSearch.Panel1.Controls.Add(this.pnlGeneralFilterOptions);
            this.splitPOSearch.Panel1.Controls.Add(this.toolStripSearch);
            // 
            // splitPOSearch.Panel2
            // 
            this.splitPOSearch.Panel2.Controls.Add(this.dgvSearch);
            this.splitPOSearch.Panel2.Controls.Add(this.tsSearch);
            // 
            // pnlHoldDateFilter
            // 
            this.pnlHoldDateFilter.Controls.Add(this.gbxHoldDate);
            resources.ApplyResources(this.pnlHoldDateFilter, "pnlHoldDateFilter");
            this.pnlHoldDateFilter.Name = "pnlHoldDateFilter";
            // 
            // gbxHoldDate
            // 
            resources.ApplyResources(this.gbxHoldDate, "gbxHoldDate");
            this.gbxHoldDate.Controls.Add(this.lblHoldFrom);
            this.gbxHoldDate.Controls.Add(this.dtpHoldStartDate);
            this.gbxHoldDate.Controls.Add(this.lblHoldTo);
            this.gbxHoldDate.Controls.Add(this.dtpHoldEndDate);
            this.gbxHoldDate.Name = "gbxHoldDate";
            this.gbxHoldDate.TabStop = false;
            // 
            // lblHoldFrom
            // 
            resources.ApplyResources(this.lblHoldFrom, "lblHoldFrom");
            this.lblHoldFrom.Name = "lblHoldFrom";
            // 
            // dtpHoldStartDate
            // 
            resources.ApplyResources(this.dtpHoldStartDate, "dtpHoldStartDate");
            this.dtpHoldStartDate.Checked = false;
            this.dtpHoldStartDate.Name = "dtpHoldStartDate";
            this.dtpHoldStartDate.ShowCheckBox = true;
            this.dtpHoldStartDate.ValueChanged += new System.EventHandler(this.dtpHoldStartDate_ValueChanged);
            // 
            // lblHoldTo
            // 
            resources.ApplyResources(this.lblHoldTo, "lblHoldTo");
            this.lblHoldTo.Name = "lblHoldTo";
            // 
            // dtpHoldEndDate
            // 
            resources.ApplyResources(this.dtpHoldEndDate, "dtpHoldEndDate");
            this.dtpHoldEndDate.Checked = false;
            this.dtpHoldEndDate.Name = "dtpHoldEndDate";
            this.dtpHoldEndDate.ShowCheckBox = true;
            this.dtpHoldEndDate.ValueChanged += new System.EventHandler(this.dtpHoldEndDate_ValueChanged);
            // 
            // pnlExpectedDateFilter
            // 
            this.pnlExpectedDateFilter.Controls.Add(this.gbxExpectedDate);
            resources.ApplyResources(this.pnlExpectedDateFilter, "pnlExpectedDateFilter");
            this.pnlExpectedDateFilter.Name = "pnlExpectedDateFilter";
            // 
            // gbxExpectedDate
            // 
            resources.ApplyResources(this.gbxExpectedDate, "gbxExpectedDate");
            this.gbxExpectedDate.Controls.Add(this.lblExpectedFrom);
            this.gbxExpectedDate.Controls.Add(this.dtpExpectedStartDate);
            this.gbxExpectedDate.Controls.Add(this.lblExpectedTo);
            this.gbxExpectedDate.Controls.Add(this.dtpExpectedEndDate);
            this.gbxExpectedDate.Name = "gbxExpectedDate";
            this.gbxExpectedDate.TabStop = false;
            // 
            // lblExpectedFrom
            // 
            resources.ApplyResources(this.lblExpectedFrom, "lblExpectedFrom");
            this.lblExpectedFrom.Name = "lblExpectedFrom";
            // 
            // dtpExpectedStartDate
            // 
            resources.ApplyResources(this.dtpExpectedStartDate, "dtpExpectedStartDate");
            this.dtpExpectedStartDate.Checked = false;
            this.dtpExpectedStartDate.Name = "dtpExpectedStartDate";
            this.dtpExpectedStartDate.ShowCheckBox = true;
            this.dtpExpectedStartDate.ValueChanged += new System.EventHandler(this.dtpExpectedStartDate_ValueChanged);
            // 
            // lblExpectedTo
            // 
            resources.ApplyResources(this.lblExpectedTo, "lblExpectedTo");
            this.lblExpectedTo.Name = "lblExpectedTo";
            // 
            // dtpExpectedEndDate
            // 
            resources.ApplyResources(this.dtpExpectedEndDate, "dtpExpectedEndDate");
            this.dtpExpectedEndDate.Checked = false;
            this.dtpExpectedEndDate.Name = "dtpExpectedEndDate";
            this.dtpExpectedEndDate.ShowCheckBox = true;
            this.dtpExpectedEndDate.ValueChanged += new System.EventHandler(this.dtpExpectedEndDate_ValueChanged);
            // 
            // pnlPurchaseDateFilter
            // 
            this.pnlPurchaseDateFilter.Controls.Add(this.gbxPurchaseDate);
            resources.ApplyResources(this.pnlPurchaseDateFilter, "pnlPurchaseDateFilter");
            this.pnlPurchaseDateFilter.Name = "pnlPurchaseDateFilter";
            // 
            // gbxPurchaseDate
            // 
            resources.ApplyResources(this.gbxPurchaseDate, "gbxPurchaseDate");
            this.gbxPurchaseDate.Controls.Add(this.lblPurchaseFrom);
            this.gbxPurchaseDate.Controls.Add(this.dtpPurchaseStartDate);
            this.gbxPurchaseDate.Controls.Add(this.lblPurchaseTo);
            this.gbxPurchaseDate.Controls.Add(this.dtpPurchaseEndDate);
            this.gbxPurchaseDate.Name = "gbxPurchaseDate";
            this.gbxPurchaseDate.TabStop = false;
            // 
            // lblPurchaseFrom
            // 
            resources.ApplyResources(this.lblPurchaseFrom, "lblPurchaseFrom");
            this.lblPurchaseFrom.Name = "lblPurchaseFrom";
            // 
            // pnlMfgBranch
            // 
            this.pnlMfgBranch.Controls.Add(this.chkcomboMfgBranch);
            this.pnlMfgBranch.Controls.Add(this.label2);
            resources.ApplyResources(this.pnlMfgBranch, "pnlMfgBranch");
            this.pnlMfgBranch.Name = "pnlMfgBranch";
            // 
            // chkcomboMfgBranch
            // 
            resources.ApplyResources(this.chkcomboMfgBranch, "chkcomboMfgBranch");
            checkBoxProperties1.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkcomboMfgBranch.CheckBoxProperties = checkBoxProperties1;
            this.chkcomboMfgBranch.DisplayMemberSingleItem = "";
            this.chkcomboMfgBranch.FormattingEnabled = true;
            this.chkcomboMfgBranch.Name = "chkcomboMfgBranch";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // pnlShippingBranch
            // 
            this.pnlShippingBranch.Controls.Add(this.chkcomboShipBranch);
            this.pnlShippingBranch.Controls.Add(this.label3);
            resources.ApplyResources(this.pnlShippingBranch, "pnlShippingBranch");
            this.pnlShippingBranch.Name = "pnlShippingBranch";
            // 
            // chkcomboShipBranch
            // 
            resources.ApplyResources(this.chkcomboShipBranch, "chkcomboShipBranch");
            checkBoxProperties2.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkcomboShipBranch.CheckBoxProperties = checkBoxProperties2;
            this.chkcomboShipBranch.DisplayMemberSingleItem = "";
            this.chkcomboShipBranch.FormattingEnabled = true;
            this.chkcomboShipBranch.Name = "chkcomboShipBranch";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // pnlAwaitingAcceptanceFilter
            // 
            this.pnlAwaitingAcceptanceFilter.Controls.Add(this.cboAwaitingAcceptance);
            this.pnlAwaitingAcceptanceFilter.Controls.Add(this.lblAwaitingAcceptance);
            resources.ApplyResources(this.pnlAwaitingAcceptanceFilter, "pnlAwaitingAcceptanceFilter");
            this.pnlAwaitingAcceptanceFilter.Name = "pnlAwaitingAcceptanceFilter";
            // 
            // cboAwaitingAcceptance
            // 
            resources.ApplyResources(this.cboAwaitingAcceptance, "cboAwaitingAcceptance");
            this.cboAwaitingAcceptance.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAwaitingAcceptance.FormattingEnabled = true;
            this.cboAwaitingAcceptance.Name = "cboAwaitingAcceptance";
            this.cboAwaitingAcceptance.TabStop = false;
            // 
            // lblAwaitingAcceptance
            // 
            resources.ApplyResources(this.lblAwaitingAcceptance, "lblAwaitingAcceptance");
            this.lblAwaitingAcceptance.Name = "lblAwaitingAcceptance";
            // 
            // pnlOutstandingFilter
            // 
            this.pnlOutstandingFilter.Controls.Add(this.cboOutstanding);
            this.pnlOutstandingFilter.Controls.Add(this.lblOutstanding);
            resources.ApplyResources(this.pnlOutstandingFilter, "pnlOutstandingFilter");
            this.pnlOutstandingFilter.Name = "pnlOutstandingFilter";
            // 
            // cboOutstanding
            // 
            resources.ApplyResources(this.cboOutstanding, "cboOutstanding");
            this.cboOutstanding.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboOutstanding.FormattingEnabled = true;
            this.cboOutstanding.Name = "cboOutstanding";
            this.cboOutstanding.TabStop = false;
            // 
            // lblOutstanding
            // 
            resources.ApplyResources(this.lblOutstanding, "lblOutstanding");
            this.lblOutstanding.Name = "lblOutstanding";
            // 
            // pnlConfirmedFilter
            // 
            this.pnlConfirmedFilter.Controls.Add(this.cboConfirmed);
            this.pnlConfirmedFilter.Controls.Add(this.lblConfirmed);
            resources.ApplyResources(this.pnlConfirmedFilter, "pnlConfirmedFilter");
            this.pnlConfirmedFilter.Name = "pnlConfirmedFilter";
            // 
            // cboConfirmed
            // 
            resources.ApplyResources(this.cboConfirmed, "cboConfirmed");
            this.cboConfirmed.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConfirmed.FormattingEnabled = true;
            this.cboConfirmed.Items.AddRange(new object[] {
            resources.GetString("cboConfirmed.Items"),
            resources.GetString("cboConfirmed.Items1"),
            resources.GetString("cboConfirmed.Items2")});
            this.cboConfirmed.Name = "cboConfirmed";
            this.cboConfirmed.TabStop = false;
            // 
            // lblConfirmed
            // 
            resources.ApplyResources(this.lblConfirmed, "lblConfirmed");
            this.lblConfirmed.Name = "lblConfirmed";
            // 
            // chkcomboRcvBranch
            // 
            resources.ApplyResources(this.chkcomboRcvBranch, "chkcomboRcvBranch");
            checkBoxProperties3.ForeColor = System.Drawing.SystemColors.ControlText;
            this.chkcomboRcvBranch.CheckBoxProperties = checkBoxProperties3;
            this.chkcomboRcvBranch.DisplayMemberSingleItem = "";
            this.chkcomboRcvBranch.FormattingEnabled = true;
            this.chkcomboRcvBranch.Name = "chkcomboRcvBranch";
            // 
            // lblBranch
            // 
            resources.ApplyResources(this.lblBranch, "lblBranch");
            this.lblBranch.Name = "lblBranch";
            // 
            // pnlClientFilterOptions
            // 
            this.pnlClientFilterOptions.Controls.Add(this.txtClientNumber);
            this.pnlClientFilterOptions.Controls.Add(this.lblClientNumber);
            this.pnlClientFilterOptions.Controls.Add(this.lblClientName);
            this.pnlClientFilterOptions.Controls.Add(this.txtClientName);
            resources.ApplyResources(this.pnlClientFilterOptions, "pnlClientFilterOptions");
            this.pnlClientFilterOptions.Name = "pnlClientFilterOptions";
            // 
            // txtClientNumber
            // 
            resources.ApplyResources(this.txtClientNumber, "txtClientNumber");
            this.txtClientNumber.Name = "txtClientNumber";
            // 
            // lblClientNumber
            // 
            resources.ApplyResources(this.lblClientNumber, "lblClientNumber");
            this.lblClientNumber.Name = "lblClientNumber";
            // 
            // lblClientName
            // 
            resources.ApplyResources(this.lblClientName, "lblClientName");
            this.lblClientName.Name = "lblClientName";
            // 
            // txtClientName
            // 
            resources.ApplyResources(this.txtClientName, "txtClientName");
            this.txtClientName.Name = "txtClientName";
            // 
            // pnlGeneralFilterOptions
            // 
            this.pnlGeneralFilterOptions.Controls.Add(this.chkcomboRcvBranch);
            this.pnlGeneralFilterOptions.Controls.Add(this.label1);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblBranch);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtWONumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblPONumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblComment);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblVendorShipment);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtComment);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtVendorShipment);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblVendor);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblType);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblRcvLocation);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtPONumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.comboAutoStatus);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtPOComment);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblStatus);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblPOComment);
            this.pnlGeneralFilterOptions.Controls.Add(this.comboAutoType);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtVendorInvoice);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblPartNumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblVendorInvoice);
            this.pnlGeneralFilterOptions.Controls.Add(this.lblSONumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtSONumber);
            this.pnlGeneralFilterOptions.Controls.Add(this.comboRcvLocation);
            this.pnlGeneralFilterOptions.Controls.Add(this.comboAutoVendor);
            this.pnlGeneralFilterOptions.Controls.Add(this.txtPartNumber);
            resources.ApplyResources(this.pnlGeneralFilterOptions, "pnlGeneralFilterOptions");
            this.pnlGeneralFilterOptions.Name = "pnlGeneralFilterOptions";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtWONumber
            // 
            resources.ApplyResources(this.txtWONumber, "txtWONumber");
            this.txtWONumber.Name = "txtWONumber";
            // 
            // lblVendorShipment
            // 
            resources.ApplyResources(this.lblVendorShipment, "lblVendorShipment");
            this.lblVendorShipment.Name = "lblVendorShipment";
            // 
            // txtVendorShipment
            // 
            resources.ApplyResources(this.txtVendorShipment, "txtVendorShipment");
            this.txtVendorShipment.Name = "txtVendorShipment";
            // 
            // txtPOComment
            // 
            resources.ApplyResources(this.txtPOComment, "txtPOComment");
            this.txtPOComment.Name = "txtPOComment";
            // 
            // lblPOComment
            // 
            resources.ApplyResources(this.lblPOComment, "lblPOComment");
            this.lblPOComment.Name = "lblPOComment";
            // 
            // txtVendorInvoice
            // 
            resources.ApplyResources(this.txtVendorInvoice, "txtVendorInvoice");
            this.txtVendorInvoice.Name = "txtVendorInvoice";
            this.txtVendorInvoice.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Generic_KeyDown);
            // 
            // lblVendorInvoice
            // 
            resources.ApplyResources(this.lblVendorInvoice, "lblVendorInvoice");
            this.lblVendorInvoice.Name = "lblVendorInvoice";
            // 
            // toolStripSearch
            // 
            this.toolStripSearch.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStripSearch.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnSearch,
            this.btnClear});
            resources.ApplyResources(this.toolStripSearch, "toolStripSearch");
            this.toolStripSearch.Name = "toolStripSearch";
            // 
            // btnSearch
            // 
            this.btnSearch.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPSearchUI;
            resources.ApplyResources(this.btnSearch, "btnSearch");
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
            // 
            // btnClear
            // 
            this.btnClear.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPClear;
            resources.ApplyResources(this.btnClear, "btnClear");
            this.btnClear.Name = "btnClear";
            this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
            // 
            // chPONumber
            // 
            resources.ApplyResources(this.chPONumber, "chPONumber");
            this.chPONumber.Name = "chPONumber";
            this.chPONumber.ReadOnly = true;
            // 
            // chVendor
            // 
            resources.ApplyResources(this.chVendor, "chVendor");
            this.chVendor.Name = "chVendor";
            this.chVendor.ReadOnly = true;
            // 
            // chVendorInvoice
            // 
            resources.ApplyResources(this.chVendorInvoice, "chVendorInvoice");
            this.chVendorInvoice.Name = "chVendorInvoice";
            this.chVendorInvoice.ReadOnly = true;
            // 
            // chVendorShipment
            // 
            resources.ApplyResources(this.chVendorShipment, "chVendorShipment");
            this.chVendorShipment.Name = "chVendorShipment";
            this.chVendorShipment.ReadOnly = true;
            // 
            // chReceivingLocation
            // 
            resources.ApplyResources(this.chReceivingLocation, "chReceivingLocation");
            this.chReceivingLocation.Name = "chReceivingLocation";
            this.chReceivingLocation.ReadOnly = true;
            // 
            // chReceivingBranch
            // 
            resources.ApplyResources(this.chReceivingBranch, "chReceivingBranch");
            this.chReceivingBranch.Name = "chReceivingBranch";
            this.chReceivingBranch.ReadOnly = true;
            // 
            // chExpDate
            // 
            resources.ApplyResources(this.chExpDate, "chExpDate");
            this.chExpDate.Name = "chExpDate";
            this.chExpDate.ReadOnly = true;
            // 
            // chStatus
            // 
            resources.ApplyResources(this.chStatus, "chStatus");
            this.chStatus.Name = "chStatus";
            this.chStatus.ReadOnly = true;
            // 
            // chAwaitingAcceptance
            // 
            resources.ApplyResources(this.chAwaitingAcceptance, "chAwaitingAcceptance");
            this.chAwaitingAcceptance.Name = "chAwaitingAcceptance";
            this.chAwaitingAcceptance.ReadOnly = true;
            // 
            // chSent
            // 
            resources.ApplyResources(this.chSent, "chSent");
            this.chSent.Name = "chSent";
            this.chSent.ReadOnly = true;
            // 
            // chShipMethod
            // 
            resources.ApplyResources(this.chShipMethod, "chShipMethod");
            this.chShipMethod.Name = "chShipMethod";
            this.chShipMethod.ReadOnly = true;
            // 
            // chShipCost
            // 
            resources.ApplyResources(this.chShipCost, "chShipCost");
            this.chShipCost.Name = "chShipCost";
            this.chShipCost.ReadOnly = true;
            // 
            // chFOB
            // 
            resources.ApplyResources(this.chFOB, "chFOB");
            this.chFOB.Name = "chFOB";
            this.chFOB.ReadOnly = true;
            // 
            // chPurchaseDate
            // 
            resources.ApplyResources(this.chPurchaseDate, "chPurchaseDate");
            this.chPurchaseDate.Name = "chPurchaseDate";
            this.chPurchaseDate.ReadOnly = true;
            // 
            // chSONumber
            // 
            resources.ApplyResources(this.chSONumber, "chSONumber");
            this.chSONumber.Name = "chSONumber";
            this.chSONumber.ReadOnly = true;
            // 
            // chType
            // 
            resources.ApplyResources(this.chType, "chType");
            this.chType.Name = "chType";
            this.chType.ReadOnly = true;
            // 
            // chComment
            // 
            resources.ApplyResources(this.chComment, "chComment");
            this.chComment.Name = "chComment";
            this.chComment.ReadOnly = true;
            // 
            // chPOComment
            // 
            resources.ApplyResources(this.chPOComment, "chPOComment");
            this.chPOComment.Name = "chPOComment";
            this.chPOComment.ReadOnly = true;
            // 
            // chClientName
            // 
            resources.ApplyResources(this.chClientName, "chClientName");
            this.chClientName.Name = "chClientName";
            this.chClientName.ReadOnly = true;
            // 
            // chClientNumber
            // 
            resources.ApplyResources(this.chClientNumber, "chClientNumber");
            this.chClientNumber.Name = "chClientNumber";
            this.chClientNumber.ReadOnly = true;
            // 
            // chVendorHoldDate
            // 
            resources.ApplyResources(this.chVendorHoldDate, "chVendorHoldDate");
            this.chVendorHoldDate.Name = "chVendorHoldDate";
            this.chVendorHoldDate.ReadOnly = true;
            // 
            // chConfirmed
            // 
            resources.ApplyResources(this.chConfirmed, "chConfirmed");
            this.chConfirmed.Name = "chConfirmed";
            this.chConfirmed.ReadOnly = true;
            // 
            // chShippingBranch
            // 
            resources.ApplyResources(this.chShippingBranch, "chShippingBranch");
            this.chShippingBranch.Name = "chShippingBranch";
            this.chShippingBranch.ReadOnly = true;
            // 
            // chManufacturingBranch
            // 
            resources.ApplyResources(this.chManufacturingBranch, "chManufacturingBranch");
            this.chManufacturingBranch.Name = "chManufacturingBranch";
            this.chManufacturingBranch.ReadOnly = true;
            // 
            // FormPurchaseOrderSearch
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitPOSearch);
            this.Name = "FormPurchaseOrderSearch";
            this.Resize += new System.EventHandler(this.FormPurchaseOrderSearch_Resize);
            ((System.ComponentModel.ISupportInitialize)(this.dgvSearch)).EndInit();
            this.cmPrint.ResumeLayout(false);
            this.tsSearch.ResumeLayout(false);
            this.tsSearch.PerformLayout();
            this.splitPOSearch.Panel1.ResumeLayout(false);
            this.splitPOSearch.Panel1.PerformLayout();
            this.splitPOSearch.Panel2.ResumeLayout(false);
            this.splitPOSearch.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitPOSearch)).EndInit();
            this.splitPOSearch.ResumeLayout(false);
            this.pnlHoldDateFilter.ResumeLayout(false);
            this.gbxHoldDate.ResumeLayout(false);
            this.gbxHoldDate.PerformLayout();
            this.pnlExpectedDateFilter.ResumeLayout(false);
            this.gbxExpectedDate.ResumeLayout(false);
            this.gbxExpectedDate.PerformLayout();
            this.pnlPurchaseDateFilter.ResumeLayout(false);
            this.gbxPurchaseDate.ResumeLayout(false);
            this.gbxPurchaseDate.PerformLayout();
            this.pnlMfgBranch.ResumeLayout(false);
            this.pnlMfgBranch.PerformLayout();
            this.pnlShippingBranch.ResumeLayout(false);
            this.pnlShippingBranch.PerformLayout();
            this.pnlAwaitingAcceptanceFilter.ResumeLayout(false);
            this.pnlAwaitingAcceptanceFilter.PerformLayout();
            this.pnlOutstandingFilter.ResumeLayout(false);
            this.pnlOutstandingFilter.PerformLayout();
            this.pnlConfirmedFilter.ResumeLayout(false);
            this.pnlConfirmedFilter.PerformLayout();
            this.pnlClientFilterOptions.ResumeLayout(false);
            this.pnlClientFilterOptions.PerformLayout();
            this.pnlGeneralFilterOptions.ResumeLayout(false);
            this.pnlGeneralFilterOptions.PerformLayout();
            this.toolStripSearch.ResumeLayout(false);
            this.toolStripSearch.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion
    }
}
