namespace ZALDETIA.VendorControl
{
    partial class AddEditVendor
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle landedHeaderStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle landedCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle landedRowHeaderStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle discountHeaderStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle discountCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle discountRowHeaderStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddEditVendor));
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.grpVendorParts = new System.Windows.Forms.GroupBox();
            this.pnlVendorParts = new System.Windows.Forms.Panel();
            this.pnlVendorPartsListView = new System.Windows.Forms.Panel();
            this.lvVendorParts = new System.Windows.Forms.ListView();
            this.colPartNumber = new System.Windows.Forms.ColumnHeader();
            this.colDescription = new System.Windows.Forms.ColumnHeader();
            this.colCost = new System.Windows.Forms.ColumnHeader();
            this.colInvItemCode = new System.Windows.Forms.ColumnHeader();
            this.colInvItemGroup = new System.Windows.Forms.ColumnHeader();
            this.colItemCategory = new System.Windows.Forms.ColumnHeader();
            this.colItemLocation = new System.Windows.Forms.ColumnHeader();
            this.pnlVendorPartsToolstrip = new System.Windows.Forms.Panel();
            this.tsVendorParts = new System.Windows.Forms.ToolStrip();
            this.tsbtnVendorPartAdd = new System.Windows.Forms.ToolStripButton();
            this.tsbtnVendorPartEdit = new System.Windows.Forms.ToolStripButton();
            this.tsbtnVendorPartDelete = new System.Windows.Forms.ToolStripButton();
            this.grpVendorDetails = new System.Windows.Forms.GroupBox();
            this.txtCountry = new System.Windows.Forms.TextBox();
            this.lblCountry = new System.Windows.Forms.Label();
            this.cbbPOFaxEmailMethod = new System.Windows.Forms.ComboBox();
            this.cbxTermsCode = new System.Windows.Forms.ComboBox();
            this.grpPTOPurchaseOrders = new System.Windows.Forms.GroupBox();
            this.cboAutoPTOPurchaseOrdersReport = new System.Windows.Forms.ComboBox();
            this.cboAutoPTOPurchaseOrdersFreightOnBoard = new System.Windows.Forms.ComboBox();
            this.cboAutoPTOPurchaseOrdersShippingMethod = new System.Windows.Forms.ComboBox();
            this.chkAutoCreatePTOPurchaseOrders = new System.Windows.Forms.CheckBox();
            this.chkSendAutoPTOPurchaseOrders = new System.Windows.Forms.CheckBox();
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder = new System.Windows.Forms.CheckBox();
            this.lblAutoPTOPurchaseOrdersReport = new System.Windows.Forms.Label();
            this.lblAutoPTOPurchaseOrdersFreightOnBoard = new System.Windows.Forms.Label();
            this.lblAutoPTOPurchaseOrdersShippingMethod = new System.Windows.Forms.Label();
            this.cboIntegrationGroups = new System.Windows.Forms.ComboBox();
            this.lblIntGroup = new System.Windows.Forms.Label();
            this.txtMaxPOTotalCost = new System.Windows.Forms.TextBox();
            this.lblMaxPOTotalCost = new System.Windows.Forms.Label();
            this.lblVendorTermsCode = new System.Windows.Forms.Label();
            this.txtVendorNumber = new System.Windows.Forms.TextBox();
            this.lblVendorNumber = new System.Windows.Forms.Label();
            this.txtAPIntegrationAssembly = new System.Windows.Forms.TextBox();
            this.txtAPIntegrationClass = new System.Windows.Forms.TextBox();
            this.txtAPIntegrationFilePath = new System.Windows.Forms.TextBox();
            this.lblAIntegrationAssembly = new System.Windows.Forms.Label();
            this.lblAIntegrationClass = new System.Windows.Forms.Label();
            this.lblAIntegrationFilePath = new System.Windows.Forms.Label();
            this.txtContactName = new System.Windows.Forms.TextBox();
            this.lblContactName = new System.Windows.Forms.Label();
            this.txtFax = new System.Windows.Forms.TextBox();
            this.lblFax = new System.Windows.Forms.Label();
            this.txtPhone = new System.Windows.Forms.TextBox();
            this.lblPhone = new System.Windows.Forms.Label();
            this.txtZip = new System.Windows.Forms.TextBox();
            this.lblZip = new System.Windows.Forms.Label();
            this.txtState = new System.Windows.Forms.TextBox();
            this.lblState = new System.Windows.Forms.Label();
            this.txtCity = new System.Windows.Forms.TextBox();
            this.lblCity4 = new System.Windows.Forms.Label();
            this.txtAddress2 = new System.Windows.Forms.TextBox();
            this.lblAddress2 = new System.Windows.Forms.Label();
            this.txtAddress1 = new System.Windows.Forms.TextBox();
            this.lblAddress1 = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblVendor = new System.Windows.Forms.Label();
            this.lblEmail = new System.Windows.Forms.Label();
            this.txtEmail = new System.Windows.Forms.TextBox();
            this.lblPOMethod = new System.Windows.Forms.Label();
            this.grpAccountPayable = new System.Windows.Forms.GroupBox();
            this.txtAPCountry = new System.Windows.Forms.TextBox();
            this.lblACountry = new System.Windows.Forms.Label();
            this.cbxCurrency = new System.Windows.Forms.ComboBox();
            this.lblCurrency = new System.Windows.Forms.Label();
            this.txtAPVendorNumber = new System.Windows.Forms.TextBox();
            this.lblAVendorNumber = new System.Windows.Forms.Label();
            this.txtAPFax = new System.Windows.Forms.TextBox();
            this.lblAFax = new System.Windows.Forms.Label();
            this.txtAPPhone = new System.Windows.Forms.TextBox();
            this.lblAPhone = new System.Windows.Forms.Label();
            this.txtAPZip = new System.Windows.Forms.TextBox();
            this.lblAZip = new System.Windows.Forms.Label();
            this.txtAPState = new System.Windows.Forms.TextBox();
            this.lblAState = new System.Windows.Forms.Label();
            this.txtAPCity = new System.Windows.Forms.TextBox();
            this.lblACity = new System.Windows.Forms.Label();
            this.txtAPAddress2 = new System.Windows.Forms.TextBox();
            this.lblAAddress2 = new System.Windows.Forms.Label();
            this.txtAPAddress1 = new System.Windows.Forms.TextBox();
            this.lblAAddress1 = new System.Windows.Forms.Label();
            this.txtAPName = new System.Windows.Forms.TextBox();
            this.lblAName = new System.Windows.Forms.Label();
            this.grpDealerVendor = new System.Windows.Forms.GroupBox();
            this.btnSelectIcon = new System.Windows.Forms.Button();
            this.pctIcon = new System.Windows.Forms.PictureBox();
            this.lblIcon = new System.Windows.Forms.Label();
            this.lblStatus = new System.Windows.Forms.Label();
            this.lblType = new System.Windows.Forms.Label();
            this.cbxStatus = new System.Windows.Forms.ComboBox();
            this.cbxType = new System.Windows.Forms.ComboBox();
            this.cbxDealerVendors = new System.Windows.Forms.ComboBox();
            this.lblAssociation = new System.Windows.Forms.Label();
            this.openFileDialogIcon = new System.Windows.Forms.OpenFileDialog();
            this.grpLandedCosts = new System.Windows.Forms.GroupBox();
            this.dgvLandedCosts = new System.Windows.Forms.DataGridView();
            this.LandedCostUse = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.LandedCostTemplateID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.LandedCostName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.LandedCostDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.AlwaysApply = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pnlDetails = new System.Windows.Forms.Panel();
            this.grpDiscounts = new System.Windows.Forms.GroupBox();
            this.dgvDiscounts = new System.Windows.Forms.DataGridView();
            this.chDiscountUse = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chDiscountTemplateID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDiscountName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDiscountDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chDiscountAlwaysApply = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pnlOptions = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbtnSave = new System.Windows.Forms.ToolStripButton();
            this.tsbtnClose = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.grpVendorParts.SuspendLayout();
            this.pnlVendorParts.SuspendLayout();
            this.pnlVendorPartsListView.SuspendLayout();
            this.pnlVendorPartsToolstrip.SuspendLayout();
            this.tsVendorParts.SuspendLayout();
            this.grpVendorDetails.SuspendLayout();
            this.grpPTOPurchaseOrders.SuspendLayout();
            this.grpAccountPayable.SuspendLayout();
            this.grpDealerVendor.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).BeginInit();
            this.grpLandedCosts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).BeginInit();
            this.pnlDetails.SuspendLayout();
            this.grpDiscounts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvDiscounts)).BeginInit();
            this.pnlOptions.SuspendLayout();
            this.panel1.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // grpVendorParts
            // 
            this.grpVendorParts.Controls.Add(this.pnlVendorParts);
            this.grpVendorParts.Location = new System.Drawing.Point(8, 5);
            this.grpVendorParts.Name = "grpVendorParts";
            this.grpVendorParts.Size = new System.Drawing.Size(799, 161);
            this.grpVendorParts.TabIndex = 0;
            this.grpVendorParts.TabStop = false;
            this.grpVendorParts.Text = "Vendor Parts";
            // 
            // pnlVendorParts
            // 
            this.pnlVendorParts.Controls.Add(this.pnlVendorPartsListView);
            this.pnlVendorParts.Controls.Add(this.pnlVendorPartsToolstrip);
            this.pnlVendorParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlVendorParts.Location = new System.Drawing.Point(3, 16);
            this.pnlVendorParts.Name = "pnlVendorParts";
            this.pnlVendorParts.Size = new System.Drawing.Size(793, 142);
            this.pnlVendorParts.TabIndex = 4;
            // 
            // pnlVendorPartsListView
            // 
            this.pnlVendorPartsListView.Controls.Add(this.lvVendorParts);
            this.pnlVendorPartsListView.Dock = System.Windows.Forms.DockStyle.Fill;
            this.pnlVendorPartsListView.Location = new System.Drawing.Point(0, 22);
            this.pnlVendorPartsListView.Name = "pnlVendorPartsListView";
            this.pnlVendorPartsListView.Size = new System.Drawing.Size(793, 120);
            this.pnlVendorPartsListView.TabIndex = 2;
            // 
            // lvVendorParts
            // 
            this.lvVendorParts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colPartNumber,
            this.colDescription,
            this.colCost,
            this.colInvItemCode,
            this.colInvItemGroup,
            this.colItemCategory,
            this.colItemLocation});
            this.lvVendorParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.lvVendorParts.FullRowSelect = true;
            this.lvVendorParts.Location = new System.Drawing.Point(0, 0);
            this.lvVendorParts.Name = "lvVendorParts";
            this.lvVendorParts.Size = new System.Drawing.Size(793, 120);
            this.lvVendorParts.TabIndex = 0;
            this.lvVendorParts.UseCompatibleStateImageBehavior = false;
            this.lvVendorParts.View = System.Windows.Forms.View.Details;
            this.lvVendorParts.ItemActivate += new System.EventHandler(this.listView1_ItemActivate);
            // 
            // colPartNumber
            // 
            this.colPartNumber.Text = "Part Number";
            this.colPartNumber.Width = 120;
            // 
            // colDescription
            // 
            this.colDescription.Text = "Description";
            this.colDescription.Width = 140;
            // 
            // colCost
            // 
            this.colCost.Text = "Cost";
            this.colCost.Width = 100;
            // 
            // colInvItemCode
            // 
            this.colInvItemCode.Text = "Item Code";
            this.colInvItemCode.Width = 200;
            // 
            // colInvItemGroup
            // 
            this.colInvItemGroup.Text = "Item Group";
            this.colInvItemGroup.Width = 100;
            // 
            // colItemCategory
            // 
            this.colItemCategory.Text = "Item Category";
            this.colItemCategory.Width = 100;
            // 
            // colItemLocation
            // 
            this.colItemLocation.Text = "Location";
            this.colItemLocation.Width = 100;
            // 
            // pnlVendorPartsToolstrip
            // 
            this.pnlVendorPartsToolstrip.Controls.Add(this.tsVendorParts);
            this.pnlVendorPartsToolstrip.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlVendorPartsToolstrip.Location = new System.Drawing.Point(0, 0);
            this.pnlVendorPartsToolstrip.Name = "pnlVendorPartsToolstrip";
            this.pnlVendorPartsToolstrip.Size = new System.Drawing.Size(793, 22);
            this.pnlVendorPartsToolstrip.TabIndex = 1;
            // 
            // tsVendorParts
            // 
            this.tsVendorParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsVendorParts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsVendorParts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnVendorPartAdd,
            this.tsbtnVendorPartEdit,
            this.tsbtnVendorPartDelete});
            this.tsVendorParts.Location = new System.Drawing.Point(0, 0);
            this.tsVendorParts.Name = "tsVendorParts";
            this.tsVendorParts.Size = new System.Drawing.Size(793, 22);
            this.tsVendorParts.TabIndex = 0;
            this.tsVendorParts.Text = "toolStrip2";
            // 
            // tsbtnVendorPartAdd
            // 
            this.tsbtnVendorPartAdd.Image = global::ZALDETIA.VendorControl.Properties.Resources.XPNew;
            this.tsbtnVendorPartAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnVendorPartAdd.Name = "tsbtnVendorPartAdd";
            this.tsbtnVendorPartAdd.Size = new System.Drawing.Size(49, 19);
            this.tsbtnVendorPartAdd.Text = "Add";
            this.tsbtnVendorPartAdd.Click += new System.EventHandler(this.tsbtnVendorPartAdd_Click);
            // 
            // tsbtnVendorPartEdit
            // 
            this.tsbtnVendorPartEdit.Image = global::ZALDETIA.VendorControl.Properties.Resources.XPEdit;
            this.tsbtnVendorPartEdit.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnVendorPartEdit.Name = "tsbtnVendorPartEdit";
            this.tsbtnVendorPartEdit.Size = new System.Drawing.Size(47, 19);
            this.tsbtnVendorPartEdit.Text = "Edit";
            this.tsbtnVendorPartEdit.Click += new System.EventHandler(this.tsbtnVendorPartEdit_Click);
            // 
            // tsbtnVendorPartDelete
            // 
            this.tsbtnVendorPartDelete.Image = global::ZALDETIA.VendorControl.Properties.Resources.XPDelete;
            this.tsbtnVendorPartDelete.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnVendorPartDelete.Name = "tsbtnVendorPartDelete";
            this.tsbtnVendorPartDelete.Size = new System.Drawing.Size(60, 19);
            this.tsbtnVendorPartDelete.Text = "Delete";
            this.tsbtnVendorPartDelete.Click += new System.EventHandler(this.tsbtnVendorPartDelete_Click);
            // 
            // grpVendorDetails
            // 
            this.grpVendorDetails.Controls.Add(this.txtCountry);
            this.grpVendorDetails.Controls.Add(this.lblCountry);
            this.grpVendorDetails.Controls.Add(this.cbbPOFaxEmailMethod);
            this.grpVendorDetails.Controls.Add(this.cbxTermsCode);
            this.grpVendorDetails.Controls.Add(this.grpPTOPurchaseOrders);
            this.grpVendorDetails.Controls.Add(this.cboIntegrationGroups);
            this.grpVendorDetails.Controls.Add(this.lblIntGroup);
            this.grpVendorDetails.Controls.Add(this.txtMaxPOTotalCost);
            this.grpVendorDetails.Controls.Add(this.lblMaxPOTotalCost);
            this.grpVendorDetails.Controls.Add(this.lblVendorTermsCode);
            this.grpVendorDetails.Controls.Add(this.txtVendorNumber);
            this.grpVendorDetails.Controls.Add(this.lblVendorNumber);
            this.grpVendorDetails.Controls.Add(this.txtAPIntegrationAssembly);
            this.grpVendorDetails.Controls.Add(this.txtAPIntegrationClass);
            this.grpVendorDetails.Controls.Add(this.txtAPIntegrationFilePath);
            this.grpVendorDetails.Controls.Add(this.lblAIntegrationAssembly);
            this.grpVendorDetails.Controls.Add(this.lblAIntegrationClass);
            this.grpVendorDetails.Controls.Add(this.lblAIntegrationFilePath);
            this.grpVendorDetails.Controls.Add(this.txtContactName);
            this.grpVendorDetails.Controls.Add(this.lblContactName);
            this.grpVendorDetails.Controls.Add(this.txtFax);
            this.grpVendorDetails.Controls.Add(this.lblFax);
            this.grpVendorDetails.Controls.Add(this.txtPhone);
            this.grpVendorDetails.Controls.Add(this.lblPhone);
            this.grpVendorDetails.Controls.Add(this.txtZip);
            this.grpVendorDetails.Controls.Add(this.lblZip);
            this.grpVendorDetails.Controls.Add(this.txtState);
            this.grpVendorDetails.Controls.Add(this.lblState);
            this.grpVendorDetails.Controls.Add(this.txtCity);
            this.grpVendorDetails.Controls.Add(this.lblCity4);
            this.grpVendorDetails.Controls.Add(this.txtAddress2);
            this.grpVendorDetails.Controls.Add(this.lblAddress2);
            this.grpVendorDetails.Controls.Add(this.txtAddress1);
            this.grpVendorDetails.Controls.Add(this.lblAddress1);
            this.grpVendorDetails.Controls.Add(this.txtName);
            this.grpVendorDetails.Controls.Add(this.lblVendor);
            this.grpVendorDetails.Controls.Add(this.lblEmail);
            this.grpVendorDetails.Controls.Add(this.txtEmail);
            this.grpVendorDetails.Controls.Add(this.lblPOMethod);
            this.grpVendorDetails.Location = new System.Drawing.Point(8, 3);
            this.grpVendorDetails.Name = "grpVendorDetails";
            this.grpVendorDetails.Size = new System.Drawing.Size(344, 656);
            this.grpVendorDetails.TabIndex = 0;
            this.grpVendorDetails.TabStop = false;
            this.grpVendorDetails.Text = "Vendor Details:";
            // 
            // txtCountry
            // 
            this.txtCountry.Location = new System.Drawing.Point(160, 177);
            this.txtCountry.MaxLength = 50;
            this.txtCountry.Name = "txtCountry";
            this.txtCountry.Size = new System.Drawing.Size(168, 20);
            this.txtCountry.TabIndex = 15;
            // 
            // lblCountry
            // 
            this.lblCountry.AutoSize = true;
            this.lblCountry.Location = new System.Drawing.Point(16, 181);
            this.lblCountry.Name = "lblCountry";
            this.lblCountry.Size = new System.Drawing.Size(46, 13);
            this.lblCountry.TabIndex = 14;
            this.lblCountry.Text = "Country:";
            // 
            // cbbPOFaxEmailMethod
            // 
            this.cbbPOFaxEmailMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbbPOFaxEmailMethod.FormattingEnabled = true;
            this.cbbPOFaxEmailMethod.Location = new System.Drawing.Point(160, 270);
            this.cbbPOFaxEmailMethod.Name = "cbbPOFaxEmailMethod";
            this.cbbPOFaxEmailMethod.Size = new System.Drawing.Size(168, 21);
            this.cbbPOFaxEmailMethod.TabIndex = 23;
            // 
            // cbxTermsCode
            // 
            this.cbxTermsCode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxTermsCode.FormattingEnabled = true;
            this.cbxTermsCode.Location = new System.Drawing.Point(160, 347);
            this.cbxTermsCode.Name = "cbxTermsCode";
            this.cbxTermsCode.Size = new System.Drawing.Size(168, 21);
            this.cbxTermsCode.TabIndex = 29;
            // 
            // grpPTOPurchaseOrders
            // 
            this.grpPTOPurchaseOrders.Controls.Add(this.cboAutoPTOPurchaseOrdersReport);
            this.grpPTOPurchaseOrders.Controls.Add(this.cboAutoPTOPurchaseOrdersFreightOnBoard);
            this.grpPTOPurchaseOrders.Controls.Add(this.cboAutoPTOPurchaseOrdersShippingMethod);
            this.grpPTOPurchaseOrders.Controls.Add(this.chkAutoCreatePTOPurchaseOrders);
            this.grpPTOPurchaseOrders.Controls.Add(this.chkSendAutoPTOPurchaseOrders);
            this.grpPTOPurchaseOrders.Controls.Add(this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder);
            this.grpPTOPurchaseOrders.Controls.Add(this.lblAutoPTOPurchaseOrdersReport);
            this.grpPTOPurchaseOrders.Controls.Add(this.lblAutoPTOPurchaseOrdersFreightOnBoard);
            this.grpPTOPurchaseOrders.Controls.Add(this.lblAutoPTOPurchaseOrdersShippingMethod);
            this.grpPTOPurchaseOrders.Location = new System.Drawing.Point(16, 474);
            this.grpPTOPurchaseOrders.Name = "grpPTOPurchaseOrders";
            this.grpPTOPurchaseOrders.Size = new System.Drawing.Size(312, 176);
            this.grpPTOPurchaseOrders.TabIndex = 38;
            this.grpPTOPurchaseOrders.TabStop = false;
            this.grpPTOPurchaseOrders.Text = "PTO Purchase Orders";
            // 
            // cboAutoPTOPurchaseOrdersReport
            // 
            this.cboAutoPTOPurchaseOrdersReport.DisplayMember = "Name";
            this.cboAutoPTOPurchaseOrdersReport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAutoPTOPurchaseOrdersReport.FormattingEnabled = true;
            this.cboAutoPTOPurchaseOrdersReport.Location = new System.Drawing.Point(144, 142);
            this.cboAutoPTOPurchaseOrdersReport.Name = "cboAutoPTOPurchaseOrdersReport";
            this.cboAutoPTOPurchaseOrdersReport.Size = new System.Drawing.Size(162, 21);
            this.cboAutoPTOPurchaseOrdersReport.TabIndex = 8;
            this.cboAutoPTOPurchaseOrdersReport.ValueMember = "ID";
            // 
            // cboAutoPTOPurchaseOrdersFreightOnBoard
            // 
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.DisplayMember = "Name";
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.FormattingEnabled = true;
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.Location = new System.Drawing.Point(144, 69);
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.Name = "cboAutoPTOPurchaseOrdersFreightOnBoard";
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.Size = new System.Drawing.Size(162, 21);
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.TabIndex = 4;
            this.cboAutoPTOPurchaseOrdersFreightOnBoard.ValueMember = "FOBID";
            // 
            // cboAutoPTOPurchaseOrdersShippingMethod
            // 
            this.cboAutoPTOPurchaseOrdersShippingMethod.DisplayMember = "Name";
            this.cboAutoPTOPurchaseOrdersShippingMethod.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAutoPTOPurchaseOrdersShippingMethod.FormattingEnabled = true;
            this.cboAutoPTOPurchaseOrdersShippingMethod.Location = new System.Drawing.Point(144, 43);
            this.cboAutoPTOPurchaseOrdersShippingMethod.Name = "cboAutoPTOPurchaseOrdersShippingMethod";
            this.cboAutoPTOPurchaseOrdersShippingMethod.Size = new System.Drawing.Size(162, 21);
            this.cboAutoPTOPurchaseOrdersShippingMethod.TabIndex = 2;
            this.cboAutoPTOPurchaseOrdersShippingMethod.ValueMember = "ShipMethodID";
            // 
            // chkAutoCreatePTOPurchaseOrders
            // 
            this.chkAutoCreatePTOPurchaseOrders.AutoSize = true;
            this.chkAutoCreatePTOPurchaseOrders.Location = new System.Drawing.Point(9, 19);
            this.chkAutoCreatePTOPurchaseOrders.Name = "chkAutoCreatePTOPurchaseOrders";
            this.chkAutoCreatePTOPurchaseOrders.Size = new System.Drawing.Size(222, 17);
            this.chkAutoCreatePTOPurchaseOrders.TabIndex = 0;
            this.chkAutoCreatePTOPurchaseOrders.Text = "Automatically generate POs for PTO parts";
            this.chkAutoCreatePTOPurchaseOrders.UseVisualStyleBackColor = true;
            this.chkAutoCreatePTOPurchaseOrders.CheckedChanged += new System.EventHandler(this.chkAutoCreatePTOPurchaseOrders_CheckedChanged);
            // 
            // chkSendAutoPTOPurchaseOrders
            // 
            this.chkSendAutoPTOPurchaseOrders.AutoSize = true;
            this.chkSendAutoPTOPurchaseOrders.Location = new System.Drawing.Point(9, 119);
            this.chkSendAutoPTOPurchaseOrders.Name = "chkSendAutoPTOPurchaseOrders";
            this.chkSendAutoPTOPurchaseOrders.Size = new System.Drawing.Size(213, 17);
            this.chkSendAutoPTOPurchaseOrders.TabIndex = 6;
            this.chkSendAutoPTOPurchaseOrders.Text = "Send auto-generated POs automatically";
            this.chkSendAutoPTOPurchaseOrders.UseVisualStyleBackColor = true;
            this.chkSendAutoPTOPurchaseOrders.CheckedChanged += new System.EventHandler(this.chkSendAutoPTOPurchaseOrders_CheckedChanged);
            // 
            // chkSeparateAutoPTOPurchaseOrdersBySalesOrder
            // 
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.AutoSize = true;
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Location = new System.Drawing.Point(9, 96);
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Name = "chkSeparateAutoPTOPurchaseOrdersBySalesOrder";
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Size = new System.Drawing.Size(199, 17);
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.TabIndex = 5;
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.Text = "Separate auto-generated POs by SO";
            this.chkSeparateAutoPTOPurchaseOrdersBySalesOrder.UseVisualStyleBackColor = true;
            // 
            // lblAutoPTOPurchaseOrdersReport
            // 
            this.lblAutoPTOPurchaseOrdersReport.AutoSize = true;
            this.lblAutoPTOPurchaseOrdersReport.Location = new System.Drawing.Point(6, 145);
            this.lblAutoPTOPurchaseOrdersReport.Name = "lblAutoPTOPurchaseOrdersReport";
            this.lblAutoPTOPurchaseOrdersReport.Size = new System.Drawing.Size(42, 13);
            this.lblAutoPTOPurchaseOrdersReport.TabIndex = 7;
            this.lblAutoPTOPurchaseOrdersReport.Text = "Report:";
            // 
            // lblAutoPTOPurchaseOrdersFreightOnBoard
            // 
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.AutoSize = true;
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.Location = new System.Drawing.Point(6, 72);
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.Name = "lblAutoPTOPurchaseOrdersFreightOnBoard";
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.Size = new System.Drawing.Size(76, 13);
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.TabIndex = 3;
            this.lblAutoPTOPurchaseOrdersFreightOnBoard.Text = "Free on board:";
            // 
            // lblAutoPTOPurchaseOrdersShippingMethod
            // 
            this.lblAutoPTOPurchaseOrdersShippingMethod.AutoSize = true;
            this.lblAutoPTOPurchaseOrdersShippingMethod.Location = new System.Drawing.Point(6, 46);
            this.lblAutoPTOPurchaseOrdersShippingMethod.Name = "lblAutoPTOPurchaseOrdersShippingMethod";
            this.lblAutoPTOPurchaseOrdersShippingMethod.Size = new System.Drawing.Size(89, 13);
            this.lblAutoPTOPurchaseOrdersShippingMethod.TabIndex = 1;
            this.lblAutoPTOPurchaseOrdersShippingMethod.Text = "Shipping method:";
            // 
            // cboIntegrationGroups
            // 
            this.cboIntegrationGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboIntegrationGroups.FormattingEnabled = true;
            this.cboIntegrationGroups.Location = new System.Drawing.Point(160, 451);
            this.cboIntegrationGroups.Name = "cboIntegrationGroups";
            this.cboIntegrationGroups.Size = new System.Drawing.Size(168, 21);
            this.cboIntegrationGroups.TabIndex = 37;
            // 
            // lblIntGroup
            // 
            this.lblIntGroup.AutoSize = true;
            this.lblIntGroup.Location = new System.Drawing.Point(16, 454);
            this.lblIntGroup.Name = "lblIntGroup";
            this.lblIntGroup.Size = new System.Drawing.Size(90, 13);
            this.lblIntGroup.TabIndex = 36;
            this.lblIntGroup.Text = "Integration group:";
            // 
            // txtMaxPOTotalCost
            // 
            this.txtMaxPOTotalCost.Location = new System.Drawing.Point(160, 296);
            this.txtMaxPOTotalCost.MaxLength = 20;
            this.txtMaxPOTotalCost.Name = "txtMaxPOTotalCost";
            this.txtMaxPOTotalCost.Size = new System.Drawing.Size(168, 20);
            this.txtMaxPOTotalCost.TabIndex = 25;
            // 
            // lblMaxPOTotalCost
            // 
            this.lblMaxPOTotalCost.AutoSize = true;
            this.lblMaxPOTotalCost.Location = new System.Drawing.Point(16, 299);
            this.lblMaxPOTotalCost.Name = "lblMaxPOTotalCost";
            this.lblMaxPOTotalCost.Size = new System.Drawing.Size(94, 13);
            this.lblMaxPOTotalCost.TabIndex = 24;
            this.lblMaxPOTotalCost.Text = "Max PO total cost:";
            // 
            // lblVendorTermsCode
            // 
            this.lblVendorTermsCode.AutoSize = true;
            this.lblVendorTermsCode.Location = new System.Drawing.Point(16, 351);
            this.lblVendorTermsCode.Name = "lblVendorTermsCode";
            this.lblVendorTermsCode.Size = new System.Drawing.Size(99, 13);
            this.lblVendorTermsCode.TabIndex = 28;
            this.lblVendorTermsCode.Text = "Vendor terms code:";
            // 
            // txtVendorNumber
            // 
            this.txtVendorNumber.Location = new System.Drawing.Point(160, 322);
            this.txtVendorNumber.MaxLength = 20;
            this.txtVendorNumber.Name = "txtVendorNumber";
            this.txtVendorNumber.Size = new System.Drawing.Size(168, 20);
            this.txtVendorNumber.TabIndex = 27;
            // 
            // lblVendorNumber
            // 
            this.lblVendorNumber.AutoSize = true;
            this.lblVendorNumber.Location = new System.Drawing.Point(16, 325);
            this.lblVendorNumber.Name = "lblVendorNumber";
            this.lblVendorNumber.Size = new System.Drawing.Size(82, 13);
            this.lblVendorNumber.TabIndex = 26;
            this.lblVendorNumber.Text = "Vendor number:";
            // 
            // txtAPIntegrationAssembly
            // 
            this.txtAPIntegrationAssembly.Location = new System.Drawing.Point(160, 373);
            this.txtAPIntegrationAssembly.MaxLength = 200;
            this.txtAPIntegrationAssembly.Name = "txtAPIntegrationAssembly";
            this.txtAPIntegrationAssembly.Size = new System.Drawing.Size(168, 20);
            this.txtAPIntegrationAssembly.TabIndex = 31;
            // 
            // txtAPIntegrationClass
            // 
            this.txtAPIntegrationClass.Location = new System.Drawing.Point(160, 399);
            this.txtAPIntegrationClass.MaxLength = 200;
            this.txtAPIntegrationClass.Name = "txtAPIntegrationClass";
            this.txtAPIntegrationClass.Size = new System.Drawing.Size(168, 20);
            this.txtAPIntegrationClass.TabIndex = 33;
            // 
            // txtAPIntegrationFilePath
            // 
            this.txtAPIntegrationFilePath.Location = new System.Drawing.Point(160, 425);
            this.txtAPIntegrationFilePath.MaxLength = 200;
            this.txtAPIntegrationFilePath.Name = "txtAPIntegrationFilePath";
            this.txtAPIntegrationFilePath.Size = new System.Drawing.Size(168, 20);
            this.txtAPIntegrationFilePath.TabIndex = 35;
            // 
            // lblAIntegrationAssembly
            // 
            this.lblAIntegrationAssembly.AutoSize = true;
            this.lblAIntegrationAssembly.Location = new System.Drawing.Point(16, 376);
            this.lblAIntegrationAssembly.Name = "lblAIntegrationAssembly";
            this.lblAIntegrationAssembly.Size = new System.Drawing.Size(106, 13);
            this.lblAIntegrationAssembly.TabIndex = 30;
            this.lblAIntegrationAssembly.Text = "Integration assembly:";
            // 
            // lblAIntegrationClass
            // 
            this.lblAIntegrationClass.AutoSize = true;
            this.lblAIntegrationClass.Location = new System.Drawing.Point(16, 402);
            this.lblAIntegrationClass.Name = "lblAIntegrationClass";
            this.lblAIntegrationClass.Size = new System.Drawing.Size(87, 13);
            this.lblAIntegrationClass.TabIndex = 32;
            this.lblAIntegrationClass.Text = "Integration class:";
            // 
            // lblAIntegrationFilePath
            // 
            this.lblAIntegrationFilePath.AutoSize = true;
            this.lblAIntegrationFilePath.Location = new System.Drawing.Point(16, 428);
            this.lblAIntegrationFilePath.Name = "lblAIntegrationFilePath";
            this.lblAIntegrationFilePath.Size = new System.Drawing.Size(100, 13);
            this.lblAIntegrationFilePath.TabIndex = 34;
            this.lblAIntegrationFilePath.Text = "Integration file path:";
            // 
            // txtContactName
            // 
            this.txtContactName.Location = new System.Drawing.Point(160, 36);
            this.txtContactName.MaxLength = 200;
            this.txtContactName.Name = "txtContactName";
            this.txtContactName.Size = new System.Drawing.Size(168, 20);
            this.txtContactName.TabIndex = 3;
            // 
            // lblContactName
            // 
            this.lblContactName.AutoSize = true;
            this.lblContactName.Location = new System.Drawing.Point(16, 40);
            this.lblContactName.Name = "lblContactName";
            this.lblContactName.Size = new System.Drawing.Size(76, 13);
            this.lblContactName.TabIndex = 2;
            this.lblContactName.Text = "Contact name:";
            // 
            // txtFax
            // 
            this.txtFax.Location = new System.Drawing.Point(160, 221);
            this.txtFax.MaxLength = 20;
            this.txtFax.Name = "txtFax";
            this.txtFax.Size = new System.Drawing.Size(168, 20);
            this.txtFax.TabIndex = 19;
            // 
            // lblFax
            // 
            this.lblFax.AutoSize = true;
            this.lblFax.Location = new System.Drawing.Point(16, 225);
            this.lblFax.Name = "lblFax";
            this.lblFax.Size = new System.Drawing.Size(27, 13);
            this.lblFax.TabIndex = 18;
            this.lblFax.Text = "Fax:";
            // 
            // txtPhone
            // 
            this.txtPhone.Location = new System.Drawing.Point(160, 198);
            this.txtPhone.MaxLength = 20;
            this.txtPhone.Name = "txtPhone";
            this.txtPhone.Size = new System.Drawing.Size(168, 20);
            this.txtPhone.TabIndex = 17;
            // 
            // lblPhone
            // 
            this.lblPhone.AutoSize = true;
            this.lblPhone.Location = new System.Drawing.Point(16, 202);
            this.lblPhone.Name = "lblPhone";
            this.lblPhone.Size = new System.Drawing.Size(41, 13);
            this.lblPhone.TabIndex = 16;
            this.lblPhone.Text = "Phone:";
            // 
            // txtZip
            // 
            this.txtZip.Location = new System.Drawing.Point(160, 154);
            this.txtZip.MaxLength = 10;
            this.txtZip.Name = "txtZip";
            this.txtZip.Size = new System.Drawing.Size(168, 20);
            this.txtZip.TabIndex = 13;
            // 
            // lblZip
            // 
            this.lblZip.AutoSize = true;
            this.lblZip.Location = new System.Drawing.Point(16, 158);
            this.lblZip.Name = "lblZip";
            this.lblZip.Size = new System.Drawing.Size(25, 13);
            this.lblZip.TabIndex = 12;
            this.lblZip.Text = "Zip:";
            // 
            // txtState
            // 
            this.txtState.Location = new System.Drawing.Point(160, 131);
            this.txtState.MaxLength = 5;
            this.txtState.Name = "txtState";
            this.txtState.Size = new System.Drawing.Size(168, 20);
            this.txtState.TabIndex = 11;
            // 
            // lblState
            // 
            this.lblState.AutoSize = true;
            this.lblState.Location = new System.Drawing.Point(16, 135);
            this.lblState.Name = "lblState";
            this.lblState.Size = new System.Drawing.Size(35, 13);
            this.lblState.TabIndex = 10;
            this.lblState.Text = "State:";
            // 
            // txtCity
            // 
            this.txtCity.Location = new System.Drawing.Point(160, 106);
            this.txtCity.MaxLength = 50;
            this.txtCity.Name = "txtCity";
            this.txtCity.Size = new System.Drawing.Size(168, 20);
            this.txtCity.TabIndex = 9;
            // 
            // lblCity4
            // 
            this.lblCity4.AutoSize = true;
            this.lblCity4.Location = new System.Drawing.Point(16, 110);
            this.lblCity4.Name = "lblCity4";
            this.lblCity4.Size = new System.Drawing.Size(27, 13);
            this.lblCity4.TabIndex = 8;
            this.lblCity4.Text = "City:";
            // 
            // txtAddress2
            // 
            this.txtAddress2.Location = new System.Drawing.Point(160, 83);
            this.txtAddress2.MaxLength = 200;
            this.txtAddress2.Name = "txtAddress2";
            this.txtAddress2.Size = new System.Drawing.Size(168, 20);
            this.txtAddress2.TabIndex = 7;
            // 
            // lblAddress2
            // 
            this.lblAddress2.AutoSize = true;
            this.lblAddress2.Location = new System.Drawing.Point(16, 87);
            this.lblAddress2.Name = "lblAddress2";
            this.lblAddress2.Size = new System.Drawing.Size(57, 13);
            this.lblAddress2.TabIndex = 6;
            this.lblAddress2.Text = "Address 2:";
            // 
            // txtAddress1
            // 
            this.txtAddress1.Location = new System.Drawing.Point(160, 60);
            this.txtAddress1.MaxLength = 200;
            this.txtAddress1.Name = "txtAddress1";
            this.txtAddress1.Size = new System.Drawing.Size(168, 20);
            this.txtAddress1.TabIndex = 5;
            // 
            // lblAddress1
            // 
            this.lblAddress1.AutoSize = true;
            this.lblAddress1.Location = new System.Drawing.Point(16, 64);
            this.lblAddress1.Name = "lblAddress1";
            this.lblAddress1.Size = new System.Drawing.Size(57, 13);
            this.lblAddress1.TabIndex = 4;
            this.lblAddress1.Text = "Address 1:";
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(160, 13);
            this.txtName.MaxLength = 200;
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(168, 20);
            this.txtName.TabIndex = 1;
            // 
            // lblVendor
            // 
            this.lblVendor.AutoSize = true;
            this.lblVendor.Location = new System.Drawing.Point(16, 17);
            this.lblVendor.Name = "lblVendor";
            this.lblVendor.Size = new System.Drawing.Size(38, 13);
            this.lblVendor.TabIndex = 0;
            this.lblVendor.Text = "Name:";
            // 
            // lblEmail
            // 
            this.lblEmail.AutoSize = true;
            this.lblEmail.Location = new System.Drawing.Point(16, 249);
            this.lblEmail.Name = "lblEmail";
            this.lblEmail.Size = new System.Drawing.Size(35, 13);
            this.lblEmail.TabIndex = 20;
            this.lblEmail.Text = "Email:";
            // 
            // txtEmail
            // 
            this.txtEmail.Location = new System.Drawing.Point(160, 245);
            this.txtEmail.MaxLength = 100;
            this.txtEmail.Name = "txtEmail";
            this.txtEmail.Size = new System.Drawing.Size(168, 20);
            this.txtEmail.TabIndex = 21;
            // 
            // lblPOMethod
            // 
            this.lblPOMethod.AutoSize = true;
            this.lblPOMethod.Location = new System.Drawing.Point(16, 273);
            this.lblPOMethod.Name = "lblPOMethod";
            this.lblPOMethod.Size = new System.Drawing.Size(63, 13);
            this.lblPOMethod.TabIndex = 22;
            this.lblPOMethod.Text = "PO method:";
            // 
            // grpAccountPayable
            // 
            this.grpAccountPayable.Controls.Add(this.txtAPCountry);
            this.grpAccountPayable.Controls.Add(this.lblACountry);
            this.grpAccountPayable.Controls.Add(this.cbxCurrency);
            this.grpAccountPayable.Controls.Add(this.lblCurrency);
            this.grpAccountPayable.Controls.Add(this.txtAPVendorNumber);
            this.grpAccountPayable.Controls.Add(this.lblAVendorNumber);
            this.grpAccountPayable.Controls.Add(this.txtAPFax);
            this.grpAccountPayable.Controls.Add(this.lblAFax);
            this.grpAccountPayable.Controls.Add(this.txtAPPhone);
            this.grpAccountPayable.Controls.Add(this.lblAPhone);
            this.grpAccountPayable.Controls.Add(this.txtAPZip);
            this.grpAccountPayable.Controls.Add(this.lblAZip);
            this.grpAccountPayable.Controls.Add(this.txtAPState);
            this.grpAccountPayable.Controls.Add(this.lblAState);
            this.grpAccountPayable.Controls.Add(this.txtAPCity);
            this.grpAccountPayable.Controls.Add(this.lblACity);
            this.grpAccountPayable.Controls.Add(this.txtAPAddress2);
            this.grpAccountPayable.Controls.Add(this.lblAAddress2);
            this.grpAccountPayable.Controls.Add(this.txtAPAddress1);
            this.grpAccountPayable.Controls.Add(this.lblAAddress1);
            this.grpAccountPayable.Controls.Add(this.txtAPName);
            this.grpAccountPayable.Controls.Add(this.lblAName);
            this.grpAccountPayable.Location = new System.Drawing.Point(358, 3);
            this.grpAccountPayable.Name = "grpAccountPayable";
            this.grpAccountPayable.Size = new System.Drawing.Size(400, 281);
            this.grpAccountPayable.TabIndex = 1;
            this.grpAccountPayable.TabStop = false;
            this.grpAccountPayable.Text = "Account Payable Details:";
            // 
            // txtAPCountry
            // 
            this.txtAPCountry.Location = new System.Drawing.Point(160, 154);
            this.txtAPCountry.MaxLength = 50;
            this.txtAPCountry.Name = "txtAPCountry";
            this.txtAPCountry.Size = new System.Drawing.Size(168, 20);
            this.txtAPCountry.TabIndex = 13;
            // 
            // lblACountry
            // 
            this.lblACountry.AutoSize = true;
            this.lblACountry.Location = new System.Drawing.Point(16, 157);
            this.lblACountry.Name = "lblACountry";
            this.lblACountry.Size = new System.Drawing.Size(46, 13);
            this.lblACountry.TabIndex = 12;
            this.lblACountry.Text = "Country:";
            // 
            // cbxCurrency
            // 
            this.cbxCurrency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxCurrency.FormattingEnabled = true;
            this.cbxCurrency.Location = new System.Drawing.Point(160, 245);
            this.cbxCurrency.Name = "cbxCurrency";
            this.cbxCurrency.Size = new System.Drawing.Size(168, 21);
            this.cbxCurrency.TabIndex = 21;
            this.cbxCurrency.Visible = false;
            // 
            // lblCurrency
            // 
            this.lblCurrency.AutoSize = true;
            this.lblCurrency.Location = new System.Drawing.Point(16, 249);
            this.lblCurrency.Name = "lblCurrency";
            this.lblCurrency.Size = new System.Drawing.Size(52, 13);
            this.lblCurrency.TabIndex = 20;
            this.lblCurrency.Text = "Currency:";
            this.lblCurrency.Visible = false;
            // 
            // txtAPVendorNumber
            // 
            this.txtAPVendorNumber.Location = new System.Drawing.Point(160, 221);
            this.txtAPVendorNumber.MaxLength = 20;
            this.txtAPVendorNumber.Name = "txtAPVendorNumber";
            this.txtAPVendorNumber.Size = new System.Drawing.Size(168, 20);
            this.txtAPVendorNumber.TabIndex = 19;
            // 
            // lblAVendorNumber
            // 
            this.lblAVendorNumber.AutoSize = true;
            this.lblAVendorNumber.Location = new System.Drawing.Point(16, 225);
            this.lblAVendorNumber.Name = "lblAVendorNumber";
            this.lblAVendorNumber.Size = new System.Drawing.Size(82, 13);
            this.lblAVendorNumber.TabIndex = 18;
            this.lblAVendorNumber.Text = "Vendor number:";
            // 
            // txtAPFax
            // 
            this.txtAPFax.Location = new System.Drawing.Point(160, 198);
            this.txtAPFax.MaxLength = 20;
            this.txtAPFax.Name = "txtAPFax";
            this.txtAPFax.Size = new System.Drawing.Size(168, 20);
            this.txtAPFax.TabIndex = 17;
            // 
            // lblAFax
            // 
            this.lblAFax.AutoSize = true;
            this.lblAFax.Location = new System.Drawing.Point(16, 202);
            this.lblAFax.Name = "lblAFax";
            this.lblAFax.Size = new System.Drawing.Size(27, 13);
            this.lblAFax.TabIndex = 16;
            this.lblAFax.Text = "Fax:";
            // 
            // txtAPPhone
            // 
            this.txtAPPhone.Location = new System.Drawing.Point(160, 177);
            this.txtAPPhone.MaxLength = 20;
            this.txtAPPhone.Name = "txtAPPhone";
            this.txtAPPhone.Size = new System.Drawing.Size(168, 20);
            this.txtAPPhone.TabIndex = 15;
            // 
            // lblAPhone
            // 
            this.lblAPhone.AutoSize = true;
            this.lblAPhone.Location = new System.Drawing.Point(16, 181);
            this.lblAPhone.Name = "lblAPhone";
            this.lblAPhone.Size = new System.Drawing.Size(41, 13);
            this.lblAPhone.TabIndex = 14;
            this.lblAPhone.Text = "Phone:";
            // 
            // txtAPZip
            // 
            this.txtAPZip.Location = new System.Drawing.Point(160, 131);
            this.txtAPZip.MaxLength = 10;
            this.txtAPZip.Name = "txtAPZip";
            this.txtAPZip.Size = new System.Drawing.Size(168, 20);
            this.txtAPZip.TabIndex = 11;
            // 
            // lblAZip
            // 
            this.lblAZip.AutoSize = true;
            this.lblAZip.Location = new System.Drawing.Point(16, 135);
            this.lblAZip.Name = "lblAZip";
            this.lblAZip.Size = new System.Drawing.Size(25, 13);
            this.lblAZip.TabIndex = 10;
            this.lblAZip.Text = "Zip:";
            // 
            // txtAPState
            // 
            this.txtAPState.Location = new System.Drawing.Point(160, 106);
            this.txtAPState.MaxLength = 5;
            this.txtAPState.Name = "txtAPState";
            this.txtAPState.Size = new System.Drawing.Size(168, 20);
            this.txtAPState.TabIndex = 9;
            // 
            // lblAState
            // 
            this.lblAState.AutoSize = true;
            this.lblAState.Location = new System.Drawing.Point(16, 110);
            this.lblAState.Name = "lblAState";
            this.lblAState.Size = new System.Drawing.Size(35, 13);
            this.lblAState.TabIndex = 8;
            this.lblAState.Text = "State:";
            // 
            // txtAPCity
            // 
            this.txtAPCity.Location = new System.Drawing.Point(160, 83);
            this.txtAPCity.MaxLength = 50;
            this.txtAPCity.Name = "txtAPCity";
            this.txtAPCity.Size = new System.Drawing.Size(168, 20);
            this.txtAPCity.TabIndex = 7;
            // 
            // lblACity
            // 
            this.lblACity.AutoSize = true;
            this.lblACity.Location = new System.Drawing.Point(16, 87);
            this.lblACity.Name = "lblACity";
            this.lblACity.Size = new System.Drawing.Size(27, 13);
            this.lblACity.TabIndex = 6;
            this.lblACity.Text = "City:";
            // 
            // txtAPAddress2
            // 
            this.txtAPAddress2.Location = new System.Drawing.Point(160, 60);
            this.txtAPAddress2.MaxLength = 200;
            this.txtAPAddress2.Name = "txtAPAddress2";
            this.txtAPAddress2.Size = new System.Drawing.Size(168, 20);
            this.txtAPAddress2.TabIndex = 5;
            // 
            // lblAAddress2
            // 
            this.lblAAddress2.AutoSize = true;
            this.lblAAddress2.Location = new System.Drawing.Point(16, 64);
            this.lblAAddress2.Name = "lblAAddress2";
            this.lblAAddress2.Size = new System.Drawing.Size(57, 13);
            this.lblAAddress2.TabIndex = 4;
            this.lblAAddress2.Text = "Address 2:";
            // 
            // txtAPAddress1
            // 
            this.txtAPAddress1.Location = new System.Drawing.Point(160, 36);
            this.txtAPAddress1.MaxLength = 200;
            this.txtAPAddress1.Name = "txtAPAddress1";
            this.txtAPAddress1.Size = new System.Drawing.Size(168, 20);
            this.txtAPAddress1.TabIndex = 3;
            // 
            // lblAAddress1
            // 
            this.lblAAddress1.AutoSize = true;
            this.lblAAddress1.Location = new System.Drawing.Point(16, 40);
            this.lblAAddress1.Name = "lblAAddress1";
            this.lblAAddress1.Size = new System.Drawing.Size(57, 13);
            this.lblAAddress1.TabIndex = 2;
            this.lblAAddress1.Text = "Address 1:";
            // 
            // txtAPName
            // 
            this.txtAPName.Location = new System.Drawing.Point(160, 13);
            this.txtAPName.MaxLength = 200;
            this.txtAPName.Name = "txtAPName";
            this.txtAPName.Size = new System.Drawing.Size(168, 20);
            this.txtAPName.TabIndex = 1;
            // 
            // lblAName
            // 
            this.lblAName.AutoSize = true;
            this.lblAName.Location = new System.Drawing.Point(16, 17);
            this.lblAName.Name = "lblAName";
            this.lblAName.Size = new System.Drawing.Size(38, 13);
            this.lblAName.TabIndex = 0;
            this.lblAName.Text = "Name:";
            // 
            // grpDealerVendor
            // 
            this.grpDealerVendor.Controls.Add(this.btnSelectIcon);
            this.grpDealerVendor.Controls.Add(this.pctIcon);
            this.grpDealerVendor.Controls.Add(this.lblIcon);
            this.grpDealerVendor.Controls.Add(this.lblStatus);
            this.grpDealerVendor.Controls.Add(this.lblType);
            this.grpDealerVendor.Controls.Add(this.cbxStatus);
            this.grpDealerVendor.Controls.Add(this.cbxType);
            this.grpDealerVendor.Controls.Add(this.cbxDealerVendors);
            this.grpDealerVendor.Controls.Add(this.lblAssociation);
            this.grpDealerVendor.Location = new System.Drawing.Point(358, 301);
            this.grpDealerVendor.Name = "grpDealerVendor";
            this.grpDealerVendor.Size = new System.Drawing.Size(400, 121);
            this.grpDealerVendor.TabIndex = 2;
            this.grpDealerVendor.TabStop = false;
            this.grpDealerVendor.Text = "Dealer Vendor Details:";
            // 
            // btnSelectIcon
            // 
            this.btnSelectIcon.Location = new System.Drawing.Point(256, 91);
            this.btnSelectIcon.Name = "btnSelectIcon";
            this.btnSelectIcon.Size = new System.Drawing.Size(72, 23);
            this.btnSelectIcon.TabIndex = 7;
            this.btnSelectIcon.Text = "Select &Icon";
            this.btnSelectIcon.UseVisualStyleBackColor = true;
            this.btnSelectIcon.Click += new System.EventHandler(this.btnSelectIcon_Click);
            // 
            // pctIcon
            // 
            this.pctIcon.Location = new System.Drawing.Point(228, 92);
            this.pctIcon.Name = "pctIcon";
            this.pctIcon.Size = new System.Drawing.Size(22, 22);
            this.pctIcon.TabIndex = 7;
            this.pctIcon.TabStop = false;
            // 
            // lblIcon
            // 
            this.lblIcon.AutoSize = true;
            this.lblIcon.Location = new System.Drawing.Point(18, 95);
            this.lblIcon.Name = "lblIcon";
            this.lblIcon.Size = new System.Drawing.Size(31, 13);
            this.lblIcon.TabIndex = 6;
            this.lblIcon.Text = "Icon:";
            // 
            // lblStatus
            // 
            this.lblStatus.AutoSize = true;
            this.lblStatus.Location = new System.Drawing.Point(18, 71);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(40, 13);
            this.lblStatus.TabIndex = 4;
            this.lblStatus.Text = "Status:";
            // 
            // lblType
            // 
            this.lblType.AutoSize = true;
            this.lblType.Location = new System.Drawing.Point(18, 48);
            this.lblType.Name = "lblType";
            this.lblType.Size = new System.Drawing.Size(34, 13);
            this.lblType.TabIndex = 2;
            this.lblType.Text = "Type:";
            // 
            // cbxStatus
            // 
            this.cbxStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxStatus.FormattingEnabled = true;
            this.cbxStatus.Location = new System.Drawing.Point(162, 68);
            this.cbxStatus.Name = "cbxStatus";
            this.cbxStatus.Size = new System.Drawing.Size(166, 21);
            this.cbxStatus.TabIndex = 5;
            // 
            // cbxType
            // 
            this.cbxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxType.FormattingEnabled = true;
            this.cbxType.Location = new System.Drawing.Point(162, 45);
            this.cbxType.Name = "cbxType";
            this.cbxType.Size = new System.Drawing.Size(166, 21);
            this.cbxType.TabIndex = 3;
            // 
            // cbxDealerVendors
            // 
            this.cbxDealerVendors.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDealerVendors.FormattingEnabled = true;
            this.cbxDealerVendors.Location = new System.Drawing.Point(162, 21);
            this.cbxDealerVendors.Name = "cbxDealerVendors";
            this.cbxDealerVendors.Size = new System.Drawing.Size(166, 21);
            this.cbxDealerVendors.TabIndex = 1;
            this.cbxDealerVendors.SelectedIndexChanged += new System.EventHandler(this.cbxDealerVendors_SelectedIndexChanged);
            // 
            // lblAssociation
            // 
            this.lblAssociation.AutoSize = true;
            this.lblAssociation.Location = new System.Drawing.Point(18, 24);
            this.lblAssociation.Name = "lblAssociation";
            this.lblAssociation.Size = new System.Drawing.Size(62, 13);
            this.lblAssociation.TabIndex = 0;
            this.lblAssociation.Text = "Assocation:";
            // 
            // openFileDialogIcon
            // 
            this.openFileDialogIcon.Filter = "\"Image files (.jpg, .jpeg, .bmp, .gif, .png, .ico, .icon)|*.jpg;*.jpeg;*.bmp;*.gif;*.png;*.ico;*.icon\"";
            // 
            // grpLandedCosts
            // 
            this.grpLandedCosts.Controls.Add(this.dgvLandedCosts);
            this.grpLandedCosts.Location = new System.Drawing.Point(8, 170);
            this.grpLandedCosts.MinimumSize = new System.Drawing.Size(100, 120);
            this.grpLandedCosts.Name = "grpLandedCosts";
            this.grpLandedCosts.Size = new System.Drawing.Size(799, 122);
            this.grpLandedCosts.TabIndex = 1;
            this.grpLandedCosts.TabStop = false;
            this.grpLandedCosts.Text = "Landed Costs";
            // 
            // dgvLandedCosts
            // 
            this.dgvLandedCosts.AllowUserToAddRows = false;
            this.dgvLandedCosts.AllowUserToDeleteRows = false;
            this.dgvLandedCosts.AllowUserToResizeRows = false;
            this.dgvLandedCosts.BackgroundColor = System.Drawing.SystemColors.Window;
            landedHeaderStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            landedHeaderStyle.BackColor = System.Drawing.SystemColors.Control;
            landedHeaderStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            landedHeaderStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            landedHeaderStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            landedHeaderStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            landedHeaderStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvLandedCosts.ColumnHeadersDefaultCellStyle = landedHeaderStyle;
            this.dgvLandedCosts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLandedCosts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LandedCostUse,
            this.LandedCostTemplateID,
            this.LandedCostName,
            this.LandedCostDescription,
            this.AlwaysApply});
            landedCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            landedCellStyle.BackColor = System.Drawing.SystemColors.Window;
            landedCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            landedCellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            landedCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            landedCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            landedCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvLandedCosts.DefaultCellStyle = landedCellStyle;
            this.dgvLandedCosts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvLandedCosts.Location = new System.Drawing.Point(3, 16);
            this.dgvLandedCosts.Name = "dgvLandedCosts";
            landedRowHeaderStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            landedRowHeaderStyle.BackColor = System.Drawing.SystemColors.Control;
            landedRowHeaderStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            landedRowHeaderStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            landedRowHeaderStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            landedRowHeaderStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            landedRowHeaderStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvLandedCosts.RowHeadersDefaultCellStyle = landedRowHeaderStyle;
            this.dgvLandedCosts.RowHeadersVisible = false;
            this.dgvLandedCosts.Size = new System.Drawing.Size(793, 103);
            this.dgvLandedCosts.TabIndex = 0;
            this.dgvLandedCosts.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvLandedCosts_CurrentCellDirtyStateChanged);
            // 
            // LandedCostUse
            // 
            this.LandedCostUse.DataPropertyName = "UseForVendor";
            this.LandedCostUse.HeaderText = "Use";
            this.LandedCostUse.Name = "LandedCostUse";
            this.LandedCostUse.Width = 40;
            // 
            // LandedCostTemplateID
            // 
            this.LandedCostTemplateID.DataPropertyName = "LandedCostTemplateID";
            this.LandedCostTemplateID.HeaderText = "Number";
            this.LandedCostTemplateID.Name = "LandedCostTemplateID";
            this.LandedCostTemplateID.ReadOnly = true;
            this.LandedCostTemplateID.Width = 175;
            // 
            // LandedCostName
            // 
            this.LandedCostName.DataPropertyName = "Name";
            this.LandedCostName.HeaderText = "Name";
            this.LandedCostName.Name = "LandedCostName";
            this.LandedCostName.ReadOnly = true;
            this.LandedCostName.Width = 150;
            // 
            // LandedCostDescription
            // 
            this.LandedCostDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.LandedCostDescription.DataPropertyName = "Description";
            this.LandedCostDescription.HeaderText = "Description";
            this.LandedCostDescription.Name = "LandedCostDescription";
            this.LandedCostDescription.ReadOnly = true;
            // 
            // AlwaysApply
            // 
            this.AlwaysApply.DataPropertyName = "AlwaysApply";
            this.AlwaysApply.HeaderText = "AlwaysApply";
            this.AlwaysApply.Name = "AlwaysApply";
            this.AlwaysApply.Visible = false;
            // 
            // pnlDetails
            // 
            this.pnlDetails.Controls.Add(this.grpVendorDetails);
            this.pnlDetails.Controls.Add(this.grpDealerVendor);
            this.pnlDetails.Controls.Add(this.grpAccountPayable);
            this.pnlDetails.Location = new System.Drawing.Point(0, 30);
            this.pnlDetails.Name = "pnlDetails";
            this.pnlDetails.Size = new System.Drawing.Size(829, 661);
            this.pnlDetails.TabIndex = 0;
            // 
            // grpDiscounts
            // 
            this.grpDiscounts.Controls.Add(this.dgvDiscounts);
            this.grpDiscounts.Location = new System.Drawing.Point(8, 296);
            this.grpDiscounts.MinimumSize = new System.Drawing.Size(100, 120);
            this.grpDiscounts.Name = "grpDiscounts";
            this.grpDiscounts.Size = new System.Drawing.Size(799, 120);
            this.grpDiscounts.TabIndex = 2;
            this.grpDiscounts.TabStop = false;
            this.grpDiscounts.Text = "Discounts";
            // 
            // dgvDiscounts
            // 
            this.dgvDiscounts.AllowUserToAddRows = false;
            this.dgvDiscounts.AllowUserToDeleteRows = false;
            this.dgvDiscounts.AllowUserToResizeRows = false;
            this.dgvDiscounts.BackgroundColor = System.Drawing.SystemColors.Window;
            discountHeaderStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            discountHeaderStyle.BackColor = System.Drawing.SystemColors.Control;
            discountHeaderStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            discountHeaderStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            discountHeaderStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            discountHeaderStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            discountHeaderStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvDiscounts.ColumnHeadersDefaultCellStyle = discountHeaderStyle;
            this.dgvDiscounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvDiscounts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chDiscountUse,
            this.chDiscountTemplateID,
            this.chDiscountName,
            this.chDiscountDescription,
            this.chDiscountAlwaysApply});
            discountCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            discountCellStyle.BackColor = System.Drawing.SystemColors.Window;
            discountCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            discountCellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            discountCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            discountCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            discountCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvDiscounts.DefaultCellStyle = discountCellStyle;
            this.dgvDiscounts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvDiscounts.Location = new System.Drawing.Point(3, 16);
            this.dgvDiscounts.Name = "dgvDiscounts";
            discountRowHeaderStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            discountRowHeaderStyle.BackColor = System.Drawing.SystemColors.Control;
            discountRowHeaderStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            discountRowHeaderStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            discountRowHeaderStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            discountRowHeaderStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            discountRowHeaderStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvDiscounts.RowHeadersDefaultCellStyle = discountRowHeaderStyle;
            this.dgvDiscounts.RowHeadersVisible = false;
            this.dgvDiscounts.Size = new System.Drawing.Size(793, 101);
            this.dgvDiscounts.TabIndex = 0;
            this.dgvDiscounts.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvDiscounts_CurrentCellDirtyStateChanged);
            // 
            // chDiscountUse
            // 
            this.chDiscountUse.DataPropertyName = "UseForVendor";
            this.chDiscountUse.FalseValue = "0";
            this.chDiscountUse.HeaderText = "Use";
            this.chDiscountUse.Name = "chDiscountUse";
            this.chDiscountUse.TrueValue = "1";
            this.chDiscountUse.Width = 40;
            // 
            // chDiscountTemplateID
            // 
            this.chDiscountTemplateID.DataPropertyName = "VendorDiscountTemplateID";
            this.chDiscountTemplateID.HeaderText = "Number";
            this.chDiscountTemplateID.Name = "chDiscountTemplateID";
            this.chDiscountTemplateID.ReadOnly = true;
            this.chDiscountTemplateID.Width = 175;
            // 
            // chDiscountName
            // 
            this.chDiscountName.DataPropertyName = "Name";
            this.chDiscountName.HeaderText = "Name";
            this.chDiscountName.Name = "chDiscountName";
            this.chDiscountName.ReadOnly = true;
            this.chDiscountName.Width = 150;
            // 
            // chDiscountDescription
            // 
            this.chDiscountDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.chDiscountDescription.DataPropertyName = "Description";
            this.chDiscountDescription.HeaderText = "Description";
            this.chDiscountDescription.Name = "chDiscountDescription";
            this.chDiscountDescription.ReadOnly = true;
            // 
            // chDiscountAlwaysApply
            // 
            this.chDiscountAlwaysApply.DataPropertyName = "AlwaysApply";
            this.chDiscountAlwaysApply.HeaderText = "AlwaysApply";
            this.chDiscountAlwaysApply.Name = "chDiscountAlwaysApply";
            this.chDiscountAlwaysApply.Visible = false;
            // 
            // pnlOptions
            // 
            this.pnlOptions.Controls.Add(this.grpVendorParts);
            this.pnlOptions.Controls.Add(this.grpDiscounts);
            this.pnlOptions.Controls.Add(this.grpLandedCosts);
            this.pnlOptions.Location = new System.Drawing.Point(0, 690);
            this.pnlOptions.Name = "pnlOptions";
            this.pnlOptions.Size = new System.Drawing.Size(829, 450);
            this.pnlOptions.TabIndex = 1;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.toolStrip1);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(829, 31);
            this.panel1.TabIndex = 5;
            // 
            // toolStrip1
            // 
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnSave,
            this.tsbtnClose});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(829, 25);
            this.toolStrip1.TabIndex = 0;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // tsbtnSave
            // 
            this.tsbtnSave.Image = global::ZALDETIA.VendorControl.Properties.Resources.XPSave;
            this.tsbtnSave.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSave.Name = "tsbtnSave";
            this.tsbtnSave.Size = new System.Drawing.Size(51, 22);
            this.tsbtnSave.Text = "Save";
            this.tsbtnSave.Click += new System.EventHandler(this.tsbtnSave_Click);
            // 
            // tsbtnClose
            // 
            this.tsbtnClose.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbtnClose.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnClose.Image")));
            this.tsbtnClose.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnClose.Name = "tsbtnClose";
            this.tsbtnClose.Size = new System.Drawing.Size(40, 22);
            this.tsbtnClose.Text = "Close";
            this.tsbtnClose.Click += new System.EventHandler(this.tsbtnClose_Click);
            // 
            // AddEditVendor
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.pnlOptions);
            this.Controls.Add(this.pnlDetails);
            this.Name = "AddEditVendor";
            this.Size = new System.Drawing.Size(789, 841);
            this.Load += new System.EventHandler(this.AddEditVendor_Load);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.grpVendorParts.ResumeLayout(false);
            this.pnlVendorParts.ResumeLayout(false);
            this.pnlVendorPartsListView.ResumeLayout(false);
            this.pnlVendorPartsToolstrip.ResumeLayout(false);
            this.pnlVendorPartsToolstrip.PerformLayout();
            this.tsVendorParts.ResumeLayout(false);
            this.tsVendorParts.PerformLayout();
            this.grpVendorDetails.ResumeLayout(false);
            this.grpVendorDetails.PerformLayout();
            this.grpPTOPurchaseOrders.ResumeLayout(false);
            this.grpPTOPurchaseOrders.PerformLayout();
            this.grpAccountPayable.ResumeLayout(false);
            this.grpAccountPayable.PerformLayout();
            this.grpDealerVendor.ResumeLayout(false);
            this.grpDealerVendor.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).EndInit();
            this.grpLandedCosts.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).EndInit();
            this.pnlDetails.ResumeLayout(false);
            this.grpDiscounts.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvDiscounts)).EndInit();
            this.pnlOptions.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.GroupBox grpVendorParts;
        private System.Windows.Forms.ListView lvVendorParts;
        private System.Windows.Forms.ColumnHeader colCost;
        private System.Windows.Forms.ColumnHeader colInvItemCode;
        private System.Windows.Forms.ColumnHeader colInvItemGroup;
        private System.Windows.Forms.ColumnHeader colPartNumber;
        private System.Windows.Forms.ColumnHeader colDescription;
        private System.Windows.Forms.ColumnHeader colItemCategory;
        private System.Windows.Forms.GroupBox grpVendorDetails;
        private System.Windows.Forms.TextBox txtContactName;
        private System.Windows.Forms.TextBox txtFax;
        private System.Windows.Forms.TextBox txtPhone;
        private System.Windows.Forms.TextBox txtZip;
        private System.Windows.Forms.TextBox txtState;
        private System.Windows.Forms.TextBox txtCity;
        private System.Windows.Forms.TextBox txtAddress2;
        private System.Windows.Forms.TextBox txtAddress1;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.GroupBox grpAccountPayable;
        private System.Windows.Forms.TextBox txtAPVendorNumber;
        private System.Windows.Forms.TextBox txtAPFax;
        private System.Windows.Forms.TextBox txtAPPhone;
        private System.Windows.Forms.TextBox txtAPZip;
        private System.Windows.Forms.TextBox txtAPState;
        private System.Windows.Forms.TextBox txtAPCity;
        private System.Windows.Forms.TextBox txtAPAddress2;
        private System.Windows.Forms.TextBox txtAPAddress1;
        private System.Windows.Forms.TextBox txtAPName;
        private System.Windows.Forms.Label lblFax;
        private System.Windows.Forms.Label lblEmail;
        private System.Windows.Forms.TextBox txtEmail;
        private System.Windows.Forms.Label lblContactName;
        private System.Windows.Forms.Label lblPhone;
        private System.Windows.Forms.Label lblZip;
        private System.Windows.Forms.Label lblState;
        private System.Windows.Forms.Label lblCity4;
        private System.Windows.Forms.Label lblAddress2;
        private System.Windows.Forms.Label lblAddress1;
        private System.Windows.Forms.Label lblVendor;
        private System.Windows.Forms.Label lblAVendorNumber;
        private System.Windows.Forms.Label lblAFax;
        private System.Windows.Forms.Label lblAPhone;
        private System.Windows.Forms.Label lblAZip;
        private System.Windows.Forms.Label lblAState;
        private System.Windows.Forms.Label lblACity;
        private System.Windows.Forms.Label lblAAddress2;
        private System.Windows.Forms.Label lblAAddress1;
        private System.Windows.Forms.Label lblAName;
        private System.Windows.Forms.Label lblPOMethod;
        private System.Windows.Forms.ComboBox cbxCurrency;
        private System.Windows.Forms.Label lblCurrency;
        private System.Windows.Forms.GroupBox grpDealerVendor;
        private System.Windows.Forms.Label lblAssociation;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.Label lblType;
        private System.Windows.Forms.ComboBox cbxStatus;
        private System.Windows.Forms.ComboBox cbxType;
        private System.Windows.Forms.ComboBox cbxDealerVendors;
        private System.Windows.Forms.PictureBox pctIcon;
        private System.Windows.Forms.Label lblIcon;
        private System.Windows.Forms.Button btnSelectIcon;
        private System.Windows.Forms.OpenFileDialog openFileDialogIcon;
        private System.Windows.Forms.Panel pnlDetails;
        private System.Windows.Forms.GroupBox grpLandedCosts;
        private System.Windows.Forms.DataGridView dgvLandedCosts;
        private System.Windows.Forms.TextBox txtMaxPOTotalCost;
        private System.Windows.Forms.Label lblMaxPOTotalCost;
        private System.Windows.Forms.Label lblVendorTermsCode;
        private System.Windows.Forms.TextBox txtVendorNumber;
        private System.Windows.Forms.Label lblVendorNumber;
        private System.Windows.Forms.TextBox txtAPIntegrationAssembly;
        private System.Windows.Forms.TextBox txtAPIntegrationClass;
        private System.Windows.Forms.TextBox txtAPIntegrationFilePath;
        private System.Windows.Forms.Label lblAIntegrationAssembly;
        private System.Windows.Forms.Label lblAIntegrationClass;
        private System.Windows.Forms.Label lblAIntegrationFilePath;
        private System.Windows.Forms.GroupBox grpDiscounts;
        private System.Windows.Forms.DataGridView dgvDiscounts;
        private System.Windows.Forms.DataGridViewCheckBoxColumn LandedCostUse;
        private System.Windows.Forms.DataGridViewTextBoxColumn LandedCostTemplateID;
        private System.Windows.Forms.DataGridViewTextBoxColumn LandedCostName;
        private System.Windows.Forms.DataGridViewTextBoxColumn LandedCostDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn AlwaysApply;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chDiscountUse;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDiscountTemplateID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDiscountName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDiscountDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn chDiscountAlwaysApply;
        private System.Windows.Forms.Label lblIntGroup;
        private System.Windows.Forms.ComboBox cboIntegrationGroups;
        private System.Windows.Forms.GroupBox grpPTOPurchaseOrders;
        private System.Windows.Forms.CheckBox chkSendAutoPTOPurchaseOrders;
        private System.Windows.Forms.CheckBox chkSeparateAutoPTOPurchaseOrdersBySalesOrder;
        private System.Windows.Forms.Label lblAutoPTOPurchaseOrdersReport;
        private System.Windows.Forms.Label lblAutoPTOPurchaseOrdersFreightOnBoard;
        private System.Windows.Forms.Label lblAutoPTOPurchaseOrdersShippingMethod;
        private System.Windows.Forms.CheckBox chkAutoCreatePTOPurchaseOrders;
        private System.Windows.Forms.Panel pnlOptions;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbtnSave;
        private System.Windows.Forms.ToolStrip tsVendorParts;
        private System.Windows.Forms.ToolStripButton tsbtnVendorPartAdd;
        private System.Windows.Forms.ToolStripButton tsbtnVendorPartEdit;
        private System.Windows.Forms.ToolStripButton tsbtnVendorPartDelete;
        private System.Windows.Forms.Panel pnlVendorParts;
        private System.Windows.Forms.Panel pnlVendorPartsToolstrip;
        private System.Windows.Forms.Panel pnlVendorPartsListView;
        private System.Windows.Forms.ToolStripButton tsbtnClose;
        private System.Windows.Forms.ComboBox cboAutoPTOPurchaseOrdersFreightOnBoard;
        private System.Windows.Forms.ComboBox cboAutoPTOPurchaseOrdersShippingMethod;
        private System.Windows.Forms.ComboBox cboAutoPTOPurchaseOrdersReport;
        private System.Windows.Forms.ComboBox cbxTermsCode;
        private System.Windows.Forms.ComboBox cbbPOFaxEmailMethod;
        private System.Windows.Forms.TextBox txtCountry;
        private System.Windows.Forms.Label lblCountry;
        private System.Windows.Forms.TextBox txtAPCountry;
        private System.Windows.Forms.Label lblACountry;
        private System.Windows.Forms.ColumnHeader colItemLocation;
    }
}
