namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class StepsActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(StepsActionControl));
            this.pnlMain = new System.Windows.Forms.Panel();
            this.cbxStepSet = new System.Windows.Forms.ComboBox();
            this.lblStepSet = new System.Windows.Forms.Label();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Controls.Add(this.cbxStepSet);
            this.pnlMain.Controls.Add(this.lblStepSet);
            this.pnlMain.Name = "pnlMain";
            // 
            // cbxStepSet
            // 
            resources.ApplyResources(this.cbxStepSet, "cbxStepSet");
            this.cbxStepSet.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxStepSet.FormattingEnabled = true;
            this.cbxStepSet.Name = "cbxStepSet";
            // 
            // lblStepSet
            // 
            resources.ApplyResources(this.lblStepSet, "lblStepSet");
            this.lblStepSet.Name = "lblStepSet";
            // 
            // StepsActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlMain);
            this.Name = "StepsActionControl";
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.ComboBox cbxStepSet;
        private System.Windows.Forms.Label lblStepSet;
    }
}
