namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class BOMValueActionControl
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BOMValueActionControl));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbValueModificationType = new System.Windows.Forms.ComboBox();
            this.panel1 = new System.Windows.Forms.Panel();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.tbxRoundingPrecision = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.cbxRoundingDirection = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.chkRoundResult = new System.Windows.Forms.CheckBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.pnlCustomFunctions = new System.Windows.Forms.Panel();
            this.cbxCustomFunctions = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.pnlFunctionLookup = new System.Windows.Forms.Panel();
            this.panel6 = new System.Windows.Forms.Panel();
            this.dgvLookupFunctionArguments = new System.Windows.Forms.DataGridView();
            this.clmArgumentName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.clmArgumentValue = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.cbxFunctionLookups = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.pnlTableLookup = new System.Windows.Forms.Panel();
            this.btnAddEditTableLookups = new System.Windows.Forms.Button();
            this.cbxTableLookups = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.pnlStandardValue = new System.Windows.Forms.Panel();
            this.cbxStandardValue = new System.Windows.Forms.ComboBox();
            this.lblValue = new System.Windows.Forms.Label();
            this.pnlValidateFullPartNumber = new System.Windows.Forms.Panel();
            this.chbxValidateFullPartNumber = new System.Windows.Forms.CheckBox();
            this.panel5 = new System.Windows.Forms.Panel();
            this.radCustomFunction = new System.Windows.Forms.RadioButton();
            this.radFunctionLookup = new System.Windows.Forms.RadioButton();
            this.radTableLookup = new System.Windows.Forms.RadioButton();
            this.radStandardValue = new System.Windows.Forms.RadioButton();
            this.groupBox1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel4.SuspendLayout();
            this.pnlCustomFunctions.SuspendLayout();
            this.pnlFunctionLookup.SuspendLayout();
            this.panel6.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLookupFunctionArguments)).BeginInit();
            this.pnlTableLookup.SuspendLayout();
            this.pnlStandardValue.SuspendLayout();
            this.pnlValidateFullPartNumber.SuspendLayout();
            this.panel5.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.cbValueModificationType);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // cbValueModificationType
            // 
            resources.ApplyResources(this.cbValueModificationType, "cbValueModificationType");
            this.cbValueModificationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbValueModificationType.FormattingEnabled = true;
            this.cbValueModificationType.Name = "cbValueModificationType";
            this.cbValueModificationType.SelectedIndexChanged += new System.EventHandler(this.cbValueModificationType_SelectedIndexChanged);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.groupBox2);
            this.panel1.Controls.Add(this.groupBox1);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // groupBox2
            // 
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.panel3);
            this.groupBox2.Controls.Add(this.panel2);
            this.groupBox2.Controls.Add(this.chkRoundResult);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // panel3
            // 
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Controls.Add(this.tbxRoundingPrecision);
            this.panel3.Controls.Add(this.label2);
            this.panel3.Name = "panel3";
            // 
            // tbxRoundingPrecision
            // 
            resources.ApplyResources(this.tbxRoundingPrecision, "tbxRoundingPrecision");
            this.tbxRoundingPrecision.Name = "tbxRoundingPrecision";
            this.tbxRoundingPrecision.Validating += new System.ComponentModel.CancelEventHandler(this.tbxRoundingPrecision_Validating);
            this.tbxRoundingPrecision.Validated += new System.EventHandler(this.tbxRoundingPrecision_Validated);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // panel2
            // 
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Controls.Add(this.cbxRoundingDirection);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Name = "panel2";
            // 
            // cbxRoundingDirection
            // 
            resources.ApplyResources(this.cbxRoundingDirection, "cbxRoundingDirection");
            this.cbxRoundingDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxRoundingDirection.FormattingEnabled = true;
            this.cbxRoundingDirection.Name = "cbxRoundingDirection";
            this.cbxRoundingDirection.SelectedIndexChanged += new System.EventHandler(this.cbxRoundingDirection_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // chkRoundResult
            // 
            resources.ApplyResources(this.chkRoundResult, "chkRoundResult");
            this.chkRoundResult.Name = "chkRoundResult";
            this.chkRoundResult.UseVisualStyleBackColor = true;
            this.chkRoundResult.CheckedChanged += new System.EventHandler(this.chkRoundResult_CheckedChanged);
            // 
            // panel4
            // 
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Controls.Add(this.pnlCustomFunctions);
            this.panel4.Controls.Add(this.pnlFunctionLookup);
            this.panel4.Controls.Add(this.pnlTableLookup);
            this.panel4.Controls.Add(this.pnlStandardValue);
            this.panel4.Controls.Add(this.pnlValidateFullPartNumber);
            this.panel4.Controls.Add(this.panel5);
            this.panel4.Name = "panel4";
            // 
            // pnlCustomFunctions
            // 
            resources.ApplyResources(this.pnlCustomFunctions, "pnlCustomFunctions");
            this.pnlCustomFunctions.Controls.Add(this.cbxCustomFunctions);
            this.pnlCustomFunctions.Controls.Add(this.label6);
            this.pnlCustomFunctions.Name = "pnlCustomFunctions";
            // 
            // cbxCustomFunctions
            // 
            this.cbxCustomFunctions.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cbxCustomFunctions.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cbxCustomFunctions, "cbxCustomFunctions");
            this.cbxCustomFunctions.FormattingEnabled = true;
            this.cbxCustomFunctions.Name = "cbxCustomFunctions";
            this.cbxCustomFunctions.SelectedIndexChanged += new System.EventHandler(this.cbxCustomFunctions_SelectedIndexChanged);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // pnlFunctionLookup
            // 
            resources.ApplyResources(this.pnlFunctionLookup, "pnlFunctionLookup");
            this.pnlFunctionLookup.Controls.Add(this.panel6);
            this.pnlFunctionLookup.Controls.Add(this.cbxFunctionLookups);
            this.pnlFunctionLookup.Controls.Add(this.label5);
            this.pnlFunctionLookup.Name = "pnlFunctionLookup";
            // 
            // panel6
            // 
            resources.ApplyResources(this.panel6, "panel6");
            this.panel6.Controls.Add(this.dgvLookupFunctionArguments);
            this.panel6.Name = "panel6";
            // 
            // dgvLookupFunctionArguments
            // 
            this.dgvLookupFunctionArguments.AllowUserToAddRows = false;
            this.dgvLookupFunctionArguments.AllowUserToDeleteRows = false;
            this.dgvLookupFunctionArguments.AllowUserToOrderColumns = true;
            this.dgvLookupFunctionArguments.AllowUserToResizeRows = false;
            this.dgvLookupFunctionArguments.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvLookupFunctionArguments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLookupFunctionArguments.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmArgumentName,
            this.clmArgumentValue});
            resources.ApplyResources(this.dgvLookupFunctionArguments, "dgvLookupFunctionArguments");
            this.dgvLookupFunctionArguments.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvLookupFunctionArguments.Name = "dgvLookupFunctionArguments";
            this.dgvLookupFunctionArguments.RowHeadersVisible = false;
            this.dgvLookupFunctionArguments.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLookupFunctionArguments_CellValueChanged);
            this.dgvLookupFunctionArguments.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvLookupFunctionArguments_EditingControlShowing);
            // 
            // clmArgumentName
            // 
            resources.ApplyResources(this.clmArgumentName, "clmArgumentName");
            this.clmArgumentName.Name = "clmArgumentName";
            this.clmArgumentName.ReadOnly = true;
            // 
            // clmArgumentValue
            // 
            resources.ApplyResources(this.clmArgumentValue, "clmArgumentValue");
            this.clmArgumentValue.Name = "clmArgumentValue";
            // 
            // cbxFunctionLookups
            // 
            resources.ApplyResources(this.cbxFunctionLookups, "cbxFunctionLookups");
            this.cbxFunctionLookups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxFunctionLookups.FormattingEnabled = true;
            this.cbxFunctionLookups.Name = "cbxFunctionLookups";
            this.cbxFunctionLookups.SelectedIndexChanged += new System.EventHandler(this.cbxFunctionLookups_SelectedIndexChanged);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // pnlTableLookup
            // 
            resources.ApplyResources(this.pnlTableLookup, "pnlTableLookup");
            this.pnlTableLookup.Controls.Add(this.btnAddEditTableLookups);
            this.pnlTableLookup.Controls.Add(this.cbxTableLookups);
            this.pnlTableLookup.Controls.Add(this.label4);
            this.pnlTableLookup.Name = "pnlTableLookup";
            // 
            // btnAddEditTableLookups
            // 
            resources.ApplyResources(this.btnAddEditTableLookups, "btnAddEditTableLookups");
            this.btnAddEditTableLookups.Name = "btnAddEditTableLookups";
            this.btnAddEditTableLookups.UseVisualStyleBackColor = true;
            this.btnAddEditTableLookups.Click += new System.EventHandler(this.btnAddEditTableLookups_Click);
            // 
            // cbxTableLookups
            // 
            resources.ApplyResources(this.cbxTableLookups, "cbxTableLookups");
            this.cbxTableLookups.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cbxTableLookups.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cbxTableLookups.FormattingEnabled = true;
            this.cbxTableLookups.Name = "cbxTableLookups";
            this.cbxTableLookups.SelectedIndexChanged += new System.EventHandler(this.cbxTableLookups_SelectedIndexChanged);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // pnlStandardValue
            // 
            resources.ApplyResources(this.pnlStandardValue, "pnlStandardValue");
            this.pnlStandardValue.Controls.Add(this.cbxStandardValue);
            this.pnlStandardValue.Controls.Add(this.lblValue);
            this.pnlStandardValue.Name = "pnlStandardValue";
            // 
            // cbxStandardValue
            // 
            resources.ApplyResources(this.cbxStandardValue, "cbxStandardValue");
            this.cbxStandardValue.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cbxStandardValue.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            this.cbxStandardValue.FormattingEnabled = true;
            this.cbxStandardValue.Name = "cbxStandardValue";
            this.cbxStandardValue.SelectedValueChanged += new System.EventHandler(this.cbxStandardValue_SelectedValueChanged);
            this.cbxStandardValue.TextChanged += new System.EventHandler(this.cbxStandardValue_TextChanged);
            // 
            // lblValue
            // 
            resources.ApplyResources(this.lblValue, "lblValue");
            this.lblValue.Name = "lblValue";
            // 
            // pnlValidateFullPartNumber
            // 
            resources.ApplyResources(this.pnlValidateFullPartNumber, "pnlValidateFullPartNumber");
            this.pnlValidateFullPartNumber.Controls.Add(this.chbxValidateFullPartNumber);
            this.pnlValidateFullPartNumber.Name = "pnlValidateFullPartNumber";
            // 
            // chbxValidateFullPartNumber
            // 
            resources.ApplyResources(this.chbxValidateFullPartNumber, "chbxValidateFullPartNumber");
            this.chbxValidateFullPartNumber.Name = "chbxValidateFullPartNumber";
            this.chbxValidateFullPartNumber.UseVisualStyleBackColor = true;
            this.chbxValidateFullPartNumber.CheckedChanged += new System.EventHandler(this.chbxValidateFullPartNumber_CheckedChanged);
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.radCustomFunction);
            this.panel5.Controls.Add(this.radFunctionLookup);
            this.panel5.Controls.Add(this.radTableLookup);
            this.panel5.Controls.Add(this.radStandardValue);
            resources.ApplyResources(this.panel5, "panel5");
            this.panel5.Name = "panel5";
            // 
            // radCustomFunction
            // 
            resources.ApplyResources(this.radCustomFunction, "radCustomFunction");
            this.radCustomFunction.Name = "radCustomFunction";
            this.radCustomFunction.UseVisualStyleBackColor = true;
            this.radCustomFunction.CheckedChanged += new System.EventHandler(this.radCustomFunction_CheckedChanged);
            // 
            // radFunctionLookup
            // 
            resources.ApplyResources(this.radFunctionLookup, "radFunctionLookup");
            this.radFunctionLookup.Name = "radFunctionLookup";
            this.radFunctionLookup.UseVisualStyleBackColor = true;
            this.radFunctionLookup.CheckedChanged += new System.EventHandler(this.radFunctionLookup_CheckedChanged);
            // 
            // radTableLookup
            // 
            resources.ApplyResources(this.radTableLookup, "radTableLookup");
            this.radTableLookup.Name = "radTableLookup";
            this.radTableLookup.UseVisualStyleBackColor = true;
            this.radTableLookup.CheckedChanged += new System.EventHandler(this.radTableLookup_CheckedChanged);
            // 
            // radStandardValue
            // 
            resources.ApplyResources(this.radStandardValue, "radStandardValue");
            this.radStandardValue.Checked = true;
            this.radStandardValue.Name = "radStandardValue";
            this.radStandardValue.TabStop = true;
            this.radStandardValue.UseVisualStyleBackColor = true;
            this.radStandardValue.CheckedChanged += new System.EventHandler(this.radStandardValue_CheckedChanged);
            // 
            // BOMValueActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.panel1);
            this.Name = "BOMValueActionControl";
            this.Load += new System.EventHandler(this.BOMValueActionControl_Load);
            this.groupBox1.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.pnlCustomFunctions.ResumeLayout(false);
            this.pnlCustomFunctions.PerformLayout();
            this.pnlFunctionLookup.ResumeLayout(false);
            this.pnlFunctionLookup.PerformLayout();
            this.panel6.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLookupFunctionArguments)).EndInit();
            this.pnlTableLookup.ResumeLayout(false);
            this.pnlTableLookup.PerformLayout();
            this.pnlStandardValue.ResumeLayout(false);
            this.pnlStandardValue.PerformLayout();
            this.pnlValidateFullPartNumber.ResumeLayout(false);
            this.pnlValidateFullPartNumber.PerformLayout();
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.TextBox tbxRoundingPrecision;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox chkRoundResult;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.RadioButton radCustomFunction;
        private System.Windows.Forms.RadioButton radFunctionLookup;
        private System.Windows.Forms.RadioButton radTableLookup;
        private System.Windows.Forms.RadioButton radStandardValue;
        private System.Windows.Forms.Panel pnlStandardValue;
        private System.Windows.Forms.ComboBox cbxRoundingDirection;
        private System.Windows.Forms.Panel pnlTableLookup;
        private System.Windows.Forms.ComboBox cbxTableLookups;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Panel pnlFunctionLookup;
        private System.Windows.Forms.ComboBox cbxFunctionLookups;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.DataGridView dgvLookupFunctionArguments;
        private System.Windows.Forms.Panel pnlCustomFunctions;
        private System.Windows.Forms.ComboBox cbxCustomFunctions;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmArgumentName;
        private System.Windows.Forms.DataGridViewComboBoxColumn clmArgumentValue;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Button btnAddEditTableLookups;
        private System.Windows.Forms.ComboBox cbValueModificationType;
        private System.Windows.Forms.Label lblValue;
        private System.Windows.Forms.ComboBox cbxStandardValue;
        private System.Windows.Forms.Panel pnlValidateFullPartNumber;
        private System.Windows.Forms.CheckBox chbxValidateFullPartNumber;
    }
}
