/*
 * Builds the purchase order editor's layout. Header fields sit in a fixed-height top split panel.
 * A landed cost panel, a ship-to branch list and a read-only parts grid with a toolbar fill the
 * rest, with action buttons docked below. Each control's events are wired to this control's
 * handlers.
 */
#region Using Directives

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

#endregion

namespace ZALDETIA.SchedulerNET
{
	public partial class PurchaseOrderControl : UserControl
	{
		#region Component Designer generated code

		/// <summary>
		/// Each container's layout stays suspended, and the grid is held in BeginInit, until all
		/// children are added, so docking is computed once at the end. The context menu items reuse
		/// the toolbar's Add, Edit and Delete handlers.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new Container();
			DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
			DataGridViewCellStyle dataGridViewCellStyle3 = new DataGridViewCellStyle();
			this.panel1 = new Panel();
			this.btnSaveAndClose = new Button();
			this.btnBrarerel = new Button();
			this.btnElectronic = new Button();
			this.btnPrintFax = new Button();
			this.btnVariance = new Button();
			this.btnCancel = new Button();
			this.btnMarkReceived = new Button();
			this.btnSave = new Button();
			this.panel2 = new Panel();
			this.splitContainer1 = new SplitContainer();
			this.label5 = new Label();
			this.chkOutstanding = new CheckBox();
			this.lblVendorHoldDate = new Label();
			this.lblCurrency = new Label();
			this.dtpVendorHoldDate = new DateTimePicker();
			this.cboCurrencies = new ComboBox();
			this.dtpExpectedDate = new DateTimePicker();
			this.txtTotal = new TextBox();
			this.label2 = new Label();
			this.lblGrandTotal = new Label();
			this.comboStatus = new ComboBox();
			this.lblSubtotal = new Label();
			this.lblShippingCost = new Label();
			this.txtSubtotal = new TextBox();
			this.label4 = new Label();
			this.lblComment = new Label();
			this.txtShippingCost = new TextBox();
			this.txtComment = new TextBox();
			this.comboPOShipMethod = new ComboBox();
			this.txtVendorInvoice = new TextBox();
			this.label1 = new Label();
			this.lblVendorInvoice = new Label();
			this.label7 = new Label();
			this.cboVendors = new ComboBox();
			this.label3 = new Label();
			this.comboFOB = new ComboBox();
			this.txtPurchaseOrderNumber = new TextBox();
			this.groupBox2 = new GroupBox();
			this.toolBarPart = new ToolStrip();
			this.tlbAdd = new ToolStripButton();
			this.tlbUpdate = new ToolStripButton();
			this.tlbRemove = new ToolStripButton();
			this.tlbCancel = new ToolStripButton();
			this.tlbMoveUp = new ToolStripButton();
			this.tlbMoveDown = new ToolStripButton();
			this.tlbRefresh = new ToolStripButton();
			this.dgvParts = new DataGridView();
			this.chPurchasedPartOrder = new DataGridViewTextBoxColumn();
			this.chLineNumber = new DataGridViewTextBoxColumn();
			this.chPartNumber = new DataGridViewTextBoxColumn();
			this.chAccountCode = new DataGridViewTextBoxColumn();
			this.chQuantity = new DataGridViewTextBoxColumn();
			this.chCost = new DataGridViewTextBoxColumn();
			this.chExtendedCost = new DataGridViewTextBoxColumn();
			this.chLandedCost = new DataGridViewTextBoxColumn();
			this.chDescription = new DataGridViewTextBoxColumn();
			this.chReceivedQty = new DataGridViewTextBoxColumn();
			this.chStatus = new DataGridViewTextBoxColumn();
			this.chWONumber = new DataGridViewTextBoxColumn();
			this.chSONumber = new DataGridViewTextBoxColumn();
			this.chSequence = new DataGridViewTextBoxColumn();
			this.chComment = new DataGridViewTextBoxColumn();
			this.chExpectedReceiveDate = new DataGridViewTextBoxColumn();
			this.chActualReceiveDate = new DataGridViewTextBoxColumn();
			this.chPromisedDate = new DataGridViewTextBoxColumn();
			this.cmsParts = new ContextMenuStrip(this.components);
			this.mnuAdd = new ToolStripMenuItem();
			this.mnuEdit = new ToolStripMenuItem();
			this.mnuDelete = new ToolStripMenuItem();
			this.mnuCancel = new ToolStripMenuItem();
			this.groupBox1 = new GroupBox();
			this.lvwBranches = new ListView();
			this.BranchNameColumn = new ColumnHeader();
			this.BranchAddr1Column = new ColumnHeader();
			this.BranchAddr2Column = new ColumnHeader();
			this.BranchCityColumn = new ColumnHeader();
			this.BranchStateColumn = new ColumnHeader();
			this.BranchZipColumn = new ColumnHeader();
			this.SaveDialog = new SaveFileDialog();
			this.toolTip1 = new ToolTip(this.components);
			this.chkSent = new CheckBox();
			this.landedCostControl1 = new LandedCostControl();
			this.chVolume = new DataGridViewTextBoxColumn();
			this.chWeight = new DataGridViewTextBoxColumn();
			this.panel1.SuspendLayout();
			this.panel2.SuspendLayout();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.toolBarPart.SuspendLayout();
			((ISupportInitialize)(this.dgvParts)).BeginInit();
			this.cmsParts.SuspendLayout();
			this.groupBox1.SuspendLayout();
			this.SuspendLayout();
			//
			// panel1
			//
			this.panel1.Controls.Add(this.chkSent);
			this.panel1.Controls.Add(this.btnSaveAndClose);
			this.panel1.Controls.Add(this.btnBrarerel);
			this.panel1.Controls.Add(this.btnElectronic);
			this.panel1.Controls.Add(this.btnPrintFax);
			this.panel1.Controls.Add(this.btnVariance);
			this.panel1.Controls.Add(this.btnCancel);
			this.panel1.Controls.Add(this.btnMarkReceived);
			this.panel1.Controls.Add(this.btnSave);
			this.panel1.Dock = DockStyle.Bottom;
			this.panel1.Location = new Point(0, 715);
			this.panel1.Name = "panel1";
			this.panel1.Size = new Size(913, 36);
			this.panel1.TabIndex = 2;
			//
			// btnSaveAndClose
			//
			this.btnSaveAndClose.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnSaveAndClose.Location = new Point(811, 4);
			this.btnSaveAndClose.Name = "btnSaveAndClose";
			this.btnSaveAndClose.Size = new Size(99, 23);
			this.btnSaveAndClose.TabIndex = 7;
			this.btnSaveAndClose.Text = "Save and Close";
			this.btnSaveAndClose.Click += new EventHandler(this.btnSaveAndClose_Click);
			//
			// btnBrarerel
			//
			this.btnBrarerel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnBrarerel.Location = new Point(397, 4);
			this.btnBrarerel.Name = "btnBrarerel";
			this.btnBrarerel.Size = new Size(91, 23);
			this.btnBrarerel.TabIndex = 2;
			this.btnBrarerel.Text = "Brarerel Image";
			this.btnBrarerel.UseVisualStyleBackColor = true;
			this.btnBrarerel.Visible = false;
			this.btnBrarerel.Click += new EventHandler(this.btnBrarerel_Click);
			//
			// btnElectronic
			//
			this.btnElectronic.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnElectronic.Location = new Point(489, 4);
			this.btnElectronic.Name = "btnElectronic";
			this.btnElectronic.Size = new Size(91, 23);
			this.btnElectronic.TabIndex = 3;
			this.btnElectronic.Text = "Electronic File";
			this.btnElectronic.UseVisualStyleBackColor = true;
			this.btnElectronic.Visible = false;
			this.btnElectronic.Click += new EventHandler(this.btnElectronic_Click);
			//
			// btnPrintFax
			//
			this.btnPrintFax.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnPrintFax.Location = new Point(583, 4);
			this.btnPrintFax.Name = "btnPrintFax";
			this.btnPrintFax.Size = new Size(75, 23);
			this.btnPrintFax.TabIndex = 5;
			this.btnPrintFax.Text = "Print/Fax";
			this.btnPrintFax.UseVisualStyleBackColor = true;
			this.btnPrintFax.Click += new EventHandler(this.btnPrintFax_Click);
			//
			// btnVariance
			//
			this.btnVariance.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnVariance.Enabled = false;
			this.btnVariance.Location = new Point(123, 8);
			this.btnVariance.Name = "btnVariance";
			this.btnVariance.Size = new Size(75, 23);
			this.btnVariance.TabIndex = 0;
			this.btnVariance.Text = "Variance...";
			this.btnVariance.Click += new EventHandler(this.btnVariance_Click);
			//
			// btnCancel
			//
			this.btnCancel.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnCancel.DialogResult = DialogResult.Cancel;
			this.btnCancel.Location = new Point(735, 4);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new Size(75, 23);
			this.btnCancel.TabIndex = 6;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
			//
			// btnMarkReceived
			//
			this.btnMarkReceived.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnMarkReceived.Enabled = false;
			this.btnMarkReceived.Location = new Point(199, 8);
			this.btnMarkReceived.Name = "btnMarkReceived";
			this.btnMarkReceived.Size = new Size(112, 23);
			this.btnMarkReceived.TabIndex = 1;
			this.btnMarkReceived.Text = "Mark as Received...";
			this.btnMarkReceived.Click += new EventHandler(this.btnMarkReceived_Click);
			//
			// btnSave
			//
			this.btnSave.Anchor = AnchorStyles.Bottom | AnchorStyles.Right;
			this.btnSave.Location = new Point(659, 4);
			this.btnSave.Name = "btnSave";
			this.btnSave.Size = new Size(75, 23);
			this.btnSave.TabIndex = 4;
			this.btnSave.Text = "Save";
			this.btnSave.Click += new EventHandler(this.btnSave_Click);
			//
			// panel2
			//
			this.panel2.Controls.Add(this.splitContainer1);
			this.panel2.Dock = DockStyle.Fill;
			this.panel2.Location = new Point(0, 0);
			this.panel2.Name = "panel2";
			this.panel2.RightToLeft = RightToLeft.No;
			this.panel2.Size = new Size(913, 715);
			this.panel2.TabIndex = 0;
			//
			// splitContainer1
			//
			this.splitContainer1.Dock = DockStyle.Fill;
			this.splitContainer1.FixedPanel = FixedPanel.Panel1;
			this.splitContainer1.Location = new Point(0, 0);
			this.splitContainer1.Name = "splitContainer1";
			this.splitContainer1.Orientation = Orientation.Horizontal;
			//
			// splitContainer1.Panel1
			//
			this.splitContainer1.Panel1.Controls.Add(this.label5);
			this.splitContainer1.Panel1.Controls.Add(this.chkOutstanding);
			this.splitContainer1.Panel1.Controls.Add(this.lblVendorHoldDate);
			this.splitContainer1.Panel1.Controls.Add(this.lblCurrency);
			this.splitContainer1.Panel1.Controls.Add(this.dtpVendorHoldDate);
			this.splitContainer1.Panel1.Controls.Add(this.cboCurrencies);
			this.splitContainer1.Panel1.Controls.Add(this.dtpExpectedDate);
			this.splitContainer1.Panel1.Controls.Add(this.txtTotal);
			this.splitContainer1.Panel1.Controls.Add(this.label2);
			this.splitContainer1.Panel1.Controls.Add(this.lblGrandTotal);
			this.splitContainer1.Panel1.Controls.Add(this.comboStatus);
			this.splitContainer1.Panel1.Controls.Add(this.lblSubtotal);
			this.splitContainer1.Panel1.Controls.Add(this.lblShippingCost);
			this.splitContainer1.Panel1.Controls.Add(this.txtSubtotal);
			this.splitContainer1.Panel1.Controls.Add(this.label4);
			this.splitContainer1.Panel1.Controls.Add(this.lblComment);
			this.splitContainer1.Panel1.Controls.Add(this.txtShippingCost);
			this.splitContainer1.Panel1.Controls.Add(this.txtComment);
			this.splitContainer1.Panel1.Controls.Add(this.comboPOShipMethod);
			this.splitContainer1.Panel1.Controls.Add(this.txtVendorInvoice);
			this.splitContainer1.Panel1.Controls.Add(this.label1);
			this.splitContainer1.Panel1.Controls.Add(this.lblVendorInvoice);
			this.splitContainer1.Panel1.Controls.Add(this.label7);
			this.splitContainer1.Panel1.Controls.Add(this.cboVendors);
			this.splitContainer1.Panel1.Controls.Add(this.label3);
			this.splitContainer1.Panel1.Controls.Add(this.comboFOB);
			this.splitContainer1.Panel1.Controls.Add(this.txtPurchaseOrderNumber);
			this.splitContainer1.Panel1.RightToLeft = RightToLeft.No;
			//
			// splitContainer1.Panel2
			//
			this.splitContainer1.Panel2.Controls.Add(this.groupBox2);
			this.splitContainer1.Panel2.Controls.Add(this.groupBox1);
			this.splitContainer1.Panel2.Controls.Add(this.landedCostControl1);
			this.splitContainer1.Panel2.RightToLeft = RightToLeft.No;
			this.splitContainer1.RightToLeft = RightToLeft.No;
			this.splitContainer1.Size = new Size(913, 715);
			this.splitContainer1.SplitterDistance = 175;
			this.splitContainer1.TabIndex = 35;
			//
			// label5
			//
			this.label5.Location = new Point(4, 54);
			this.label5.Name = "label5";
			this.label5.RightToLeft = RightToLeft.No;
			this.label5.Size = new Size(132, 13);
			this.label5.TabIndex = 4;
			this.label5.Text = "Expected date:";
			//
			// chkOutstanding
			//
			this.chkOutstanding.AutoSize = true;
			this.chkOutstanding.Location = new Point(331, 77);
			this.chkOutstanding.Name = "chkOutstanding";
			this.chkOutstanding.RightToLeft = RightToLeft.No;
			this.chkOutstanding.Size = new Size(83, 17);
			this.chkOutstanding.TabIndex = 33;
			this.chkOutstanding.Text = "Outstanding";
			this.chkOutstanding.UseVisualStyleBackColor = true;
			this.chkOutstanding.Visible = false;
			this.chkOutstanding.CheckedChanged += new EventHandler(this.chkOutstanding_CheckedChanged);
			//
			// lblVendorHoldDate
			//
			this.lblVendorHoldDate.Location = new Point(4, 146);
			this.lblVendorHoldDate.Name = "lblVendorHoldDate";
			this.lblVendorHoldDate.RightToLeft = RightToLeft.No;
			this.lblVendorHoldDate.Size = new Size(100, 20);
			this.lblVendorHoldDate.TabIndex = 29;
			this.lblVendorHoldDate.Text = "Vendor Hold Date:";
			this.lblVendorHoldDate.Visible = false;
			//
			// lblCurrency
			//
			this.lblCurrency.Location = new Point(464, 78);
			this.lblCurrency.Name = "lblCurrency";
			this.lblCurrency.RightToLeft = RightToLeft.No;
			this.lblCurrency.Size = new Size(124, 13);
			this.lblCurrency.TabIndex = 32;
			this.lblCurrency.Text = "Currency:";
			this.lblCurrency.Visible = false;
			//
			// dtpVendorHoldDate
			//
			this.dtpVendorHoldDate.Location = new Point(140, 146);
			this.dtpVendorHoldDate.Name = "dtpVendorHoldDate";
			this.dtpVendorHoldDate.RightToLeft = RightToLeft.No;
			this.dtpVendorHoldDate.ShowCheckBox = true;
			this.dtpVendorHoldDate.Size = new Size(316, 20);
			this.dtpVendorHoldDate.TabIndex = 30;
			this.dtpVendorHoldDate.Visible = false;
			this.dtpVendorHoldDate.ValueChanged += new EventHandler(this.dtpVendorHoldDate_ValueChanged);
			//
			// cboCurrencies
			//
			this.cboCurrencies.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.cboCurrencies.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboCurrencies.Location = new Point(592, 74);
			this.cboCurrencies.Name = "cboCurrencies";
			this.cboCurrencies.RightToLeft = RightToLeft.No;
			this.cboCurrencies.Size = new Size(318, 21);
			this.cboCurrencies.TabIndex = 31;
			this.cboCurrencies.Visible = false;
			this.cboCurrencies.SelectedIndexChanged += new EventHandler(this.cboCurrencies_SelectedIndexChanged);
			//
			// dtpExpectedDate
			//
			this.dtpExpectedDate.Location = new Point(140, 50);
			this.dtpExpectedDate.Name = "dtpExpectedDate";
			this.dtpExpectedDate.RightToLeft = RightToLeft.No;
			this.dtpExpectedDate.Size = new Size(316, 20);
			this.dtpExpectedDate.TabIndex = 5;
			this.dtpExpectedDate.TextChanged += new EventHandler(this.dtpExpectedDate_ValueChanged);
			this.dtpExpectedDate.ValueChanged += new EventHandler(this.dtpExpectedDate_ValueChanged);
			//
			// txtTotal
			//
			this.txtTotal.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.txtTotal.Location = new Point(592, 146);
			this.txtTotal.Name = "txtTotal";
			this.txtTotal.ReadOnly = true;
			this.txtTotal.RightToLeft = RightToLeft.No;
			this.txtTotal.Size = new Size(318, 20);
			this.txtTotal.TabIndex = 22;
			//
			// label2
			//
			this.label2.Location = new Point(4, 78);
			this.label2.Name = "label2";
			this.label2.RightToLeft = RightToLeft.No;
			this.label2.Size = new Size(132, 13);
			this.label2.TabIndex = 6;
			this.label2.Text = "Status:";
			//
			// lblGrandTotal
			//
			this.lblGrandTotal.AutoSize = true;
			this.lblGrandTotal.Location = new Point(464, 149);
			this.lblGrandTotal.Name = "lblGrandTotal";
			this.lblGrandTotal.RightToLeft = RightToLeft.No;
			this.lblGrandTotal.Size = new Size(34, 13);
			this.lblGrandTotal.TabIndex = 21;
			this.lblGrandTotal.Text = "Total:";
			//
			// comboStatus
			//
			this.comboStatus.DropDownStyle = ComboBoxStyle.DropDownList;
			this.comboStatus.Location = new Point(140, 74);
			this.comboStatus.Name = "comboStatus";
			this.comboStatus.RightToLeft = RightToLeft.No;
			this.comboStatus.Size = new Size(316, 21);
			this.comboStatus.TabIndex = 7;
			this.comboStatus.SelectedIndexChanged += new EventHandler(this.comboStatus_SelectedIndexChanged);
			//
			// lblSubtotal
			//
			this.lblSubtotal.Location = new Point(464, 126);
			this.lblSubtotal.Name = "lblSubtotal";
			this.lblSubtotal.RightToLeft = RightToLeft.No;
			this.lblSubtotal.Size = new Size(56, 16);
			this.lblSubtotal.TabIndex = 18;
			this.lblSubtotal.Text = "Subtotal:";
			//
			// lblShippingCost
			//
			this.lblShippingCost.Location = new Point(464, 102);
			this.lblShippingCost.Name = "lblShippingCost";
			this.lblShippingCost.RightToLeft = RightToLeft.No;
			this.lblShippingCost.Size = new Size(124, 13);
			this.lblShippingCost.TabIndex = 16;
			this.lblShippingCost.Text = "Shipping cost:";
			//
			// txtSubtotal
			//
			this.txtSubtotal.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.txtSubtotal.Location = new Point(592, 122);
			this.txtSubtotal.Name = "txtSubtotal";
			this.txtSubtotal.ReadOnly = true;
			this.txtSubtotal.RightToLeft = RightToLeft.No;
			this.txtSubtotal.Size = new Size(318, 20);
			this.txtSubtotal.TabIndex = 19;
			//
			// label4
			//
			this.label4.Location = new Point(464, 54);
			this.label4.Name = "label4";
			this.label4.RightToLeft = RightToLeft.No;
			this.label4.Size = new Size(124, 20);
			this.label4.TabIndex = 14;
			this.label4.Text = "Shipping method:";
			//
			// lblComment
			//
			this.lblComment.Location = new Point(4, 102);
			this.lblComment.Name = "lblComment";
			this.lblComment.RightToLeft = RightToLeft.No;
			this.lblComment.Size = new Size(132, 40);
			this.lblComment.TabIndex = 8;
			this.lblComment.Text = "Comment:";
			//
			// txtShippingCost
			//
			this.txtShippingCost.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.txtShippingCost.Location = new Point(592, 98);
			this.txtShippingCost.Name = "txtShippingCost";
			this.txtShippingCost.RightToLeft = RightToLeft.No;
			this.txtShippingCost.Size = new Size(318, 20);
			this.txtShippingCost.TabIndex = 17;
			this.txtShippingCost.TextChanged += new EventHandler(this.txtShippingCost_TextChanged);
			//
			// txtComment
			//
			this.txtComment.Location = new Point(140, 98);
			this.txtComment.MaxLength = 1000;
			this.txtComment.Multiline = true;
			this.txtComment.Name = "txtComment";
			this.txtComment.RightToLeft = RightToLeft.No;
			this.txtComment.Size = new Size(316, 44);
			this.txtComment.TabIndex = 9;
			this.txtComment.TextChanged += new EventHandler(this.txtComment_TextChanged);
			//
			// comboPOShipMethod
			//
			this.comboPOShipMethod.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.comboPOShipMethod.Location = new Point(592, 50);
			this.comboPOShipMethod.Name = "comboPOShipMethod";
			this.comboPOShipMethod.RightToLeft = RightToLeft.No;
			this.comboPOShipMethod.Size = new Size(318, 21);
			this.comboPOShipMethod.TabIndex = 15;
			this.comboPOShipMethod.SelectedIndexChanged += new EventHandler(this.comboPOShipMethod_SelectedIndexChanged);
			//
			// txtVendorInvoice
			//
			this.txtVendorInvoice.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.txtVendorInvoice.Location = new Point(592, 2);
			this.txtVendorInvoice.Name = "txtVendorInvoice";
			this.txtVendorInvoice.RightToLeft = RightToLeft.No;
			this.txtVendorInvoice.Size = new Size(318, 20);
			this.txtVendorInvoice.TabIndex = 11;
			this.txtVendorInvoice.TextChanged += new EventHandler(this.txtVendorInvoice_TextChanged);
			//
			// label1
			//
			this.label1.Location = new Point(4, 26);
			this.label1.Name = "label1";
			this.label1.RightToLeft = RightToLeft.No;
			this.label1.Size = new Size(132, 20);
			this.label1.TabIndex = 2;
			this.label1.Text = "Vendor:";
			//
			// lblVendorInvoice
			//
			this.lblVendorInvoice.Location = new Point(464, 6);
			this.lblVendorInvoice.Name = "lblVendorInvoice";
			this.lblVendorInvoice.RightToLeft = RightToLeft.No;
			this.lblVendorInvoice.Size = new Size(124, 13);
			this.lblVendorInvoice.TabIndex = 10;
			this.lblVendorInvoice.Text = "Vendor invoice #:";
			//
			// label7
			//
			this.label7.Location = new Point(4, 2);
			this.label7.Name = "label7";
			this.label7.RightToLeft = RightToLeft.No;
			this.label7.Size = new Size(132, 20);
			this.label7.TabIndex = 0;
			this.label7.Text = "Purchase order number:";
			//
			// cboVendors
			//
			this.cboVendors.DropDownStyle = ComboBoxStyle.DropDownList;
			this.cboVendors.FormattingEnabled = true;
			this.cboVendors.Location = new Point(140, 26);
			this.cboVendors.Name = "cboVendors";
			this.cboVendors.RightToLeft = RightToLeft.No;
			this.cboVendors.Size = new Size(316, 21);
			this.cboVendors.TabIndex = 3;
			this.cboVendors.SelectedIndexChanged += new EventHandler(this.cboVendors_SelectedIndexChanged);
			//
			// label3
			//
			this.label3.Location = new Point(464, 30);
			this.label3.Name = "label3";
			this.label3.RightToLeft = RightToLeft.No;
			this.label3.Size = new Size(124, 13);
			this.label3.TabIndex = 12;
			this.label3.Text = "Free on board:";
			//
			// comboFOB
			//
			this.comboFOB.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			this.comboFOB.DropDownStyle = ComboBoxStyle.DropDownList;
			this.comboFOB.Location = new Point(592, 26);
			this.comboFOB.Name = "comboFOB";
			this.comboFOB.RightToLeft = RightToLeft.No;
			this.comboFOB.Size = new Size(318, 21);
			this.comboFOB.TabIndex = 13;
			this.comboFOB.SelectedIndexChanged += new EventHandler(this.comboFOB_SelectedIndexChanged);
			//
			// txtPurchaseOrderNumber
			//
			this.txtPurchaseOrderNumber.Location = new Point(140, 2);
			this.txtPurchaseOrderNumber.Name = "txtPurchaseOrderNumber";
			this.txtPurchaseOrderNumber.ReadOnly = true;
			this.txtPurchaseOrderNumber.RightToLeft = RightToLeft.No;
			this.txtPurchaseOrderNumber.Size = new Size(316, 20);
			this.txtPurchaseOrderNumber.TabIndex = 1;
			this.txtPurchaseOrderNumber.Text = "txtPurchaseOrderNumber";
			this.txtPurchaseOrderNumber.TextAlign = HorizontalAlignment.Right;
			//
			// groupBox2
			//
			this.groupBox2.Controls.Add(this.toolBarPart);
			this.groupBox2.Controls.Add(this.dgvParts);
			this.groupBox2.Dock = DockStyle.Fill;
			this.groupBox2.Location = new Point(0, 332);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new Size(913, 204);
			this.groupBox2.TabIndex = 1;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Parts";
			//
			// toolBarPart
			//
			this.toolBarPart.GripStyle = ToolStripGripStyle.Hidden;
			this.toolBarPart.Items.AddRange(new ToolStripItem[] {
				this.tlbAdd,
				this.tlbUpdate,
				this.tlbRemove,
				this.tlbCancel,
				this.tlbMoveUp,
				this.tlbMoveDown,
				this.tlbRefresh});
			this.toolBarPart.Location = new Point(3, 16);
			this.toolBarPart.Name = "toolBarPart";
			this.toolBarPart.Size = new Size(907, 25);
			this.toolBarPart.TabIndex = 0;
			//
			// tlbAdd
			//
			this.tlbAdd.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
			this.tlbAdd.Name = "tlbAdd";
			this.tlbAdd.Size = new Size(49, 22);
			this.tlbAdd.Text = "Add";
			this.tlbAdd.ToolTipText = "Add part";
			this.tlbAdd.Click += new EventHandler(this.tlbAdd_Click);
			//
			// tlbUpdate
			//
			this.tlbUpdate.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPEdit;
			this.tlbUpdate.Name = "tlbUpdate";
			this.tlbUpdate.Size = new Size(47, 22);
			this.tlbUpdate.Text = "Edit";
			this.tlbUpdate.ToolTipText = "Edit part";
			this.tlbUpdate.Click += new EventHandler(this.tlbUpdate_Click);
			//
			// tlbRemove
			//
			this.tlbRemove.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.tlbRemove.Name = "tlbRemove";
			this.tlbRemove.Size = new Size(60, 22);
			this.tlbRemove.Text = "Delete";
			this.tlbRemove.ToolTipText = "Delete part";
			this.tlbRemove.Click += new EventHandler(this.tlbRemove_Click);
			//
			// tlbCancel
			//
			this.tlbCancel.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.tlbCancel.ImageTransparentColor = Color.Magenta;
			this.tlbCancel.Name = "tlbCancel";
			this.tlbCancel.Size = new Size(63, 22);
			this.tlbCancel.Text = "Cancel";
			this.tlbCancel.Click += new EventHandler(this.tlbCancel_Click);
			//
			// tlbMoveUp
			//
			this.tlbMoveUp.DisplayStyle = ToolStripItemDisplayStyle.Image;
			this.tlbMoveUp.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowUp;
			this.tlbMoveUp.ImageTransparentColor = Color.Magenta;
			this.tlbMoveUp.Name = "tlbMoveUp";
			this.tlbMoveUp.Size = new Size(23, 22);
			this.tlbMoveUp.ToolTipText = "Move part up";
			this.tlbMoveUp.Click += new EventHandler(this.tlbMoveUp_Click);
			//
			// tlbMoveDown
			//
			this.tlbMoveDown.DisplayStyle = ToolStripItemDisplayStyle.Image;
			this.tlbMoveDown.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPArrowDown;
			this.tlbMoveDown.ImageTransparentColor = Color.Magenta;
			this.tlbMoveDown.Name = "tlbMoveDown";
			this.tlbMoveDown.Size = new Size(23, 22);
			this.tlbMoveDown.ToolTipText = "Move part down";
			this.tlbMoveDown.Click += new EventHandler(this.tlbMoveDown_Click);
			//
			// tlbRefresh
			//
			this.tlbRefresh.DisplayStyle = ToolStripItemDisplayStyle.Image;
			this.tlbRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
			this.tlbRefresh.ImageTransparentColor = Color.Magenta;
			this.tlbRefresh.Name = "tlbRefresh";
			this.tlbRefresh.Size = new Size(23, 22);
			this.tlbRefresh.ToolTipText = "Refresh";
			this.tlbRefresh.Click += new EventHandler(this.tlbRefresh_Click);
			//
			// dgvParts
			//
			this.dgvParts.AllowUserToAddRows = false;
			this.dgvParts.AllowUserToDeleteRows = false;
			this.dgvParts.AllowUserToResizeRows = false;
			this.dgvParts.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
			this.dgvParts.BackgroundColor = SystemColors.Window;
			dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle1.BackColor = SystemColors.Control;
			dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
			dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
			dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
			dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
			this.dgvParts.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
			this.dgvParts.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dgvParts.Columns.AddRange(new DataGridViewColumn[] {
				this.chPurchasedPartOrder,
				this.chLineNumber,
				this.chPartNumber,
				this.chAccountCode,
				this.chQuantity,
				this.chCost,
				this.chExtendedCost,
				this.chLandedCost,
				this.chDescription,
				this.chReceivedQty,
				this.chStatus,
				this.chWONumber,
				this.chSONumber,
				this.chSequence,
				this.chComment,
				this.chExpectedReceiveDate,
				this.chActualReceiveDate,
				this.chPromisedDate,
				this.chVolume,
				this.chWeight});
			this.dgvParts.ContextMenuStrip = this.cmsParts;
			dataGridViewCellStyle2.Alignment = DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle2.BackColor = SystemColors.Window;
			dataGridViewCellStyle2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle2.ForeColor = SystemColors.ControlText;
			dataGridViewCellStyle2.SelectionBackColor = SystemColors.Highlight;
			dataGridViewCellStyle2.SelectionForeColor = SystemColors.HighlightText;
			dataGridViewCellStyle2.WrapMode = DataGridViewTriState.False;
			this.dgvParts.DefaultCellStyle = dataGridViewCellStyle2;
			this.dgvParts.EditMode = DataGridViewEditMode.EditProgrammatically;
			this.dgvParts.Location = new Point(4, 40);
			this.dgvParts.MultiSelect = false;
			this.dgvParts.Name = "dgvParts";
			dataGridViewCellStyle3.Alignment = DataGridViewContentAlignment.MiddleLeft;
			dataGridViewCellStyle3.BackColor = SystemColors.Control;
			dataGridViewCellStyle3.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			dataGridViewCellStyle3.ForeColor = SystemColors.WindowText;
			dataGridViewCellStyle3.SelectionBackColor = SystemColors.Highlight;
			dataGridViewCellStyle3.SelectionForeColor = SystemColors.HighlightText;
			dataGridViewCellStyle3.WrapMode = DataGridViewTriState.True;
			this.dgvParts.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
			this.dgvParts.RowHeadersVisible = false;
			this.dgvParts.SelectionMode = DataGridViewSelectionMode.FullRowSelect;
			this.dgvParts.Size = new Size(907, 164);
			this.dgvParts.TabIndex = 1;
			this.dgvParts.CellBeginEdit += new DataGridViewCellCancelEventHandler(this.dgvParts_CellBeginEdit);
			this.dgvParts.CellDoubleClick += new DataGridViewCellEventHandler(this.dgvParts_CellDoubleClick);
			this.dgvParts.CellMouseDown += new DataGridViewCellMouseEventHandler(this.dgvParts_CellMouseDown);
			this.dgvParts.CellEndEdit += new DataGridViewCellEventHandler(this.dgvParts_CellEndEdit);
			this.dgvParts.CellClick += new DataGridViewCellEventHandler(this.dgvParts_CellClick);
			this.dgvParts.SelectionChanged += new EventHandler(this.dgvParts_SelectionChanged);
			//
			// chPurchasedPartOrder
			//
			this.chPurchasedPartOrder.HeaderText = "Purchased Part Order";
			this.chPurchasedPartOrder.Name = "chPurchasedPartOrder";
			this.chPurchasedPartOrder.ReadOnly = true;
			this.chPurchasedPartOrder.Visible = false;
			this.chPurchasedPartOrder.Width = 5;
			//
			// chLineNumber
			//
			this.chLineNumber.HeaderText = "Line";
			this.chLineNumber.Name = "chLineNumber";
			this.chLineNumber.Width = 40;
			//
			// chPartNumber
			//
			this.chPartNumber.HeaderText = "Part Number";
			this.chPartNumber.Name = "chPartNumber";
			this.chPartNumber.ReadOnly = true;
			this.chPartNumber.Width = 76;
			//
			// chAccountCode
			//
			this.chAccountCode.HeaderText = "Account Code";
			this.chAccountCode.Name = "chAccountCode";
			this.chAccountCode.ReadOnly = true;
			this.chAccountCode.Width = 84;
			//
			// chQuantity
			//
			this.chQuantity.HeaderText = "Quantity";
			this.chQuantity.Name = "chQuantity";
			this.chQuantity.ReadOnly = true;
			this.chQuantity.Width = 56;
			//
			// chCost
			//
			this.chCost.HeaderText = "Cost";
			this.chCost.Name = "chCost";
			this.chCost.ReadOnly = true;
			this.chCost.Width = 40;
			//
			// chExtendedCost
			//
			this.chExtendedCost.HeaderText = "Ext. Cost";
			this.chExtendedCost.Name = "chExtendedCost";
			this.chExtendedCost.ReadOnly = true;
			this.chExtendedCost.ToolTipText = "Extended Cost";
			this.chExtendedCost.Width = 60;
			//
			// chLandedCost
			//
			this.chLandedCost.HeaderText = "Landed Cost";
			this.chLandedCost.Name = "chLandedCost";
			//
			// chDescription
			//
			this.chDescription.HeaderText = "Description";
			this.chDescription.Name = "chDescription";
			this.chDescription.ReadOnly = true;
			this.chDescription.Width = 200;
			//
			// chReceivedQty
			//
			this.chReceivedQty.HeaderText = "Received Qty";
			this.chReceivedQty.Name = "chReceivedQty";
			this.chReceivedQty.ReadOnly = true;
			this.chReceivedQty.Width = 80;
			//
			// chStatus
			//
			this.chStatus.HeaderText = "Status";
			this.chStatus.Name = "chStatus";
			this.chStatus.ReadOnly = true;
			this.chStatus.Width = 80;
			//
			// chWONumber
			//
			this.chWONumber.HeaderText = "WO #";
			this.chWONumber.Name = "chWONumber";
			this.chWONumber.ReadOnly = true;
			//
			// chSONumber
			//
			this.chSONumber.HeaderText = "Sales Order #";
			this.chSONumber.Name = "chSONumber";
			this.chSONumber.ReadOnly = true;
			//
			// chSequence
			//
			this.chSequence.HeaderText = "Sequence";
			this.chSequence.Name = "chSequence";
			this.chSequence.ReadOnly = true;
			//
			// chComment
			//
			this.chComment.HeaderText = "Comment";
			this.chComment.Name = "chComment";
			this.chComment.ReadOnly = true;
			//
			// chExpectedReceiveDate
			//
			this.chExpectedReceiveDate.HeaderText = "Expected Receive Date";
			this.chExpectedReceiveDate.Name = "chExpectedReceiveDate";
			this.chExpectedReceiveDate.ReadOnly = true;
			//
			// chActualReceiveDate
			//
			this.chActualReceiveDate.HeaderText = "Actual Receive Date";
			this.chActualReceiveDate.Name = "chActualReceiveDate";
			this.chActualReceiveDate.ReadOnly = true;
			//
			// chPromisedDate
			//
			this.chPromisedDate.HeaderText = "Promised Date";
			this.chPromisedDate.Name = "chPromisedDate";
			this.chPromisedDate.ReadOnly = true;
			//
			// cmsParts
			//
			this.cmsParts.Items.AddRange(new ToolStripItem[] {
				this.mnuAdd,
				this.mnuEdit,
				this.mnuDelete,
				this.mnuCancel});
			this.cmsParts.Name = "cmsParts";
			this.cmsParts.Size = new Size(111, 92);
			//
			// mnuAdd
			//
			this.mnuAdd.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
			this.mnuAdd.Name = "mnuAdd";
			this.mnuAdd.Size = new Size(110, 22);
			this.mnuAdd.Text = "Add...";
			this.mnuAdd.Click += new EventHandler(this.tlbAdd_Click);
			//
			// mnuEdit
			//
			this.mnuEdit.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPEdit;
			this.mnuEdit.Name = "mnuEdit";
			this.mnuEdit.Size = new Size(110, 22);
			this.mnuEdit.Text = "Edit...";
			this.mnuEdit.Click += new EventHandler(this.tlbUpdate_Click);
			//
			// mnuDelete
			//
			this.mnuDelete.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.mnuDelete.Name = "mnuDelete";
			this.mnuDelete.Size = new Size(110, 22);
			this.mnuDelete.Text = "Delete";
			this.mnuDelete.Click += new EventHandler(this.tlbRemove_Click);
			//
			// mnuCancel
			//
			this.mnuCancel.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
			this.mnuCancel.Name = "mnuCancel";
			this.mnuCancel.Size = new Size(110, 22);
			this.mnuCancel.Text = "Cancel";
			this.mnuCancel.Click += new EventHandler(this.mnuCancel_Click);
			//
			// groupBox1
			//
			this.groupBox1.Controls.Add(this.lvwBranches);
			this.groupBox1.Dock = DockStyle.Top;
			this.groupBox1.Location = new Point(0, 182);
			this.groupBox1.Name = "groupBox1";
			this.groupBox1.RightToLeft = RightToLeft.No;
			this.groupBox1.Size = new Size(913, 150);
			this.groupBox1.TabIndex = 20;
			this.groupBox1.TabStop = false;
			this.groupBox1.Text = "Ship To";
			//
			// lvwBranches
			//
			this.lvwBranches.Columns.AddRange(new ColumnHeader[] {
				this.BranchNameColumn,
				this.BranchAddr1Column,
				this.BranchAddr2Column,
				this.BranchCityColumn,
				this.BranchStateColumn,
				this.BranchZipColumn});
			this.lvwBranches.Dock = DockStyle.Fill;
			this.lvwBranches.FullRowSelect = true;
			this.lvwBranches.HideSelection = false;
			this.lvwBranches.Location = new Point(3, 16);
			this.lvwBranches.MultiSelect = false;
			this.lvwBranches.Name = "lvwBranches";
			this.lvwBranches.Size = new Size(907, 131);
			this.lvwBranches.TabIndex = 0;
			this.lvwBranches.UseCompatibleStateImageBehavior = false;
			this.lvwBranches.View = View.Details;
			this.lvwBranches.SelectedIndexChanged += new EventHandler(this.lvwBranches_SelectedIndexChanged);
			//
			// BranchNameColumn
			//
			this.BranchNameColumn.Text = "Branch";
			this.BranchNameColumn.Width = 160;
			//
			// BranchAddr1Column
			//
			this.BranchAddr1Column.Text = "Address 1";
			this.BranchAddr1Column.Width = 220;
			//
			// BranchAddr2Column
			//
			this.BranchAddr2Column.Text = "Address 2";
			this.BranchAddr2Column.Width = 220;
			//
			// BranchCityColumn
			//
			this.BranchCityColumn.Text = "City";
			this.BranchCityColumn.Width = 120;
			//
			// BranchStateColumn
			//
			this.BranchStateColumn.Text = "State";
			//
			// BranchZipColumn
			//
			this.BranchZipColumn.Text = "Zip";
			this.BranchZipColumn.Width = 100;
			//
			// SaveDialog
			//
			this.SaveDialog.FileName = "doc1";
			//
			// landedCostControl1
			//
			this.landedCostControl1.Dock = DockStyle.Top;
			this.landedCostControl1.Location = new Point(0, 0);
			this.landedCostControl1.Name = "landedCostControl1";
			this.landedCostControl1.RightToLeft = RightToLeft.No;
			this.landedCostControl1.Size = new Size(913, 182);
			this.landedCostControl1.TabIndex = 34;
			this.landedCostControl1.LandedCostEdited += new LandedCostControl.LandedCostEditedHandler(this.LandedCostEdited);
			//
			// chVolume
			//
			this.chVolume.HeaderText = "Volume";
			this.chVolume.Name = "chVolume";
			this.chVolume.ReadOnly = true;
			//
			// chkSent
			//
			this.chkSent.AutoSize = true;
			this.chkSent.Location = new Point(4, 8);
			this.chkSent.Name = "chkSent";
			this.chkSent.Size = new Size(48, 17);
			this.chkSent.TabIndex = 8;
			this.chkSent.Text = "Sent";
			this.toolTip1.SetToolTip(this.chkSent, "If the purchase order has been sent to the vendor");
			this.chkSent.UseVisualStyleBackColor = true;
			this.chkSent.CheckedChanged += new EventHandler(this.chkSent_CheckedChanged);
			//
			// chWeight
			//
			this.chWeight.HeaderText = "Weight";
			this.chWeight.Name = "chWeight";
			this.chWeight.ReadOnly = true;
			//
			// PurchaseOrderControl
			//
			this.Controls.Add(this.panel2);
			this.Controls.Add(this.panel1);
			this.Name = "PurchaseOrderControl";
			this.Size = new Size(913, 751);
			this.Load += new EventHandler(this.PurchaseOrderControl_Load);
			this.panel1.ResumeLayout(false);
			this.panel1.PerformLayout();
			this.panel2.ResumeLayout(false);
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel1.PerformLayout();
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.groupBox2.PerformLayout();
			this.toolBarPart.ResumeLayout(false);
			this.toolBarPart.PerformLayout();
			((ISupportInitialize)(this.dgvParts)).EndInit();
			this.cmsParts.ResumeLayout(false);
			this.groupBox1.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		#endregion
	}
}
