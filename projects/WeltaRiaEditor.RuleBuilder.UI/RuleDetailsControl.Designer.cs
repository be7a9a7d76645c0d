namespace WeltaRiaEditor.RuleBuilder.UI
{
    partial class RuleDetailsControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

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

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RuleDetailsControl));
            this.oTargetActionConditionRuleDetailsControl = new WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetActionConditionRuleDetailsControl();
            this.SuspendLayout();
            // 
            // oTargetActionConditionRuleDetailsControl
            // 
            resources.ApplyResources(this.oTargetActionConditionRuleDetailsControl, "oTargetActionConditionRuleDetailsControl");
            this.oTargetActionConditionRuleDetailsControl.Name = "oTargetActionConditionRuleDetailsControl";
            this.oTargetActionConditionRuleDetailsControl.SourceRuleDefinition = null;
            this.oTargetActionConditionRuleDetailsControl.AddEditTableLookupClicked += new System.EventHandler(this.oTargetActionConditionRuleDetailsControl_AddEditTableLookupClicked);
            // 
            // RuleDetailsControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.oTargetActionConditionRuleDetailsControl);
            this.Name = "RuleDetailsControl";
            this.ResumeLayout(false);
        }

        #endregion

        private WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetActionConditionRuleDetailsControl oTargetActionConditionRuleDetailsControl;
    }
}
