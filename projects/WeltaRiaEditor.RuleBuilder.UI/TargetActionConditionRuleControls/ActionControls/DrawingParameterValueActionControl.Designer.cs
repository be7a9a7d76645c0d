namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class DrawingParameterValueActionControl
    {
        /// <summary> Required designer variable. </summary>
			private System.ComponentModel.IContainer components = null;

        /// <summary> Clean up any resources being used. </summary>
        /// <param name="disposing"> True if managed resources should be disposed; otherwise, false. </param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary>Required method for Designer support - do not modify
        /// the contents of this method with the code editor.</summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DrawingParameterValueActionControl));
            this.gbxValueModType = new System.Windows.Forms.GroupBox();
            this.optDivideValue = new System.Windows.Forms.RadioButton();
            this.optDecreaseValue = new System.Windows.Forms.RadioButton();
            this.optMultiplyValue = new System.Windows.Forms.RadioButton();
            this.optIncreaseValue = new System.Windows.Forms.RadioButton();
            this.optSetValue = new System.Windows.Forms.RadioButton();
            this.pnlStandardValue = new System.Windows.Forms.Panel();
            this.tbxStandardValue = new System.Windows.Forms.TextBox();
            this.lblValue = new System.Windows.Forms.Label();
            this.optCustomFunction = new System.Windows.Forms.RadioButton();
            this.optStandardValue = new System.Windows.Forms.RadioButton();
            this.pnlCustomFunction = new System.Windows.Forms.Panel();
            this.cboCustomFunction = new System.Windows.Forms.ComboBox();
            this.lblCustomFunction = new System.Windows.Forms.Label();
            this.gbxValue = new System.Windows.Forms.GroupBox();
            this.pnlLookupTable = new System.Windows.Forms.Panel();
            this.cboLookupTable = new System.Windows.Forms.ComboBox();
            this.lblLookupTable = new System.Windows.Forms.Label();
            this.pnlValueOptions = new System.Windows.Forms.Panel();
            this.optLookup = new System.Windows.Forms.RadioButton();
            this.gbxValueModType.SuspendLayout();
            this.pnlStandardValue.SuspendLayout();
            this.pnlCustomFunction.SuspendLayout();
            this.gbxValue.SuspendLayout();
            this.pnlLookupTable.SuspendLayout();
            this.pnlValueOptions.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbxValueModType
            // 
            this.gbxValueModType.Controls.Add(this.optDivideValue);
            this.gbxValueModType.Controls.Add(this.optDecreaseValue);
            this.gbxValueModType.Controls.Add(this.optMultiplyValue);
            this.gbxValueModType.Controls.Add(this.optIncreaseValue);
            this.gbxValueModType.Controls.Add(this.optSetValue);
						resources.ApplyResources(this.gbxValueModType, "gbxValueModType");
            this.gbxValueModType.Name = "gbxValueModType";
            this.gbxValueModType.TabStop = false;
            // 
            // optDivideValue
            // 
						resources.ApplyResources(this.optDivideValue, "optDivideValue");
            this.optDivideValue.Name = "optDivideValue";
            this.optDivideValue.UseVisualStyleBackColor = true;
            this.optDivideValue.CheckedChanged += new System.EventHandler(this.optDivideValue_CheckedChanged);
            // 
            // optDecreaseValue
            // 
						resources.ApplyResources(this.optDecreaseValue, "optDecreaseValue");
            this.optDecreaseValue.Name = "optDecreaseValue";
            this.optDecreaseValue.UseVisualStyleBackColor = true;
            this.optDecreaseValue.CheckedChanged += new System.EventHandler(this.optDecreaseValue_CheckedChanged);
            // 
            // optMultiplyValue
            // 
						resources.ApplyResources(this.optMultiplyValue, "optMultiplyValue");
            this.optMultiplyValue.Name = "optMultiplyValue";
            this.optMultiplyValue.UseVisualStyleBackColor = true;
            this.optMultiplyValue.CheckedChanged += new System.EventHandler(this.optMultiplyValue_CheckedChanged);
            // 
            // optIncreaseValue
            // 
						resources.ApplyResources(this.optIncreaseValue, "optIncreaseValue");
            this.optIncreaseValue.Name = "optIncreaseValue";
            this.optIncreaseValue.UseVisualStyleBackColor = true;
            this.optIncreaseValue.CheckedChanged += new System.EventHandler(this.optIncreaseValue_CheckedChanged);
            // 
            // optSetValue
            // 
						resources.ApplyResources(this.optSetValue, "optSetValue");
            this.optSetValue.Name = "optSetValue";
            this.optSetValue.UseVisualStyleBackColor = true;
            this.optSetValue.CheckedChanged += new System.EventHandler(this.optSetValue_CheckedChanged);
            // 
            // pnlStandardValue
            // 
            this.pnlStandardValue.Controls.Add(this.tbxStandardValue);
            this.pnlStandardValue.Controls.Add(this.lblValue);
						resources.ApplyResources(this.pnlStandardValue, "pnlStandardValue");
            this.pnlStandardValue.Name = "pnlStandardValue";
            // 
            // tbxStandardValue
            // 
						resources.ApplyResources(this.tbxStandardValue, "tbxStandardValue");
            this.tbxStandardValue.Name = "tbxStandardValue";
            this.tbxStandardValue.Validating += new System.ComponentModel.CancelEventHandler(this.tbxStandardValue_Validating);
            this.tbxStandardValue.Validated += new System.EventHandler(this.tbxStandardValue_Validated);
            // 
            // lblValue
            // 
						resources.ApplyResources(this.lblValue, "lblValue");
            this.lblValue.Name = "lblValue";
            // 
            // optCustomFunction
            // 
						resources.ApplyResources(this.optCustomFunction, "optCustomFunction");
            this.optCustomFunction.Name = "optCustomFunction";
            this.optCustomFunction.UseVisualStyleBackColor = true;
            this.optCustomFunction.CheckedChanged += new System.EventHandler(this.optCustomFunction_CheckedChanged);
            // 
            // optStandardValue
            // 
						resources.ApplyResources(this.optStandardValue, "optStandardValue");
            this.optStandardValue.Name = "optStandardValue";
            this.optStandardValue.UseVisualStyleBackColor = true;
            this.optStandardValue.CheckedChanged += new System.EventHandler(this.optStandardValue_CheckedChanged);
            // 
            // pnlCustomFunction
            // 
            this.pnlCustomFunction.Controls.Add(this.cboCustomFunction);
            this.pnlCustomFunction.Controls.Add(this.lblCustomFunction);
						resources.ApplyResources(this.pnlCustomFunction, "pnlCustomFunction");
            this.pnlCustomFunction.Name = "pnlCustomFunction";
            // 
            // cboCustomFunction
            // 
						resources.ApplyResources(this.cboCustomFunction, "cboCustomFunction");
            this.cboCustomFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustomFunction.FormattingEnabled = true;
            this.cboCustomFunction.Name = "cboCustomFunction";
            // 
            // lblCustomFunction
            // 
						resources.ApplyResources(this.lblCustomFunction, "lblCustomFunction");
            this.lblCustomFunction.Name = "lblCustomFunction";
            // 
            // gbxValue
            // 
						resources.ApplyResources(this.gbxValue, "gbxValue");
            this.gbxValue.Controls.Add(this.pnlLookupTable);
            this.gbxValue.Controls.Add(this.pnlStandardValue);
            this.gbxValue.Controls.Add(this.pnlCustomFunction);
            this.gbxValue.Controls.Add(this.pnlValueOptions);
            this.gbxValue.Name = "gbxValue";
            this.gbxValue.TabStop = false;
            // 
            // pnlLookupTable
            // 
            this.pnlLookupTable.Controls.Add(this.cboLookupTable);
            this.pnlLookupTable.Controls.Add(this.lblLookupTable);
						resources.ApplyResources(this.pnlLookupTable, "pnlLookupTable");
            this.pnlLookupTable.Name = "pnlLookupTable";
            // 
            // cboLookupTable
            // 
            this.cboLookupTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLookupTable.FormattingEnabled = true;
						resources.ApplyResources(this.cboLookupTable, "cboLookupTable");
            this.cboLookupTable.Name = "cboLookupTable";
            // 
            // lblLookupTable
            // 
						resources.ApplyResources(this.lblLookupTable, "lblLookupTable");
            this.lblLookupTable.Name = "lblLookupTable";
            // 
            // pnlValueOptions
            // 
            this.pnlValueOptions.Controls.Add(this.optLookup);
            this.pnlValueOptions.Controls.Add(this.optStandardValue);
            this.pnlValueOptions.Controls.Add(this.optCustomFunction);
						resources.ApplyResources(this.pnlValueOptions, "pnlValueOptions");
            this.pnlValueOptions.Name = "pnlValueOptions";
            // 
            // optLookup
            // 
						resources.ApplyResources(this.optLookup, "optLookup");
            this.optLookup.Name = "optLookup";
            this.optLookup.UseVisualStyleBackColor = true;
            this.optLookup.CheckedChanged += new System.EventHandler(this.optLookup_CheckedChanged);
            // 
            // DrawingParameterValueActionControl
            // 
						resources.ApplyResources(this, "$this");
            this.Controls.Add(this.gbxValue);
            this.Controls.Add(this.gbxValueModType);
            this.Name = "DrawingParameterValueActionControl";
            this.gbxValueModType.ResumeLayout(false);
            this.gbxValueModType.PerformLayout();
            this.pnlStandardValue.ResumeLayout(false);
            this.pnlStandardValue.PerformLayout();
            this.pnlCustomFunction.ResumeLayout(false);
            this.pnlCustomFunction.PerformLayout();
            this.gbxValue.ResumeLayout(false);
            this.pnlLookupTable.ResumeLayout(false);
            this.pnlLookupTable.PerformLayout();
            this.pnlValueOptions.ResumeLayout(false);
            this.pnlValueOptions.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox gbxValueModType;
        private System.Windows.Forms.RadioButton optMultiplyValue;
        private System.Windows.Forms.RadioButton optIncreaseValue;
        private System.Windows.Forms.RadioButton optSetValue;
        private System.Windows.Forms.Panel pnlStandardValue;
        private System.Windows.Forms.TextBox tbxStandardValue;
        private System.Windows.Forms.Label lblValue;
        private System.Windows.Forms.RadioButton optStandardValue;
        private System.Windows.Forms.RadioButton optDivideValue;
        private System.Windows.Forms.RadioButton optDecreaseValue;
        private System.Windows.Forms.RadioButton optCustomFunction;
        private System.Windows.Forms.Panel pnlCustomFunction;
        private System.Windows.Forms.ComboBox cboCustomFunction;
        private System.Windows.Forms.Label lblCustomFunction;
        private System.Windows.Forms.GroupBox gbxValue;
        private System.Windows.Forms.RadioButton optLookup;
        private System.Windows.Forms.Panel pnlValueOptions;
        private System.Windows.Forms.Panel pnlLookupTable;
        private System.Windows.Forms.ComboBox cboLookupTable;
        private System.Windows.Forms.Label lblLookupTable;
    }
}
