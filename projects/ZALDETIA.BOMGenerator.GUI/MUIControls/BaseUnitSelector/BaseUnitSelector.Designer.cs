namespace ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector
{
    partial class BaseUnitSelector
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BaseUnitSelector));
            this.scSelectionCriteriaAndExistingBaseUnits = new System.Windows.Forms.SplitContainer();
            this.grpSelectionCriteria = new System.Windows.Forms.GroupBox();
            this.grpExistingBaseUnits = new System.Windows.Forms.GroupBox();
            this.lblNoBaseUnitFound = new System.Windows.Forms.Label();
            this.dgvFilteredBaseUnits = new System.Windows.Forms.DataGridView();
            this.colmID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmShortDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmSeries = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmProductType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmShape = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmProductConfiguration = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.columBaseProductType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmSubUnitTYpe = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmTemplateOrder = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.btnExpandAdvancedOptions = new System.Windows.Forms.Button();
            this.pnlAdvancedOptions = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnRemove = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.btnEdit = new System.Windows.Forms.Button();
            this.tableLayoutPanelSelectionCriteria = new System.Windows.Forms.TableLayoutPanel();
            this.lblShortDescription = new System.Windows.Forms.Label();
            this.lblShape = new System.Windows.Forms.Label();
            this.cbxShape = new System.Windows.Forms.ComboBox();
            this.cbxProductType = new System.Windows.Forms.ComboBox();
            this.lblProductType = new System.Windows.Forms.Label();
            this.lblAssemblies = new System.Windows.Forms.Label();
            this.cbxSeries = new System.Windows.Forms.ComboBox();
            this.cbxAssemblies = new System.Windows.Forms.ComboBox();
            this.lblBaseProductType = new System.Windows.Forms.Label();
            this.lblSeries = new System.Windows.Forms.Label();
            this.lblRouteCodes = new System.Windows.Forms.Label();
            this.lblProductConfiguration = new System.Windows.Forms.Label();
            this.cbxRouteCodes = new System.Windows.Forms.ComboBox();
            this.cbxBaseProductType = new System.Windows.Forms.ComboBox();
            this.lblAssemblyInstructions = new System.Windows.Forms.Label();
            this.cbxProductConfiguration = new System.Windows.Forms.ComboBox();
            this.cbxAssemblyInstructions = new System.Windows.Forms.ComboBox();
            this.lblParts = new System.Windows.Forms.Label();
            this.lblSubUnitType = new System.Windows.Forms.Label();
            this.cbxParts = new System.Windows.Forms.ComboBox();
            this.tbxShortDescription = new System.Windows.Forms.TextBox();
            this.cbxSubUnitType = new System.Windows.Forms.ComboBox();
            this.cbxPartInstructions = new System.Windows.Forms.ComboBox();
            this.lblPartInstructions = new System.Windows.Forms.Label();
            this.btnClearAll = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.scSelectionCriteriaAndExistingBaseUnits)).BeginInit();
            this.scSelectionCriteriaAndExistingBaseUnits.Panel1.SuspendLayout();
            this.scSelectionCriteriaAndExistingBaseUnits.Panel2.SuspendLayout();
            this.scSelectionCriteriaAndExistingBaseUnits.SuspendLayout();
            this.grpSelectionCriteria.SuspendLayout();
            this.grpExistingBaseUnits.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvFilteredBaseUnits)).BeginInit();
            this.pnlAdvancedOptions.SuspendLayout();
            this.tableLayoutPanelSelectionCriteria.SuspendLayout();
            this.SuspendLayout();
            // 
            // scSelectionCriteriaAndExistingBaseUnits
            // 
            resources.ApplyResources(this.scSelectionCriteriaAndExistingBaseUnits, "scSelectionCriteriaAndExistingBaseUnits");
            this.scSelectionCriteriaAndExistingBaseUnits.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.scSelectionCriteriaAndExistingBaseUnits.Name = "scSelectionCriteriaAndExistingBaseUnits";
            // 
            // scSelectionCriteriaAndExistingBaseUnits.Panel1
            // 
            this.scSelectionCriteriaAndExistingBaseUnits.Panel1.Controls.Add(this.grpSelectionCriteria);
            // 
            // scSelectionCriteriaAndExistingBaseUnits.Panel2
            // 
            this.scSelectionCriteriaAndExistingBaseUnits.Panel2.Controls.Add(this.grpExistingBaseUnits);
            // 
            // grpSelectionCriteria
            // 
            this.grpSelectionCriteria.Controls.Add(this.tableLayoutPanelSelectionCriteria);
            resources.ApplyResources(this.grpSelectionCriteria, "grpSelectionCriteria");
            this.grpSelectionCriteria.Name = "grpSelectionCriteria";
            this.grpSelectionCriteria.TabStop = false;
            // 
            // grpExistingBaseUnits
            // 
            this.grpExistingBaseUnits.Controls.Add(this.lblNoBaseUnitFound);
            this.grpExistingBaseUnits.Controls.Add(this.dgvFilteredBaseUnits);
            resources.ApplyResources(this.grpExistingBaseUnits, "grpExistingBaseUnits");
            this.grpExistingBaseUnits.Name = "grpExistingBaseUnits";
            this.grpExistingBaseUnits.TabStop = false;
            // 
            // lblNoBaseUnitFound
            // 
            this.lblNoBaseUnitFound.BackColor = System.Drawing.SystemColors.Control;
            resources.ApplyResources(this.lblNoBaseUnitFound, "lblNoBaseUnitFound");
            this.lblNoBaseUnitFound.Name = "lblNoBaseUnitFound";
            // 
            // dgvFilteredBaseUnits
            // 
            this.dgvFilteredBaseUnits.AllowUserToAddRows = false;
            this.dgvFilteredBaseUnits.AllowUserToResizeRows = false;
            this.dgvFilteredBaseUnits.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvFilteredBaseUnits.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvFilteredBaseUnits.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmID,
            this.colmShortDescription,
            this.colmSeries,
            this.colmProductType,
            this.colmShape,
            this.colmProductConfiguration,
            this.columBaseProductType,
            this.colmSubUnitTYpe,
            this.colmTemplateOrder});
            resources.ApplyResources(this.dgvFilteredBaseUnits, "dgvFilteredBaseUnits");
            this.dgvFilteredBaseUnits.MultiSelect = false;
            this.dgvFilteredBaseUnits.Name = "dgvFilteredBaseUnits";
            this.dgvFilteredBaseUnits.ReadOnly = true;
            this.dgvFilteredBaseUnits.RowHeadersVisible = false;
            this.dgvFilteredBaseUnits.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvFilteredBaseUnits.SelectionChanged += new System.EventHandler(this.dgvFilteredBaseUnits_SelectionChanged);
            // 
            // colmID
            // 
            this.colmID.DataPropertyName = "ID";
            resources.ApplyResources(this.colmID, "colmID");
            this.colmID.Name = "colmID";
            this.colmID.ReadOnly = true;
            // 
            // colmShortDescription
            // 
            this.colmShortDescription.DataPropertyName = "ShortDescription";
            resources.ApplyResources(this.colmShortDescription, "colmShortDescription");
            this.colmShortDescription.Name = "colmShortDescription";
            this.colmShortDescription.ReadOnly = true;
            // 
            // colmSeries
            // 
            this.colmSeries.DataPropertyName = "Series";
            resources.ApplyResources(this.colmSeries, "colmSeries");
            this.colmSeries.Name = "colmSeries";
            this.colmSeries.ReadOnly = true;
            // 
            // colmProductType
            // 
            this.colmProductType.DataPropertyName = "ProductType";
            resources.ApplyResources(this.colmProductType, "colmProductType");
            this.colmProductType.Name = "colmProductType";
            this.colmProductType.ReadOnly = true;
            // 
            // colmShape
            // 
            this.colmShape.DataPropertyName = "Shape";
            resources.ApplyResources(this.colmShape, "colmShape");
            this.colmShape.Name = "colmShape";
            this.colmShape.ReadOnly = true;
            // 
            // colmProductConfiguration
            // 
            this.colmProductConfiguration.DataPropertyName = "ProductConfiguration";
            resources.ApplyResources(this.colmProductConfiguration, "colmProductConfiguration");
            this.colmProductConfiguration.Name = "colmProductConfiguration";
            this.colmProductConfiguration.ReadOnly = true;
            // 
            // columBaseProductType
            // 
            this.columBaseProductType.DataPropertyName = "BaseProductType";
            resources.ApplyResources(this.columBaseProductType, "columBaseProductType");
            this.columBaseProductType.Name = "columBaseProductType";
            this.columBaseProductType.ReadOnly = true;
            // 
            // colmSubUnitTYpe
            // 
            this.colmSubUnitTYpe.DataPropertyName = "SubUnitType";
            resources.ApplyResources(this.colmSubUnitTYpe, "colmSubUnitTYpe");
            this.colmSubUnitTYpe.Name = "colmSubUnitTYpe";
            this.colmSubUnitTYpe.ReadOnly = true;
            // 
            // colmTemplateOrder
            // 
            this.colmTemplateOrder.DataPropertyName = "TemplateOrder";
            resources.ApplyResources(this.colmTemplateOrder, "colmTemplateOrder");
            this.colmTemplateOrder.Name = "colmTemplateOrder";
            this.colmTemplateOrder.ReadOnly = true;
            // 
            // btnExpandAdvancedOptions
            // 
            resources.ApplyResources(this.btnExpandAdvancedOptions, "btnExpandAdvancedOptions");
            this.btnExpandAdvancedOptions.Name = "btnExpandAdvancedOptions";
            this.btnExpandAdvancedOptions.UseVisualStyleBackColor = true;
            this.btnExpandAdvancedOptions.Click += new System.EventHandler(this.btnExpandAdvancedOptions_Click);
            // 
            // pnlAdvancedOptions
            // 
            this.pnlAdvancedOptions.Controls.Add(this.btnCancel);
            this.pnlAdvancedOptions.Controls.Add(this.btnRemove);
            this.pnlAdvancedOptions.Controls.Add(this.btnSave);
            this.pnlAdvancedOptions.Controls.Add(this.btnAdd);
            this.pnlAdvancedOptions.Controls.Add(this.btnEdit);
            resources.ApplyResources(this.pnlAdvancedOptions, "pnlAdvancedOptions");
            this.pnlAdvancedOptions.Name = "pnlAdvancedOptions";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnRemove
            // 
            resources.ApplyResources(this.btnRemove, "btnRemove");
            this.btnRemove.Name = "btnRemove";
            this.btnRemove.UseVisualStyleBackColor = true;
            this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.UseVisualStyleBackColor = true;
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // tableLayoutPanelSelectionCriteria
            // 
            resources.ApplyResources(this.tableLayoutPanelSelectionCriteria, "tableLayoutPanelSelectionCriteria");
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.btnClearAll, 0, 12);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblPartInstructions, 0, 11);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxPartInstructions, 1, 11);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxSubUnitType, 1, 6);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.tbxShortDescription, 1, 0);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxParts, 1, 10);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblSubUnitType, 0, 6);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblParts, 0, 10);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxAssemblyInstructions, 1, 9);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxProductConfiguration, 1, 5);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblAssemblyInstructions, 0, 9);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxBaseProductType, 1, 4);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxRouteCodes, 1, 8);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblProductConfiguration, 0, 5);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblRouteCodes, 0, 8);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblSeries, 0, 1);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblBaseProductType, 0, 4);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxAssemblies, 1, 7);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxSeries, 1, 1);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblAssemblies, 0, 7);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblProductType, 0, 2);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxProductType, 1, 2);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.cbxShape, 1, 3);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblShape, 0, 3);
            this.tableLayoutPanelSelectionCriteria.Controls.Add(this.lblShortDescription, 0, 0);
            this.tableLayoutPanelSelectionCriteria.Name = "tableLayoutPanelSelectionCriteria";
            // 
            // lblShortDescription
            // 
            resources.ApplyResources(this.lblShortDescription, "lblShortDescription");
            this.lblShortDescription.Name = "lblShortDescription";
            // 
            // lblShape
            // 
            resources.ApplyResources(this.lblShape, "lblShape");
            this.lblShape.Name = "lblShape";
            // 
            // cbxShape
            // 
            resources.ApplyResources(this.cbxShape, "cbxShape");
            this.cbxShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShape.FormattingEnabled = true;
            this.cbxShape.Name = "cbxShape";
            this.cbxShape.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxProductType
            // 
            resources.ApplyResources(this.cbxProductType, "cbxProductType");
            this.cbxProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxProductType.FormattingEnabled = true;
            this.cbxProductType.Name = "cbxProductType";
            this.cbxProductType.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // lblProductType
            // 
            resources.ApplyResources(this.lblProductType, "lblProductType");
            this.lblProductType.Name = "lblProductType";
            // 
            // lblAssemblies
            // 
            resources.ApplyResources(this.lblAssemblies, "lblAssemblies");
            this.lblAssemblies.Name = "lblAssemblies";
            // 
            // cbxSeries
            // 
            resources.ApplyResources(this.cbxSeries, "cbxSeries");
            this.cbxSeries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSeries.FormattingEnabled = true;
            this.cbxSeries.Name = "cbxSeries";
            this.cbxSeries.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxAssemblies
            // 
            resources.ApplyResources(this.cbxAssemblies, "cbxAssemblies");
            this.cbxAssemblies.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxAssemblies.FormattingEnabled = true;
            this.cbxAssemblies.Name = "cbxAssemblies";
            this.cbxAssemblies.Sorted = true;
            this.cbxAssemblies.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // lblBaseProductType
            // 
            resources.ApplyResources(this.lblBaseProductType, "lblBaseProductType");
            this.lblBaseProductType.Name = "lblBaseProductType";
            // 
            // lblSeries
            // 
            resources.ApplyResources(this.lblSeries, "lblSeries");
            this.lblSeries.Name = "lblSeries";
            // 
            // lblRouteCodes
            // 
            resources.ApplyResources(this.lblRouteCodes, "lblRouteCodes");
            this.lblRouteCodes.Name = "lblRouteCodes";
            // 
            // lblProductConfiguration
            // 
            resources.ApplyResources(this.lblProductConfiguration, "lblProductConfiguration");
            this.lblProductConfiguration.Name = "lblProductConfiguration";
            // 
            // cbxRouteCodes
            // 
            resources.ApplyResources(this.cbxRouteCodes, "cbxRouteCodes");
            this.cbxRouteCodes.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxRouteCodes.FormattingEnabled = true;
            this.cbxRouteCodes.Name = "cbxRouteCodes";
            this.cbxRouteCodes.Sorted = true;
            this.cbxRouteCodes.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxBaseProductType
            // 
            resources.ApplyResources(this.cbxBaseProductType, "cbxBaseProductType");
            this.cbxBaseProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxBaseProductType.FormattingEnabled = true;
            this.cbxBaseProductType.Name = "cbxBaseProductType";
            this.cbxBaseProductType.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // lblAssemblyInstructions
            // 
            resources.ApplyResources(this.lblAssemblyInstructions, "lblAssemblyInstructions");
            this.lblAssemblyInstructions.Name = "lblAssemblyInstructions";
            // 
            // cbxProductConfiguration
            // 
            resources.ApplyResources(this.cbxProductConfiguration, "cbxProductConfiguration");
            this.cbxProductConfiguration.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxProductConfiguration.FormattingEnabled = true;
            this.cbxProductConfiguration.Name = "cbxProductConfiguration";
            this.cbxProductConfiguration.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxAssemblyInstructions
            // 
            resources.ApplyResources(this.cbxAssemblyInstructions, "cbxAssemblyInstructions");
            this.cbxAssemblyInstructions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxAssemblyInstructions.FormattingEnabled = true;
            this.cbxAssemblyInstructions.Name = "cbxAssemblyInstructions";
            this.cbxAssemblyInstructions.Sorted = true;
            this.cbxAssemblyInstructions.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // lblParts
            // 
            resources.ApplyResources(this.lblParts, "lblParts");
            this.lblParts.Name = "lblParts";
            // 
            // lblSubUnitType
            // 
            resources.ApplyResources(this.lblSubUnitType, "lblSubUnitType");
            this.lblSubUnitType.Name = "lblSubUnitType";
            // 
            // cbxParts
            // 
            resources.ApplyResources(this.cbxParts, "cbxParts");
            this.cbxParts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxParts.FormattingEnabled = true;
            this.cbxParts.Name = "cbxParts";
            this.cbxParts.Sorted = true;
            this.cbxParts.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // tbxShortDescription
            // 
            resources.ApplyResources(this.tbxShortDescription, "tbxShortDescription");
            this.tbxShortDescription.Name = "tbxShortDescription";
            this.tbxShortDescription.TextChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxSubUnitType
            // 
            resources.ApplyResources(this.cbxSubUnitType, "cbxSubUnitType");
            this.cbxSubUnitType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSubUnitType.FormattingEnabled = true;
            this.cbxSubUnitType.Name = "cbxSubUnitType";
            this.cbxSubUnitType.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // cbxPartInstructions
            // 
            resources.ApplyResources(this.cbxPartInstructions, "cbxPartInstructions");
            this.cbxPartInstructions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxPartInstructions.FormattingEnabled = true;
            this.cbxPartInstructions.Name = "cbxPartInstructions";
            this.cbxPartInstructions.Sorted = true;
            this.cbxPartInstructions.SelectedValueChanged += new System.EventHandler(this.CriteriaModified);
            // 
            // lblPartInstructions
            // 
            resources.ApplyResources(this.lblPartInstructions, "lblPartInstructions");
            this.lblPartInstructions.Name = "lblPartInstructions";
            // 
            // btnClearAll
            // 
            resources.ApplyResources(this.btnClearAll, "btnClearAll");
            this.tableLayoutPanelSelectionCriteria.SetColumnSpan(this.btnClearAll, 2);
            this.btnClearAll.Name = "btnClearAll";
            this.btnClearAll.UseVisualStyleBackColor = true;
            this.btnClearAll.Click += new System.EventHandler(this.btnClearAll_Click);
            // 
            // BaseUnitSelector
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.scSelectionCriteriaAndExistingBaseUnits);
            this.Controls.Add(this.btnExpandAdvancedOptions);
            this.Controls.Add(this.pnlAdvancedOptions);
            this.Name = "BaseUnitSelector";
            this.Load += new System.EventHandler(this.BaseUnitSelector_Load);
            this.scSelectionCriteriaAndExistingBaseUnits.Panel1.ResumeLayout(false);
            this.scSelectionCriteriaAndExistingBaseUnits.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.scSelectionCriteriaAndExistingBaseUnits)).EndInit();
            this.scSelectionCriteriaAndExistingBaseUnits.ResumeLayout(false);
            this.grpSelectionCriteria.ResumeLayout(false);
            this.grpSelectionCriteria.PerformLayout();
            this.grpExistingBaseUnits.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvFilteredBaseUnits)).EndInit();
            this.pnlAdvancedOptions.ResumeLayout(false);
            this.tableLayoutPanelSelectionCriteria.ResumeLayout(false);
            this.tableLayoutPanelSelectionCriteria.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer scSelectionCriteriaAndExistingBaseUnits;
        private System.Windows.Forms.GroupBox grpSelectionCriteria;
        private System.Windows.Forms.GroupBox grpExistingBaseUnits;
        private System.Windows.Forms.DataGridView dgvFilteredBaseUnits;
        private System.Windows.Forms.Label lblNoBaseUnitFound;
        private System.Windows.Forms.Button btnEdit;
        private System.Windows.Forms.Button btnExpandAdvancedOptions;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnRemove;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmShortDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmSeries;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmProductType;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmShape;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmProductConfiguration;
        private System.Windows.Forms.DataGridViewTextBoxColumn columBaseProductType;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmSubUnitTYpe;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmTemplateOrder;
        private System.Windows.Forms.Button btnAdd;
        private System.Windows.Forms.Panel pnlAdvancedOptions;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelSelectionCriteria;
        private System.Windows.Forms.Button btnClearAll;
        private System.Windows.Forms.Label lblPartInstructions;
        private System.Windows.Forms.ComboBox cbxPartInstructions;
        private System.Windows.Forms.ComboBox cbxSubUnitType;
        private System.Windows.Forms.TextBox tbxShortDescription;
        private System.Windows.Forms.ComboBox cbxParts;
        private System.Windows.Forms.Label lblSubUnitType;
        private System.Windows.Forms.Label lblParts;
        private System.Windows.Forms.ComboBox cbxAssemblyInstructions;
        private System.Windows.Forms.ComboBox cbxProductConfiguration;
        private System.Windows.Forms.Label lblAssemblyInstructions;
        private System.Windows.Forms.ComboBox cbxBaseProductType;
        private System.Windows.Forms.ComboBox cbxRouteCodes;
        private System.Windows.Forms.Label lblProductConfiguration;
        private System.Windows.Forms.Label lblRouteCodes;
        private System.Windows.Forms.Label lblSeries;
        private System.Windows.Forms.Label lblBaseProductType;
        private System.Windows.Forms.ComboBox cbxAssemblies;
        private System.Windows.Forms.ComboBox cbxSeries;
        private System.Windows.Forms.Label lblAssemblies;
        private System.Windows.Forms.Label lblProductType;
        private System.Windows.Forms.ComboBox cbxProductType;
        private System.Windows.Forms.ComboBox cbxShape;
        private System.Windows.Forms.Label lblShape;
        private System.Windows.Forms.Label lblShortDescription;
    }
}
