namespace ZALDETIA.SchedulerNET.Invoicing
{
	partial class InvoiceSearchControl
	{
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Button btnSearch;
		private System.Windows.Forms.TextBox tbSONumber;
		private System.Windows.Forms.TextBox tbPONumber;
		private System.Windows.Forms.TextBox tbClientID;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.TextBox tbClientName;
		private System.Windows.Forms.RadioButton rbHaveInvoiceYes;
		private System.Windows.Forms.RadioButton rbHaveInvoiceAll;
		private System.Windows.Forms.RadioButton rbHaveInvoiceNo;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Label lblPrintedInvoice;
		private System.Windows.Forms.RadioButton rbPrintedInvoiceNo;
		private System.Windows.Forms.RadioButton rbPrintedInvoiceYes;
		private System.Windows.Forms.RadioButton rbPrintedInvoiceAll;
		private System.Windows.Forms.DateTimePicker dtpStartRange;
		private System.Windows.Forms.CheckBox chkShipDateSearch;
		private System.Windows.Forms.DateTimePicker dtpEndRange;
		private System.Windows.Forms.Label label9;
		private System.Windows.Forms.Panel panel_lower;
		private System.Windows.Forms.Panel panel_upper;
		private System.Windows.Forms.ComboBox cbSearchChoices;
		private System.Windows.Forms.CheckBox chkAdvancedSearch;
		private System.Windows.Forms.Panel panel_base;
		private System.Windows.Forms.Label label11;
		private System.Windows.Forms.TextBox tbBillName;
		private System.Windows.Forms.Label lbShipmentNumber;
		private System.Windows.Forms.TextBox txtShipmentNumber;
		private int m_panelLowerHeight;
		private System.Windows.Forms.Panel pnlPrintedInvoice;
		private System.Windows.Forms.Panel pnlHaveInvoice;
		private System.Windows.Forms.Panel pnlBillable;
		private System.Windows.Forms.Label lblBillable;
		private System.Windows.Forms.ComboBox cbxBillable;
		private System.Windows.Forms.Label label6;
		private System.Windows.Forms.Button btnClear;
		private System.ComponentModel.Container components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.btnSearch = new System.Windows.Forms.Button();
			this.tbSONumber = new System.Windows.Forms.TextBox();
			this.tbPONumber = new System.Windows.Forms.TextBox();
			this.tbClientID = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.tbClientName = new System.Windows.Forms.TextBox();
			this.rbHaveInvoiceYes = new System.Windows.Forms.RadioButton();
			this.rbHaveInvoiceAll = new System.Windows.Forms.RadioButton();
			this.rbHaveInvoiceNo = new System.Windows.Forms.RadioButton();
			this.label5 = new System.Windows.Forms.Label();
			this.rbPrintedInvoiceYes = new System.Windows.Forms.RadioButton();
			this.rbPrintedInvoiceNo = new System.Windows.Forms.RadioButton();
			this.lblPrintedInvoice = new System.Windows.Forms.Label();
			this.rbPrintedInvoiceAll = new System.Windows.Forms.RadioButton();
			this.dtpStartRange = new System.Windows.Forms.DateTimePicker();
			this.chkShipDateSearch = new System.Windows.Forms.CheckBox();
			this.dtpEndRange = new System.Windows.Forms.DateTimePicker();
			this.panel_lower = new System.Windows.Forms.Panel();
			this.btnClear = new System.Windows.Forms.Button();
			this.label6 = new System.Windows.Forms.Label();
			this.pnlBillable = new System.Windows.Forms.Panel();
			this.cbxBillable = new System.Windows.Forms.ComboBox();
			this.lblBillable = new System.Windows.Forms.Label();
			this.pnlPrintedInvoice = new System.Windows.Forms.Panel();
			this.pnlHaveInvoice = new System.Windows.Forms.Panel();
			this.lbShipmentNumber = new System.Windows.Forms.Label();
			this.label11 = new System.Windows.Forms.Label();
			this.txtShipmentNumber = new System.Windows.Forms.TextBox();
			this.tbBillName = new System.Windows.Forms.TextBox();
			this.panel_upper = new System.Windows.Forms.Panel();
			this.chkAdvancedSearch = new System.Windows.Forms.CheckBox();
			this.cbSearchChoices = new System.Windows.Forms.ComboBox();
			this.label9 = new System.Windows.Forms.Label();
			this.panel_base = new System.Windows.Forms.Panel();
			this.panel_lower.SuspendLayout();
			this.pnlBillable.SuspendLayout();
			this.pnlPrintedInvoice.SuspendLayout();
			this.pnlHaveInvoice.SuspendLayout();
			this.panel_upper.SuspendLayout();
			this.panel_base.SuspendLayout();
			this.SuspendLayout();
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(8, 15);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(101, 13);
			this.label1.TabIndex = 0;
			this.label1.Text = "Sales order number:";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.Location = new System.Drawing.Point(8, 40);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(120, 13);
			this.label2.TabIndex = 2;
			this.label2.Text = "Purchase order number:";
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.Location = new System.Drawing.Point(8, 63);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(50, 13);
			this.label3.TabIndex = 4;
			this.label3.Text = "Client ID:";
			// 
			// btnSearch
			// 
			this.btnSearch.Location = new System.Drawing.Point(155, 33);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(77, 22);
			this.btnSearch.TabIndex = 2;
			this.btnSearch.Text = "Search";
			this.btnSearch.UseVisualStyleBackColor = false;
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// tbSONumber
			// 
			this.tbSONumber.Location = new System.Drawing.Point(155, 11);
			this.tbSONumber.Name = "tbSONumber";
			this.tbSONumber.Size = new System.Drawing.Size(157, 20);
			this.tbSONumber.TabIndex = 1;
			this.tbSONumber.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// tbPONumber
			// 
			this.tbPONumber.Location = new System.Drawing.Point(155, 37);
			this.tbPONumber.Name = "tbPONumber";
			this.tbPONumber.Size = new System.Drawing.Size(157, 20);
			this.tbPONumber.TabIndex = 3;
			this.tbPONumber.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// tbClientID
			// 
			this.tbClientID.Location = new System.Drawing.Point(155, 62);
			this.tbClientID.Name = "tbClientID";
			this.tbClientID.Size = new System.Drawing.Size(157, 20);
			this.tbClientID.TabIndex = 5;
			this.tbClientID.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// label4
			// 
			this.label4.AutoSize = true;
			this.label4.Location = new System.Drawing.Point(8, 88);
			this.label4.Name = "label4";
			this.label4.Size = new System.Drawing.Size(65, 13);
			this.label4.TabIndex = 6;
			this.label4.Text = "Client name:";
			// 
			// tbClientName
			// 
			this.tbClientName.Location = new System.Drawing.Point(155, 87);
			this.tbClientName.Name = "tbClientName";
			this.tbClientName.Size = new System.Drawing.Size(157, 20);
			this.tbClientName.TabIndex = 7;
			this.tbClientName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// rbHaveInvoiceYes
			// 
			this.rbHaveInvoiceYes.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceYes.Location = new System.Drawing.Point(181, 0);
			this.rbHaveInvoiceYes.Name = "rbHaveInvoiceYes";
			this.rbHaveInvoiceYes.Size = new System.Drawing.Size(45, 24);
			this.rbHaveInvoiceYes.TabIndex = 1;
			this.rbHaveInvoiceYes.Text = "Yes";
			this.rbHaveInvoiceYes.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceYes.CheckedChanged += new System.EventHandler(this.rbHaveInvoiceYes_CheckedChanged);
			// 
			// rbHaveInvoiceAll
			// 
			this.rbHaveInvoiceAll.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceAll.Checked = true;
			this.rbHaveInvoiceAll.Location = new System.Drawing.Point(273, 0);
			this.rbHaveInvoiceAll.Name = "rbHaveInvoiceAll";
			this.rbHaveInvoiceAll.Size = new System.Drawing.Size(36, 24);
			this.rbHaveInvoiceAll.TabIndex = 3;
			this.rbHaveInvoiceAll.TabStop = true;
			this.rbHaveInvoiceAll.Text = "All";
			this.rbHaveInvoiceAll.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceAll.CheckedChanged += new System.EventHandler(this.rbHaveInvoiceAll_CheckedChanged);
			// 
			// rbHaveInvoiceNo
			// 
			this.rbHaveInvoiceNo.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceNo.Location = new System.Drawing.Point(225, 0);
			this.rbHaveInvoiceNo.Name = "rbHaveInvoiceNo";
			this.rbHaveInvoiceNo.Size = new System.Drawing.Size(42, 24);
			this.rbHaveInvoiceNo.TabIndex = 2;
			this.rbHaveInvoiceNo.Text = "No";
			this.rbHaveInvoiceNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbHaveInvoiceNo.CheckedChanged += new System.EventHandler(this.rbHaveInvoiceNo_CheckedChanged);
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(5, 6);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(76, 13);
			this.label5.TabIndex = 0;
			this.label5.Text = "Have invoice?";
			// 
			// rbPrintedInvoiceYes
			// 
			this.rbPrintedInvoiceYes.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceYes.Location = new System.Drawing.Point(181, 3);
			this.rbPrintedInvoiceYes.Name = "rbPrintedInvoiceYes";
			this.rbPrintedInvoiceYes.Size = new System.Drawing.Size(45, 17);
			this.rbPrintedInvoiceYes.TabIndex = 1;
			this.rbPrintedInvoiceYes.Text = "Yes";
			this.rbPrintedInvoiceYes.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceYes.CheckedChanged += new System.EventHandler(this.rbPrintedInvoiceYes_CheckedChanged);
			// 
			// rbPrintedInvoiceNo
			// 
			this.rbPrintedInvoiceNo.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceNo.Location = new System.Drawing.Point(225, 3);
			this.rbPrintedInvoiceNo.Name = "rbPrintedInvoiceNo";
			this.rbPrintedInvoiceNo.Size = new System.Drawing.Size(42, 17);
			this.rbPrintedInvoiceNo.TabIndex = 2;
			this.rbPrintedInvoiceNo.Text = "No";
			this.rbPrintedInvoiceNo.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceNo.CheckedChanged += new System.EventHandler(this.rbPrintedInvoiceNo_CheckedChanged);
			// 
			// lblPrintedInvoice
			// 
			this.lblPrintedInvoice.AutoSize = true;
			this.lblPrintedInvoice.Location = new System.Drawing.Point(5, 5);
			this.lblPrintedInvoice.Name = "lblPrintedInvoice";
			this.lblPrintedInvoice.Size = new System.Drawing.Size(83, 13);
			this.lblPrintedInvoice.TabIndex = 0;
			this.lblPrintedInvoice.Text = "Printed invoice?";
			// 
			// rbPrintedInvoiceAll
			// 
			this.rbPrintedInvoiceAll.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceAll.Checked = true;
			this.rbPrintedInvoiceAll.Location = new System.Drawing.Point(273, 3);
			this.rbPrintedInvoiceAll.Name = "rbPrintedInvoiceAll";
			this.rbPrintedInvoiceAll.Size = new System.Drawing.Size(36, 17);
			this.rbPrintedInvoiceAll.TabIndex = 3;
			this.rbPrintedInvoiceAll.TabStop = true;
			this.rbPrintedInvoiceAll.Text = "All";
			this.rbPrintedInvoiceAll.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.rbPrintedInvoiceAll.CheckedChanged += new System.EventHandler(this.rbPrintedInvoiceAll_CheckedChanged);
			// 
			// dtpStartRange
			// 
			this.dtpStartRange.Enabled = false;
			this.dtpStartRange.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpStartRange.Location = new System.Drawing.Point(11, 191);
			this.dtpStartRange.Name = "dtpStartRange";
			this.dtpStartRange.Size = new System.Drawing.Size(130, 20);
			this.dtpStartRange.TabIndex = 13;
			// 
			// chkShipDateSearch
			// 
			this.chkShipDateSearch.CheckAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.chkShipDateSearch.Location = new System.Drawing.Point(7, 164);
			this.chkShipDateSearch.Name = "chkShipDateSearch";
			this.chkShipDateSearch.Size = new System.Drawing.Size(305, 24);
			this.chkShipDateSearch.TabIndex = 12;
			this.chkShipDateSearch.Text = "Ship date range:";
			this.chkShipDateSearch.CheckedChanged += new System.EventHandler(this.chkShipDateSearch_CheckedChanged);
			// 
			// dtpEndRange
			// 
			this.dtpEndRange.Enabled = false;
			this.dtpEndRange.Format = System.Windows.Forms.DateTimePickerFormat.Short;
			this.dtpEndRange.Location = new System.Drawing.Point(182, 191);
			this.dtpEndRange.Name = "dtpEndRange";
			this.dtpEndRange.Size = new System.Drawing.Size(130, 20);
			this.dtpEndRange.TabIndex = 15;
			// 
			// panel_lower
			// 
			this.panel_lower.Controls.Add(this.btnClear);
			this.panel_lower.Controls.Add(this.label6);
			this.panel_lower.Controls.Add(this.pnlBillable);
			this.panel_lower.Controls.Add(this.pnlPrintedInvoice);
			this.panel_lower.Controls.Add(this.pnlHaveInvoice);
			this.panel_lower.Controls.Add(this.lbShipmentNumber);
			this.panel_lower.Controls.Add(this.label11);
			this.panel_lower.Controls.Add(this.txtShipmentNumber);
			this.panel_lower.Controls.Add(this.tbBillName);
			this.panel_lower.Controls.Add(this.dtpStartRange);
			this.panel_lower.Controls.Add(this.label1);
			this.panel_lower.Controls.Add(this.label4);
			this.panel_lower.Controls.Add(this.tbClientID);
			this.panel_lower.Controls.Add(this.label3);
			this.panel_lower.Controls.Add(this.chkShipDateSearch);
			this.panel_lower.Controls.Add(this.tbSONumber);
			this.panel_lower.Controls.Add(this.tbClientName);
			this.panel_lower.Controls.Add(this.tbPONumber);
			this.panel_lower.Controls.Add(this.dtpEndRange);
			this.panel_lower.Controls.Add(this.label2);
			this.panel_lower.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_lower.Location = new System.Drawing.Point(0, 73);
			this.panel_lower.Name = "panel_lower";
			this.panel_lower.Size = new System.Drawing.Size(312, 337);
			this.panel_lower.TabIndex = 1;
			this.panel_lower.Visible = false;
			// 
			// btnClear
			// 
			this.btnClear.Location = new System.Drawing.Point(235, 309);
			this.btnClear.Name = "btnClear";
			this.btnClear.Size = new System.Drawing.Size(77, 22);
			this.btnClear.TabIndex = 19;
			this.btnClear.Text = "&Clear";
			this.btnClear.UseVisualStyleBackColor = false;
			this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
			// 
			// label6
			// 
			this.label6.AutoSize = true;
			this.label6.Location = new System.Drawing.Point(152, 197);
			this.label6.Name = "label6";
			this.label6.Size = new System.Drawing.Size(16, 13);
			this.label6.TabIndex = 14;
			this.label6.Text = "to";
			// 
			// pnlBillable
			// 
			this.pnlBillable.Controls.Add(this.cbxBillable);
			this.pnlBillable.Controls.Add(this.lblBillable);
			this.pnlBillable.Location = new System.Drawing.Point(3, 271);
			this.pnlBillable.Name = "pnlBillable";
			this.pnlBillable.Size = new System.Drawing.Size(309, 32);
			this.pnlBillable.TabIndex = 18;
			this.pnlBillable.Visible = false;
			// 
			// cbxBillable
			// 
			this.cbxBillable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbxBillable.FormattingEnabled = true;
			this.cbxBillable.Location = new System.Drawing.Point(152, 5);
			this.cbxBillable.Name = "cbxBillable";
			this.cbxBillable.Size = new System.Drawing.Size(157, 21);
			this.cbxBillable.TabIndex = 1;
			// 
			// lblBillable
			// 
			this.lblBillable.Location = new System.Drawing.Point(5, 8);
			this.lblBillable.Name = "lblBillable";
			this.lblBillable.Size = new System.Drawing.Size(96, 17);
			this.lblBillable.TabIndex = 0;
			this.lblBillable.Text = "Billable?";
			// 
			// pnlPrintedInvoice
			// 
			this.pnlPrintedInvoice.Controls.Add(this.rbPrintedInvoiceAll);
			this.pnlPrintedInvoice.Controls.Add(this.lblPrintedInvoice);
			this.pnlPrintedInvoice.Controls.Add(this.rbPrintedInvoiceYes);
			this.pnlPrintedInvoice.Controls.Add(this.rbPrintedInvoiceNo);
			this.pnlPrintedInvoice.Location = new System.Drawing.Point(3, 245);
			this.pnlPrintedInvoice.Name = "pnlPrintedInvoice";
			this.pnlPrintedInvoice.Size = new System.Drawing.Size(309, 25);
			this.pnlPrintedInvoice.TabIndex = 17;
			// 
			// pnlHaveInvoice
			// 
			this.pnlHaveInvoice.Controls.Add(this.rbHaveInvoiceAll);
			this.pnlHaveInvoice.Controls.Add(this.rbHaveInvoiceYes);
			this.pnlHaveInvoice.Controls.Add(this.rbHaveInvoiceNo);
			this.pnlHaveInvoice.Controls.Add(this.label5);
			this.pnlHaveInvoice.Location = new System.Drawing.Point(3, 217);
			this.pnlHaveInvoice.Name = "pnlHaveInvoice";
			this.pnlHaveInvoice.Size = new System.Drawing.Size(309, 22);
			this.pnlHaveInvoice.TabIndex = 16;
			// 
			// lbShipmentNumber
			// 
			this.lbShipmentNumber.AutoSize = true;
			this.lbShipmentNumber.Location = new System.Drawing.Point(8, 140);
			this.lbShipmentNumber.Name = "lbShipmentNumber";
			this.lbShipmentNumber.Size = new System.Drawing.Size(92, 13);
			this.lbShipmentNumber.TabIndex = 10;
			this.lbShipmentNumber.Text = "Shipment number:";
			// 
			// label11
			// 
			this.label11.AutoSize = true;
			this.label11.Location = new System.Drawing.Point(8, 115);
			this.label11.Name = "label11";
			this.label11.Size = new System.Drawing.Size(52, 13);
			this.label11.TabIndex = 8;
			this.label11.Text = "Bill name:";
			// 
			// txtShipmentNumber
			// 
			this.txtShipmentNumber.Location = new System.Drawing.Point(155, 137);
			this.txtShipmentNumber.Name = "txtShipmentNumber";
			this.txtShipmentNumber.Size = new System.Drawing.Size(157, 20);
			this.txtShipmentNumber.TabIndex = 11;
			this.txtShipmentNumber.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// tbBillName
			// 
			this.tbBillName.Location = new System.Drawing.Point(155, 112);
			this.tbBillName.Name = "tbBillName";
			this.tbBillName.Size = new System.Drawing.Size(157, 20);
			this.tbBillName.TabIndex = 9;
			this.tbBillName.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.textBox_KeyPress);
			// 
			// panel_upper
			// 
			this.panel_upper.Controls.Add(this.chkAdvancedSearch);
			this.panel_upper.Controls.Add(this.cbSearchChoices);
			this.panel_upper.Controls.Add(this.label9);
			this.panel_upper.Controls.Add(this.btnSearch);
			this.panel_upper.Dock = System.Windows.Forms.DockStyle.Top;
			this.panel_upper.Location = new System.Drawing.Point(0, 0);
			this.panel_upper.MinimumSize = new System.Drawing.Size(73, 0);
			this.panel_upper.Name = "panel_upper";
			this.panel_upper.Size = new System.Drawing.Size(312, 73);
			this.panel_upper.TabIndex = 0;
			// 
			// chkAdvancedSearch
			// 
			this.chkAdvancedSearch.Appearance = System.Windows.Forms.Appearance.Button;
			this.chkAdvancedSearch.Location = new System.Drawing.Point(235, 33);
			this.chkAdvancedSearch.Name = "chkAdvancedSearch";
			this.chkAdvancedSearch.Size = new System.Drawing.Size(77, 22);
			this.chkAdvancedSearch.TabIndex = 3;
			this.chkAdvancedSearch.Text = "Advanced";
			this.chkAdvancedSearch.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			this.chkAdvancedSearch.CheckedChanged += new System.EventHandler(this.chkAdvancedSearch_CheckedChanged);
			// 
			// cbSearchChoices
			// 
			this.cbSearchChoices.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cbSearchChoices.Location = new System.Drawing.Point(11, 33);
			this.cbSearchChoices.Name = "cbSearchChoices";
			this.cbSearchChoices.Size = new System.Drawing.Size(130, 21);
			this.cbSearchChoices.TabIndex = 1;
			this.cbSearchChoices.SelectedIndexChanged += new System.EventHandler(this.cbSearchChoices_SelectedIndexChanged);
			// 
			// label9
			// 
			this.label9.AutoSize = true;
			this.label9.Location = new System.Drawing.Point(78, 7);
			this.label9.Name = "label9";
			this.label9.Size = new System.Drawing.Size(122, 13);
			this.label9.TabIndex = 0;
			this.label9.Text = "Search for Sales Orders:";
			this.label9.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// 
			// panel_base
			// 
			this.panel_base.AutoScroll = true;
			this.panel_base.Controls.Add(this.panel_lower);
			this.panel_base.Controls.Add(this.panel_upper);
			this.panel_base.Dock = System.Windows.Forms.DockStyle.Fill;
			this.panel_base.Location = new System.Drawing.Point(0, 0);
			this.panel_base.Name = "panel_base";
			this.panel_base.Size = new System.Drawing.Size(312, 410);
			this.panel_base.TabIndex = 22;
			// 
			// InvoiceSearchControl
			// 
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit;
			this.AutoSize = true;
			this.BackColor = System.Drawing.SystemColors.ControlLightLight;
			this.Controls.Add(this.panel_base);
			this.Name = "InvoiceSearchControl";
			this.Size = new System.Drawing.Size(312, 410);
			this.Load += new System.EventHandler(this.InvoiceSearchControl_Load);
			this.panel_lower.ResumeLayout(false);
			this.panel_lower.PerformLayout();
			this.pnlBillable.ResumeLayout(false);
			this.pnlPrintedInvoice.ResumeLayout(false);
			this.pnlPrintedInvoice.PerformLayout();
			this.pnlHaveInvoice.ResumeLayout(false);
			this.pnlHaveInvoice.PerformLayout();
			this.panel_upper.ResumeLayout(false);
			this.panel_upper.PerformLayout();
			this.panel_base.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
