namespace WeltaRiaEditor
{
    partial class frmMullGeneral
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

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmMullGeneral));
            this.pnlMain = new System.Windows.Forms.Panel();
            this.groupBoxMullMirror = new System.Windows.Forms.GroupBox();
            this.buttonMullMirrorAssignExtraFields = new System.Windows.Forms.Button();
            this.labelMullMirrorExtraFields = new System.Windows.Forms.Label();
            this.gbxMullCustomValueExtraFields = new System.Windows.Forms.GroupBox();
            this.btnMullCustomValueAssignExtraFields = new System.Windows.Forms.Button();
            this.lblMullCustomValueExtraFields = new System.Windows.Forms.Label();
            this.gbxMullValueExtraFields = new System.Windows.Forms.GroupBox();
            this.btnMullValueAssignExtraFields = new System.Windows.Forms.Button();
            this.lblMullValueExtraFields = new System.Windows.Forms.Label();
            this.gbxMullOptions = new System.Windows.Forms.GroupBox();
            this.btnMullOptionsAssignExtraFields = new System.Windows.Forms.Button();
            this.lblMullOptionsExtraFields = new System.Windows.Forms.Label();
            this.gbxMullType = new System.Windows.Forms.GroupBox();
            this.btnMullTypeAssignExtraFields = new System.Windows.Forms.Button();
            this.lblMullTypeExtraFields = new System.Windows.Forms.Label();
            this.pnlMullCustomValueExtraFields = new System.Windows.Forms.Panel();
            this.pnlMullValueExtraFields = new System.Windows.Forms.Panel();
            this.pnlMullOptionsExtraFields = new System.Windows.Forms.Panel();
            this.pnlMullTypeExtraFields = new System.Windows.Forms.Panel();
            this.pnlClose = new System.Windows.Forms.Panel();
            this.btnClose = new System.Windows.Forms.Button();
            this.panel1 = new System.Windows.Forms.Panel();
            this.pnlMain.SuspendLayout();
            this.groupBoxMullMirror.SuspendLayout();
            this.gbxMullCustomValueExtraFields.SuspendLayout();
            this.gbxMullValueExtraFields.SuspendLayout();
            this.gbxMullOptions.SuspendLayout();
            this.gbxMullType.SuspendLayout();
            this.pnlClose.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.groupBoxMullMirror);
            this.pnlMain.Controls.Add(this.gbxMullCustomValueExtraFields);
            this.pnlMain.Controls.Add(this.gbxMullValueExtraFields);
            this.pnlMain.Controls.Add(this.gbxMullOptions);
            this.pnlMain.Controls.Add(this.gbxMullType);
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Name = "pnlMain";
            // 
            // groupBoxMullMirror
            // 
            this.groupBoxMullMirror.Controls.Add(this.buttonMullMirrorAssignExtraFields);
            this.groupBoxMullMirror.Controls.Add(this.labelMullMirrorExtraFields);
            resources.ApplyResources(this.groupBoxMullMirror, "groupBoxMullMirror");
            this.groupBoxMullMirror.Name = "groupBoxMullMirror";
            this.groupBoxMullMirror.TabStop = false;
            // 
            // buttonMullMirrorAssignExtraFields
            // 
            resources.ApplyResources(this.buttonMullMirrorAssignExtraFields, "buttonMullMirrorAssignExtraFields");
            this.buttonMullMirrorAssignExtraFields.Name = "buttonMullMirrorAssignExtraFields";
            this.buttonMullMirrorAssignExtraFields.UseVisualStyleBackColor = true;
            this.buttonMullMirrorAssignExtraFields.Click += new System.EventHandler(this.buttonMullMirrorAssignExtraFields_Click);
            // 
            // labelMullMirrorExtraFields
            // 
            resources.ApplyResources(this.labelMullMirrorExtraFields, "labelMullMirrorExtraFields");
            this.labelMullMirrorExtraFields.Name = "labelMullMirrorExtraFields";
            // 
            // gbxMullCustomValueExtraFields
            // 
            this.gbxMullCustomValueExtraFields.Controls.Add(this.btnMullCustomValueAssignExtraFields);
            this.gbxMullCustomValueExtraFields.Controls.Add(this.lblMullCustomValueExtraFields);
            resources.ApplyResources(this.gbxMullCustomValueExtraFields, "gbxMullCustomValueExtraFields");
            this.gbxMullCustomValueExtraFields.Name = "gbxMullCustomValueExtraFields";
            this.gbxMullCustomValueExtraFields.TabStop = false;
            // 
            // btnMullCustomValueAssignExtraFields
            // 
            resources.ApplyResources(this.btnMullCustomValueAssignExtraFields, "btnMullCustomValueAssignExtraFields");
            this.btnMullCustomValueAssignExtraFields.Name = "btnMullCustomValueAssignExtraFields";
            this.btnMullCustomValueAssignExtraFields.UseVisualStyleBackColor = true;
            this.btnMullCustomValueAssignExtraFields.Click += new System.EventHandler(this.btnMullCustomValueExtraFields_Click);
            // 
            // lblMullCustomValueExtraFields
            // 
            resources.ApplyResources(this.lblMullCustomValueExtraFields, "lblMullCustomValueExtraFields");
            this.lblMullCustomValueExtraFields.Name = "lblMullCustomValueExtraFields";
            // 
            // gbxMullValueExtraFields
            // 
            this.gbxMullValueExtraFields.Controls.Add(this.btnMullValueAssignExtraFields);
            this.gbxMullValueExtraFields.Controls.Add(this.lblMullValueExtraFields);
            resources.ApplyResources(this.gbxMullValueExtraFields, "gbxMullValueExtraFields");
            this.gbxMullValueExtraFields.Name = "gbxMullValueExtraFields";
            this.gbxMullValueExtraFields.TabStop = false;
            // 
            // btnMullValueAssignExtraFields
            // 
            resources.ApplyResources(this.btnMullValueAssignExtraFields, "btnMullValueAssignExtraFields");
            this.btnMullValueAssignExtraFields.Name = "btnMullValueAssignExtraFields";
            this.btnMullValueAssignExtraFields.UseVisualStyleBackColor = true;
            this.btnMullValueAssignExtraFields.Click += new System.EventHandler(this.btnMullValueExtraFields_Click);
            // 
            // lblMullValueExtraFields
            // 
            resources.ApplyResources(this.lblMullValueExtraFields, "lblMullValueExtraFields");
            this.lblMullValueExtraFields.Name = "lblMullValueExtraFields";
            // 
            // gbxMullOptions
            // 
            this.gbxMullOptions.Controls.Add(this.btnMullOptionsAssignExtraFields);
            this.gbxMullOptions.Controls.Add(this.lblMullOptionsExtraFields);
            resources.ApplyResources(this.gbxMullOptions, "gbxMullOptions");
            this.gbxMullOptions.Name = "gbxMullOptions";
            this.gbxMullOptions.TabStop = false;
            // 
            // btnMullOptionsAssignExtraFields
            // 
            resources.ApplyResources(this.btnMullOptionsAssignExtraFields, "btnMullOptionsAssignExtraFields");
            this.btnMullOptionsAssignExtraFields.Name = "btnMullOptionsAssignExtraFields";
            this.btnMullOptionsAssignExtraFields.UseVisualStyleBackColor = true;
            this.btnMullOptionsAssignExtraFields.Click += new System.EventHandler(this.btnMullOptionsExtraFields_Click);
            // 
            // lblMullOptionsExtraFields
            // 
            resources.ApplyResources(this.lblMullOptionsExtraFields, "lblMullOptionsExtraFields");
            this.lblMullOptionsExtraFields.Name = "lblMullOptionsExtraFields";
            // 
            // gbxMullType
            // 
            this.gbxMullType.Controls.Add(this.btnMullTypeAssignExtraFields);
            this.gbxMullType.Controls.Add(this.lblMullTypeExtraFields);
            resources.ApplyResources(this.gbxMullType, "gbxMullType");
            this.gbxMullType.Name = "gbxMullType";
            this.gbxMullType.TabStop = false;
            // 
            // btnMullTypeAssignExtraFields
            // 
            resources.ApplyResources(this.btnMullTypeAssignExtraFields, "btnMullTypeAssignExtraFields");
            this.btnMullTypeAssignExtraFields.Name = "btnMullTypeAssignExtraFields";
            this.btnMullTypeAssignExtraFields.UseVisualStyleBackColor = true;
            this.btnMullTypeAssignExtraFields.Click += new System.EventHandler(this.btnMullTypeAssignExtraFields_Click);
            // 
            // lblMullTypeExtraFields
            // 
            resources.ApplyResources(this.lblMullTypeExtraFields, "lblMullTypeExtraFields");
            this.lblMullTypeExtraFields.Name = "lblMullTypeExtraFields";
            // 
            // pnlMullCustomValueExtraFields
            // 
            resources.ApplyResources(this.pnlMullCustomValueExtraFields, "pnlMullCustomValueExtraFields");
            this.pnlMullCustomValueExtraFields.Name = "pnlMullCustomValueExtraFields";
            // 
            // pnlMullValueExtraFields
            // 
            resources.ApplyResources(this.pnlMullValueExtraFields, "pnlMullValueExtraFields");
            this.pnlMullValueExtraFields.Name = "pnlMullValueExtraFields";
            // 
            // pnlMullOptionsExtraFields
            // 
            resources.ApplyResources(this.pnlMullOptionsExtraFields, "pnlMullOptionsExtraFields");
            this.pnlMullOptionsExtraFields.Name = "pnlMullOptionsExtraFields";
            // 
            // pnlMullTypeExtraFields
            // 
            resources.ApplyResources(this.pnlMullTypeExtraFields, "pnlMullTypeExtraFields");
            this.pnlMullTypeExtraFields.Name = "pnlMullTypeExtraFields";
            // 
            // pnlClose
            // 
            this.pnlClose.Controls.Add(this.btnClose);
            resources.ApplyResources(this.pnlClose, "pnlClose");
            this.pnlClose.Name = "pnlClose";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // frmMullGeneral
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.pnlClose);
            this.Controls.Add(this.pnlMain);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmMullGeneral";
            this.pnlMain.ResumeLayout(false);
            this.groupBoxMullMirror.ResumeLayout(false);
            this.groupBoxMullMirror.PerformLayout();
            this.gbxMullCustomValueExtraFields.ResumeLayout(false);
            this.gbxMullCustomValueExtraFields.PerformLayout();
            this.gbxMullValueExtraFields.ResumeLayout(false);
            this.gbxMullValueExtraFields.PerformLayout();
            this.gbxMullOptions.ResumeLayout(false);
            this.gbxMullOptions.PerformLayout();
            this.gbxMullType.ResumeLayout(false);
            this.gbxMullType.PerformLayout();
            this.pnlClose.ResumeLayout(false);
            this.pnlClose.PerformLayout();
            this.ResumeLayout(false);
        }
        #endregion
        private System.Windows.Forms.Panel pnlMain;
        private System.Windows.Forms.Panel pnlClose;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.GroupBox gbxMullType;
        private System.Windows.Forms.GroupBox gbxMullCustomValueExtraFields;
        private System.Windows.Forms.Panel pnlMullCustomValueExtraFields;
        private System.Windows.Forms.Button btnMullCustomValueAssignExtraFields;
        private System.Windows.Forms.Label lblMullCustomValueExtraFields;
        private System.Windows.Forms.GroupBox gbxMullValueExtraFields;
        private System.Windows.Forms.Panel pnlMullValueExtraFields;
        private System.Windows.Forms.Button btnMullValueAssignExtraFields;
        private System.Windows.Forms.Label lblMullValueExtraFields;
        private System.Windows.Forms.GroupBox gbxMullOptions;
        private System.Windows.Forms.Panel pnlMullOptionsExtraFields;
        private System.Windows.Forms.Button btnMullOptionsAssignExtraFields;
        private System.Windows.Forms.Label lblMullOptionsExtraFields;
        private System.Windows.Forms.Panel pnlMullTypeExtraFields;
        private System.Windows.Forms.Button btnMullTypeAssignExtraFields;
        private System.Windows.Forms.Label lblMullTypeExtraFields;
        private System.Windows.Forms.GroupBox groupBoxMullMirror;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button buttonMullMirrorAssignExtraFields;
        private System.Windows.Forms.Label labelMullMirrorExtraFields;
    }
}
