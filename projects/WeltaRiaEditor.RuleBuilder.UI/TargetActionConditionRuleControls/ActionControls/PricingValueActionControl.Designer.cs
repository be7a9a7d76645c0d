namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class PricingValueActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PricingValueActionControl));
            this.panel4 = new System.Windows.Forms.Panel();
            this.pnlCustomAction = new System.Windows.Forms.Panel();
            this.lblAction = new System.Windows.Forms.Label();
            this.cboCustActions = new System.Windows.Forms.ComboBox();
            this.pnlPricingValueLookup = new System.Windows.Forms.Panel();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.panel11 = new System.Windows.Forms.Panel();
            this.tbxAdderValue = new System.Windows.Forms.TextBox();
            this.chkIncreaseDecreaseValue = new System.Windows.Forms.CheckBox();
            this.panel10 = new System.Windows.Forms.Panel();
            this.tbxMultiplyValue = new System.Windows.Forms.TextBox();
            this.chkMultiplyValue = new System.Windows.Forms.CheckBox();
            this.panel7 = new System.Windows.Forms.Panel();
            this.panel9 = new System.Windows.Forms.Panel();
            this.labelMultipleDiscountOption = new System.Windows.Forms.Label();
            this.panelPromotions = new System.Windows.Forms.Panel();
            this.radioButtonPromotionSum = new System.Windows.Forms.RadioButton();
            this.radioButtonPromotionStack = new System.Windows.Forms.RadioButton();
            this.cbxPromotions = new System.Windows.Forms.ComboBox();
            this.textBoxPromotionDefaultValue = new System.Windows.Forms.TextBox();
            this.panelDiscounts = new System.Windows.Forms.Panel();
            this.cbxDiscounts = new System.Windows.Forms.ComboBox();
            this.textBoxDiscountDefaultValue = new System.Windows.Forms.TextBox();
            this.lblProperty = new System.Windows.Forms.Label();
            this.pnlCustomFunctions = new System.Windows.Forms.Panel();
            this.cbxCustomFunction = new System.Windows.Forms.ComboBox();
            this.pnlTableLookup = new System.Windows.Forms.Panel();
            this.cbxTableLookup = new System.Windows.Forms.ComboBox();
            this.pnlCustomPricingVariable = new System.Windows.Forms.Panel();
            this.cbxCustomPricingVariable = new System.Windows.Forms.ComboBox();
            this.pnlPricingVariable = new System.Windows.Forms.Panel();
            this.cbxPricingVariable = new System.Windows.Forms.ComboBox();
            this.pnlExistingPriceMod = new System.Windows.Forms.Panel();
            this.cboProperty = new System.Windows.Forms.ComboBox();
            this.cbxExistingPriceMods = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.panel8 = new System.Windows.Forms.Panel();
            this.panel13 = new System.Windows.Forms.Panel();
            this.cbxValueType = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.pnlStandardValue = new System.Windows.Forms.Panel();
            this.tbxStandardValue = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.panel5 = new System.Windows.Forms.Panel();
            this.radPricingValueLookup = new System.Windows.Forms.RadioButton();
            this.radStandardValue = new System.Windows.Forms.RadioButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel6 = new System.Windows.Forms.Panel();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.panel3 = new System.Windows.Forms.Panel();
            this.tbxRoundingPrecision = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panel2 = new System.Windows.Forms.Panel();
            this.cbxRoundingDirection = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.chkRoundResult = new System.Windows.Forms.CheckBox();
            this.panel12 = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.cbModificationType = new System.Windows.Forms.ComboBox();
            this.panel4.SuspendLayout();
            this.pnlCustomAction.SuspendLayout();
            this.pnlPricingValueLookup.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.panel11.SuspendLayout();
            this.panel10.SuspendLayout();
            this.panel7.SuspendLayout();
            this.panel9.SuspendLayout();
            this.panelPromotions.SuspendLayout();
            this.panelDiscounts.SuspendLayout();
            this.pnlCustomFunctions.SuspendLayout();
            this.pnlTableLookup.SuspendLayout();
            this.pnlCustomPricingVariable.SuspendLayout();
            this.pnlPricingVariable.SuspendLayout();
            this.pnlExistingPriceMod.SuspendLayout();
            this.panel8.SuspendLayout();
            this.panel13.SuspendLayout();
            this.pnlStandardValue.SuspendLayout();
            this.panel5.SuspendLayout();
            this.panel1.SuspendLayout();
            this.panel6.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel12.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel4
            // 
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Controls.Add(this.pnlCustomAction);
            this.panel4.Controls.Add(this.pnlPricingValueLookup);
            this.panel4.Controls.Add(this.pnlStandardValue);
            this.panel4.Controls.Add(this.panel5);
            this.panel4.Name = "panel4";
            // 
            // pnlCustomAction
            // 
            resources.ApplyResources(this.pnlCustomAction, "pnlCustomAction");
            this.pnlCustomAction.Controls.Add(this.lblAction);
            this.pnlCustomAction.Controls.Add(this.cboCustActions);
            this.pnlCustomAction.Name = "pnlCustomAction";
            // 
            // lblAction
            // 
            resources.ApplyResources(this.lblAction, "lblAction");
            this.lblAction.Name = "lblAction";
            // 
            // cboCustActions
            // 
            resources.ApplyResources(this.cboCustActions, "cboCustActions");
            this.cboCustActions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustActions.FormattingEnabled = true;
            this.cboCustActions.Name = "cboCustActions";
            // 
            // pnlPricingValueLookup
            // 
            resources.ApplyResources(this.pnlPricingValueLookup, "pnlPricingValueLookup");
            this.pnlPricingValueLookup.Controls.Add(this.groupBox3);
            this.pnlPricingValueLookup.Name = "pnlPricingValueLookup";
            // 
            // groupBox3
            // 
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Controls.Add(this.panel11);
            this.groupBox3.Controls.Add(this.panel10);
            this.groupBox3.Controls.Add(this.panel7);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // panel11
            // 
            resources.ApplyResources(this.panel11, "panel11");
            this.panel11.Controls.Add(this.tbxAdderValue);
            this.panel11.Controls.Add(this.chkIncreaseDecreaseValue);
            this.panel11.Name = "panel11";
            // 
            // tbxAdderValue
            // 
            resources.ApplyResources(this.tbxAdderValue, "tbxAdderValue");
            this.tbxAdderValue.Name = "tbxAdderValue";
            this.tbxAdderValue.Validating += new System.ComponentModel.CancelEventHandler(this.tbxAdderValue_Validating);
            this.tbxAdderValue.Validated += new System.EventHandler(this.tbxAdderValue_Validated);
            // 
            // chkIncreaseDecreaseValue
            // 
            resources.ApplyResources(this.chkIncreaseDecreaseValue, "chkIncreaseDecreaseValue");
            this.chkIncreaseDecreaseValue.Name = "chkIncreaseDecreaseValue";
            this.chkIncreaseDecreaseValue.UseVisualStyleBackColor = true;
            this.chkIncreaseDecreaseValue.CheckedChanged += new System.EventHandler(this.chkIncreaseDecreaseValue_CheckedChanged);
            // 
            // panel10
            // 
            resources.ApplyResources(this.panel10, "panel10");
            this.panel10.Controls.Add(this.tbxMultiplyValue);
            this.panel10.Controls.Add(this.chkMultiplyValue);
            this.panel10.Name = "panel10";
            // 
            // tbxMultiplyValue
            // 
            resources.ApplyResources(this.tbxMultiplyValue, "tbxMultiplyValue");
            this.tbxMultiplyValue.Name = "tbxMultiplyValue";
            this.tbxMultiplyValue.Validating += new System.ComponentModel.CancelEventHandler(this.tbxMultiplyValue_Validating);
            this.tbxMultiplyValue.Validated += new System.EventHandler(this.tbxMultiplyValue_Validated);
            // 
            // chkMultiplyValue
            // 
            resources.ApplyResources(this.chkMultiplyValue, "chkMultiplyValue");
            this.chkMultiplyValue.Name = "chkMultiplyValue";
            this.chkMultiplyValue.UseVisualStyleBackColor = true;
            this.chkMultiplyValue.CheckedChanged += new System.EventHandler(this.chkMultiplyValue_CheckedChanged);
            // 
            // panel7
            // 
            resources.ApplyResources(this.panel7, "panel7");
            this.panel7.Controls.Add(this.panel9);
            this.panel7.Controls.Add(this.panel8);
            this.panel7.Name = "panel7";
            // 
            // panel9
            // 
            resources.ApplyResources(this.panel9, "panel9");
            this.panel9.Controls.Add(this.labelMultipleDiscountOption);
            this.panel9.Controls.Add(this.panelPromotions);
            this.panel9.Controls.Add(this.panelDiscounts);
            this.panel9.Controls.Add(this.lblProperty);
            this.panel9.Controls.Add(this.pnlCustomFunctions);
            this.panel9.Controls.Add(this.pnlTableLookup);
            this.panel9.Controls.Add(this.pnlCustomPricingVariable);
            this.panel9.Controls.Add(this.pnlPricingVariable);
            this.panel9.Controls.Add(this.pnlExistingPriceMod);
            this.panel9.Controls.Add(this.label5);
            this.panel9.Name = "panel9";
            // 
            // labelMultipleDiscountOption
            // 
            resources.ApplyResources(this.labelMultipleDiscountOption, "labelMultipleDiscountOption");
            this.labelMultipleDiscountOption.Name = "labelMultipleDiscountOption";
            // 
            // panelPromotions
            // 
            resources.ApplyResources(this.panelPromotions, "panelPromotions");
            this.panelPromotions.Controls.Add(this.radioButtonPromotionSum);
            this.panelPromotions.Controls.Add(this.radioButtonPromotionStack);
            this.panelPromotions.Controls.Add(this.cbxPromotions);
            this.panelPromotions.Controls.Add(this.textBoxPromotionDefaultValue);
            this.panelPromotions.Name = "panelPromotions";
            // 
            // radioButtonPromotionSum
            // 
            resources.ApplyResources(this.radioButtonPromotionSum, "radioButtonPromotionSum");
            this.radioButtonPromotionSum.Name = "radioButtonPromotionSum";
            this.radioButtonPromotionSum.TabStop = true;
            this.radioButtonPromotionSum.UseVisualStyleBackColor = true;
            // 
            // radioButtonPromotionStack
            // 
            resources.ApplyResources(this.radioButtonPromotionStack, "radioButtonPromotionStack");
            this.radioButtonPromotionStack.Checked = true;
            this.radioButtonPromotionStack.Name = "radioButtonPromotionStack";
            this.radioButtonPromotionStack.TabStop = true;
            this.radioButtonPromotionStack.UseVisualStyleBackColor = true;
            // 
            // cbxPromotions
            // 
            resources.ApplyResources(this.cbxPromotions, "cbxPromotions");
            this.cbxPromotions.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxPromotions.FormattingEnabled = true;
            this.cbxPromotions.Name = "cbxPromotions";
            // 
            // textBoxPromotionDefaultValue
            // 
            resources.ApplyResources(this.textBoxPromotionDefaultValue, "textBoxPromotionDefaultValue");
            this.textBoxPromotionDefaultValue.Name = "textBoxPromotionDefaultValue";
            // 
            // panelDiscounts
            // 
            resources.ApplyResources(this.panelDiscounts, "panelDiscounts");
            this.panelDiscounts.Controls.Add(this.cbxDiscounts);
            this.panelDiscounts.Controls.Add(this.textBoxDiscountDefaultValue);
            this.panelDiscounts.Name = "panelDiscounts";
            // 
            // cbxDiscounts
            // 
            resources.ApplyResources(this.cbxDiscounts, "cbxDiscounts");
            this.cbxDiscounts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDiscounts.FormattingEnabled = true;
            this.cbxDiscounts.Name = "cbxDiscounts";
            // 
            // textBoxDiscountDefaultValue
            // 
            resources.ApplyResources(this.textBoxDiscountDefaultValue, "textBoxDiscountDefaultValue");
            this.textBoxDiscountDefaultValue.Name = "textBoxDiscountDefaultValue";
            // 
            // lblProperty
            // 
            resources.ApplyResources(this.lblProperty, "lblProperty");
            this.lblProperty.Name = "lblProperty";
            // 
            // pnlCustomFunctions
            // 
            resources.ApplyResources(this.pnlCustomFunctions, "pnlCustomFunctions");
            this.pnlCustomFunctions.Controls.Add(this.cbxCustomFunction);
            this.pnlCustomFunctions.Name = "pnlCustomFunctions";
            // 
            // cbxCustomFunction
            // 
            resources.ApplyResources(this.cbxCustomFunction, "cbxCustomFunction");
            this.cbxCustomFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxCustomFunction.FormattingEnabled = true;
            this.cbxCustomFunction.Name = "cbxCustomFunction";
            this.cbxCustomFunction.SelectedIndexChanged += new System.EventHandler(this.cbxCustomFunction_SelectedIndexChanged);
            // 
            // pnlTableLookup
            // 
            resources.ApplyResources(this.pnlTableLookup, "pnlTableLookup");
            this.pnlTableLookup.Controls.Add(this.cbxTableLookup);
            this.pnlTableLookup.Name = "pnlTableLookup";
            // 
            // cbxTableLookup
            // 
            resources.ApplyResources(this.cbxTableLookup, "cbxTableLookup");
            this.cbxTableLookup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxTableLookup.FormattingEnabled = true;
            this.cbxTableLookup.Name = "cbxTableLookup";
            this.cbxTableLookup.SelectedIndexChanged += new System.EventHandler(this.cbxTableLookup_SelectedIndexChanged);
            // 
            // pnlCustomPricingVariable
            // 
            resources.ApplyResources(this.pnlCustomPricingVariable, "pnlCustomPricingVariable");
            this.pnlCustomPricingVariable.Controls.Add(this.cbxCustomPricingVariable);
            this.pnlCustomPricingVariable.Name = "pnlCustomPricingVariable";
            // 
            // cbxCustomPricingVariable
            // 
            resources.ApplyResources(this.cbxCustomPricingVariable, "cbxCustomPricingVariable");
            this.cbxCustomPricingVariable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxCustomPricingVariable.FormattingEnabled = true;
            this.cbxCustomPricingVariable.Name = "cbxCustomPricingVariable";
            this.cbxCustomPricingVariable.SelectedIndexChanged += new System.EventHandler(this.cbxCustomPricingVariable_SelectedIndexChanged);
            // 
            // pnlPricingVariable
            // 
            resources.ApplyResources(this.pnlPricingVariable, "pnlPricingVariable");
            this.pnlPricingVariable.Controls.Add(this.cbxPricingVariable);
            this.pnlPricingVariable.Name = "pnlPricingVariable";
            // 
            // cbxPricingVariable
            // 
            resources.ApplyResources(this.cbxPricingVariable, "cbxPricingVariable");
            this.cbxPricingVariable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxPricingVariable.FormattingEnabled = true;
            this.cbxPricingVariable.Name = "cbxPricingVariable";
            this.cbxPricingVariable.SelectedIndexChanged += new System.EventHandler(this.cbxPricingVariable_SelectedIndexChanged);
            // 
            // pnlExistingPriceMod
            // 
            resources.ApplyResources(this.pnlExistingPriceMod, "pnlExistingPriceMod");
            this.pnlExistingPriceMod.Controls.Add(this.cboProperty);
            this.pnlExistingPriceMod.Controls.Add(this.cbxExistingPriceMods);
            this.pnlExistingPriceMod.Name = "pnlExistingPriceMod";
            // 
            // cboProperty
            // 
            resources.ApplyResources(this.cboProperty, "cboProperty");
            this.cboProperty.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboProperty.FormattingEnabled = true;
            this.cboProperty.Name = "cboProperty";
            // 
            // cbxExistingPriceMods
            // 
            resources.ApplyResources(this.cbxExistingPriceMods, "cbxExistingPriceMods");
            this.cbxExistingPriceMods.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxExistingPriceMods.FormattingEnabled = true;
            this.cbxExistingPriceMods.Name = "cbxExistingPriceMods";
            this.cbxExistingPriceMods.SelectedIndexChanged += new System.EventHandler(this.cbxExistingPriceMods_SelectedIndexChanged);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // panel8
            // 
            this.panel8.Controls.Add(this.panel13);
            this.panel8.Controls.Add(this.label4);
            resources.ApplyResources(this.panel8, "panel8");
            this.panel8.Name = "panel8";
            // 
            // panel13
            // 
            resources.ApplyResources(this.panel13, "panel13");
            this.panel13.Controls.Add(this.cbxValueType);
            this.panel13.Name = "panel13";
            // 
            // cbxValueType
            // 
            resources.ApplyResources(this.cbxValueType, "cbxValueType");
            this.cbxValueType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxValueType.FormattingEnabled = true;
            this.cbxValueType.Name = "cbxValueType";
            this.cbxValueType.SelectedIndexChanged += new System.EventHandler(this.cbxValueType_SelectedIndexChanged);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // pnlStandardValue
            // 
            resources.ApplyResources(this.pnlStandardValue, "pnlStandardValue");
            this.pnlStandardValue.Controls.Add(this.tbxStandardValue);
            this.pnlStandardValue.Controls.Add(this.label3);
            this.pnlStandardValue.Name = "pnlStandardValue";
            // 
            // tbxStandardValue
            // 
            resources.ApplyResources(this.tbxStandardValue, "tbxStandardValue");
            this.tbxStandardValue.Name = "tbxStandardValue";
            this.tbxStandardValue.Validating += new System.ComponentModel.CancelEventHandler(this.tbxStandardValue_Validating);
            this.tbxStandardValue.Validated += new System.EventHandler(this.tbxStandardValue_Validated);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // panel5
            // 
            this.panel5.Controls.Add(this.radPricingValueLookup);
            this.panel5.Controls.Add(this.radStandardValue);
            resources.ApplyResources(this.panel5, "panel5");
            this.panel5.Name = "panel5";
            // 
            // radPricingValueLookup
            // 
            resources.ApplyResources(this.radPricingValueLookup, "radPricingValueLookup");
            this.radPricingValueLookup.Name = "radPricingValueLookup";
            this.radPricingValueLookup.UseVisualStyleBackColor = true;
            this.radPricingValueLookup.CheckedChanged += new System.EventHandler(this.radPricingValueLookup_CheckedChanged);
            // 
            // radStandardValue
            // 
            resources.ApplyResources(this.radStandardValue, "radStandardValue");
            this.radStandardValue.Name = "radStandardValue";
            this.radStandardValue.UseVisualStyleBackColor = true;
            this.radStandardValue.CheckedChanged += new System.EventHandler(this.radStandardValue_CheckedChanged);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel6);
            this.panel1.Controls.Add(this.panel12);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // panel6
            // 
            resources.ApplyResources(this.panel6, "panel6");
            this.panel6.Controls.Add(this.groupBox2);
            this.panel6.Name = "panel6";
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
            // panel12
            // 
            resources.ApplyResources(this.panel12, "panel12");
            this.panel12.Controls.Add(this.groupBox1);
            this.panel12.Name = "panel12";
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.cbModificationType);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // cbModificationType
            // 
            resources.ApplyResources(this.cbModificationType, "cbModificationType");
            this.cbModificationType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbModificationType.FormattingEnabled = true;
            this.cbModificationType.Name = "cbModificationType";
            this.cbModificationType.SelectedIndexChanged += new System.EventHandler(this.cbModificationType_SelectedIndexChanged);
            // 
            // PricingValueActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.panel1);
            this.Name = "PricingValueActionControl";
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.pnlCustomAction.ResumeLayout(false);
            this.pnlCustomAction.PerformLayout();
            this.pnlPricingValueLookup.ResumeLayout(false);
            this.pnlPricingValueLookup.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.panel11.ResumeLayout(false);
            this.panel11.PerformLayout();
            this.panel10.ResumeLayout(false);
            this.panel10.PerformLayout();
            this.panel7.ResumeLayout(false);
            this.panel7.PerformLayout();
            this.panel9.ResumeLayout(false);
            this.panel9.PerformLayout();
            this.panelPromotions.ResumeLayout(false);
            this.panelPromotions.PerformLayout();
            this.panelDiscounts.ResumeLayout(false);
            this.panelDiscounts.PerformLayout();
            this.pnlCustomFunctions.ResumeLayout(false);
            this.pnlTableLookup.ResumeLayout(false);
            this.pnlCustomPricingVariable.ResumeLayout(false);
            this.pnlPricingVariable.ResumeLayout(false);
            this.pnlExistingPriceMod.ResumeLayout(false);
            this.panel8.ResumeLayout(false);
            this.panel8.PerformLayout();
            this.panel13.ResumeLayout(false);
            this.pnlStandardValue.ResumeLayout(false);
            this.pnlStandardValue.PerformLayout();
            this.panel5.ResumeLayout(false);
            this.panel5.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel6.ResumeLayout(false);
            this.panel6.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.panel3.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel12.ResumeLayout(false);
            this.panel12.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Panel pnlStandardValue;
        private System.Windows.Forms.TextBox tbxStandardValue;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.RadioButton radPricingValueLookup;
        private System.Windows.Forms.RadioButton radStandardValue;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.TextBox tbxRoundingPrecision;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.ComboBox cbxRoundingDirection;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.CheckBox chkRoundResult;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Panel pnlPricingValueLookup;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Panel panel7;
        private System.Windows.Forms.Panel panel9;
        private System.Windows.Forms.ComboBox cbxExistingPriceMods;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Panel panel8;
        private System.Windows.Forms.ComboBox cbxValueType;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Panel panel10;
        private System.Windows.Forms.Panel panel11;
        private System.Windows.Forms.TextBox tbxAdderValue;
        private System.Windows.Forms.CheckBox chkIncreaseDecreaseValue;
        private System.Windows.Forms.TextBox tbxMultiplyValue;
        private System.Windows.Forms.CheckBox chkMultiplyValue;
        private System.Windows.Forms.ComboBox cbxPricingVariable;
        private System.Windows.Forms.ComboBox cbxCustomPricingVariable;
        private System.Windows.Forms.ComboBox cbxTableLookup;
        private System.Windows.Forms.ComboBox cbxCustomFunction;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Panel panel12;
        private System.Windows.Forms.Panel pnlExistingPriceMod;
        private System.Windows.Forms.Panel pnlCustomFunctions;
        private System.Windows.Forms.Panel pnlTableLookup;
        private System.Windows.Forms.Panel pnlCustomPricingVariable;
        private System.Windows.Forms.Panel pnlPricingVariable;
        private System.Windows.Forms.Panel panel13;
        private System.Windows.Forms.ComboBox cbModificationType;
        private System.Windows.Forms.ComboBox cboProperty;
        private System.Windows.Forms.Label lblProperty;
        private System.Windows.Forms.Panel pnlCustomAction;
        private System.Windows.Forms.Label lblAction;
        private System.Windows.Forms.ComboBox cboCustActions;
        private System.Windows.Forms.ComboBox cbxDiscounts;
        private System.Windows.Forms.Panel panelPromotions;
        private System.Windows.Forms.ComboBox cbxPromotions;
        private System.Windows.Forms.TextBox textBoxPromotionDefaultValue;
        private System.Windows.Forms.Panel panelDiscounts;
        private System.Windows.Forms.TextBox textBoxDiscountDefaultValue;
        private System.Windows.Forms.RadioButton radioButtonPromotionSum;
        private System.Windows.Forms.RadioButton radioButtonPromotionStack;
        private System.Windows.Forms.Label labelMultipleDiscountOption;
    }
}
