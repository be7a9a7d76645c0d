namespace WeltaRiaEditor
{
	partial class FormSelectPKConformanceRulesToRun
	{
		private System.ComponentModel.IContainer components = null;

		private System.Windows.Forms.ToolStrip tsTop;
		private System.Windows.Forms.ToolStripLabel tsBrandLabel;
		private System.Windows.Forms.ToolStripComboBox tscboBrands;
		private TormeVex.CheckListWithCheckAll chklstConformanceRules;
		private System.Windows.Forms.Panel pnlBottom;
		private System.Windows.Forms.Button btnRun;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Panel pnlCheckedListbox;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormSelectPKConformanceRulesToRun));
			this.tsTop = new System.Windows.Forms.ToolStrip();
			this.tsBrandLabel = new System.Windows.Forms.ToolStripLabel();
			this.tscboBrands = new System.Windows.Forms.ToolStripComboBox();
			this.chklstConformanceRules = new TormeVex.CheckListWithCheckAll();
			this.pnlBottom = new System.Windows.Forms.Panel();
			this.btnRun = new System.Windows.Forms.Button();
			this.btnClose = new System.Windows.Forms.Button();
			this.pnlCheckedListbox = new System.Windows.Forms.Panel();
			this.tsTop.SuspendLayout();
			this.pnlBottom.SuspendLayout();
			this.pnlCheckedListbox.SuspendLayout();
			this.SuspendLayout();
			// 
			// tsTop
			// 
			this.tsTop.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.tsTop.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.tsBrandLabel,
				this.tscboBrands});
			resources.ApplyResources(this.tsTop, "tsTop");
			this.tsTop.Name = "tsTop";
			// 
			// tsBrandLabel
			// 
			this.tsBrandLabel.Name = "tsBrandLabel";
			resources.ApplyResources(this.tsBrandLabel, "tsBrandLabel");
			// 
			// tscboBrands
			// 
			this.tscboBrands.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.tscboBrands.Name = "tscboBrands";
			resources.ApplyResources(this.tscboBrands, "tscboBrands");
			// 
			// chklstConformanceRules
			// 
			resources.ApplyResources(this.chklstConformanceRules, "chklstConformanceRules");
			this.chklstConformanceRules.MinimumSize = new System.Drawing.Size(125, 40);
			this.chklstConformanceRules.Name = "chklstConformanceRules";
			// 
			// pnlBottom
			// 
			this.pnlBottom.Controls.Add(this.btnRun);
			this.pnlBottom.Controls.Add(this.btnClose);
			resources.ApplyResources(this.pnlBottom, "pnlBottom");
			this.pnlBottom.Name = "pnlBottom";
			// 
			// btnRun
			// 
			resources.ApplyResources(this.btnRun, "btnRun");
			this.btnRun.Name = "btnRun";
			this.btnRun.UseVisualStyleBackColor = true;
			this.btnRun.Click += new System.EventHandler(this.btnRun_Click);
			// 
			// btnClose
			// 
			resources.ApplyResources(this.btnClose, "btnClose");
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Name = "btnClose";
			this.btnClose.UseVisualStyleBackColor = true;
			// 
			// pnlCheckedListbox
			// 
			this.pnlCheckedListbox.Controls.Add(this.chklstConformanceRules);
			resources.ApplyResources(this.pnlCheckedListbox, "pnlCheckedListbox");
			this.pnlCheckedListbox.Name = "pnlCheckedListbox";
			// 
			// FormSelectPKConformanceRulesToRun
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.CancelButton = this.btnClose;
			this.Controls.Add(this.pnlCheckedListbox);
			this.Controls.Add(this.pnlBottom);
			this.Controls.Add(this.tsTop);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormSelectPKConformanceRulesToRun";
			this.ShowInTaskbar = false;
			this.Load += new System.EventHandler(this.FormSelectPKConformanceRulesToRun_Load);
			this.tsTop.ResumeLayout(false);
			this.tsTop.PerformLayout();
			this.pnlBottom.ResumeLayout(false);
			this.pnlCheckedListbox.ResumeLayout(false);
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		#endregion
	}
}
