namespace WeltaRiaEditor
{
    partial class FormNFRCConfigurationColumnMapping
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.ComboBox cboType;
        private System.Windows.Forms.Label lblType;
        private System.Windows.Forms.TextBox txtBeforeText;
        private System.Windows.Forms.Label lblBeforeText;
        private System.Windows.Forms.Label lblAfterText;
        private System.Windows.Forms.TextBox txtAfterText;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.Panel pnlBottom;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNFRCConfigurationColumnMapping));
            this.cboType = new System.Windows.Forms.ComboBox();
            this.lblType = new System.Windows.Forms.Label();
            this.txtBeforeText = new System.Windows.Forms.TextBox();
            this.lblBeforeText = new System.Windows.Forms.Label();
            this.lblAfterText = new System.Windows.Forms.Label();
            this.txtAfterText = new System.Windows.Forms.TextBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.pnlMain.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            this.SuspendLayout();
            //
            // cboType
            //
            this.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboType.FormattingEnabled = true;
            resources.ApplyResources(this.cboType, "cboType");
            this.cboType.Name = "cboType";
            this.cboType.SelectedIndexChanged += new System.EventHandler(this.cboType_SelectedIndexChanged);
            //
            // lblType
            //
            resources.ApplyResources(this.lblType, "lblType");
            this.lblType.Name = "lblType";
            //
            // txtBeforeText
            //
            resources.ApplyResources(this.txtBeforeText, "txtBeforeText");
            this.txtBeforeText.Name = "txtBeforeText";
            this.txtBeforeText.TextChanged += new System.EventHandler(this.txtBeforeText_TextChanged);
            //
            // lblBeforeText
            //
            resources.ApplyResources(this.lblBeforeText, "lblBeforeText");
            this.lblBeforeText.Name = "lblBeforeText";
            //
            // lblAfterText
            //
            resources.ApplyResources(this.lblAfterText, "lblAfterText");
            this.lblAfterText.Name = "lblAfterText";
            //
            // txtAfterText
            //
            resources.ApplyResources(this.txtAfterText, "txtAfterText");
            this.txtAfterText.Name = "txtAfterText";
            this.txtAfterText.TextChanged += new System.EventHandler(this.txtAfterText_TextChanged);
            //
            // btnOK
            //
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.Name = "btnOK";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            //
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            //
            // pnlMain
            //
            this.pnlMain.Controls.Add(this.pnlBottom);
            this.pnlMain.Controls.Add(this.lblAfterText);
            this.pnlMain.Controls.Add(this.txtAfterText);
            this.pnlMain.Controls.Add(this.lblBeforeText);
            this.pnlMain.Controls.Add(this.txtBeforeText);
            this.pnlMain.Controls.Add(this.lblType);
            this.pnlMain.Controls.Add(this.cboType);
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Name = "pnlMain";
            //
            // pnlBottom
            //
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.btnOK);
            resources.ApplyResources(this.pnlBottom, "pnlBottom");
            this.pnlBottom.Name = "pnlBottom";
            //
            // FormNFRCConfigurationColumnMapping
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormNFRCConfigurationColumnMapping";
            this.ShowInTaskbar = false;
            this.pnlMain.ResumeLayout(false);
            this.pnlMain.PerformLayout();
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion
    }
}
