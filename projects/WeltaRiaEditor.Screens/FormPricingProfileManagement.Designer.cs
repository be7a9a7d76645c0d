namespace WeltaRiaEditor
{
    partial class FormPricingProfileManagement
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormPricingProfileManagement));
            this.pnlTop = new System.Windows.Forms.Panel();
            this.cboBrandFilter = new System.Windows.Forms.ComboBox();
            this.lblBrandFilter = new System.Windows.Forms.Label();
            this.tcProfiles = new System.Windows.Forms.TabControl();
            this.tpCategory = new System.Windows.Forms.TabPage();
            this.gbxProfileCategories = new System.Windows.Forms.GroupBox();
            this.lstProfileCategories = new System.Windows.Forms.ListBox();
            this.tsProfileCategory = new System.Windows.Forms.ToolStrip();
            this.tsbtnAddProfileCategory = new System.Windows.Forms.ToolStripButton();
            this.tsbtnEditProfileCategory = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteProfileCategory = new System.Windows.Forms.ToolStripButton();
            this.tpSeries = new System.Windows.Forms.TabPage();
            this.gbxProfileSeries = new System.Windows.Forms.GroupBox();
            this.lstProfileSeries = new System.Windows.Forms.ListBox();
            this.tsProfileSeries = new System.Windows.Forms.ToolStrip();
            this.tsbtnAddProfileSeries = new System.Windows.Forms.ToolStripButton();
            this.tsbtnEditProfileSeries = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteProfileSeries = new System.Windows.Forms.ToolStripButton();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnExit = new System.Windows.Forms.Button();
            this.pnlTop.SuspendLayout();
            this.tcProfiles.SuspendLayout();
            this.tpCategory.SuspendLayout();
            this.gbxProfileCategories.SuspendLayout();
            this.tsProfileCategory.SuspendLayout();
            this.tpSeries.SuspendLayout();
            this.gbxProfileSeries.SuspendLayout();
            this.tsProfileSeries.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.cboBrandFilter);
            this.pnlTop.Controls.Add(this.lblBrandFilter);
            resources.ApplyResources(this.pnlTop, "pnlTop");
            this.pnlTop.Name = "pnlTop";
            // 
            // cboBrandFilter
            // 
            this.cboBrandFilter.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboBrandFilter.FormattingEnabled = true;
            resources.ApplyResources(this.cboBrandFilter, "cboBrandFilter");
            this.cboBrandFilter.Name = "cboBrandFilter";
            this.cboBrandFilter.SelectedIndexChanged += new System.EventHandler(this.cboBrandFilter_SelectedIndexChanged);
            // 
            // lblBrandFilter
            // 
            resources.ApplyResources(this.lblBrandFilter, "lblBrandFilter");
            this.lblBrandFilter.Name = "lblBrandFilter";
            // 
            // tcProfiles
            // 
            resources.ApplyResources(this.tcProfiles, "tcProfiles");
            this.tcProfiles.Controls.Add(this.tpCategory);
            this.tcProfiles.Controls.Add(this.tpSeries);
            this.tcProfiles.Name = "tcProfiles";
            this.tcProfiles.SelectedIndex = 0;
            // 
            // tpCategory
            // 
            this.tpCategory.Controls.Add(this.gbxProfileCategories);
            resources.ApplyResources(this.tpCategory, "tpCategory");
            this.tpCategory.Name = "tpCategory";
            this.tpCategory.UseVisualStyleBackColor = true;
            // 
            // gbxProfileCategories
            // 
            this.gbxProfileCategories.Controls.Add(this.lstProfileCategories);
            this.gbxProfileCategories.Controls.Add(this.tsProfileCategory);
            resources.ApplyResources(this.gbxProfileCategories, "gbxProfileCategories");
            this.gbxProfileCategories.Name = "gbxProfileCategories";
            this.gbxProfileCategories.TabStop = false;
            // 
            // lstProfileCategories
            // 
            resources.ApplyResources(this.lstProfileCategories, "lstProfileCategories");
            this.lstProfileCategories.Name = "lstProfileCategories";
            this.lstProfileCategories.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstProfileCategories_MouseDoubleClick);
            // 
            // tsProfileCategory
            // 
            this.tsProfileCategory.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsProfileCategory.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddProfileCategory,
            this.tsbtnEditProfileCategory,
            this.tsbtnDeleteProfileCategory});
            resources.ApplyResources(this.tsProfileCategory, "tsProfileCategory");
            this.tsProfileCategory.Name = "tsProfileCategory";
            // 
            // tsbtnAddProfileCategory
            // 
            this.tsbtnAddProfileCategory.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbtnAddProfileCategory, "tsbtnAddProfileCategory");
            this.tsbtnAddProfileCategory.Name = "tsbtnAddProfileCategory";
            this.tsbtnAddProfileCategory.Click += new System.EventHandler(this.tsbtnAddProfileCategory_Click);
            // 
            // tsbtnEditProfileCategory
            // 
            this.tsbtnEditProfileCategory.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEditProfileCategory, "tsbtnEditProfileCategory");
            this.tsbtnEditProfileCategory.Name = "tsbtnEditProfileCategory";
            this.tsbtnEditProfileCategory.Click += new System.EventHandler(this.tsbtnEditProfileCategory_Click);
            // 
            // tsbtnDeleteProfileCategory
            // 
            this.tsbtnDeleteProfileCategory.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDeleteProfileCategory, "tsbtnDeleteProfileCategory");
            this.tsbtnDeleteProfileCategory.Name = "tsbtnDeleteProfileCategory";
            this.tsbtnDeleteProfileCategory.Click += new System.EventHandler(this.tsbtnDeleteProfileCategory_Click);
            // 
            // tpSeries
            // 
            this.tpSeries.Controls.Add(this.gbxProfileSeries);
            resources.ApplyResources(this.tpSeries, "tpSeries");
            this.tpSeries.Name = "tpSeries";
            this.tpSeries.UseVisualStyleBackColor = true;
            // 
            // gbxProfileSeries
            // 
            this.gbxProfileSeries.Controls.Add(this.lstProfileSeries);
            this.gbxProfileSeries.Controls.Add(this.tsProfileSeries);
            resources.ApplyResources(this.gbxProfileSeries, "gbxProfileSeries");
            this.gbxProfileSeries.Name = "gbxProfileSeries";
            this.gbxProfileSeries.TabStop = false;
            // 
            // lstProfileSeries
            // 
            resources.ApplyResources(this.lstProfileSeries, "lstProfileSeries");
            this.lstProfileSeries.Name = "lstProfileSeries";
            this.lstProfileSeries.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstProfileSeries_MouseDoubleClick);
            // 
            // tsProfileSeries
            // 
            this.tsProfileSeries.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsProfileSeries.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnAddProfileSeries,
            this.tsbtnEditProfileSeries,
            this.tsbtnDeleteProfileSeries});
            resources.ApplyResources(this.tsProfileSeries, "tsProfileSeries");
            this.tsProfileSeries.Name = "tsProfileSeries";
            // 
            // tsbtnAddProfileSeries
            // 
            this.tsbtnAddProfileSeries.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbtnAddProfileSeries, "tsbtnAddProfileSeries");
            this.tsbtnAddProfileSeries.Name = "tsbtnAddProfileSeries";
            this.tsbtnAddProfileSeries.Click += new System.EventHandler(this.tsbtnAddProfileSeries_Click);
            // 
            // tsbtnEditProfileSeries
            // 
            this.tsbtnEditProfileSeries.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEditProfileSeries, "tsbtnEditProfileSeries");
            this.tsbtnEditProfileSeries.Name = "tsbtnEditProfileSeries";
            this.tsbtnEditProfileSeries.Click += new System.EventHandler(this.tsbtnEditProfileSeries_Click);
            // 
            // tsbtnDeleteProfileSeries
            // 
            this.tsbtnDeleteProfileSeries.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDeleteProfileSeries, "tsbtnDeleteProfileSeries");
            this.tsbtnDeleteProfileSeries.Name = "tsbtnDeleteProfileSeries";
            this.tsbtnDeleteProfileSeries.Click += new System.EventHandler(this.tsbtnDeleteProfileSeries_Click);
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnExit);
            resources.ApplyResources(this.pnlBottom, "pnlBottom");
            this.pnlBottom.Name = "pnlBottom";
            // 
            // btnExit
            // 
            resources.ApplyResources(this.btnExit, "btnExit");
            this.btnExit.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnExit.Name = "btnExit";
            // 
            // FormPricingProfileManagement
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlBottom);
            this.Controls.Add(this.tcProfiles);
            this.Controls.Add(this.pnlTop);
            this.MinimizeBox = false;
            this.Name = "FormPricingProfileManagement";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormPricingProfileManagement_FormClosing);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.tcProfiles.ResumeLayout(false);
            this.tpCategory.ResumeLayout(false);
            this.gbxProfileCategories.ResumeLayout(false);
            this.gbxProfileCategories.PerformLayout();
            this.tsProfileCategory.ResumeLayout(false);
            this.tsProfileCategory.PerformLayout();
            this.tpSeries.ResumeLayout(false);
            this.gbxProfileSeries.ResumeLayout(false);
            this.gbxProfileSeries.PerformLayout();
            this.tsProfileSeries.ResumeLayout(false);
            this.tsProfileSeries.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.ComboBox cboBrandFilter;
        private System.Windows.Forms.Label lblBrandFilter;
        private System.Windows.Forms.TabControl tcProfiles;
        private System.Windows.Forms.TabPage tpCategory;
        private System.Windows.Forms.TabPage tpSeries;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Button btnExit;
        private System.Windows.Forms.GroupBox gbxProfileCategories;
        private System.Windows.Forms.ListBox lstProfileCategories;
        private System.Windows.Forms.ToolStrip tsProfileCategory;
        private System.Windows.Forms.ToolStripButton tsbtnAddProfileCategory;
        private System.Windows.Forms.ToolStripButton tsbtnEditProfileCategory;
        private System.Windows.Forms.ToolStripButton tsbtnDeleteProfileCategory;
        private System.Windows.Forms.GroupBox gbxProfileSeries;
        private System.Windows.Forms.ListBox lstProfileSeries;
        private System.Windows.Forms.ToolStrip tsProfileSeries;
        private System.Windows.Forms.ToolStripButton tsbtnAddProfileSeries;
        private System.Windows.Forms.ToolStripButton tsbtnEditProfileSeries;
        private System.Windows.Forms.ToolStripButton tsbtnDeleteProfileSeries;
    }
}
