namespace ResourceScheduling
{
    partial class AppointmentForm
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AppointmentForm));
            TenTec.Windows.iGridLib.iGColPattern iGColPattern1 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern2 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern3 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern4 = new TenTec.Windows.iGridLib.iGColPattern();
            TenTec.Windows.iGridLib.iGColPattern iGColPattern5 = new TenTec.Windows.iGridLib.iGColPattern();
            this.iGCellStyleCheckbox = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.iGrid1DefaultColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
            this.iGCellStyleText = new TenTec.Windows.iGridLib.iGCellStyleDesign();
            this.lblSubject = new System.Windows.Forms.Label();
            this.txtSubject = new System.Windows.Forms.TextBox();
            this.lblDetails = new System.Windows.Forms.Label();
            this.txtDetails = new System.Windows.Forms.TextBox();
            this.lblStartTime = new System.Windows.Forms.Label();
            this.dtpStartDate = new System.Windows.Forms.DateTimePicker();
            this.dtpStartTime = new System.Windows.Forms.DateTimePicker();
            this.dtpEndTime = new System.Windows.Forms.DateTimePicker();
            this.dtpEndDate = new System.Windows.Forms.DateTimePicker();
            this.lblEndTime = new System.Windows.Forms.Label();
            this.btnAccept = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.tabAppointment = new System.Windows.Forms.TabControl();
            this.tpAppointmentInfo = new System.Windows.Forms.TabPage();
            this.cboStatus = new System.Windows.Forms.ComboBox();
            this.lblStatus = new System.Windows.Forms.Label();
            this.tpUsers = new System.Windows.Forms.TabPage();
            this.dgvContacts = new System.Windows.Forms.DataGridView();
            this.chContactCheck = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chContactName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpQuoteInfo = new System.Windows.Forms.TabPage();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.dgvLineItems = new System.Windows.Forms.DataGridView();
            this.pnlMiddle = new System.Windows.Forms.Panel();
            this.tsLineItems = new System.Windows.Forms.ToolStrip();
            this.tsbtnInstallationCharges = new System.Windows.Forms.ToolStripButton();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblShipNameValue = new System.Windows.Forms.Label();
            this.lblClientValue = new System.Windows.Forms.Label();
            this.lblQuantityValue = new System.Windows.Forms.Label();
            this.lblQuoteStatusValue = new System.Windows.Forms.Label();
            this.lblQuoteNumValue = new System.Windows.Forms.Label();
            this.lblAddress = new System.Windows.Forms.Label();
            this.lblClient = new System.Windows.Forms.Label();
            this.lblQuantity = new System.Windows.Forms.Label();
            this.lblQuoteStatus = new System.Windows.Forms.Label();
            this.lblQuoteNum = new System.Windows.Forms.Label();
            this.tpCancellationInfo = new System.Windows.Forms.TabPage();
            this.lblDateValue = new System.Windows.Forms.Label();
            this.lblDate = new System.Windows.Forms.Label();
            this.lblUserValue = new System.Windows.Forms.Label();
            this.lblUser = new System.Windows.Forms.Label();
            this.lblReasonValue = new System.Windows.Forms.Label();
            this.txtNotes = new System.Windows.Forms.TextBox();
            this.lblNotes = new System.Windows.Forms.Label();
            this.lblReason = new System.Windows.Forms.Label();
            this.tpHeldItems = new System.Windows.Forms.TabPage();
            this.igridHeldItems = new TenTec.Windows.iGridLib.iGrid();
            this.iGrid1DefaultCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.iGrid1RowTextColCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
            this.btnAttachments = new System.Windows.Forms.Button();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn5 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn7 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn8 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tabAppointment.SuspendLayout();
            this.tpAppointmentInfo.SuspendLayout();
            this.tpUsers.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvContacts)).BeginInit();
            this.tpQuoteInfo.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLineItems)).BeginInit();
            this.pnlMiddle.SuspendLayout();
            this.tsLineItems.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.tpCancellationInfo.SuspendLayout();
            this.tpHeldItems.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.igridHeldItems)).BeginInit();
            this.SuspendLayout();
            // 
            // iGCellStyleCheckbox
            // 
            this.iGCellStyleCheckbox.ReadOnly = TenTec.Windows.iGridLib.iGBool.False;
            this.iGCellStyleCheckbox.Selectable = TenTec.Windows.iGridLib.iGBool.True;
            this.iGCellStyleCheckbox.SingleClickEdit = TenTec.Windows.iGridLib.iGBool.True;
            this.iGCellStyleCheckbox.Type = TenTec.Windows.iGridLib.iGCellType.Check;
            // 
            // iGCellStyleText
            // 
            this.iGCellStyleText.ReadOnly = TenTec.Windows.iGridLib.iGBool.True;
            this.iGCellStyleText.Selectable = TenTec.Windows.iGridLib.iGBool.False;
            this.iGCellStyleText.Type = TenTec.Windows.iGridLib.iGCellType.Text;
            // 
            // lblSubject
            // 
            resources.ApplyResources(this.lblSubject, "lblSubject");
            this.lblSubject.Name = "lblSubject";
            // 
            // txtSubject
            // 
            resources.ApplyResources(this.txtSubject, "txtSubject");
            this.txtSubject.Name = "txtSubject";
            // 
            // lblDetails
            // 
            resources.ApplyResources(this.lblDetails, "lblDetails");
            this.lblDetails.Name = "lblDetails";
            // 
            // txtDetails
            // 
            this.txtDetails.AcceptsReturn = true;
            resources.ApplyResources(this.txtDetails, "txtDetails");
            this.txtDetails.Name = "txtDetails";
            // 
            // lblStartTime
            // 
            resources.ApplyResources(this.lblStartTime, "lblStartTime");
            this.lblStartTime.Name = "lblStartTime";
            // 
            // dtpStartDate
            // 
            this.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            resources.ApplyResources(this.dtpStartDate, "dtpStartDate");
            this.dtpStartDate.Name = "dtpStartDate";
            // 
            // dtpStartTime
            // 
            this.dtpStartTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            resources.ApplyResources(this.dtpStartTime, "dtpStartTime");
            this.dtpStartTime.Name = "dtpStartTime";
            this.dtpStartTime.ShowUpDown = true;
            // 
            // dtpEndTime
            // 
            this.dtpEndTime.Format = System.Windows.Forms.DateTimePickerFormat.Time;
            resources.ApplyResources(this.dtpEndTime, "dtpEndTime");
            this.dtpEndTime.Name = "dtpEndTime";
            this.dtpEndTime.ShowUpDown = true;
            // 
            // dtpEndDate
            // 
            this.dtpEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            resources.ApplyResources(this.dtpEndDate, "dtpEndDate");
            this.dtpEndDate.Name = "dtpEndDate";
            // 
            // lblEndTime
            // 
            resources.ApplyResources(this.lblEndTime, "lblEndTime");
            this.lblEndTime.Name = "lblEndTime";
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // tabAppointment
            // 
            resources.ApplyResources(this.tabAppointment, "tabAppointment");
            this.tabAppointment.Controls.Add(this.tpAppointmentInfo);
            this.tabAppointment.Controls.Add(this.tpUsers);
            this.tabAppointment.Controls.Add(this.tpQuoteInfo);
            this.tabAppointment.Controls.Add(this.tpCancellationInfo);
            this.tabAppointment.Controls.Add(this.tpHeldItems);
            this.tabAppointment.Name = "tabAppointment";
            this.tabAppointment.SelectedIndex = 0;
            // 
            // tpAppointmentInfo
            // 
            this.tpAppointmentInfo.Controls.Add(this.cboStatus);
            this.tpAppointmentInfo.Controls.Add(this.lblStatus);
            this.tpAppointmentInfo.Controls.Add(this.txtDetails);
            this.tpAppointmentInfo.Controls.Add(this.lblSubject);
            this.tpAppointmentInfo.Controls.Add(this.txtSubject);
            this.tpAppointmentInfo.Controls.Add(this.dtpEndTime);
            this.tpAppointmentInfo.Controls.Add(this.lblDetails);
            this.tpAppointmentInfo.Controls.Add(this.dtpEndDate);
            this.tpAppointmentInfo.Controls.Add(this.lblStartTime);
            this.tpAppointmentInfo.Controls.Add(this.lblEndTime);
            this.tpAppointmentInfo.Controls.Add(this.dtpStartDate);
            this.tpAppointmentInfo.Controls.Add(this.dtpStartTime);
            resources.ApplyResources(this.tpAppointmentInfo, "tpAppointmentInfo");
            this.tpAppointmentInfo.Name = "tpAppointmentInfo";
            this.tpAppointmentInfo.UseVisualStyleBackColor = true;
            // 
            // cboStatus
            // 
            this.cboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboStatus.FormattingEnabled = true;
            resources.ApplyResources(this.cboStatus, "cboStatus");
            this.cboStatus.Name = "cboStatus";
            // 
            // lblStatus
            // 
            resources.ApplyResources(this.lblStatus, "lblStatus");
            this.lblStatus.Name = "lblStatus";
            // 
            // tpUsers
            // 
            this.tpUsers.Controls.Add(this.dgvContacts);
            resources.ApplyResources(this.tpUsers, "tpUsers");
            this.tpUsers.Name = "tpUsers";
            this.tpUsers.UseVisualStyleBackColor = true;
            // 
            // dgvContacts
            // 
            this.dgvContacts.AllowUserToAddRows = false;
            this.dgvContacts.AllowUserToDeleteRows = false;
            this.dgvContacts.AllowUserToResizeRows = false;
            resources.ApplyResources(this.dgvContacts, "dgvContacts");
            this.dgvContacts.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvContacts.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvContacts.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.dgvContacts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvContacts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chContactCheck,
            this.chContactName});
            this.dgvContacts.Name = "dgvContacts";
            this.dgvContacts.RowHeadersVisible = false;
            this.dgvContacts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            // 
            // chContactCheck
            // 
            this.chContactCheck.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            this.chContactCheck.FillWeight = 20F;
            resources.ApplyResources(this.chContactCheck, "chContactCheck");
            this.chContactCheck.Name = "chContactCheck";
            // 
            // chContactName
            // 
            this.chContactName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chContactName.FillWeight = 80F;
            resources.ApplyResources(this.chContactName, "chContactName");
            this.chContactName.Name = "chContactName";
            this.chContactName.ReadOnly = true;
            // 
            // tpQuoteInfo
            // 
            this.tpQuoteInfo.Controls.Add(this.panel1);
            this.tpQuoteInfo.Controls.Add(this.tableLayoutPanel1);
            resources.ApplyResources(this.tpQuoteInfo, "tpQuoteInfo");
            this.tpQuoteInfo.Name = "tpQuoteInfo";
            this.tpQuoteInfo.UseVisualStyleBackColor = true;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Controls.Add(this.pnlMiddle);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.dgvLineItems);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // dgvLineItems
            // 
            this.dgvLineItems.AllowUserToAddRows = false;
            this.dgvLineItems.AllowUserToDeleteRows = false;
            this.dgvLineItems.AllowUserToResizeRows = false;
            this.dgvLineItems.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvLineItems.CellBorderStyle = System.Windows.Forms.DataGridViewCellBorderStyle.None;
            this.dgvLineItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            resources.ApplyResources(this.dgvLineItems, "dgvLineItems");
            this.dgvLineItems.MultiSelect = false;
            this.dgvLineItems.Name = "dgvLineItems";
            this.dgvLineItems.ReadOnly = true;
            this.dgvLineItems.RowHeadersVisible = false;
            this.dgvLineItems.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            // 
            // pnlMiddle
            // 
            this.pnlMiddle.Controls.Add(this.tsLineItems);
            resources.ApplyResources(this.pnlMiddle, "pnlMiddle");
            this.pnlMiddle.Name = "pnlMiddle";
            // 
            // tsLineItems
            // 
            resources.ApplyResources(this.tsLineItems, "tsLineItems");
            this.tsLineItems.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsLineItems.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnInstallationCharges});
            this.tsLineItems.Name = "tsLineItems";
            // 
            // tsbtnInstallationCharges
            // 
            this.tsbtnInstallationCharges.Image = global::ResourceScheduling.Properties.Resources.XPInstallation;
            resources.ApplyResources(this.tsbtnInstallationCharges, "tsbtnInstallationCharges");
            this.tsbtnInstallationCharges.Name = "tsbtnInstallationCharges";
            this.tsbtnInstallationCharges.Click += new System.EventHandler(this.tsbtnInstallationCharges_Click);
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.lblShipNameValue, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.lblClientValue, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.lblQuantityValue, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblQuoteStatusValue, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.lblQuoteNumValue, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.lblAddress, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.lblClient, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.lblQuantity, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblQuoteStatus, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.lblQuoteNum, 0, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // lblShipNameValue
            // 
            resources.ApplyResources(this.lblShipNameValue, "lblShipNameValue");
            this.lblShipNameValue.Name = "lblShipNameValue";
            // 
            // lblClientValue
            // 
            resources.ApplyResources(this.lblClientValue, "lblClientValue");
            this.lblClientValue.Name = "lblClientValue";
            // 
            // lblQuantityValue
            // 
            resources.ApplyResources(this.lblQuantityValue, "lblQuantityValue");
            this.lblQuantityValue.Name = "lblQuantityValue";
            // 
            // lblQuoteStatusValue
            // 
            resources.ApplyResources(this.lblQuoteStatusValue, "lblQuoteStatusValue");
            this.lblQuoteStatusValue.Name = "lblQuoteStatusValue";
            // 
            // lblQuoteNumValue
            // 
            resources.ApplyResources(this.lblQuoteNumValue, "lblQuoteNumValue");
            this.lblQuoteNumValue.Name = "lblQuoteNumValue";
            // 
            // lblAddress
            // 
            resources.ApplyResources(this.lblAddress, "lblAddress");
            this.lblAddress.Name = "lblAddress";
            // 
            // lblClient
            // 
            resources.ApplyResources(this.lblClient, "lblClient");
            this.lblClient.Name = "lblClient";
            // 
            // lblQuantity
            // 
            resources.ApplyResources(this.lblQuantity, "lblQuantity");
            this.lblQuantity.Name = "lblQuantity";
            // 
            // lblQuoteStatus
            // 
            resources.ApplyResources(this.lblQuoteStatus, "lblQuoteStatus");
            this.lblQuoteStatus.Name = "lblQuoteStatus";
            // 
            // lblQuoteNum
            // 
            resources.ApplyResources(this.lblQuoteNum, "lblQuoteNum");
            this.lblQuoteNum.Name = "lblQuoteNum";
            // 
            // tpCancellationInfo
            // 
            this.tpCancellationInfo.Controls.Add(this.lblDateValue);
            this.tpCancellationInfo.Controls.Add(this.lblDate);
            this.tpCancellationInfo.Controls.Add(this.lblUserValue);
            this.tpCancellationInfo.Controls.Add(this.lblUser);
            this.tpCancellationInfo.Controls.Add(this.lblReasonValue);
            this.tpCancellationInfo.Controls.Add(this.txtNotes);
            this.tpCancellationInfo.Controls.Add(this.lblNotes);
            this.tpCancellationInfo.Controls.Add(this.lblReason);
            resources.ApplyResources(this.tpCancellationInfo, "tpCancellationInfo");
            this.tpCancellationInfo.Name = "tpCancellationInfo";
            this.tpCancellationInfo.UseVisualStyleBackColor = true;
            // 
            // lblDateValue
            // 
            resources.ApplyResources(this.lblDateValue, "lblDateValue");
            this.lblDateValue.Name = "lblDateValue";
            // 
            // lblDate
            // 
            resources.ApplyResources(this.lblDate, "lblDate");
            this.lblDate.Name = "lblDate";
            // 
            // lblUserValue
            // 
            resources.ApplyResources(this.lblUserValue, "lblUserValue");
            this.lblUserValue.Name = "lblUserValue";
            // 
            // lblUser
            // 
            resources.ApplyResources(this.lblUser, "lblUser");
            this.lblUser.Name = "lblUser";
            // 
            // lblReasonValue
            // 
            resources.ApplyResources(this.lblReasonValue, "lblReasonValue");
            this.lblReasonValue.Name = "lblReasonValue";
            // 
            // txtNotes
            // 
            resources.ApplyResources(this.txtNotes, "txtNotes");
            this.txtNotes.Name = "txtNotes";
            this.txtNotes.ReadOnly = true;
            // 
            // lblNotes
            // 
            resources.ApplyResources(this.lblNotes, "lblNotes");
            this.lblNotes.Name = "lblNotes";
            // 
            // lblReason
            // 
            resources.ApplyResources(this.lblReason, "lblReason");
            this.lblReason.Name = "lblReason";
            // 
            // tpHeldItems
            // 
            this.tpHeldItems.Controls.Add(this.igridHeldItems);
            resources.ApplyResources(this.tpHeldItems, "tpHeldItems");
            this.tpHeldItems.Name = "tpHeldItems";
            this.tpHeldItems.UseVisualStyleBackColor = true;
            // 
            // igridHeldItems
            // 
            this.igridHeldItems.AutoWidthColMode = TenTec.Windows.iGridLib.iGAutoWidthColMode.LastCol;
            iGColPattern1.CellStyle = this.iGCellStyleCheckbox;
            iGColPattern1.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            iGColPattern1.Key = "Selected";
            iGColPattern2.CellStyle = this.iGCellStyleText;
            iGColPattern2.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            iGColPattern2.Key = "LineNumber";
            iGColPattern3.CellStyle = this.iGCellStyleText;
            iGColPattern3.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            iGColPattern3.Key = "Name";
            iGColPattern4.CellStyle = this.iGCellStyleText;
            iGColPattern4.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            iGColPattern4.Key = "TiedToRetention";
            iGColPattern5.CellStyle = this.iGCellStyleText;
            iGColPattern5.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            iGColPattern5.Key = "Status";
            this.igridHeldItems.Cols.AddRange(new TenTec.Windows.iGridLib.iGColPattern[] {
            iGColPattern1,
            iGColPattern2,
            iGColPattern3,
            iGColPattern4,
            iGColPattern5});
            this.igridHeldItems.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle;
            this.igridHeldItems.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
            resources.ApplyResources(this.igridHeldItems, "igridHeldItems");
            this.igridHeldItems.HighlightSelCells = false;
            this.igridHeldItems.Name = "igridHeldItems";
            this.igridHeldItems.RowMode = true;
            this.igridHeldItems.RowResizeMode = TenTec.Windows.iGridLib.iGRowResizeMode.None;
            this.igridHeldItems.SingleClickEdit = true;
            this.igridHeldItems.AfterCommitEdit += new TenTec.Windows.iGridLib.iGAfterCommitEditEventHandler(this.igridHeldItems_AfterCommitEdit);
            // 
            // btnAttachments
            // 
            resources.ApplyResources(this.btnAttachments, "btnAttachments");
            this.btnAttachments.Name = "btnAttachments";
            this.btnAttachments.UseVisualStyleBackColor = true;
            this.btnAttachments.Click += new System.EventHandler(this.btnAttachments_Click);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.FillWeight = 80F;
            resources.ApplyResources(this.dataGridViewTextBoxColumn1, "dataGridViewTextBoxColumn1");
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.DataPropertyName = "AppointmentID";
            resources.ApplyResources(this.dataGridViewTextBoxColumn2, "dataGridViewTextBoxColumn2");
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.DataPropertyName = "LineItemID";
            resources.ApplyResources(this.dataGridViewTextBoxColumn3, "dataGridViewTextBoxColumn3");
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.DataPropertyName = "LineItemHeldItemID";
            resources.ApplyResources(this.dataGridViewTextBoxColumn4, "dataGridViewTextBoxColumn4");
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn5
            // 
            this.dataGridViewTextBoxColumn5.DataPropertyName = "LineNumber";
            resources.ApplyResources(this.dataGridViewTextBoxColumn5, "dataGridViewTextBoxColumn5");
            this.dataGridViewTextBoxColumn5.Name = "dataGridViewTextBoxColumn5";
            this.dataGridViewTextBoxColumn5.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn6
            // 
            this.dataGridViewTextBoxColumn6.DataPropertyName = "Name";
            resources.ApplyResources(this.dataGridViewTextBoxColumn6, "dataGridViewTextBoxColumn6");
            this.dataGridViewTextBoxColumn6.Name = "dataGridViewTextBoxColumn6";
            this.dataGridViewTextBoxColumn6.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn7
            // 
            this.dataGridViewTextBoxColumn7.DataPropertyName = "TiedToRetention";
            resources.ApplyResources(this.dataGridViewTextBoxColumn7, "dataGridViewTextBoxColumn7");
            this.dataGridViewTextBoxColumn7.Name = "dataGridViewTextBoxColumn7";
            this.dataGridViewTextBoxColumn7.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn8
            // 
            this.dataGridViewTextBoxColumn8.DataPropertyName = "StatusName";
            resources.ApplyResources(this.dataGridViewTextBoxColumn8, "dataGridViewTextBoxColumn8");
            this.dataGridViewTextBoxColumn8.Name = "dataGridViewTextBoxColumn8";
            this.dataGridViewTextBoxColumn8.ReadOnly = true;
            // 
            // AppointmentForm
            // 
            this.AcceptButton = this.btnAccept;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnAttachments);
            this.Controls.Add(this.tabAppointment);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnAccept);
            this.MinimizeBox = false;
            this.Name = "AppointmentForm";
            this.tabAppointment.ResumeLayout(false);
            this.tpAppointmentInfo.ResumeLayout(false);
            this.tpAppointmentInfo.PerformLayout();
            this.tpUsers.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvContacts)).EndInit();
            this.tpQuoteInfo.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLineItems)).EndInit();
            this.pnlMiddle.ResumeLayout(false);
            this.pnlMiddle.PerformLayout();
            this.tsLineItems.ResumeLayout(false);
            this.tsLineItems.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tpCancellationInfo.ResumeLayout(false);
            this.tpCancellationInfo.PerformLayout();
            this.tpHeldItems.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.igridHeldItems)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblSubject;
        private System.Windows.Forms.TextBox txtSubject;
        private System.Windows.Forms.Label lblDetails;
        private System.Windows.Forms.TextBox txtDetails;
        private System.Windows.Forms.Label lblStartTime;
        private System.Windows.Forms.DateTimePicker dtpStartDate;
        private System.Windows.Forms.DateTimePicker dtpStartTime;
        private System.Windows.Forms.DateTimePicker dtpEndTime;
        private System.Windows.Forms.DateTimePicker dtpEndDate;
        private System.Windows.Forms.Label lblEndTime;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.TabControl tabAppointment;
        private System.Windows.Forms.TabPage tpAppointmentInfo;
        private System.Windows.Forms.TabPage tpUsers;
        private System.Windows.Forms.DataGridView dgvContacts;
        private System.Windows.Forms.TabPage tpQuoteInfo;

        private System.Windows.Forms.Label lblQuoteNum;
        private System.Windows.Forms.Label lblAddress;
        private System.Windows.Forms.Label lblClient;
        private System.Windows.Forms.Label lblQuantity;
        private System.Windows.Forms.Label lblClientValue;
        private System.Windows.Forms.Label lblQuantityValue;
        private System.Windows.Forms.Label lblQuoteNumValue;
        private System.Windows.Forms.Label lblShipNameValue;

        private System.Windows.Forms.Label lblQuoteStatus;
        private System.Windows.Forms.Label lblQuoteStatusValue;
        private System.Windows.Forms.ComboBox cboStatus;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.TabPage tpCancellationInfo;
        private System.Windows.Forms.Label lblReason;
        private System.Windows.Forms.Label lblNotes;
        private System.Windows.Forms.TextBox txtNotes;
        private System.Windows.Forms.Label lblReasonValue;
        private System.Windows.Forms.Label lblUserValue;
        private System.Windows.Forms.Label lblUser;
        private System.Windows.Forms.Label lblDateValue;
        private System.Windows.Forms.Label lblDate;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;

        private System.Windows.Forms.DataGridView dgvLineItems;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chContactCheck;
        private System.Windows.Forms.DataGridViewTextBoxColumn chContactName;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel pnlMiddle;
        private System.Windows.Forms.ToolStrip tsLineItems;
        private System.Windows.Forms.ToolStripButton tsbtnInstallationCharges;

        private System.Windows.Forms.TabPage tpHeldItems;

        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn5;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn7;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn8;
        private TenTec.Windows.iGridLib.iGrid igridHeldItems;
        private TenTec.Windows.iGridLib.iGCellStyle iGrid1DefaultCellStyle;
        private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1DefaultColHdrStyle;
        private TenTec.Windows.iGridLib.iGCellStyle iGrid1RowTextColCellStyle;
        private TenTec.Windows.iGridLib.iGCellStyleDesign iGCellStyleCheckbox;
        private TenTec.Windows.iGridLib.iGCellStyleDesign iGCellStyleText;
        private System.Windows.Forms.Button btnAttachments;
    }
}
