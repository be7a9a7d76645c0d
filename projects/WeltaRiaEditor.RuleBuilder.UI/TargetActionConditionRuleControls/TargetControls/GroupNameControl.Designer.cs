namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.TargetControls
{
    public partial class GroupNameControl
    {
        // Methods
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TargetControls.GroupNameControl));
            this.cboModType = new System.Windows.Forms.ComboBox();
            this.lblPriceModType = new System.Windows.Forms.Label();
            this.txtGroupName = new System.Windows.Forms.TextBox();
            this.lblGroupName = new System.Windows.Forms.Label();
            this.tableLayoutPanelMain = new System.Windows.Forms.TableLayoutPanel();
            this.tableLayoutPanelMain.SuspendLayout();
            base.SuspendLayout();
            resources.ApplyResources(this.cboModType, "cboModType");
            this.cboModType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboModType.FormattingEnabled = true;
            this.cboModType.Name = "cboModType";
            resources.ApplyResources(this.lblPriceModType, "lblPriceModType");
            this.lblPriceModType.Name = "lblPriceModType";
            resources.ApplyResources(this.txtGroupName, "txtGroupName");
            this.txtGroupName.Name = "txtGroupName";
            resources.ApplyResources(this.lblGroupName, "lblGroupName");
            this.lblGroupName.Name = "lblGroupName";
            resources.ApplyResources(this.tableLayoutPanelMain, "tableLayoutPanelMain");
            this.tableLayoutPanelMain.Controls.Add(this.lblPriceModType, 0, 1);
            this.tableLayoutPanelMain.Controls.Add(this.cboModType, 1, 1);
            this.tableLayoutPanelMain.Controls.Add(this.txtGroupName, 1, 0);
            this.tableLayoutPanelMain.Controls.Add(this.lblGroupName, 0, 0);
            this.tableLayoutPanelMain.Name = "tableLayoutPanelMain";
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            base.Controls.Add(this.tableLayoutPanelMain);
            base.Name = "GroupNameControl";
            this.tableLayoutPanelMain.ResumeLayout(false);
            this.tableLayoutPanelMain.PerformLayout();
            base.ResumeLayout(false);
            base.PerformLayout();
        }


        // Fields
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.ComboBox cboModType;
        private System.Windows.Forms.Label lblPriceModType;
        private System.Windows.Forms.TextBox txtGroupName;
        private System.Windows.Forms.Label lblGroupName;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelMain;
    }
}
