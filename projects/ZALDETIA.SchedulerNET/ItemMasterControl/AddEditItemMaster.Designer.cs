namespace ZALDETIA.ItemMasterControl
{
    partial class AddEditItemMaster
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AddEditItemMaster));
            this.gbxIdentifiers = new System.Windows.Forms.GroupBox();
            this.chkEdit = new System.Windows.Forms.CheckBox();
            this.lblBrand = new System.Windows.Forms.Label();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.tsDrawing = new System.Windows.Forms.ToolStrip();
            this.tsbtnEditDrawing = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteDrawing = new System.Windows.Forms.ToolStripButton();
            this.pbUnitDrawing = new System.Windows.Forms.PictureBox();
            this.cboBrands = new System.Windows.Forms.ComboBox();
            this.cbxCategory = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.txtPDescription2 = new System.Windows.Forms.TextBox();
            this.label25 = new System.Windows.Forms.Label();
            this.txtPDescription1 = new System.Windows.Forms.TextBox();
            this.label23 = new System.Windows.Forms.Label();
            this.txtLocation = new System.Windows.Forms.TextBox();
            this.label26 = new System.Windows.Forms.Label();
            this.label21 = new System.Windows.Forms.Label();
            this.txtProductCode = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.txtDescription = new System.Windows.Forms.TextBox();
            this.label8 = new System.Windows.Forms.Label();
            this.cbxItemTypes = new System.Windows.Forms.ComboBox();
            this.gbxCosts = new System.Windows.Forms.GroupBox();
            this.lblCostingNoLotTempCost = new System.Windows.Forms.Label();
            this.txtCostingNoLotTemporaryCost = new System.Windows.Forms.TextBox();
            this.dtCostingCutoffDate = new System.Windows.Forms.DateTimePicker();
            this.lblCostingCutoffDate = new System.Windows.Forms.Label();
            this.txtTotalCost = new System.Windows.Forms.TextBox();
            this.lblTotalCost = new System.Windows.Forms.Label();
            this.txtCost = new System.Windows.Forms.TextBox();
            this.cbxCostMethods = new System.Windows.Forms.ComboBox();
            this.lblCostingMethod = new System.Windows.Forms.Label();
            this.lblMaterialCost = new System.Windows.Forms.Label();
            this.cbxPurchaseTax = new System.Windows.Forms.ComboBox();
            this.cbxSalesTax = new System.Windows.Forms.ComboBox();
            this.label10 = new System.Windows.Forms.Label();
            this.label6 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.txtPreparationCost = new System.Windows.Forms.TextBox();
            this.txtPurchaseCost = new System.Windows.Forms.TextBox();
            this.label7 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.gbxOther = new System.Windows.Forms.GroupBox();
            this.chkInternal = new System.Windows.Forms.CheckBox();
            this.chkTaxable = new System.Windows.Forms.CheckBox();
            this.cbxPlanner = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.txtClass = new System.Windows.Forms.TextBox();
            this.label36 = new System.Windows.Forms.Label();
            this.label37 = new System.Windows.Forms.Label();
            this.txtExtra2 = new System.Windows.Forms.TextBox();
            this.txtVolume = new System.Windows.Forms.TextBox();
            this.textLength = new System.Windows.Forms.TextBox();
            this.txtExtra1 = new System.Windows.Forms.TextBox();
            this.txtWeight = new System.Windows.Forms.TextBox();
            this.txtWaste = new System.Windows.Forms.TextBox();
            this.label33 = new System.Windows.Forms.Label();
            this.label34 = new System.Windows.Forms.Label();
            this.label35 = new System.Windows.Forms.Label();
            this.label32 = new System.Windows.Forms.Label();
            this.label31 = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.txtLeadTime = new System.Windows.Forms.TextBox();
            this.label16 = new System.Windows.Forms.Label();
            this.txtLotQty = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.grpOptions = new System.Windows.Forms.GroupBox();
            this.chkCombineIntReqWOs = new System.Windows.Forms.CheckBox();
            this.nudCountMaxTolerance = new System.Windows.Forms.NumericUpDown();
            this.nudCountMinTolerance = new System.Windows.Forms.NumericUpDown();
            this.lblCountMaxTol = new System.Windows.Forms.Label();
            this.lblCountMinTol = new System.Windows.Forms.Label();
            this.cboLotStockDepletionTypes = new System.Windows.Forms.ComboBox();
            this.lblStockDepletionType = new System.Windows.Forms.Label();
            this.chkLotControlled = new System.Windows.Forms.CheckBox();
            this.chkAutoGenerated = new System.Windows.Forms.CheckBox();
            this.cboManufactured = new System.Windows.Forms.ComboBox();
            this.btnBOM = new System.Windows.Forms.Button();
            this.richTextBoxBOM = new System.Windows.Forms.RichTextBox();
            this.radioButtonManufactured = new System.Windows.Forms.RadioButton();
            this.label22 = new System.Windows.Forms.Label();
            this.grpNotPurchased = new System.Windows.Forms.GroupBox();
            this.radioButtonKanBan = new System.Windows.Forms.RadioButton();
            this.radioButtonMRP = new System.Windows.Forms.RadioButton();
            this.radioButtonNone = new System.Windows.Forms.RadioButton();
            this.textBoxOwnerName = new System.Windows.Forms.TextBox();
            this.checkBoxHasOwner = new System.Windows.Forms.CheckBox();
            this.radioButtonSpecialOrder = new System.Windows.Forms.RadioButton();
            this.radioButtonPurchased = new System.Windows.Forms.RadioButton();
            this.radioButtonNotPurchased = new System.Windows.Forms.RadioButton();
            this.checkBoxPerpetual = new System.Windows.Forms.CheckBox();
            this.checkBoxResell = new System.Windows.Forms.CheckBox();
            this.label14 = new System.Windows.Forms.Label();
            this.textBoxResellPrice = new System.Windows.Forms.TextBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.btnPartTreeInfo = new System.Windows.Forms.Button();
            this.lblDiscount = new System.Windows.Forms.Label();
            this.cboDiscount = new System.Windows.Forms.ComboBox();
            this.checkBoxAllowDecimalQty = new System.Windows.Forms.CheckBox();
            this.textBoxLeadTime = new System.Windows.Forms.TextBox();
            this.label30 = new System.Windows.Forms.Label();
            this.openFileDialog1 = new System.Windows.Forms.OpenFileDialog();
            this.grpScrapQuantity = new System.Windows.Forms.GroupBox();
            this.btnResetScrap = new System.Windows.Forms.Button();
            this.txtTotalScrap = new System.Windows.Forms.TextBox();
            this.label40 = new System.Windows.Forms.Label();
            this.gbLocations = new System.Windows.Forms.GroupBox();
            this.pnlLocations = new System.Windows.Forms.Panel();
            this.pnlItemLocations = new System.Windows.Forms.Panel();
            this.tcItemLocations = new System.Windows.Forms.TabControl();
            this.toolBar1 = new System.Windows.Forms.ToolStrip();
            this.tbbAddLocation = new System.Windows.Forms.ToolStripButton();
            this.tbbDeleteLocation = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.tbbVendorsByLocation = new System.Windows.Forms.ToolStripButton();
            this.tsSepAdjustment = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnAdjustment = new System.Windows.Forms.ToolStripDropDownButton();
            this.tsmnuAdjustOnHand = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuScrapQty = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbHideEmptyLocations = new System.Windows.Forms.ToolStripButton();
            this.tsItem = new System.Windows.Forms.ToolStrip();
            this.tsbtnSave = new System.Windows.Forms.ToolStripButton();
            this.tsbtnRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPrintLabel = new System.Windows.Forms.ToolStripButton();
            this.tsmnuCosting = new System.Windows.Forms.ToolStripDropDownButton();
            this.tsmnuLaborOverheadCosts = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuCostHistory = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPurchaseManufacturingLots = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuStandardCosts = new System.Windows.Forms.ToolStripMenuItem();
            this.tsbtnContainer = new System.Windows.Forms.ToolStripButton();
            this.tsbtnUnitsOfMeasure = new System.Windows.Forms.ToolStripButton();
            this.tsbtnLinkedParts = new System.Windows.Forms.ToolStripButton();
            this.tsbtnSubLocations = new System.Windows.Forms.ToolStripButton();
            this.ttTooltip = new System.Windows.Forms.ToolTip(this.components);
            this.gbxExpiration = new System.Windows.Forms.GroupBox();
            this.btnSelectReplacement = new System.Windows.Forms.Button();
            this.txtReplacementPart = new System.Windows.Forms.TextBox();
            this.lblReplacement = new System.Windows.Forms.Label();
            this.dtpObsoleteDate = new System.Windows.Forms.DateTimePicker();
            this.lblObsoleteDate = new System.Windows.Forms.Label();
            this.grpOrderEntryForecasting = new System.Windows.Forms.GroupBox();
            this.lblOrderEntryForecastingBufferDays = new System.Windows.Forms.Label();
            this.txtelvoTectryForecastingBufferDays = new System.Windows.Forms.TextBox();
            this.chkIncludeInOrderEntryForecasting = new System.Windows.Forms.CheckBox();
            this.cbxGroups = new ZALDETIA.Controls.AutoCompleteComboBox();
            this.gbxIdentifiers.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.tsDrawing.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbUnitDrawing)).BeginInit();
            this.gbxCosts.SuspendLayout();
            this.gbxOther.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.grpOptions.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudCountMaxTolerance)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudCountMinTolerance)).BeginInit();
            this.grpNotPurchased.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.grpScrapQuantity.SuspendLayout();
            this.gbLocations.SuspendLayout();
            this.pnlLocations.SuspendLayout();
            this.pnlItemLocations.SuspendLayout();
            this.toolBar1.SuspendLayout();
            this.tsItem.SuspendLayout();
            this.gbxExpiration.SuspendLayout();
            this.grpOrderEntryForecasting.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbxIdentifiers
            // 
            this.gbxIdentifiers.Controls.Add(this.chkEdit);
            this.gbxIdentifiers.Controls.Add(this.lblBrand);
            this.gbxIdentifiers.Controls.Add(this.groupBox5);
            this.gbxIdentifiers.Controls.Add(this.cboBrands);
            this.gbxIdentifiers.Controls.Add(this.cbxCategory);
            this.gbxIdentifiers.Controls.Add(this.txtPDescription2);
            this.gbxIdentifiers.Controls.Add(this.label25);
            this.gbxIdentifiers.Controls.Add(this.txtPDescription1);
            this.gbxIdentifiers.Controls.Add(this.label23);
            this.gbxIdentifiers.Controls.Add(this.txtLocation);
            this.gbxIdentifiers.Controls.Add(this.label26);
            this.gbxIdentifiers.Controls.Add(this.label21);
            this.gbxIdentifiers.Controls.Add(this.txtProductCode);
            this.gbxIdentifiers.Controls.Add(this.label1);
            this.gbxIdentifiers.Controls.Add(this.label3);
            this.gbxIdentifiers.Controls.Add(this.txtDescription);
            this.gbxIdentifiers.Controls.Add(this.label8);
            this.gbxIdentifiers.Controls.Add(this.cbxItemTypes);
            resources.ApplyResources(this.gbxIdentifiers, "gbxIdentifiers");
            this.gbxIdentifiers.Name = "gbxIdentifiers";
            this.gbxIdentifiers.TabStop = false;
            // 
            // chkEdit
            // 
            resources.ApplyResources(this.chkEdit, "chkEdit");
            this.chkEdit.Name = "chkEdit";
            this.chkEdit.UseVisualStyleBackColor = true;
            this.chkEdit.CheckedChanged += new System.EventHandler(this.chkEdit_CheckedChanged);
            // 
            // lblBrand
            // 
            resources.ApplyResources(this.lblBrand, "lblBrand");
            this.lblBrand.Name = "lblBrand";
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.tsDrawing);
            this.groupBox5.Controls.Add(this.pbUnitDrawing);
            resources.ApplyResources(this.groupBox5, "groupBox5");
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.TabStop = false;
            // 
            // tsDrawing
            // 
            this.tsDrawing.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsDrawing.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.tsDrawing.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnEditDrawing,
            this.tsbtnDeleteDrawing});
            resources.ApplyResources(this.tsDrawing, "tsDrawing");
            this.tsDrawing.Name = "tsDrawing";
            // 
            // tsbtnEditDrawing
            // 
            this.tsbtnEditDrawing.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEditDrawing, "tsbtnEditDrawing");
            this.tsbtnEditDrawing.Name = "tsbtnEditDrawing";
            this.tsbtnEditDrawing.Click += new System.EventHandler(this.tsbtnEditDrawing_Click);
            // 
            // tsbtnDeleteDrawing
            // 
            this.tsbtnDeleteDrawing.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDeleteDrawing, "tsbtnDeleteDrawing");
            this.tsbtnDeleteDrawing.Name = "tsbtnDeleteDrawing";
            this.tsbtnDeleteDrawing.Click += new System.EventHandler(this.tsbtnDeleteDrawing_Click);
            // 
            // pbUnitDrawing
            // 
            this.pbUnitDrawing.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.pbUnitDrawing, "pbUnitDrawing");
            this.pbUnitDrawing.Name = "pbUnitDrawing";
            this.pbUnitDrawing.TabStop = false;
            // 
            // cboBrands
            // 
            this.cboBrands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBrands.FormattingEnabled = true;
            resources.ApplyResources(this.cboBrands, "cboBrands");
            this.cboBrands.Name = "cboBrands";
            // 
            // cbxCategory
            // 
            this.cbxCategory.LimitToList = true;
            resources.ApplyResources(this.cbxCategory, "cbxCategory");
            this.cbxCategory.Name = "cbxCategory";
            this.cbxCategory.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Standard;
            this.cbxCategory.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.cbxCategory.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // txtPDescription2
            // 
            resources.ApplyResources(this.txtPDescription2, "txtPDescription2");
            this.txtPDescription2.Name = "txtPDescription2";
            this.txtPDescription2.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label25
            // 
            resources.ApplyResources(this.label25, "label25");
            this.label25.Name = "label25";
            // 
            // txtPDescription1
            // 
            resources.ApplyResources(this.txtPDescription1, "txtPDescription1");
            this.txtPDescription1.Name = "txtPDescription1";
            this.txtPDescription1.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label23
            // 
            resources.ApplyResources(this.label23, "label23");
            this.label23.Name = "label23";
            // 
            // txtLocation
            // 
            resources.ApplyResources(this.txtLocation, "txtLocation");
            this.txtLocation.Name = "txtLocation";
            this.txtLocation.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label26
            // 
            resources.ApplyResources(this.label26, "label26");
            this.label26.Name = "label26";
            // 
            // label21
            // 
            resources.ApplyResources(this.label21, "label21");
            this.label21.Name = "label21";
            // 
            // txtProductCode
            // 
            resources.ApplyResources(this.txtProductCode, "txtProductCode");
            this.txtProductCode.Name = "txtProductCode";
            this.txtProductCode.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtProductCode.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // txtDescription
            // 
            resources.ApplyResources(this.txtDescription, "txtDescription");
            this.txtDescription.Name = "txtDescription";
            this.txtDescription.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtDescription.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // label8
            // 
            resources.ApplyResources(this.label8, "label8");
            this.label8.Name = "label8";
            // 
            // cbxItemTypes
            // 
            this.cbxItemTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbxItemTypes, "cbxItemTypes");
            this.cbxItemTypes.Name = "cbxItemTypes";
            this.cbxItemTypes.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            this.cbxItemTypes.Click += new System.EventHandler(this.OnCbxClick);
            // 
            // gbxCosts
            // 
            this.gbxCosts.Controls.Add(this.lblCostingNoLotTempCost);
            this.gbxCosts.Controls.Add(this.txtCostingNoLotTemporaryCost);
            this.gbxCosts.Controls.Add(this.dtCostingCutoffDate);
            this.gbxCosts.Controls.Add(this.lblCostingCutoffDate);
            this.gbxCosts.Controls.Add(this.txtTotalCost);
            this.gbxCosts.Controls.Add(this.lblTotalCost);
            this.gbxCosts.Controls.Add(this.txtCost);
            this.gbxCosts.Controls.Add(this.cbxCostMethods);
            this.gbxCosts.Controls.Add(this.lblCostingMethod);
            this.gbxCosts.Controls.Add(this.lblMaterialCost);
            resources.ApplyResources(this.gbxCosts, "gbxCosts");
            this.gbxCosts.Name = "gbxCosts";
            this.gbxCosts.TabStop = false;
            // 
            // lblCostingNoLotTempCost
            // 
            resources.ApplyResources(this.lblCostingNoLotTempCost, "lblCostingNoLotTempCost");
            this.lblCostingNoLotTempCost.Name = "lblCostingNoLotTempCost";
            // 
            // txtCostingNoLotTemporaryCost
            // 
            resources.ApplyResources(this.txtCostingNoLotTemporaryCost, "txtCostingNoLotTemporaryCost");
            this.txtCostingNoLotTemporaryCost.Name = "txtCostingNoLotTemporaryCost";
            // 
            // dtCostingCutoffDate
            // 
            this.dtCostingCutoffDate.Format = System.Windows.Forms.DateTimePickerFormat.Short;
            resources.ApplyResources(this.dtCostingCutoffDate, "dtCostingCutoffDate");
            this.dtCostingCutoffDate.MaxDate = new System.DateTime(2079, 6, 6, 0, 0, 0, 0);
            this.dtCostingCutoffDate.MinDate = new System.DateTime(2000, 1, 1, 0, 0, 0, 0);
            this.dtCostingCutoffDate.Name = "dtCostingCutoffDate";
            this.dtCostingCutoffDate.ShowCheckBox = true;
            // 
            // lblCostingCutoffDate
            // 
            resources.ApplyResources(this.lblCostingCutoffDate, "lblCostingCutoffDate");
            this.lblCostingCutoffDate.Name = "lblCostingCutoffDate";
            // 
            // txtTotalCost
            // 
            resources.ApplyResources(this.txtTotalCost, "txtTotalCost");
            this.txtTotalCost.Name = "txtTotalCost";
            this.txtTotalCost.ReadOnly = true;
            // 
            // lblTotalCost
            // 
            resources.ApplyResources(this.lblTotalCost, "lblTotalCost");
            this.lblTotalCost.Name = "lblTotalCost";
            // 
            // txtCost
            // 
            resources.ApplyResources(this.txtCost, "txtCost");
            this.txtCost.Name = "txtCost";
            this.txtCost.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtCost.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtCost.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            // 
            // cbxCostMethods
            // 
            this.cbxCostMethods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbxCostMethods, "cbxCostMethods");
            this.cbxCostMethods.Name = "cbxCostMethods";
            this.cbxCostMethods.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            this.cbxCostMethods.Click += new System.EventHandler(this.OnCbxClick);
            // 
            // lblCostingMethod
            // 
            resources.ApplyResources(this.lblCostingMethod, "lblCostingMethod");
            this.lblCostingMethod.Name = "lblCostingMethod";
            // 
            // lblMaterialCost
            // 
            resources.ApplyResources(this.lblMaterialCost, "lblMaterialCost");
            this.lblMaterialCost.Name = "lblMaterialCost";
            // 
            // cbxPurchaseTax
            // 
            this.cbxPurchaseTax.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbxPurchaseTax, "cbxPurchaseTax");
            this.cbxPurchaseTax.Name = "cbxPurchaseTax";
            this.cbxPurchaseTax.TabStop = false;
            this.cbxPurchaseTax.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            this.cbxPurchaseTax.Click += new System.EventHandler(this.OnCbxClick);
            // 
            // cbxSalesTax
            // 
            this.cbxSalesTax.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cbxSalesTax, "cbxSalesTax");
            this.cbxSalesTax.Name = "cbxSalesTax";
            this.cbxSalesTax.TabStop = false;
            this.cbxSalesTax.SelectedIndexChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            this.cbxSalesTax.Click += new System.EventHandler(this.OnCbxClick);
            // 
            // label10
            // 
            resources.ApplyResources(this.label10, "label10");
            this.label10.Name = "label10";
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // label15
            // 
            resources.ApplyResources(this.label15, "label15");
            this.label15.Name = "label15";
            // 
            // label13
            // 
            resources.ApplyResources(this.label13, "label13");
            this.label13.Name = "label13";
            // 
            // txtPreparationCost
            // 
            resources.ApplyResources(this.txtPreparationCost, "txtPreparationCost");
            this.txtPreparationCost.Name = "txtPreparationCost";
            this.txtPreparationCost.TabStop = false;
            this.txtPreparationCost.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtPreparationCost.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtPreparationCost.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            // 
            // txtPurchaseCost
            // 
            resources.ApplyResources(this.txtPurchaseCost, "txtPurchaseCost");
            this.txtPurchaseCost.Name = "txtPurchaseCost";
            this.txtPurchaseCost.TabStop = false;
            this.txtPurchaseCost.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtPurchaseCost.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtPurchaseCost.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            // 
            // label7
            // 
            resources.ApplyResources(this.label7, "label7");
            this.label7.Name = "label7";
            // 
            // label12
            // 
            resources.ApplyResources(this.label12, "label12");
            this.label12.Name = "label12";
            // 
            // gbxOther
            // 
            this.gbxOther.Controls.Add(this.chkInternal);
            this.gbxOther.Controls.Add(this.chkTaxable);
            this.gbxOther.Controls.Add(this.cbxPlanner);
            this.gbxOther.Controls.Add(this.txtClass);
            this.gbxOther.Controls.Add(this.label36);
            this.gbxOther.Controls.Add(this.label37);
            this.gbxOther.Controls.Add(this.txtExtra2);
            this.gbxOther.Controls.Add(this.txtVolume);
            this.gbxOther.Controls.Add(this.textLength);
            this.gbxOther.Controls.Add(this.txtExtra1);
            this.gbxOther.Controls.Add(this.txtWeight);
            this.gbxOther.Controls.Add(this.txtWaste);
            this.gbxOther.Controls.Add(this.label33);
            this.gbxOther.Controls.Add(this.label34);
            this.gbxOther.Controls.Add(this.label35);
            this.gbxOther.Controls.Add(this.label32);
            this.gbxOther.Controls.Add(this.label31);
            this.gbxOther.Controls.Add(this.label24);
            this.gbxOther.Controls.Add(this.label17);
            this.gbxOther.Controls.Add(this.txtLeadTime);
            resources.ApplyResources(this.gbxOther, "gbxOther");
            this.gbxOther.Name = "gbxOther";
            this.gbxOther.TabStop = false;
            // 
            // chkInternal
            // 
            resources.ApplyResources(this.chkInternal, "chkInternal");
            this.chkInternal.Name = "chkInternal";
            this.chkInternal.CheckStateChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // chkTaxable
            // 
            resources.ApplyResources(this.chkTaxable, "chkTaxable");
            this.chkTaxable.Name = "chkTaxable";
            this.chkTaxable.CheckStateChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // cbxPlanner
            // 
            this.cbxPlanner.LimitToList = true;
            resources.ApplyResources(this.cbxPlanner, "cbxPlanner");
            this.cbxPlanner.Name = "cbxPlanner";
            this.cbxPlanner.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Standard;
            this.cbxPlanner.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // txtClass
            // 
            resources.ApplyResources(this.txtClass, "txtClass");
            this.txtClass.Name = "txtClass";
            this.txtClass.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label36
            // 
            resources.ApplyResources(this.label36, "label36");
            this.label36.Name = "label36";
            // 
            // label37
            // 
            resources.ApplyResources(this.label37, "label37");
            this.label37.Name = "label37";
            // 
            // txtExtra2
            // 
            resources.ApplyResources(this.txtExtra2, "txtExtra2");
            this.txtExtra2.Name = "txtExtra2";
            this.txtExtra2.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtExtra2.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // txtVolume
            // 
            resources.ApplyResources(this.txtVolume, "txtVolume");
            this.txtVolume.Name = "txtVolume";
            this.txtVolume.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtVolume.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // textLength
            // 
            resources.ApplyResources(this.textLength, "textLength");
            this.textLength.Name = "textLength";
            this.textLength.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.textLength.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // txtExtra1
            // 
            resources.ApplyResources(this.txtExtra1, "txtExtra1");
            this.txtExtra1.Name = "txtExtra1";
            this.txtExtra1.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtExtra1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // txtWeight
            // 
            resources.ApplyResources(this.txtWeight, "txtWeight");
            this.txtWeight.Name = "txtWeight";
            this.txtWeight.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtWeight.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // txtWaste
            // 
            resources.ApplyResources(this.txtWaste, "txtWaste");
            this.txtWaste.Name = "txtWaste";
            this.txtWaste.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtWaste.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            // 
            // label33
            // 
            resources.ApplyResources(this.label33, "label33");
            this.label33.Name = "label33";
            // 
            // label34
            // 
            resources.ApplyResources(this.label34, "label34");
            this.label34.Name = "label34";
            // 
            // label35
            // 
            resources.ApplyResources(this.label35, "label35");
            this.label35.Name = "label35";
            // 
            // label32
            // 
            resources.ApplyResources(this.label32, "label32");
            this.label32.Name = "label32";
            // 
            // label31
            // 
            resources.ApplyResources(this.label31, "label31");
            this.label31.Name = "label31";
            // 
            // label24
            // 
            resources.ApplyResources(this.label24, "label24");
            this.label24.Name = "label24";
            // 
            // label17
            // 
            resources.ApplyResources(this.label17, "label17");
            this.label17.Name = "label17";
            // 
            // txtLeadTime
            // 
            resources.ApplyResources(this.txtLeadTime, "txtLeadTime");
            this.txtLeadTime.Name = "txtLeadTime";
            this.txtLeadTime.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtLeadTime.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtLeadTime.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            // 
            // label16
            // 
            resources.ApplyResources(this.label16, "label16");
            this.label16.Name = "label16";
            // 
            // txtLotQty
            // 
            resources.ApplyResources(this.txtLotQty, "txtLotQty");
            this.txtLotQty.Name = "txtLotQty";
            this.txtLotQty.TabStop = false;
            this.txtLotQty.TextChanged += new System.EventHandler(this.OnTextChanged);
            this.txtLotQty.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.OnTextBoxKeyPress);
            this.txtLotQty.LostFocus += new System.EventHandler(this.OnTextBoxLostFocus);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // grpOptions
            // 
            this.grpOptions.Controls.Add(this.chkCombineIntReqWOs);
            this.grpOptions.Controls.Add(this.nudCountMaxTolerance);
            this.grpOptions.Controls.Add(this.nudCountMinTolerance);
            this.grpOptions.Controls.Add(this.lblCountMaxTol);
            this.grpOptions.Controls.Add(this.lblCountMinTol);
            this.grpOptions.Controls.Add(this.cboLotStockDepletionTypes);
            this.grpOptions.Controls.Add(this.lblStockDepletionType);
            this.grpOptions.Controls.Add(this.chkLotControlled);
            this.grpOptions.Controls.Add(this.chkAutoGenerated);
            this.grpOptions.Controls.Add(this.cboManufactured);
            this.grpOptions.Controls.Add(this.btnBOM);
            this.grpOptions.Controls.Add(this.richTextBoxBOM);
            this.grpOptions.Controls.Add(this.radioButtonManufactured);
            this.grpOptions.Controls.Add(this.label22);
            this.grpOptions.Controls.Add(this.grpNotPurchased);
            this.grpOptions.Controls.Add(this.textBoxOwnerName);
            this.grpOptions.Controls.Add(this.checkBoxHasOwner);
            this.grpOptions.Controls.Add(this.radioButtonSpecialOrder);
            this.grpOptions.Controls.Add(this.radioButtonPurchased);
            this.grpOptions.Controls.Add(this.radioButtonNotPurchased);
            this.grpOptions.Controls.Add(this.checkBoxPerpetual);
            resources.ApplyResources(this.grpOptions, "grpOptions");
            this.grpOptions.Name = "grpOptions";
            this.grpOptions.TabStop = false;
            // 
            // chkCombineIntReqWOs
            // 
            resources.ApplyResources(this.chkCombineIntReqWOs, "chkCombineIntReqWOs");
            this.chkCombineIntReqWOs.Name = "chkCombineIntReqWOs";
            this.ttTooltip.SetToolTip(this.chkCombineIntReqWOs, resources.GetString("chkCombineIntReqWOs.ToolTip"));
            this.chkCombineIntReqWOs.UseVisualStyleBackColor = true;
            // 
            // nudCountMaxTolerance
            // 
            this.nudCountMaxTolerance.DecimalPlaces = 2;
            resources.ApplyResources(this.nudCountMaxTolerance, "nudCountMaxTolerance");
            this.nudCountMaxTolerance.Name = "nudCountMaxTolerance";
            // 
            // nudCountMinTolerance
            // 
            this.nudCountMinTolerance.DecimalPlaces = 2;
            resources.ApplyResources(this.nudCountMinTolerance, "nudCountMinTolerance");
            this.nudCountMinTolerance.Name = "nudCountMinTolerance";
            // 
            // lblCountMaxTol
            // 
            resources.ApplyResources(this.lblCountMaxTol, "lblCountMaxTol");
            this.lblCountMaxTol.Name = "lblCountMaxTol";
            // 
            // lblCountMinTol
            // 
            resources.ApplyResources(this.lblCountMinTol, "lblCountMinTol");
            this.lblCountMinTol.Name = "lblCountMinTol";
            // 
            // cboLotStockDepletionTypes
            // 
            this.cboLotStockDepletionTypes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboLotStockDepletionTypes, "cboLotStockDepletionTypes");
            this.cboLotStockDepletionTypes.Name = "cboLotStockDepletionTypes";
            this.cboLotStockDepletionTypes.SelectedIndexChanged += new System.EventHandler(this.cboLotStockDepletionTypes_SelectedIndexChanged);
            // 
            // lblStockDepletionType
            // 
            resources.ApplyResources(this.lblStockDepletionType, "lblStockDepletionType");
            this.lblStockDepletionType.Name = "lblStockDepletionType";
            // 
            // chkLotControlled
            // 
            resources.ApplyResources(this.chkLotControlled, "chkLotControlled");
            this.chkLotControlled.Name = "chkLotControlled";
            this.chkLotControlled.CheckedChanged += new System.EventHandler(this.chkLotControlled_CheckedChanged);
            // 
            // chkAutoGenerated
            // 
            resources.ApplyResources(this.chkAutoGenerated, "chkAutoGenerated");
            this.chkAutoGenerated.Name = "chkAutoGenerated";
            // 
            // cboManufactured
            // 
            this.cboManufactured.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.cboManufactured, "cboManufactured");
            this.cboManufactured.Name = "cboManufactured";
            this.cboManufactured.SelectedIndexChanged += new System.EventHandler(this.cboManufactured_SelectedIndexChanged);
            // 
            // btnBOM
            // 
            resources.ApplyResources(this.btnBOM, "btnBOM");
            this.btnBOM.Name = "btnBOM";
            this.btnBOM.Click += new System.EventHandler(this.btnBOM_Click);
            // 
            // richTextBoxBOM
            // 
            resources.ApplyResources(this.richTextBoxBOM, "richTextBoxBOM");
            this.richTextBoxBOM.Name = "richTextBoxBOM";
            this.richTextBoxBOM.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // radioButtonManufactured
            // 
            resources.ApplyResources(this.radioButtonManufactured, "radioButtonManufactured");
            this.radioButtonManufactured.Name = "radioButtonManufactured";
            this.radioButtonManufactured.CheckedChanged += new System.EventHandler(this.radioButtonManufactured_CheckedChanged);
            // 
            // label22
            // 
            resources.ApplyResources(this.label22, "label22");
            this.label22.Name = "label22";
            // 
            // grpNotPurchased
            // 
            this.grpNotPurchased.Controls.Add(this.radioButtonKanBan);
            this.grpNotPurchased.Controls.Add(this.radioButtonMRP);
            this.grpNotPurchased.Controls.Add(this.radioButtonNone);
            resources.ApplyResources(this.grpNotPurchased, "grpNotPurchased");
            this.grpNotPurchased.Name = "grpNotPurchased";
            this.grpNotPurchased.TabStop = false;
            // 
            // radioButtonKanBan
            // 
            resources.ApplyResources(this.radioButtonKanBan, "radioButtonKanBan");
            this.radioButtonKanBan.Name = "radioButtonKanBan";
            this.radioButtonKanBan.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // radioButtonMRP
            // 
            resources.ApplyResources(this.radioButtonMRP, "radioButtonMRP");
            this.radioButtonMRP.Name = "radioButtonMRP";
            this.radioButtonMRP.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // radioButtonNone
            // 
            resources.ApplyResources(this.radioButtonNone, "radioButtonNone");
            this.radioButtonNone.Name = "radioButtonNone";
            this.radioButtonNone.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // textBoxOwnerName
            // 
            resources.ApplyResources(this.textBoxOwnerName, "textBoxOwnerName");
            this.textBoxOwnerName.Name = "textBoxOwnerName";
            this.textBoxOwnerName.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // checkBoxHasOwner
            // 
            resources.ApplyResources(this.checkBoxHasOwner, "checkBoxHasOwner");
            this.checkBoxHasOwner.Name = "checkBoxHasOwner";
            this.checkBoxHasOwner.CheckedChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            this.checkBoxHasOwner.Click += new System.EventHandler(this.checkBoxHasOwner_Click);
            // 
            // radioButtonSpecialOrder
            // 
            resources.ApplyResources(this.radioButtonSpecialOrder, "radioButtonSpecialOrder");
            this.radioButtonSpecialOrder.Name = "radioButtonSpecialOrder";
            this.radioButtonSpecialOrder.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // radioButtonPurchased
            // 
            resources.ApplyResources(this.radioButtonPurchased, "radioButtonPurchased");
            this.radioButtonPurchased.Name = "radioButtonPurchased";
            this.radioButtonPurchased.CheckedChanged += new System.EventHandler(this.radioButtonPurchased_CheckedChanged);
            // 
            // radioButtonNotPurchased
            // 
            resources.ApplyResources(this.radioButtonNotPurchased, "radioButtonNotPurchased");
            this.radioButtonNotPurchased.Name = "radioButtonNotPurchased";
            this.radioButtonNotPurchased.CheckedChanged += new System.EventHandler(this.radioButtonNotPurchased_CheckedChanged);
            // 
            // checkBoxPerpetual
            // 
            resources.ApplyResources(this.checkBoxPerpetual, "checkBoxPerpetual");
            this.checkBoxPerpetual.Name = "checkBoxPerpetual";
            this.checkBoxPerpetual.CheckedChanged += new System.EventHandler(this.OnSelectedIndexChanged);
            // 
            // checkBoxResell
            // 
            resources.ApplyResources(this.checkBoxResell, "checkBoxResell");
            this.checkBoxResell.Name = "checkBoxResell";
            this.checkBoxResell.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            this.checkBoxResell.Click += new System.EventHandler(this.checkBoxResell_Click);
            // 
            // label14
            // 
            resources.ApplyResources(this.label14, "label14");
            this.label14.Name = "label14";
            // 
            // textBoxResellPrice
            // 
            resources.ApplyResources(this.textBoxResellPrice, "textBoxResellPrice");
            this.textBoxResellPrice.Name = "textBoxResellPrice";
            this.textBoxResellPrice.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.btnPartTreeInfo);
            this.groupBox3.Controls.Add(this.lblDiscount);
            this.groupBox3.Controls.Add(this.cboDiscount);
            this.groupBox3.Controls.Add(this.checkBoxAllowDecimalQty);
            this.groupBox3.Controls.Add(this.textBoxLeadTime);
            this.groupBox3.Controls.Add(this.label30);
            this.groupBox3.Controls.Add(this.checkBoxResell);
            this.groupBox3.Controls.Add(this.textBoxResellPrice);
            this.groupBox3.Controls.Add(this.label14);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // btnPartTreeInfo
            // 
            resources.ApplyResources(this.btnPartTreeInfo, "btnPartTreeInfo");
            this.btnPartTreeInfo.Name = "btnPartTreeInfo";
            this.btnPartTreeInfo.UseVisualStyleBackColor = true;
            this.btnPartTreeInfo.Click += new System.EventHandler(this.btnPartTreeInfo_Click);
            // 
            // lblDiscount
            // 
            resources.ApplyResources(this.lblDiscount, "lblDiscount");
            this.lblDiscount.Name = "lblDiscount";
            // 
            // cboDiscount
            // 
            this.cboDiscount.FormattingEnabled = true;
            resources.ApplyResources(this.cboDiscount, "cboDiscount");
            this.cboDiscount.Name = "cboDiscount";
            // 
            // checkBoxAllowDecimalQty
            // 
            resources.ApplyResources(this.checkBoxAllowDecimalQty, "checkBoxAllowDecimalQty");
            this.checkBoxAllowDecimalQty.Name = "checkBoxAllowDecimalQty";
            this.checkBoxAllowDecimalQty.CheckedChanged += new System.EventHandler(this.OnTextChanged);
            this.checkBoxAllowDecimalQty.Click += new System.EventHandler(this.OnCbxClick);
            // 
            // textBoxLeadTime
            // 
            resources.ApplyResources(this.textBoxLeadTime, "textBoxLeadTime");
            this.textBoxLeadTime.Name = "textBoxLeadTime";
            this.textBoxLeadTime.TextChanged += new System.EventHandler(this.OnTextChanged);
            // 
            // label30
            // 
            resources.ApplyResources(this.label30, "label30");
            this.label30.Name = "label30";
            // 
            // openFileDialog1
            // 
            resources.ApplyResources(this.openFileDialog1, "openFileDialog1");
            // 
            // grpScrapQuantity
            // 
            this.grpScrapQuantity.Controls.Add(this.btnResetScrap);
            this.grpScrapQuantity.Controls.Add(this.txtTotalScrap);
            this.grpScrapQuantity.Controls.Add(this.label40);
            resources.ApplyResources(this.grpScrapQuantity, "grpScrapQuantity");
            this.grpScrapQuantity.Name = "grpScrapQuantity";
            this.grpScrapQuantity.TabStop = false;
            // 
            // btnResetScrap
            // 
            resources.ApplyResources(this.btnResetScrap, "btnResetScrap");
            this.btnResetScrap.Name = "btnResetScrap";
            this.btnResetScrap.Click += new System.EventHandler(this.btnResetScrap_Click);
            // 
            // txtTotalScrap
            // 
            resources.ApplyResources(this.txtTotalScrap, "txtTotalScrap");
            this.txtTotalScrap.Name = "txtTotalScrap";
            this.txtTotalScrap.ReadOnly = true;
            // 
            // label40
            // 
            resources.ApplyResources(this.label40, "label40");
            this.label40.Name = "label40";
            // 
            // gbLocations
            // 
            this.gbLocations.Controls.Add(this.pnlLocations);
            resources.ApplyResources(this.gbLocations, "gbLocations");
            this.gbLocations.Name = "gbLocations";
            this.gbLocations.TabStop = false;
            // 
            // pnlLocations
            // 
            this.pnlLocations.Controls.Add(this.pnlItemLocations);
            this.pnlLocations.Controls.Add(this.toolBar1);
            resources.ApplyResources(this.pnlLocations, "pnlLocations");
            this.pnlLocations.Name = "pnlLocations";
            // 
            // pnlItemLocations
            // 
            this.pnlItemLocations.Controls.Add(this.tcItemLocations);
            resources.ApplyResources(this.pnlItemLocations, "pnlItemLocations");
            this.pnlItemLocations.Name = "pnlItemLocations";
            // 
            // tcItemLocations
            // 
            resources.ApplyResources(this.tcItemLocations, "tcItemLocations");
            this.tcItemLocations.Name = "tcItemLocations";
            this.tcItemLocations.SelectedIndex = 0;
            // 
            // toolBar1
            // 
            this.toolBar1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolBar1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.toolBar1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tbbAddLocation,
            this.tbbDeleteLocation,
            this.toolStripSeparator1,
            this.tbbVendorsByLocation,
            this.tsSepAdjustment,
            this.tsbtnAdjustment,
            this.toolStripSeparator2,
            this.tsbHideEmptyLocations});
            resources.ApplyResources(this.toolBar1, "toolBar1");
            this.toolBar1.Name = "toolBar1";
            // 
            // tbbAddLocation
            // 
            this.tbbAddLocation.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPNew;
            this.tbbAddLocation.Name = "tbbAddLocation";
            resources.ApplyResources(this.tbbAddLocation, "tbbAddLocation");
            this.tbbAddLocation.Click += new System.EventHandler(this.tbbAddLocation_Click);
            // 
            // tbbDeleteLocation
            // 
            this.tbbDeleteLocation.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
            this.tbbDeleteLocation.Name = "tbbDeleteLocation";
            resources.ApplyResources(this.tbbDeleteLocation, "tbbDeleteLocation");
            this.tbbDeleteLocation.Click += new System.EventHandler(this.tbbDeleteLocation_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // tbbVendorsByLocation
            // 
            this.tbbVendorsByLocation.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tbbVendorsByLocation, "tbbVendorsByLocation");
            this.tbbVendorsByLocation.Name = "tbbVendorsByLocation";
            this.tbbVendorsByLocation.Click += new System.EventHandler(this.tbbVendorsByLocation_Click);
            // 
            // tsSepAdjustment
            // 
            this.tsSepAdjustment.Name = "tsSepAdjustment";
            resources.ApplyResources(this.tsSepAdjustment, "tsSepAdjustment");
            // 
            // tsbtnAdjustment
            // 
            this.tsbtnAdjustment.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbtnAdjustment.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuAdjustOnHand,
            this.tsmnuScrapQty});
            resources.ApplyResources(this.tsbtnAdjustment, "tsbtnAdjustment");
            this.tsbtnAdjustment.Name = "tsbtnAdjustment";
            // 
            // tsmnuAdjustOnHand
            // 
            this.tsmnuAdjustOnHand.Name = "tsmnuAdjustOnHand";
            resources.ApplyResources(this.tsmnuAdjustOnHand, "tsmnuAdjustOnHand");
            this.tsmnuAdjustOnHand.Click += new System.EventHandler(this.tsmnuAdjustOnHand_Click);
            // 
            // tsmnuScrapQty
            // 
            this.tsmnuScrapQty.Name = "tsmnuScrapQty";
            resources.ApplyResources(this.tsmnuScrapQty, "tsmnuScrapQty");
            this.tsmnuScrapQty.Click += new System.EventHandler(this.tsmnuScrapQty_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            resources.ApplyResources(this.toolStripSeparator2, "toolStripSeparator2");
            // 
            // tsbHideEmptyLocations
            // 
            this.tsbHideEmptyLocations.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbHideEmptyLocations, "tsbHideEmptyLocations");
            this.tsbHideEmptyLocations.Name = "tsbHideEmptyLocations";
            this.tsbHideEmptyLocations.CheckedChanged += new System.EventHandler(this.tsbHideEmptyLocations_CheckedChanged);
            this.tsbHideEmptyLocations.Click += new System.EventHandler(this.tsbHideEmptyLocations_Click);
            // 
            // tsItem
            // 
            this.tsItem.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsItem.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.tsItem.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnSave,
            this.tsbtnRefresh,
            this.tsbtnPrintLabel,
            this.tsmnuCosting,
            this.tsbtnContainer,
            this.tsbtnUnitsOfMeasure,
            this.tsbtnLinkedParts,
            this.tsbtnSubLocations});
            resources.ApplyResources(this.tsItem, "tsItem");
            this.tsItem.Name = "tsItem";
            // 
            // tsbtnSave
            // 
            this.tsbtnSave.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPSave;
            resources.ApplyResources(this.tsbtnSave, "tsbtnSave");
            this.tsbtnSave.Name = "tsbtnSave";
            this.tsbtnSave.Click += new System.EventHandler(this.tsbtnSave_Click);
            // 
            // tsbtnRefresh
            // 
            this.tsbtnRefresh.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPRefresh;
            resources.ApplyResources(this.tsbtnRefresh, "tsbtnRefresh");
            this.tsbtnRefresh.Name = "tsbtnRefresh";
            this.tsbtnRefresh.Click += new System.EventHandler(this.tsbtnRefresh_Click);
            // 
            // tsbtnPrintLabel
            // 
            this.tsbtnPrintLabel.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPPrint;
            resources.ApplyResources(this.tsbtnPrintLabel, "tsbtnPrintLabel");
            this.tsbtnPrintLabel.Name = "tsbtnPrintLabel";
            this.tsbtnPrintLabel.Click += new System.EventHandler(this.tsbtnPrintLabel_Click);
            // 
            // tsmnuCosting
            // 
            this.tsmnuCosting.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsmnuCosting.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuLaborOverheadCosts,
            this.tsmnuCostHistory,
            this.tsmnuPurchaseManufacturingLots,
            this.tsmnuStandardCosts});
            resources.ApplyResources(this.tsmnuCosting, "tsmnuCosting");
            this.tsmnuCosting.Name = "tsmnuCosting";
            // 
            // tsmnuLaborOverheadCosts
            // 
            this.tsmnuLaborOverheadCosts.Name = "tsmnuLaborOverheadCosts";
            resources.ApplyResources(this.tsmnuLaborOverheadCosts, "tsmnuLaborOverheadCosts");
            this.tsmnuLaborOverheadCosts.Click += new System.EventHandler(this.tsmiOverheadCosts_Click);
            // 
            // tsmnuCostHistory
            // 
            this.tsmnuCostHistory.Name = "tsmnuCostHistory";
            resources.ApplyResources(this.tsmnuCostHistory, "tsmnuCostHistory");
            this.tsmnuCostHistory.Click += new System.EventHandler(this.tsmiCostHistory_Click);
            // 
            // tsmnuPurchaseManufacturingLots
            // 
            this.tsmnuPurchaseManufacturingLots.Name = "tsmnuPurchaseManufacturingLots";
            resources.ApplyResources(this.tsmnuPurchaseManufacturingLots, "tsmnuPurchaseManufacturingLots");
            this.tsmnuPurchaseManufacturingLots.Click += new System.EventHandler(this.tsmiPurchaseLots_Click);
            // 
            // tsmnuStandardCosts
            // 
            this.tsmnuStandardCosts.Name = "tsmnuStandardCosts";
            resources.ApplyResources(this.tsmnuStandardCosts, "tsmnuStandardCosts");
            this.tsmnuStandardCosts.Click += new System.EventHandler(this.standardCostsToolStripMenuItem_Click);
            // 
            // tsbtnContainer
            // 
            this.tsbtnContainer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnContainer, "tsbtnContainer");
            this.tsbtnContainer.Name = "tsbtnContainer";
            this.tsbtnContainer.Click += new System.EventHandler(this.tsbtnContainer_Click);
            // 
            // tsbtnUnitsOfMeasure
            // 
            this.tsbtnUnitsOfMeasure.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnUnitsOfMeasure, "tsbtnUnitsOfMeasure");
            this.tsbtnUnitsOfMeasure.Name = "tsbtnUnitsOfMeasure";
            this.tsbtnUnitsOfMeasure.Click += new System.EventHandler(this.tsbtnUnitsOfMeasure_Click);
            // 
            // tsbtnLinkedParts
            // 
            this.tsbtnLinkedParts.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnLinkedParts, "tsbtnLinkedParts");
            this.tsbtnLinkedParts.Name = "tsbtnLinkedParts";
            this.tsbtnLinkedParts.Click += new System.EventHandler(this.tsbtnLinkedParts_Click);
            // 
            // tsbtnSubLocations
            // 
            this.tsbtnSubLocations.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnSubLocations, "tsbtnSubLocations");
            this.tsbtnSubLocations.Name = "tsbtnSubLocations";
            this.tsbtnSubLocations.Click += new System.EventHandler(this.tsbtnSubLocations_Click);
            // 
            // ttTooltip
            // 
            this.ttTooltip.AutoPopDelay = 8000;
            this.ttTooltip.InitialDelay = 500;
            this.ttTooltip.ReshowDelay = 100;
            this.ttTooltip.ShowAlways = true;
            // 
            // gbxExpiration
            // 
            this.gbxExpiration.Controls.Add(this.btnSelectReplacement);
            this.gbxExpiration.Controls.Add(this.txtReplacementPart);
            this.gbxExpiration.Controls.Add(this.lblReplacement);
            this.gbxExpiration.Controls.Add(this.dtpObsoleteDate);
            this.gbxExpiration.Controls.Add(this.lblObsoleteDate);
            resources.ApplyResources(this.gbxExpiration, "gbxExpiration");
            this.gbxExpiration.Name = "gbxExpiration";
            this.gbxExpiration.TabStop = false;
            // 
            // btnSelectReplacement
            // 
            resources.ApplyResources(this.btnSelectReplacement, "btnSelectReplacement");
            this.btnSelectReplacement.Name = "btnSelectReplacement";
            this.btnSelectReplacement.UseVisualStyleBackColor = true;
            this.btnSelectReplacement.Click += new System.EventHandler(this.btnSelectReplacement_Click);
            // 
            // txtReplacementPart
            // 
            resources.ApplyResources(this.txtReplacementPart, "txtReplacementPart");
            this.txtReplacementPart.Name = "txtReplacementPart";
            this.txtReplacementPart.TextChanged += new System.EventHandler(this.txtReplacementPart_TextChanged);
            // 
            // lblReplacement
            // 
            resources.ApplyResources(this.lblReplacement, "lblReplacement");
            this.lblReplacement.Name = "lblReplacement";
            // 
            // dtpObsoleteDate
            // 
            this.dtpObsoleteDate.Checked = false;
            resources.ApplyResources(this.dtpObsoleteDate, "dtpObsoleteDate");
            this.dtpObsoleteDate.Name = "dtpObsoleteDate";
            this.dtpObsoleteDate.ShowCheckBox = true;
            this.dtpObsoleteDate.ValueChanged += new System.EventHandler(this.dtpObsoleteDate_ValueChanged);
            // 
            // lblObsoleteDate
            // 
            resources.ApplyResources(this.lblObsoleteDate, "lblObsoleteDate");
            this.lblObsoleteDate.Name = "lblObsoleteDate";
            // 
            // grpOrderEntryForecasting
            // 
            this.grpOrderEntryForecasting.Controls.Add(this.lblOrderEntryForecastingBufferDays);
            this.grpOrderEntryForecasting.Controls.Add(this.txtelvoTectryForecastingBufferDays);
            this.grpOrderEntryForecasting.Controls.Add(this.chkIncludeInOrderEntryForecasting);
            resources.ApplyResources(this.grpOrderEntryForecasting, "grpOrderEntryForecasting");
            this.grpOrderEntryForecasting.Name = "grpOrderEntryForecasting";
            this.grpOrderEntryForecasting.TabStop = false;
            // 
            // lblOrderEntryForecastingBufferDays
            // 
            resources.ApplyResources(this.lblOrderEntryForecastingBufferDays, "lblOrderEntryForecastingBufferDays");
            this.lblOrderEntryForecastingBufferDays.Name = "lblOrderEntryForecastingBufferDays";
            // 
            // txtelvoTectryForecastingBufferDays
            // 
            resources.ApplyResources(this.txtelvoTectryForecastingBufferDays, "txtelvoTectryForecastingBufferDays");
            this.txtelvoTectryForecastingBufferDays.Name = "txtelvoTectryForecastingBufferDays";
            // 
            // chkIncludeInOrderEntryForecasting
            // 
            resources.ApplyResources(this.chkIncludeInOrderEntryForecasting, "chkIncludeInOrderEntryForecasting");
            this.chkIncludeInOrderEntryForecasting.Name = "chkIncludeInOrderEntryForecasting";
            this.chkIncludeInOrderEntryForecasting.UseVisualStyleBackColor = true;
            this.chkIncludeInOrderEntryForecasting.CheckedChanged += new System.EventHandler(this.chkIncludeInOrderEntryForecasting_CheckedChanged);
            // 
            // cbxGroups
            // 
            this.cbxGroups.LimitToList = true;
            resources.ApplyResources(this.cbxGroups, "cbxGroups");
            this.cbxGroups.Name = "cbxGroups";
            this.cbxGroups.Style = ZALDETIA.Controls.AutoCompleteComboBox.StyleComboBox.Standard;
            this.cbxGroups.TabStop = false;
            this.cbxGroups.SelectedIndexChanged += new System.EventHandler(this.cbxGroups_SelectedIndexChanged);
            // 
            // AddEditItemMaster
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpOrderEntryForecasting);
            this.Controls.Add(this.gbxExpiration);
            this.Controls.Add(this.tsItem);
            this.Controls.Add(this.grpScrapQuantity);
            this.Controls.Add(this.cbxGroups);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.grpOptions);
            this.Controls.Add(this.gbxOther);
            this.Controls.Add(this.gbxIdentifiers);
            this.Controls.Add(this.gbxCosts);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label16);
            this.Controls.Add(this.txtLotQty);
            this.Controls.Add(this.cbxPurchaseTax);
            this.Controls.Add(this.cbxSalesTax);
            this.Controls.Add(this.label15);
            this.Controls.Add(this.txtPurchaseCost);
            this.Controls.Add(this.label10);
            this.Controls.Add(this.label13);
            this.Controls.Add(this.txtPreparationCost);
            this.Controls.Add(this.label6);
            this.Controls.Add(this.label12);
            this.Controls.Add(this.label7);
            this.Controls.Add(this.gbLocations);
            this.Name = "AddEditItemMaster";
            this.gbxIdentifiers.ResumeLayout(false);
            this.gbxIdentifiers.PerformLayout();
            this.groupBox5.ResumeLayout(false);
            this.groupBox5.PerformLayout();
            this.tsDrawing.ResumeLayout(false);
            this.tsDrawing.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbUnitDrawing)).EndInit();
            this.gbxCosts.ResumeLayout(false);
            this.gbxCosts.PerformLayout();
            this.gbxOther.ResumeLayout(false);
            this.gbxOther.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.grpOptions.ResumeLayout(false);
            this.grpOptions.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.nudCountMaxTolerance)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.nudCountMinTolerance)).EndInit();
            this.grpNotPurchased.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.grpScrapQuantity.ResumeLayout(false);
            this.grpScrapQuantity.PerformLayout();
            this.gbLocations.ResumeLayout(false);
            this.pnlLocations.ResumeLayout(false);
            this.pnlLocations.PerformLayout();
            this.pnlItemLocations.ResumeLayout(false);
            this.toolBar1.ResumeLayout(false);
            this.toolBar1.PerformLayout();
            this.tsItem.ResumeLayout(false);
            this.tsItem.PerformLayout();
            this.gbxExpiration.ResumeLayout(false);
            this.gbxExpiration.PerformLayout();
            this.grpOrderEntryForecasting.ResumeLayout(false);
            this.grpOrderEntryForecasting.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        #region Fields / Labels
        private System.Windows.Forms.GroupBox gbxIdentifiers;
        private System.Windows.Forms.TextBox txtProductCode;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.TextBox txtDescription;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.GroupBox gbxCosts;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label lblMaterialCost;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.TextBox txtPurchaseCost;
        private System.Windows.Forms.TextBox txtCost;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label lblCostingMethod;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.TextBox txtPreparationCost;
        private System.Windows.Forms.ComboBox cbxCostMethods;
        private System.Windows.Forms.GroupBox gbxOther;
        private System.Windows.Forms.TextBox txtLotQty;
        private System.Windows.Forms.TextBox txtLeadTime;
        private System.Windows.Forms.ComboBox cbxSalesTax;
        private System.Windows.Forms.ComboBox cbxPurchaseTax;
        private System.Windows.Forms.Label label21;
        private System.Windows.Forms.ComboBox cbxItemTypes;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.GroupBox grpOptions;
        private System.Windows.Forms.CheckBox checkBoxResell;
        private System.Windows.Forms.CheckBox checkBoxPerpetual;
        private System.Windows.Forms.RadioButton radioButtonNotPurchased;
        private System.Windows.Forms.RadioButton radioButtonPurchased;
        private System.Windows.Forms.RadioButton radioButtonSpecialOrder;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.Label label26;
        private System.Windows.Forms.TextBox txtLocation;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.TextBox textBoxResellPrice;
        private System.Windows.Forms.TextBox textBoxLeadTime;
        private System.Windows.Forms.Label label30;
        private System.Windows.Forms.CheckBox checkBoxAllowDecimalQty;
        private System.Windows.Forms.Label label24;
        private System.Windows.Forms.Label label31;
        private System.Windows.Forms.Label label32;
        private System.Windows.Forms.Label label33;
        private System.Windows.Forms.Label label34;
        private System.Windows.Forms.Label label35;
        private System.Windows.Forms.TextBox txtWaste;
        private System.Windows.Forms.TextBox txtWeight;
        private System.Windows.Forms.TextBox txtExtra1;
        private System.Windows.Forms.TextBox textLength;
        private System.Windows.Forms.TextBox txtExtra2;
        private System.Windows.Forms.TextBox txtVolume;
        private System.Windows.Forms.TextBox textBoxOwnerName;
        private System.Windows.Forms.CheckBox checkBoxHasOwner;
        private System.Windows.Forms.Label label23;
        private System.Windows.Forms.TextBox txtPDescription1;
        private System.Windows.Forms.TextBox txtPDescription2;
        private System.Windows.Forms.Label label25;
        private ZALDETIA.Controls.AutoCompleteComboBox cbxPlanner;
        private System.Windows.Forms.TextBox txtClass;
        private System.Windows.Forms.Label label36;
        private System.Windows.Forms.Label label37;
        private System.Windows.Forms.GroupBox grpNotPurchased;
        private System.Windows.Forms.RadioButton radioButtonNone;
        private System.Windows.Forms.RadioButton radioButtonMRP;
        private System.Windows.Forms.RadioButton radioButtonKanBan;
        private System.Windows.Forms.Label label22;
        private System.Windows.Forms.RadioButton radioButtonManufactured;
        private System.Windows.Forms.CheckBox chkTaxable;
        private ZALDETIA.Controls.AutoCompleteComboBox cbxGroups;
        private System.Windows.Forms.Button btnBOM;
        private System.Windows.Forms.RichTextBox richTextBoxBOM;
        private System.Windows.Forms.PictureBox pbUnitDrawing;
        private System.Windows.Forms.OpenFileDialog openFileDialog1;
        private System.Windows.Forms.GroupBox grpScrapQuantity;
        private System.Windows.Forms.Label label40;
        private System.Windows.Forms.Button btnResetScrap;
        private System.Windows.Forms.TextBox txtTotalScrap;
        private System.Windows.Forms.CheckBox chkInternal;
        private System.Windows.Forms.ComboBox cboManufactured;
        private System.Windows.Forms.GroupBox gbLocations;
        private System.Windows.Forms.Panel pnlLocations;
        private System.Windows.Forms.Panel pnlItemLocations;
        private System.Windows.Forms.ToolStrip toolBar1;
        private System.Windows.Forms.ToolStripButton tbbAddLocation;
        private System.Windows.Forms.ToolStripButton tbbDeleteLocation;
        private System.Windows.Forms.ToolStrip tsItem;
        private System.Windows.Forms.ToolStripButton tsbtnSave;
        private System.Windows.Forms.ToolStripButton tsbtnRefresh;
        private System.Windows.Forms.ToolStripButton tsbtnContainer;
        private System.Windows.Forms.ToolStripButton tsbtnPrintLabel;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.ToolStrip tsDrawing;
        private System.Windows.Forms.ToolStripButton tsbtnEditDrawing;
        private System.Windows.Forms.ToolStripButton tsbtnDeleteDrawing;
        private System.Windows.Forms.Label lblBrand;
        private System.Windows.Forms.ComboBox cboBrands;
        private System.Windows.Forms.ToolStripButton tsbtnUnitsOfMeasure;
        private System.Windows.Forms.CheckBox chkAutoGenerated;
        private System.Windows.Forms.Label lblDiscount;
        private System.Windows.Forms.ComboBox cboDiscount;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton tbbVendorsByLocation;
        private System.Windows.Forms.ToolStripButton tsbtnLinkedParts;
        private System.Windows.Forms.ToolStripButton tsbtnSubLocations;
        private System.Windows.Forms.CheckBox chkLotControlled;
        private System.Windows.Forms.Label lblStockDepletionType;
        private System.Windows.Forms.ComboBox cboLotStockDepletionTypes;
        private System.Windows.Forms.ToolTip ttTooltip;
        private System.Windows.Forms.Label lblCountMinTol;
        private System.Windows.Forms.NumericUpDown nudCountMaxTolerance;
        private System.Windows.Forms.NumericUpDown nudCountMinTolerance;
        private System.Windows.Forms.Label lblCountMaxTol;
        private System.Windows.Forms.ToolStripSeparator tsSepAdjustment;
        private System.Windows.Forms.ToolStripDropDownButton tsbtnAdjustment;
        private System.Windows.Forms.ToolStripMenuItem tsmnuAdjustOnHand;
        private System.Windows.Forms.ToolStripMenuItem tsmnuScrapQty;
        private System.Windows.Forms.GroupBox gbxExpiration;
        private System.Windows.Forms.Label lblObsoleteDate;
        private System.Windows.Forms.TextBox txtReplacementPart;
        private System.Windows.Forms.Label lblReplacement;
        private System.Windows.Forms.DateTimePicker dtpObsoleteDate;
        private System.Windows.Forms.Button btnSelectReplacement;
        private System.Windows.Forms.Button btnPartTreeInfo;
        private System.Windows.Forms.GroupBox grpOrderEntryForecasting;
        private System.Windows.Forms.Label lblOrderEntryForecastingBufferDays;
        private System.Windows.Forms.TextBox txtelvoTectryForecastingBufferDays;
        private System.Windows.Forms.CheckBox chkIncludeInOrderEntryForecasting;
        private System.Windows.Forms.ToolStripButton tsbHideEmptyLocations;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.Label lblTotalCost;
        private System.Windows.Forms.TextBox txtTotalCost;
        private System.Windows.Forms.ToolStripDropDownButton tsmnuCosting;
        private System.Windows.Forms.ToolStripMenuItem tsmnuLaborOverheadCosts;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCostHistory;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPurchaseManufacturingLots;
        private System.Windows.Forms.ToolStripMenuItem tsmnuStandardCosts;
        private System.Windows.Forms.DateTimePicker dtCostingCutoffDate;
        private System.Windows.Forms.Label lblCostingCutoffDate;
        private System.Windows.Forms.Label lblCostingNoLotTempCost;
        private System.Windows.Forms.TextBox txtCostingNoLotTemporaryCost;
        private System.Windows.Forms.TabControl tcItemLocations;
        private System.Windows.Forms.CheckBox chkEdit;
        private System.Windows.Forms.CheckBox chkCombineIntReqWOs;
        #endregion
    }
}
