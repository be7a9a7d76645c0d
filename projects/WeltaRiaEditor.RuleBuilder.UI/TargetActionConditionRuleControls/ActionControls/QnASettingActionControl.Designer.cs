namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class QnASettingActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(QnASettingActionControl));
            this.pnlCustom = new System.Windows.Forms.Panel();
            this.cboCustom = new System.Windows.Forms.ComboBox();
            this.lblCustom = new System.Windows.Forms.Label();
            this.radStandardAnswerSetting = new System.Windows.Forms.RadioButton();
            this.radTableLookup = new System.Windows.Forms.RadioButton();
            this.radCustom = new System.Windows.Forms.RadioButton();
            this.pnlValueOptions = new System.Windows.Forms.Panel();
            this.gbxValue = new System.Windows.Forms.GroupBox();
            this.pnlLookupTable = new System.Windows.Forms.Panel();
            this.cboLookupTable = new System.Windows.Forms.ComboBox();
            this.lblLookupTable = new System.Windows.Forms.Label();
            this.pnlAnswerValue = new System.Windows.Forms.Panel();
            this.tbxAnswerValue = new System.Windows.Forms.TextBox();
            this.lblAnswerValue = new System.Windows.Forms.Label();
            this.pnlAnswerList = new System.Windows.Forms.Panel();
            this.cboAnswerList = new System.Windows.Forms.ComboBox();
            this.lblAnswerList = new System.Windows.Forms.Label();
            this.pnlCustom.SuspendLayout();
            this.pnlValueOptions.SuspendLayout();
            this.gbxValue.SuspendLayout();
            this.pnlLookupTable.SuspendLayout();
            this.pnlAnswerValue.SuspendLayout();
            this.pnlAnswerList.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlCustom
            // 
            this.pnlCustom.Controls.Add(this.cboCustom);
            this.pnlCustom.Controls.Add(this.lblCustom);
            resources.ApplyResources(this.pnlCustom, "pnlCustom");
            this.pnlCustom.Name = "pnlCustom";
            // 
            // cboCustom
            // 
            resources.ApplyResources(this.cboCustom, "cboCustom");
            this.cboCustom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustom.FormattingEnabled = true;
            this.cboCustom.Name = "cboCustom";
            // 
            // lblCustom
            // 
            resources.ApplyResources(this.lblCustom, "lblCustom");
            this.lblCustom.Name = "lblCustom";
            // 
            // radStandardAnswerSetting
            // 
            resources.ApplyResources(this.radStandardAnswerSetting, "radStandardAnswerSetting");
            this.radStandardAnswerSetting.Checked = true;
            this.radStandardAnswerSetting.Name = "radStandardAnswerSetting";
            this.radStandardAnswerSetting.TabStop = true;
            this.radStandardAnswerSetting.UseVisualStyleBackColor = true;
            this.radStandardAnswerSetting.CheckedChanged += new System.EventHandler(this.radStandardAnswerSetting_CheckedChanged);
            // 
            // radTableLookup
            // 
            resources.ApplyResources(this.radTableLookup, "radTableLookup");
            this.radTableLookup.Name = "radTableLookup";
            this.radTableLookup.UseVisualStyleBackColor = true;
            this.radTableLookup.CheckedChanged += new System.EventHandler(this.radTableLookup_CheckedChanged);
            // 
            // radCustom
            // 
            resources.ApplyResources(this.radCustom, "radCustom");
            this.radCustom.Name = "radCustom";
            this.radCustom.TabStop = true;
            this.radCustom.UseVisualStyleBackColor = true;
            this.radCustom.CheckedChanged += new System.EventHandler(this.radCustom_CheckedChanged);
            // 
            // pnlValueOptions
            // 
            this.pnlValueOptions.Controls.Add(this.radCustom);
            this.pnlValueOptions.Controls.Add(this.radTableLookup);
            this.pnlValueOptions.Controls.Add(this.radStandardAnswerSetting);
            resources.ApplyResources(this.pnlValueOptions, "pnlValueOptions");
            this.pnlValueOptions.Name = "pnlValueOptions";
            // 
            // gbxValue
            // 
            resources.ApplyResources(this.gbxValue, "gbxValue");
            this.gbxValue.Controls.Add(this.pnlCustom);
            this.gbxValue.Controls.Add(this.pnlLookupTable);
            this.gbxValue.Controls.Add(this.pnlAnswerValue);
            this.gbxValue.Controls.Add(this.pnlAnswerList);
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
            resources.ApplyResources(this.cboLookupTable, "cboLookupTable");
            this.cboLookupTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLookupTable.FormattingEnabled = true;
            this.cboLookupTable.Name = "cboLookupTable";
            // 
            // lblLookupTable
            // 
            resources.ApplyResources(this.lblLookupTable, "lblLookupTable");
            this.lblLookupTable.Name = "lblLookupTable";
            // 
            // pnlAnswerValue
            // 
            this.pnlAnswerValue.Controls.Add(this.tbxAnswerValue);
            this.pnlAnswerValue.Controls.Add(this.lblAnswerValue);
            resources.ApplyResources(this.pnlAnswerValue, "pnlAnswerValue");
            this.pnlAnswerValue.Name = "pnlAnswerValue";
            // 
            // tbxAnswerValue
            // 
            resources.ApplyResources(this.tbxAnswerValue, "tbxAnswerValue");
            this.tbxAnswerValue.Name = "tbxAnswerValue";
            // 
            // lblAnswerValue
            // 
            resources.ApplyResources(this.lblAnswerValue, "lblAnswerValue");
            this.lblAnswerValue.Name = "lblAnswerValue";
            // 
            // pnlAnswerList
            // 
            this.pnlAnswerList.Controls.Add(this.cboAnswerList);
            this.pnlAnswerList.Controls.Add(this.lblAnswerList);
            resources.ApplyResources(this.pnlAnswerList, "pnlAnswerList");
            this.pnlAnswerList.Name = "pnlAnswerList";
            // 
            // cboAnswerList
            // 
            resources.ApplyResources(this.cboAnswerList, "cboAnswerList");
            this.cboAnswerList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAnswerList.FormattingEnabled = true;
            this.cboAnswerList.Name = "cboAnswerList";
            // 
            // lblAnswerList
            // 
            resources.ApplyResources(this.lblAnswerList, "lblAnswerList");
            this.lblAnswerList.Name = "lblAnswerList";
            // 
            // QnASettingActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlValueOptions);
            this.Controls.Add(this.gbxValue);
            this.Name = "QnASettingActionControl";
            this.pnlCustom.ResumeLayout(false);
            this.pnlCustom.PerformLayout();
            this.pnlValueOptions.ResumeLayout(false);
            this.pnlValueOptions.PerformLayout();
            this.gbxValue.ResumeLayout(false);
            this.pnlLookupTable.ResumeLayout(false);
            this.pnlLookupTable.PerformLayout();
            this.pnlAnswerValue.ResumeLayout(false);
            this.pnlAnswerValue.PerformLayout();
            this.pnlAnswerList.ResumeLayout(false);
            this.pnlAnswerList.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel pnlCustom;
        private System.Windows.Forms.ComboBox cboCustom;
        private System.Windows.Forms.Label lblCustom;
        private System.Windows.Forms.RadioButton radStandardAnswerSetting;
        private System.Windows.Forms.RadioButton radTableLookup;
        private System.Windows.Forms.RadioButton radCustom;
        private System.Windows.Forms.Panel pnlValueOptions;
        private System.Windows.Forms.GroupBox gbxValue;
        private System.Windows.Forms.Panel pnlLookupTable;
        private System.Windows.Forms.ComboBox cboLookupTable;
        private System.Windows.Forms.Label lblLookupTable;
        private System.Windows.Forms.Panel pnlAnswerValue;
        private System.Windows.Forms.TextBox tbxAnswerValue;
        private System.Windows.Forms.Label lblAnswerValue;
        private System.Windows.Forms.Panel pnlAnswerList;
        private System.Windows.Forms.ComboBox cboAnswerList;
        private System.Windows.Forms.Label lblAnswerList;
    }
}
