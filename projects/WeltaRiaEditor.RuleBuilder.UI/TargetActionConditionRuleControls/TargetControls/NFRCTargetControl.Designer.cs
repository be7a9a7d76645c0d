namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    partial class NFRCTargetControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(NFRCTargetControl));
            this.pnlPricingModifier = new System.Windows.Forms.Panel();
            this.cboNFRCField = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.pnlPricingModifier.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPricingModifier
            // 
            resources.ApplyResources(this.pnlPricingModifier, "pnlPricingModifier");
            this.pnlPricingModifier.Controls.Add(this.cboNFRCField);
            this.pnlPricingModifier.Controls.Add(this.label5);
            this.pnlPricingModifier.Name = "pnlPricingModifier";
            // 
            // cboNFRCField
            // 
            this.cboNFRCField.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboNFRCField.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cboNFRCField, "cboNFRCField");
            this.cboNFRCField.FormattingEnabled = true;
            this.cboNFRCField.Name = "cboNFRCField";
            this.cboNFRCField.SelectedIndexChanged += new System.EventHandler(this.cbxNFRCModifier_SelectedIndexChanged);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // NFRCTargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPricingModifier);
            this.Name = "NFRCTargetControl";
            this.pnlPricingModifier.ResumeLayout(false);
            this.pnlPricingModifier.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Panel pnlPricingModifier;
        private System.Windows.Forms.ComboBox cboNFRCField;
        private System.Windows.Forms.Label label5;
    }
}
