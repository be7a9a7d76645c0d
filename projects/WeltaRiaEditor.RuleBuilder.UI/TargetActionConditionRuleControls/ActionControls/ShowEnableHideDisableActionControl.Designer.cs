namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class ShowEnableHideDisableActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ShowEnableHideDisableActionControl));
            this.gbVisibilityOptions = new System.Windows.Forms.GroupBox();
            this.chkHide = new System.Windows.Forms.CheckBox();
            this.chkShow = new System.Windows.Forms.CheckBox();
            this.gbStateOptions = new System.Windows.Forms.GroupBox();
            this.chkDisable = new System.Windows.Forms.CheckBox();
            this.chkEnable = new System.Windows.Forms.CheckBox();
            this.pnlStandardFilterFunctions = new System.Windows.Forms.Panel();
            this.pnlLookups = new System.Windows.Forms.Panel();
            this.gbLookups = new System.Windows.Forms.GroupBox();
            this.chkLookup = new System.Windows.Forms.CheckBox();
            this.pnlLookupTables = new System.Windows.Forms.Panel();
            this.cbxLookup = new System.Windows.Forms.ComboBox();
            this.lblLookup = new System.Windows.Forms.Label();
            this.panelFilterOptions = new System.Windows.Forms.Panel();
            this.radSetDefaultAnswer = new System.Windows.Forms.RadioButton();
            this.radCustomFilterFunctions = new System.Windows.Forms.RadioButton();
            this.radStandardFilterFunctions = new System.Windows.Forms.RadioButton();
            this.pnlCustomFilterFunctions = new System.Windows.Forms.Panel();
            this.cbxCustomFunction = new System.Windows.Forms.ComboBox();
            this.labelCustomFunction = new System.Windows.Forms.Label();
            this.gbVisibilityOptions.SuspendLayout();
            this.gbStateOptions.SuspendLayout();
            this.pnlStandardFilterFunctions.SuspendLayout();
            this.pnlLookups.SuspendLayout();
            this.gbLookups.SuspendLayout();
            this.pnlLookupTables.SuspendLayout();
            this.panelFilterOptions.SuspendLayout();
            this.pnlCustomFilterFunctions.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbVisibilityOptions
            // 
            this.gbVisibilityOptions.Controls.Add(this.chkHide);
            this.gbVisibilityOptions.Controls.Add(this.chkShow);
            resources.ApplyResources(this.gbVisibilityOptions, "gbVisibilityOptions");
            this.gbVisibilityOptions.Name = "gbVisibilityOptions";
            this.gbVisibilityOptions.TabStop = false;
            // 
            // chkHide
            // 
            resources.ApplyResources(this.chkHide, "chkHide");
            this.chkHide.Name = "chkHide";
            this.chkHide.UseVisualStyleBackColor = true;
            this.chkHide.CheckedChanged += new System.EventHandler(this.chkHide_CheckedChanged);
            // 
            // chkShow
            // 
            resources.ApplyResources(this.chkShow, "chkShow");
            this.chkShow.Name = "chkShow";
            this.chkShow.UseVisualStyleBackColor = true;
            this.chkShow.CheckedChanged += new System.EventHandler(this.chkShow_CheckedChanged);
            // 
            // gbStateOptions
            // 
            this.gbStateOptions.Controls.Add(this.chkDisable);
            this.gbStateOptions.Controls.Add(this.chkEnable);
            resources.ApplyResources(this.gbStateOptions, "gbStateOptions");
            this.gbStateOptions.Name = "gbStateOptions";
            this.gbStateOptions.TabStop = false;
            // 
            // chkDisable
            // 
            resources.ApplyResources(this.chkDisable, "chkDisable");
            this.chkDisable.Name = "chkDisable";
            this.chkDisable.UseVisualStyleBackColor = true;
            this.chkDisable.CheckedChanged += new System.EventHandler(this.chkDisable_CheckedChanged);
            // 
            // chkEnable
            // 
            resources.ApplyResources(this.chkEnable, "chkEnable");
            this.chkEnable.Name = "chkEnable";
            this.chkEnable.UseVisualStyleBackColor = true;
            this.chkEnable.CheckedChanged += new System.EventHandler(this.chkEnable_CheckedChanged);
            // 
            // pnlStandardFilterFunctions
            // 
            resources.ApplyResources(this.pnlStandardFilterFunctions, "pnlStandardFilterFunctions");
            this.pnlStandardFilterFunctions.Controls.Add(this.gbStateOptions);
            this.pnlStandardFilterFunctions.Controls.Add(this.gbVisibilityOptions);
            this.pnlStandardFilterFunctions.Name = "pnlStandardFilterFunctions";
            // 
            // pnlLookups
            // 
            resources.ApplyResources(this.pnlLookups, "pnlLookups");
            this.pnlLookups.Controls.Add(this.gbLookups);
            this.pnlLookups.Name = "pnlLookups";
            // 
            // gbLookups
            // 
            resources.ApplyResources(this.gbLookups, "gbLookups");
            this.gbLookups.Controls.Add(this.chkLookup);
            this.gbLookups.Controls.Add(this.pnlLookupTables);
            this.gbLookups.Name = "gbLookups";
            this.gbLookups.TabStop = false;
            // 
            // chkLookup
            // 
            resources.ApplyResources(this.chkLookup, "chkLookup");
            this.chkLookup.Name = "chkLookup";
            this.chkLookup.UseVisualStyleBackColor = true;
            this.chkLookup.CheckedChanged += new System.EventHandler(this.chkLookup_CheckedChanged);
            // 
            // pnlLookupTables
            // 
            this.pnlLookupTables.Controls.Add(this.cbxLookup);
            this.pnlLookupTables.Controls.Add(this.lblLookup);
            resources.ApplyResources(this.pnlLookupTables, "pnlLookupTables");
            this.pnlLookupTables.Name = "pnlLookupTables";
            // 
            // cbxLookup
            // 
            resources.ApplyResources(this.cbxLookup, "cbxLookup");
            this.cbxLookup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxLookup.FormattingEnabled = true;
            this.cbxLookup.Name = "cbxLookup";
            // 
            // lblLookup
            // 
            resources.ApplyResources(this.lblLookup, "lblLookup");
            this.lblLookup.Name = "lblLookup";
            // 
            // panelFilterOptions
            // 
            this.panelFilterOptions.Controls.Add(this.radSetDefaultAnswer);
            this.panelFilterOptions.Controls.Add(this.radCustomFilterFunctions);
            this.panelFilterOptions.Controls.Add(this.radStandardFilterFunctions);
            resources.ApplyResources(this.panelFilterOptions, "panelFilterOptions");
            this.panelFilterOptions.Name = "panelFilterOptions";
            // 
            // radSetDefaultAnswer
            // 
            resources.ApplyResources(this.radSetDefaultAnswer, "radSetDefaultAnswer");
            this.radSetDefaultAnswer.Name = "radSetDefaultAnswer";
            this.radSetDefaultAnswer.TabStop = true;
            this.radSetDefaultAnswer.UseVisualStyleBackColor = true;
            this.radSetDefaultAnswer.CheckedChanged += new System.EventHandler(this.radSetDefaultAnswer_CheckedChanged);
            // 
            // radCustomFilterFunctions
            // 
            resources.ApplyResources(this.radCustomFilterFunctions, "radCustomFilterFunctions");
            this.radCustomFilterFunctions.Name = "radCustomFilterFunctions";
            this.radCustomFilterFunctions.TabStop = true;
            this.radCustomFilterFunctions.UseVisualStyleBackColor = true;
            this.radCustomFilterFunctions.CheckedChanged += new System.EventHandler(this.radCustomFilterFunctions_CheckedChanged);
            // 
            // radStandardFilterFunctions
            // 
            resources.ApplyResources(this.radStandardFilterFunctions, "radStandardFilterFunctions");
            this.radStandardFilterFunctions.Name = "radStandardFilterFunctions";
            this.radStandardFilterFunctions.TabStop = true;
            this.radStandardFilterFunctions.UseVisualStyleBackColor = true;
            this.radStandardFilterFunctions.CheckedChanged += new System.EventHandler(this.radStandardFilterFunctions_CheckedChanged);
            // 
            // pnlCustomFilterFunctions
            // 
            resources.ApplyResources(this.pnlCustomFilterFunctions, "pnlCustomFilterFunctions");
            this.pnlCustomFilterFunctions.Controls.Add(this.cbxCustomFunction);
            this.pnlCustomFilterFunctions.Controls.Add(this.labelCustomFunction);
            this.pnlCustomFilterFunctions.Name = "pnlCustomFilterFunctions";
            // 
            // cbxCustomFunction
            // 
            resources.ApplyResources(this.cbxCustomFunction, "cbxCustomFunction");
            this.cbxCustomFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxCustomFunction.FormattingEnabled = true;
            this.cbxCustomFunction.Name = "cbxCustomFunction";
            this.cbxCustomFunction.SelectedIndexChanged += new System.EventHandler(this.cbxCustomFunction_SelectedIndexChanged);
            // 
            // labelCustomFunction
            // 
            resources.ApplyResources(this.labelCustomFunction, "labelCustomFunction");
            this.labelCustomFunction.Name = "labelCustomFunction";
            // 
            // ShowEnableHideDisableActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.pnlLookups);
            this.Controls.Add(this.pnlCustomFilterFunctions);
            this.Controls.Add(this.pnlStandardFilterFunctions);
            this.Controls.Add(this.panelFilterOptions);
            this.Name = "ShowEnableHideDisableActionControl";
            this.gbVisibilityOptions.ResumeLayout(false);
            this.gbVisibilityOptions.PerformLayout();
            this.gbStateOptions.ResumeLayout(false);
            this.gbStateOptions.PerformLayout();
            this.pnlStandardFilterFunctions.ResumeLayout(false);
            this.pnlLookups.ResumeLayout(false);
            this.gbLookups.ResumeLayout(false);
            this.gbLookups.PerformLayout();
            this.pnlLookupTables.ResumeLayout(false);
            this.pnlLookupTables.PerformLayout();
            this.panelFilterOptions.ResumeLayout(false);
            this.panelFilterOptions.PerformLayout();
            this.pnlCustomFilterFunctions.ResumeLayout(false);
            this.pnlCustomFilterFunctions.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.GroupBox gbVisibilityOptions;
        private System.Windows.Forms.GroupBox gbStateOptions;
        private System.Windows.Forms.Panel pnlStandardFilterFunctions;
        private System.Windows.Forms.Panel panelFilterOptions;
        private System.Windows.Forms.RadioButton radCustomFilterFunctions;
        private System.Windows.Forms.RadioButton radStandardFilterFunctions;
        private System.Windows.Forms.Panel pnlCustomFilterFunctions;
        private System.Windows.Forms.Label labelCustomFunction;
        private System.Windows.Forms.ComboBox cbxCustomFunction;
        private System.Windows.Forms.CheckBox chkHide;
        private System.Windows.Forms.CheckBox chkShow;
        private System.Windows.Forms.CheckBox chkDisable;
        private System.Windows.Forms.CheckBox chkEnable;
        private System.Windows.Forms.RadioButton radSetDefaultAnswer;
        private System.Windows.Forms.Panel pnlLookupTables;
        private System.Windows.Forms.Label lblLookup;
        private System.Windows.Forms.ComboBox cbxLookup;
        private System.Windows.Forms.Panel pnlLookups;
        private System.Windows.Forms.CheckBox chkLookup;
        private System.Windows.Forms.GroupBox gbLookups;
    }
}
