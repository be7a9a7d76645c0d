namespace WeltaRiaEditor
{
    partial class FormNomenclatureVersionCreate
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNomenclatureVersionCreate));
            this.grpVersion = new System.Windows.Forms.GroupBox();
            this.lblBackendNote = new System.Windows.Forms.Label();
            this.dateTimePickerEffectiveDate = new System.Windows.Forms.DateTimePicker();
            this.txtVersionDisplayName = new System.Windows.Forms.TextBox();
            this.lblVersionDisplayName = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtVersionBackendName = new System.Windows.Forms.TextBox();
            this.lblVersionBackendName = new System.Windows.Forms.Label();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.grpNomenclature = new System.Windows.Forms.GroupBox();
            this.tvVersionQA = new System.Windows.Forms.TreeView();
            this.lblWindowQA = new System.Windows.Forms.Label();
            this.cboNomenclature = new System.Windows.Forms.ComboBox();
            this.lblNomenclature = new System.Windows.Forms.Label();
            this.grpVersion.SuspendLayout();
            this.grpNomenclature.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpVersion
            // 
            resources.ApplyResources(this.grpVersion, "grpVersion");
            this.grpVersion.Controls.Add(this.lblBackendNote);
            this.grpVersion.Controls.Add(this.dateTimePickerEffectiveDate);
            this.grpVersion.Controls.Add(this.txtVersionDisplayName);
            this.grpVersion.Controls.Add(this.lblVersionDisplayName);
            this.grpVersion.Controls.Add(this.label2);
            this.grpVersion.Controls.Add(this.txtVersionBackendName);
            this.grpVersion.Controls.Add(this.lblVersionBackendName);
            this.grpVersion.Name = "grpVersion";
            this.grpVersion.TabStop = false;
            // 
            // lblBackendNote
            // 
            resources.ApplyResources(this.lblBackendNote, "lblBackendNote");
            this.lblBackendNote.Name = "lblBackendNote";
            // 
            // dateTimePickerEffectiveDate
            // 
            resources.ApplyResources(this.dateTimePickerEffectiveDate, "dateTimePickerEffectiveDate");
            this.dateTimePickerEffectiveDate.Name = "dateTimePickerEffectiveDate";
            // 
            // txtVersionDisplayName
            // 
            resources.ApplyResources(this.txtVersionDisplayName, "txtVersionDisplayName");
            this.txtVersionDisplayName.Name = "txtVersionDisplayName";
            // 
            // lblVersionDisplayName
            // 
            resources.ApplyResources(this.lblVersionDisplayName, "lblVersionDisplayName");
            this.lblVersionDisplayName.Name = "lblVersionDisplayName";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txtVersionBackendName
            // 
            resources.ApplyResources(this.txtVersionBackendName, "txtVersionBackendName");
            this.txtVersionBackendName.Name = "txtVersionBackendName";
            this.txtVersionBackendName.Leave += new System.EventHandler(this.txtVersionBackendName_Leave);
            // 
            // lblVersionBackendName
            // 
            resources.ApplyResources(this.lblVersionBackendName, "lblVersionBackendName");
            this.lblVersionBackendName.Name = "lblVersionBackendName";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // grpNomenclature
            // 
            resources.ApplyResources(this.grpNomenclature, "grpNomenclature");
            this.grpNomenclature.Controls.Add(this.tvVersionQA);
            this.grpNomenclature.Controls.Add(this.lblWindowQA);
            this.grpNomenclature.Controls.Add(this.cboNomenclature);
            this.grpNomenclature.Controls.Add(this.lblNomenclature);
            this.grpNomenclature.Name = "grpNomenclature";
            this.grpNomenclature.TabStop = false;
            // 
            // tvVersionQA
            // 
            resources.ApplyResources(this.tvVersionQA, "tvVersionQA");
            this.tvVersionQA.Name = "tvVersionQA";
            // 
            // lblWindowQA
            // 
            resources.ApplyResources(this.lblWindowQA, "lblWindowQA");
            this.lblWindowQA.Name = "lblWindowQA";
            // 
            // cboNomenclature
            // 
            resources.ApplyResources(this.cboNomenclature, "cboNomenclature");
            this.cboNomenclature.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboNomenclature.FormattingEnabled = true;
            this.cboNomenclature.Name = "cboNomenclature";
            this.cboNomenclature.SelectedIndexChanged += new System.EventHandler(this.cboNomenclature_SelectedIndexChanged);
            // 
            // lblNomenclature
            // 
            resources.ApplyResources(this.lblNomenclature, "lblNomenclature");
            this.lblNomenclature.Name = "lblNomenclature";
            // 
            // FormNomenclatureVersionCreate
            // 
            this.AcceptButton = this.btnSave;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.grpNomenclature);
            this.Controls.Add(this.grpVersion);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormNomenclatureVersionCreate";
            this.Load += new System.EventHandler(this.FormNomenclatureVersionCreate_Load);
            this.grpVersion.ResumeLayout(false);
            this.grpVersion.PerformLayout();
            this.grpNomenclature.ResumeLayout(false);
            this.grpNomenclature.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox grpVersion;
        private System.Windows.Forms.DateTimePicker dateTimePickerEffectiveDate;
        private System.Windows.Forms.TextBox txtVersionDisplayName;
        private System.Windows.Forms.Label lblVersionDisplayName;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtVersionBackendName;
        private System.Windows.Forms.Label lblVersionBackendName;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.GroupBox grpNomenclature;
        private System.Windows.Forms.TreeView tvVersionQA;
        private System.Windows.Forms.Label lblWindowQA;
        private System.Windows.Forms.ComboBox cboNomenclature;
        private System.Windows.Forms.Label lblNomenclature;
        private System.Windows.Forms.Label lblBackendNote;
    }
}
