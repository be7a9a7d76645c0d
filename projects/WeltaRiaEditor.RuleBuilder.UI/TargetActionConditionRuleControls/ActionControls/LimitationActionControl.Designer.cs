namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class LimitationActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(LimitationActionControl));
            this.pnlStopType = new System.Windows.Forms.Panel();
            this.chkMinMaxPred = new System.Windows.Forms.CheckBox();
            this.rbutSoftStop = new System.Windows.Forms.RadioButton();
            this.rbutHardStop = new System.Windows.Forms.RadioButton();
            this.lblStopType = new System.Windows.Forms.Label();
            this.pnlDisplayMessage = new System.Windows.Forms.Panel();
            this.txtDisplayMessage = new System.Windows.Forms.TextBox();
            this.lblDisplayMessage = new System.Windows.Forms.Label();
            this.pnlCustomAction = new System.Windows.Forms.Panel();
            this.cboCustomFunction = new System.Windows.Forms.ComboBox();
            this.chbxCustomAction = new System.Windows.Forms.CheckBox();
            this.pnlLookups = new System.Windows.Forms.Panel();
            this.cboLookup = new System.Windows.Forms.ComboBox();
            this.chkLookup = new System.Windows.Forms.CheckBox();
            this.pnlStopType.SuspendLayout();
            this.pnlDisplayMessage.SuspendLayout();
            this.pnlCustomAction.SuspendLayout();
            this.pnlLookups.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlStopType
            // 
            this.pnlStopType.Controls.Add(this.chkMinMaxPred);
            this.pnlStopType.Controls.Add(this.rbutSoftStop);
            this.pnlStopType.Controls.Add(this.rbutHardStop);
            this.pnlStopType.Controls.Add(this.lblStopType);
            resources.ApplyResources(this.pnlStopType, "pnlStopType");
            this.pnlStopType.Name = "pnlStopType";
            // 
            // chkMinMaxPred
            // 
            resources.ApplyResources(this.chkMinMaxPred, "chkMinMaxPred");
            this.chkMinMaxPred.Name = "chkMinMaxPred";
            this.chkMinMaxPred.UseVisualStyleBackColor = true;
            // 
            // rbutSoftStop
            // 
            resources.ApplyResources(this.rbutSoftStop, "rbutSoftStop");
            this.rbutSoftStop.Name = "rbutSoftStop";
            this.rbutSoftStop.TabStop = true;
            this.rbutSoftStop.UseVisualStyleBackColor = true;
            // 
            // rbutHardStop
            // 
            resources.ApplyResources(this.rbutHardStop, "rbutHardStop");
            this.rbutHardStop.Name = "rbutHardStop";
            this.rbutHardStop.TabStop = true;
            this.rbutHardStop.UseVisualStyleBackColor = true;
            // 
            // lblStopType
            // 
            resources.ApplyResources(this.lblStopType, "lblStopType");
            this.lblStopType.Name = "lblStopType";
            // 
            // pnlDisplayMessage
            // 
            this.pnlDisplayMessage.Controls.Add(this.txtDisplayMessage);
            this.pnlDisplayMessage.Controls.Add(this.lblDisplayMessage);
            resources.ApplyResources(this.pnlDisplayMessage, "pnlDisplayMessage");
            this.pnlDisplayMessage.Name = "pnlDisplayMessage";
            // 
            // txtDisplayMessage
            // 
            resources.ApplyResources(this.txtDisplayMessage, "txtDisplayMessage");
            this.txtDisplayMessage.Name = "txtDisplayMessage";
            // 
            // lblDisplayMessage
            // 
            resources.ApplyResources(this.lblDisplayMessage, "lblDisplayMessage");
            this.lblDisplayMessage.Name = "lblDisplayMessage";
            // 
            // pnlCustomAction
            // 
            this.pnlCustomAction.Controls.Add(this.cboCustomFunction);
            this.pnlCustomAction.Controls.Add(this.chbxCustomAction);
            resources.ApplyResources(this.pnlCustomAction, "pnlCustomAction");
            this.pnlCustomAction.Name = "pnlCustomAction";
            // 
            // cboCustomFunction
            // 
            resources.ApplyResources(this.cboCustomFunction, "cboCustomFunction");
            this.cboCustomFunction.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCustomFunction.FormattingEnabled = true;
            this.cboCustomFunction.Name = "cboCustomFunction";
            // 
            // chbxCustomAction
            // 
            resources.ApplyResources(this.chbxCustomAction, "chbxCustomAction");
            this.chbxCustomAction.Name = "chbxCustomAction";
            this.chbxCustomAction.UseVisualStyleBackColor = true;
            this.chbxCustomAction.CheckedChanged += new System.EventHandler(this.chbxCustomAction_CheckedChanged);
            // 
            // pnlLookups
            // 
            this.pnlLookups.Controls.Add(this.cboLookup);
            this.pnlLookups.Controls.Add(this.chkLookup);
            resources.ApplyResources(this.pnlLookups, "pnlLookups");
            this.pnlLookups.Name = "pnlLookups";
            // 
            // cboLookup
            // 
            resources.ApplyResources(this.cboLookup, "cboLookup");
            this.cboLookup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLookup.FormattingEnabled = true;
            this.cboLookup.Name = "cboLookup";
            // 
            // chkLookup
            // 
            resources.ApplyResources(this.chkLookup, "chkLookup");
            this.chkLookup.Name = "chkLookup";
            this.chkLookup.UseVisualStyleBackColor = true;
            this.chkLookup.CheckedChanged += new System.EventHandler(this.chkLookup_CheckedChanged);
            // 
            // LimitationActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlLookups);
            this.Controls.Add(this.pnlCustomAction);
            this.Controls.Add(this.pnlDisplayMessage);
            this.Controls.Add(this.pnlStopType);
            this.Name = "LimitationActionControl";
            this.pnlStopType.ResumeLayout(false);
            this.pnlStopType.PerformLayout();
            this.pnlDisplayMessage.ResumeLayout(false);
            this.pnlDisplayMessage.PerformLayout();
            this.pnlCustomAction.ResumeLayout(false);
            this.pnlLookups.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private System.Windows.Forms.Panel pnlStopType;
        private System.Windows.Forms.Label lblStopType;
        private System.Windows.Forms.RadioButton rbutSoftStop;
        private System.Windows.Forms.RadioButton rbutHardStop;
        private System.Windows.Forms.Panel pnlDisplayMessage;
        private System.Windows.Forms.Label lblDisplayMessage;
        private System.Windows.Forms.TextBox txtDisplayMessage;
        private System.Windows.Forms.Panel pnlCustomAction;
        private System.Windows.Forms.CheckBox chbxCustomAction;
        private System.Windows.Forms.ComboBox cboCustomFunction;
        private System.Windows.Forms.Panel pnlLookups;
        private System.Windows.Forms.ComboBox cboLookup;
        private System.Windows.Forms.CheckBox chkLookup;
        private System.Windows.Forms.CheckBox chkMinMaxPred;
    }
}
