namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class SwitchDrawingParametricControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SwitchDrawingParametricControl));
            this.pnlStandardValue = new System.Windows.Forms.Panel();
            this.lblParametric = new System.Windows.Forms.Label();
            this.cbxDrawingParametrics = new System.Windows.Forms.ComboBox();
            this.optStandardValue = new System.Windows.Forms.RadioButton();
            this.optCustomFunction = new System.Windows.Forms.RadioButton();
            this.cboCustomFunction = new System.Windows.Forms.ComboBox();
            this.lblCustomFunction = new System.Windows.Forms.Label();
            this.pnlCustomFunction = new System.Windows.Forms.Panel();
            this.pnlStandardValue.SuspendLayout();
            this.pnlCustomFunction.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlStandardValue
            // 
            resources.ApplyResources(this.pnlStandardValue, "pnlStandardValue");
            this.pnlStandardValue.Controls.Add(this.lblParametric);
            this.pnlStandardValue.Controls.Add(this.cbxDrawingParametrics);
            this.pnlStandardValue.Name = "pnlStandardValue";
            // 
            // lblParametric
            // 
            resources.ApplyResources(this.lblParametric, "lblParametric");
            this.lblParametric.Name = "lblParametric";
            // 
            // cbxDrawingParametrics
            // 
            resources.ApplyResources(this.cbxDrawingParametrics, "cbxDrawingParametrics");
            this.cbxDrawingParametrics.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxDrawingParametrics.FormattingEnabled = true;
            this.cbxDrawingParametrics.Name = "cbxDrawingParametrics";
            this.cbxDrawingParametrics.SelectedIndexChanged += new System.EventHandler(this.cbxDrawingParametrics_SelectedIndexChanged);
            // 
            // optStandardValue
            // 
            resources.ApplyResources(this.optStandardValue, "optStandardValue");
            this.optStandardValue.Checked = true;
            this.optStandardValue.Name = "optStandardValue";
            this.optStandardValue.TabStop = true;
            this.optStandardValue.UseVisualStyleBackColor = true;
            this.optStandardValue.CheckedChanged += new System.EventHandler(this.optStandardValue_CheckedChanged);
            // 
            // optCustomFunction
            // 
            resources.ApplyResources(this.optCustomFunction, "optCustomFunction");
            this.optCustomFunction.Name = "optCustomFunction";
            this.optCustomFunction.UseVisualStyleBackColor = true;
            this.optCustomFunction.CheckedChanged += new System.EventHandler(this.optCustomFunction_CheckedChanged);
            // 
            // cboCustomFunction
            // 
            resources.ApplyResources(this.cboCustomFunction, "cboCustomFunction");
            this.cboCustomFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustomFunction.FormattingEnabled = true;
            this.cboCustomFunction.Name = "cboCustomFunction";
            // 
            // lblCustomFunction
            // 
            resources.ApplyResources(this.lblCustomFunction, "lblCustomFunction");
            this.lblCustomFunction.Name = "lblCustomFunction";
            // 
            // pnlCustomFunction
            // 
            resources.ApplyResources(this.pnlCustomFunction, "pnlCustomFunction");
            this.pnlCustomFunction.Controls.Add(this.cboCustomFunction);
            this.pnlCustomFunction.Controls.Add(this.lblCustomFunction);
            this.pnlCustomFunction.Name = "pnlCustomFunction";
            // 
            // SwitchDrawingParametricControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.optCustomFunction);
            this.Controls.Add(this.optStandardValue);
            this.Controls.Add(this.pnlStandardValue);
            this.Controls.Add(this.pnlCustomFunction);
            this.Name = "SwitchDrawingParametricControl";
            this.pnlStandardValue.ResumeLayout(false);
            this.pnlStandardValue.PerformLayout();
            this.pnlCustomFunction.ResumeLayout(false);
            this.pnlCustomFunction.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
        private System.Windows.Forms.Panel pnlStandardValue;
        private System.Windows.Forms.ComboBox cbxDrawingParametrics;
        private System.Windows.Forms.Label lblParametric;
        private System.Windows.Forms.RadioButton optStandardValue;
        private System.Windows.Forms.RadioButton optCustomFunction;
        private System.Windows.Forms.ComboBox cboCustomFunction;
        private System.Windows.Forms.Label lblCustomFunction;
        private System.Windows.Forms.Panel pnlCustomFunction;
    }
}
