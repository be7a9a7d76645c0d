namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    partial class DetailDrawingTargetControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DetailDrawingTargetControl));
            this.pnlQuestionGroups = new System.Windows.Forms.Panel();
            this.cbxDetailDrawings = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.pnlQuestionGroups.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlQuestionGroups
            // 
            resources.ApplyResources(this.pnlQuestionGroups, "pnlQuestionGroups");
            this.pnlQuestionGroups.Controls.Add(this.cbxDetailDrawings);
            this.pnlQuestionGroups.Controls.Add(this.label1);
            this.pnlQuestionGroups.Name = "pnlQuestionGroups";
            // 
            // cbxDetailDrawings
            // 
            this.cbxDetailDrawings.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cbxDetailDrawings.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cbxDetailDrawings, "cbxDetailDrawings");
            this.cbxDetailDrawings.FormattingEnabled = true;
            this.cbxDetailDrawings.Name = "cbxDetailDrawings";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // DetailDrawingTargetControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlQuestionGroups);
            this.Name = "DetailDrawingTargetControl";
            this.pnlQuestionGroups.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.Panel pnlQuestionGroups;
        private System.Windows.Forms.ComboBox cbxDetailDrawings;
        private System.Windows.Forms.Label label1;
    }
}
