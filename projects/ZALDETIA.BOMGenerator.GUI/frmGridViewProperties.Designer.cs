namespace ZALDETIA.BOMGenerator.GUI
{
    partial class frmGridViewProperties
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmGridViewProperties));
            this.tabcBaseUnits = new System.Windows.Forms.TabControl();
            this.tabWindows = new System.Windows.Forms.TabPage();
            this.oWindowSelector = new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector();
            this.tabWrappings = new System.Windows.Forms.TabPage();
            this.oWrappingSelector = new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector();
            this.tabMulls = new System.Windows.Forms.TabPage();
            this.oMullSelector = new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnOK = new System.Windows.Forms.Button();
            this.flowLayoutPanelBottomButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.tabcBaseUnits.SuspendLayout();
            this.tabWindows.SuspendLayout();
            this.tabWrappings.SuspendLayout();
            this.tabMulls.SuspendLayout();
            this.flowLayoutPanelBottomButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // tabcBaseUnits
            // 
            this.tabcBaseUnits.Controls.Add(this.tabWindows);
            this.tabcBaseUnits.Controls.Add(this.tabWrappings);
            this.tabcBaseUnits.Controls.Add(this.tabMulls);
            resources.ApplyResources(this.tabcBaseUnits, "tabcBaseUnits");
            this.tabcBaseUnits.Name = "tabcBaseUnits";
            this.tabcBaseUnits.SelectedIndex = 0;
            // 
            // tabWindows
            // 
            this.tabWindows.Controls.Add(this.oWindowSelector);
            resources.ApplyResources(this.tabWindows, "tabWindows");
            this.tabWindows.Name = "tabWindows";
            this.tabWindows.UseVisualStyleBackColor = true;
            // 
            // oWindowSelector
            // 
            this.oWindowSelector.AdvaHelpClass = null;
            this.oWindowSelector.AllowMultiSelect = true;
            resources.ApplyResources(this.oWindowSelector, "oWindowSelector");
            this.oWindowSelector.FilterBaseUnit = null;
            this.oWindowSelector.ForWindowBaseUnit = true;
            this.oWindowSelector.IsAdvancedOptionsExpanded = false;
            this.oWindowSelector.Name = "oWindowSelector";
            this.oWindowSelector.ShowAdvancedOptionsExpander = false;
            this.oWindowSelector.CurrentBaseUnitChanged += new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector.CurrentBaseUnitChangedHandler(this.BaseUnitSelector_CurrentBaseUnitChanged);
            // 
            // tabWrappings
            // 
            this.tabWrappings.Controls.Add(this.oWrappingSelector);
            resources.ApplyResources(this.tabWrappings, "tabWrappings");
            this.tabWrappings.Name = "tabWrappings";
            this.tabWrappings.UseVisualStyleBackColor = true;
            // 
            // oWrappingSelector
            // 
            this.oWrappingSelector.AdvaHelpClass = null;
            this.oWrappingSelector.AllowMultiSelect = true;
            resources.ApplyResources(this.oWrappingSelector, "oWrappingSelector");
            this.oWrappingSelector.FilterBaseUnit = null;
            this.oWrappingSelector.ForWindowBaseUnit = false;
            this.oWrappingSelector.IsAdvancedOptionsExpanded = false;
            this.oWrappingSelector.Name = "oWrappingSelector";
            this.oWrappingSelector.ShowAdvancedOptionsExpander = false;
            this.oWrappingSelector.CurrentBaseUnitChanged += new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector.CurrentBaseUnitChangedHandler(this.BaseUnitSelector_CurrentBaseUnitChanged);
            // 
            // tabMulls
            // 
            this.tabMulls.Controls.Add(this.oMullSelector);
            resources.ApplyResources(this.tabMulls, "tabMulls");
            this.tabMulls.Name = "tabMulls";
            this.tabMulls.UseVisualStyleBackColor = true;
            // 
            // oMullSelector
            // 
            this.oMullSelector.AdvaHelpClass = null;
            this.oMullSelector.AllowMultiSelect = true;
            resources.ApplyResources(this.oMullSelector, "oMullSelector");
            this.oMullSelector.FilterBaseUnit = null;
            this.oMullSelector.ForWindowBaseUnit = false;
            this.oMullSelector.IsAdvancedOptionsExpanded = false;
            this.oMullSelector.Name = "oMullSelector";
            this.oMullSelector.ShowAdvancedOptionsExpander = false;
            this.oMullSelector.CurrentBaseUnitChanged += new ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector.CurrentBaseUnitChangedHandler(this.BaseUnitSelector_CurrentBaseUnitChanged);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // flowLayoutPanelBottomButtons
            // 
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnCancel);
            this.flowLayoutPanelBottomButtons.Controls.Add(this.btnOK);
            resources.ApplyResources(this.flowLayoutPanelBottomButtons, "flowLayoutPanelBottomButtons");
            this.flowLayoutPanelBottomButtons.Name = "flowLayoutPanelBottomButtons";
            // 
            // frmGridViewProperties
            // 
            this.AcceptButton = this.btnOK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.tabcBaseUnits);
            this.Controls.Add(this.flowLayoutPanelBottomButtons);
            this.MinimizeBox = false;
            this.Name = "frmGridViewProperties";
            this.ShowInTaskbar = false;
            this.Load += new System.EventHandler(this.frmGridViewProperties_Load);
            this.tabcBaseUnits.ResumeLayout(false);
            this.tabWindows.ResumeLayout(false);
            this.tabWrappings.ResumeLayout(false);
            this.tabMulls.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.ResumeLayout(false);
            this.flowLayoutPanelBottomButtons.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion

        private System.Windows.Forms.TabControl tabcBaseUnits;
        private System.Windows.Forms.TabPage tabWindows;
        private System.Windows.Forms.TabPage tabMulls;
        private System.Windows.Forms.TabPage tabWrappings;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector oWindowSelector;
        private ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector oMullSelector;
        private ZALDETIA.BOMGenerator.GUI.MUIControls.BaseUnitSelector.BaseUnitSelector oWrappingSelector;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelBottomButtons;
    }
}
