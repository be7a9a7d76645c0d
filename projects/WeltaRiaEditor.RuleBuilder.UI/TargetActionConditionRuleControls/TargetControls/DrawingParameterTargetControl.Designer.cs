namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    partial class DrawingParameterTargetControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DrawingParameterTargetControl));
            this.pnlPricingModifier = new System.Windows.Forms.Panel();
            this.cbxDrawingParameter = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.pnlPricingModifier.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlPricingModifier
            // 
            resources.ApplyResources(this.pnlPricingModifier, "pnlPricingModifier");
            this.pnlPricingModifier.Controls.Add(this.cbxDrawingParameter);
            this.pnlPricingModifier.Controls.Add(this.label5);
            this.pnlPricingModifier.Name = "pnlPricingModifier";
            // 
            // cbxDrawingParameter
            // 
            resources.ApplyResources(this.cbxDrawingParameter, "cbxDrawingParameter");
            this.cbxDrawingParameter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDrawingParameter.FormattingEnabled = true;
            this.cbxDrawingParameter.Name = "cbxDrawingParameter";
            this.cbxDrawingParameter.SelectedIndexChanged += new System.EventHandler(this.cbxDrawingParameter_SelectedIndexChanged);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // DrawingParameterTargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlPricingModifier);
            this.Name = "DrawingParameterTargetControl";
            this.pnlPricingModifier.ResumeLayout(false);
            this.pnlPricingModifier.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Panel pnlPricingModifier;
        private System.Windows.Forms.ComboBox cbxDrawingParameter;
        private System.Windows.Forms.Label label5;
    }
}
