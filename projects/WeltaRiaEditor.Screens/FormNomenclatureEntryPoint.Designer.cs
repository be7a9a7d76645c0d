namespace WeltaRiaEditor
{
    partial class FormNomenclatureEntryPoint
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

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNomenclatureEntryPoint));
            this.lblVersion = new System.Windows.Forms.Label();
            this.cboVersion = new System.Windows.Forms.ComboBox();
            this.grpMapping = new System.Windows.Forms.GroupBox();
            this.lblMappingRules = new System.Windows.Forms.Label();
            this.btnMappingRules = new System.Windows.Forms.Button();
            this.lblWindowSets = new System.Windows.Forms.Label();
            this.btnWindowSets = new System.Windows.Forms.Button();
            this.label4 = new System.Windows.Forms.Label();
            this.btnMapProductTree = new System.Windows.Forms.Button();
            this.grpVersionInfo = new System.Windows.Forms.GroupBox();
            this.lblRoleValue = new System.Windows.Forms.Label();
            this.lblRole = new System.Windows.Forms.Label();
            this.lblEffectiveDateValue = new System.Windows.Forms.Label();
            this.lblDisplayNameValue = new System.Windows.Forms.Label();
            this.lblBackendNameValue = new System.Windows.Forms.Label();
            this.lblVersionIDValue = new System.Windows.Forms.Label();
            this.lblNomenclatureNameValue = new System.Windows.Forms.Label();
            this.tvVersionQA = new System.Windows.Forms.TreeView();
            this.lblDisplayName = new System.Windows.Forms.Label();
            this.lblQnATitle = new System.Windows.Forms.Label();
            this.lblNomenclatureName = new System.Windows.Forms.Label();
            this.lblEffectiveDate = new System.Windows.Forms.Label();
            this.lblBackendName = new System.Windows.Forms.Label();
            this.lblVersionID = new System.Windows.Forms.Label();
            this.grpCreate = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.btnRestoreNomenclatureData = new System.Windows.Forms.Button();
            this.btnBackupNomenclatureData = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.btnCreateNomenclature = new System.Windows.Forms.Button();
            this.lblImport = new System.Windows.Forms.Label();
            this.btnImport = new System.Windows.Forms.Button();
            this.lblExport = new System.Windows.Forms.Label();
            this.lblCreateNewVersion = new System.Windows.Forms.Label();
            this.btnExport = new System.Windows.Forms.Button();
            this.btnCreateVersion = new System.Windows.Forms.Button();
            this.grpMapping.SuspendLayout();
            this.grpVersionInfo.SuspendLayout();
            this.grpCreate.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblVersion
            // 
            resources.ApplyResources(this.lblVersion, "lblVersion");
            this.lblVersion.Name = "lblVersion";
            // 
            // cboVersion
            // 
            resources.ApplyResources(this.cboVersion, "cboVersion");
            this.cboVersion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboVersion.FormattingEnabled = true;
            this.cboVersion.Name = "cboVersion";
            this.cboVersion.SelectedIndexChanged += new System.EventHandler(this.cboVersion_SelectedIndexChanged);
            // 
            // grpMapping
            // 
            resources.ApplyResources(this.grpMapping, "grpMapping");
            this.grpMapping.Controls.Add(this.lblMappingRules);
            this.grpMapping.Controls.Add(this.btnMappingRules);
            this.grpMapping.Controls.Add(this.lblWindowSets);
            this.grpMapping.Controls.Add(this.btnWindowSets);
            this.grpMapping.Name = "grpMapping";
            this.grpMapping.TabStop = false;
            // 
            // lblMappingRules
            // 
            resources.ApplyResources(this.lblMappingRules, "lblMappingRules");
            this.lblMappingRules.Name = "lblMappingRules";
            // 
            // btnMappingRules
            // 
            resources.ApplyResources(this.btnMappingRules, "btnMappingRules");
            this.btnMappingRules.Name = "btnMappingRules";
            this.btnMappingRules.UseVisualStyleBackColor = true;
            this.btnMappingRules.Click += new System.EventHandler(this.btnMappingRules_Click);
            // 
            // lblWindowSets
            // 
            resources.ApplyResources(this.lblWindowSets, "lblWindowSets");
            this.lblWindowSets.Name = "lblWindowSets";
            // 
            // btnWindowSets
            // 
            resources.ApplyResources(this.btnWindowSets, "btnWindowSets");
            this.btnWindowSets.Name = "btnWindowSets";
            this.btnWindowSets.UseVisualStyleBackColor = true;
            this.btnWindowSets.Click += new System.EventHandler(this.btnWindowSets_Click);
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // btnMapProductTree
            // 
            resources.ApplyResources(this.btnMapProductTree, "btnMapProductTree");
            this.btnMapProductTree.Name = "btnMapProductTree";
            this.btnMapProductTree.UseVisualStyleBackColor = true;
            this.btnMapProductTree.Click += new System.EventHandler(this.btnMapProductTree_Click);
            // 
            // grpVersionInfo
            // 
            resources.ApplyResources(this.grpVersionInfo, "grpVersionInfo");
            this.grpVersionInfo.Controls.Add(this.lblRoleValue);
            this.grpVersionInfo.Controls.Add(this.lblRole);
            this.grpVersionInfo.Controls.Add(this.lblEffectiveDateValue);
            this.grpVersionInfo.Controls.Add(this.lblDisplayNameValue);
            this.grpVersionInfo.Controls.Add(this.lblBackendNameValue);
            this.grpVersionInfo.Controls.Add(this.lblVersionIDValue);
            this.grpVersionInfo.Controls.Add(this.lblNomenclatureNameValue);
            this.grpVersionInfo.Controls.Add(this.tvVersionQA);
            this.grpVersionInfo.Controls.Add(this.lblDisplayName);
            this.grpVersionInfo.Controls.Add(this.lblQnATitle);
            this.grpVersionInfo.Controls.Add(this.lblNomenclatureName);
            this.grpVersionInfo.Controls.Add(this.lblEffectiveDate);
            this.grpVersionInfo.Controls.Add(this.lblBackendName);
            this.grpVersionInfo.Controls.Add(this.lblVersionID);
            this.grpVersionInfo.Name = "grpVersionInfo";
            this.grpVersionInfo.TabStop = false;
            // 
            // lblRoleValue
            // 
            resources.ApplyResources(this.lblRoleValue, "lblRoleValue");
            this.lblRoleValue.Name = "lblRoleValue";
            // 
            // lblRole
            // 
            resources.ApplyResources(this.lblRole, "lblRole");
            this.lblRole.Name = "lblRole";
            // 
            // lblEffectiveDateValue
            // 
            resources.ApplyResources(this.lblEffectiveDateValue, "lblEffectiveDateValue");
            this.lblEffectiveDateValue.Name = "lblEffectiveDateValue";
            // 
            // lblDisplayNameValue
            // 
            resources.ApplyResources(this.lblDisplayNameValue, "lblDisplayNameValue");
            this.lblDisplayNameValue.Name = "lblDisplayNameValue";
            // 
            // lblBackendNameValue
            // 
            resources.ApplyResources(this.lblBackendNameValue, "lblBackendNameValue");
            this.lblBackendNameValue.Name = "lblBackendNameValue";
            // 
            // lblVersionIDValue
            // 
            resources.ApplyResources(this.lblVersionIDValue, "lblVersionIDValue");
            this.lblVersionIDValue.Name = "lblVersionIDValue";
            // 
            // lblNomenclatureNameValue
            // 
            resources.ApplyResources(this.lblNomenclatureNameValue, "lblNomenclatureNameValue");
            this.lblNomenclatureNameValue.Name = "lblNomenclatureNameValue";
            // 
            // tvVersionQA
            // 
            resources.ApplyResources(this.tvVersionQA, "tvVersionQA");
            this.tvVersionQA.Name = "tvVersionQA";
            // 
            // lblDisplayName
            // 
            resources.ApplyResources(this.lblDisplayName, "lblDisplayName");
            this.lblDisplayName.Name = "lblDisplayName";
            // 
            // lblQnATitle
            // 
            resources.ApplyResources(this.lblQnATitle, "lblQnATitle");
            this.lblQnATitle.Name = "lblQnATitle";
            // 
            // lblNomenclatureName
            // 
            resources.ApplyResources(this.lblNomenclatureName, "lblNomenclatureName");
            this.lblNomenclatureName.Name = "lblNomenclatureName";
            // 
            // lblEffectiveDate
            // 
            resources.ApplyResources(this.lblEffectiveDate, "lblEffectiveDate");
            this.lblEffectiveDate.Name = "lblEffectiveDate";
            // 
            // lblBackendName
            // 
            resources.ApplyResources(this.lblBackendName, "lblBackendName");
            this.lblBackendName.Name = "lblBackendName";
            // 
            // lblVersionID
            // 
            resources.ApplyResources(this.lblVersionID, "lblVersionID");
            this.lblVersionID.Name = "lblVersionID";
            // 
            // grpCreate
            // 
            resources.ApplyResources(this.grpCreate, "grpCreate");
            this.grpCreate.Controls.Add(this.label4);
            this.grpCreate.Controls.Add(this.label3);
            this.grpCreate.Controls.Add(this.btnMapProductTree);
            this.grpCreate.Controls.Add(this.label2);
            this.grpCreate.Controls.Add(this.btnRestoreNomenclatureData);
            this.grpCreate.Controls.Add(this.btnBackupNomenclatureData);
            this.grpCreate.Controls.Add(this.label1);
            this.grpCreate.Controls.Add(this.btnCreateNomenclature);
            this.grpCreate.Controls.Add(this.lblImport);
            this.grpCreate.Controls.Add(this.btnImport);
            this.grpCreate.Controls.Add(this.lblExport);
            this.grpCreate.Controls.Add(this.lblCreateNewVersion);
            this.grpCreate.Controls.Add(this.btnExport);
            this.grpCreate.Controls.Add(this.btnCreateVersion);
            this.grpCreate.Name = "grpCreate";
            this.grpCreate.TabStop = false;
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // btnRestoreNomenclatureData
            // 
            resources.ApplyResources(this.btnRestoreNomenclatureData, "btnRestoreNomenclatureData");
            this.btnRestoreNomenclatureData.Name = "btnRestoreNomenclatureData";
            this.btnRestoreNomenclatureData.UseVisualStyleBackColor = true;
            this.btnRestoreNomenclatureData.Click += new System.EventHandler(this.btnRestoreNomenclatureData_Click);
            // 
            // btnBackupNomenclatureData
            // 
            resources.ApplyResources(this.btnBackupNomenclatureData, "btnBackupNomenclatureData");
            this.btnBackupNomenclatureData.Name = "btnBackupNomenclatureData";
            this.btnBackupNomenclatureData.UseVisualStyleBackColor = true;
            this.btnBackupNomenclatureData.Click += new System.EventHandler(this.btnBackupNomenclatureData_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // btnCreateNomenclature
            // 
            resources.ApplyResources(this.btnCreateNomenclature, "btnCreateNomenclature");
            this.btnCreateNomenclature.Name = "btnCreateNomenclature";
            this.btnCreateNomenclature.UseVisualStyleBackColor = true;
            this.btnCreateNomenclature.Click += new System.EventHandler(this.btnCreateNomenclature_Click);
            // 
            // lblImport
            // 
            resources.ApplyResources(this.lblImport, "lblImport");
            this.lblImport.Name = "lblImport";
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.Name = "btnImport";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // lblExport
            // 
            resources.ApplyResources(this.lblExport, "lblExport");
            this.lblExport.Name = "lblExport";
            // 
            // lblCreateNewVersion
            // 
            resources.ApplyResources(this.lblCreateNewVersion, "lblCreateNewVersion");
            this.lblCreateNewVersion.Name = "lblCreateNewVersion";
            // 
            // btnExport
            // 
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.Name = "btnExport";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // btnCreateVersion
            // 
            resources.ApplyResources(this.btnCreateVersion, "btnCreateVersion");
            this.btnCreateVersion.Name = "btnCreateVersion";
            this.btnCreateVersion.UseVisualStyleBackColor = true;
            this.btnCreateVersion.Click += new System.EventHandler(this.btnCreateNewVersion_Click);
            // 
            // FormNomenclatureEntryPoint
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.grpCreate);
            this.Controls.Add(this.grpVersionInfo);
            this.Controls.Add(this.grpMapping);
            this.Controls.Add(this.cboVersion);
            this.Controls.Add(this.lblVersion);
            this.Name = "FormNomenclatureEntryPoint";
            this.Load += new System.EventHandler(this.FormNomenclatureEntryPoint_Load);
            this.grpMapping.ResumeLayout(false);
            this.grpMapping.PerformLayout();
            this.grpVersionInfo.ResumeLayout(false);
            this.grpVersionInfo.PerformLayout();
            this.grpCreate.ResumeLayout(false);
            this.grpCreate.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        private System.Windows.Forms.Label lblVersion;
        private System.Windows.Forms.ComboBox cboVersion;
        private System.Windows.Forms.GroupBox grpMapping;
        private System.Windows.Forms.Label lblMappingRules;
        private System.Windows.Forms.Button btnMappingRules;
        private System.Windows.Forms.Label lblWindowSets;
        private System.Windows.Forms.Button btnWindowSets;
        private System.Windows.Forms.GroupBox grpVersionInfo;
        private System.Windows.Forms.GroupBox grpCreate;
        private System.Windows.Forms.Label lblExport;
        private System.Windows.Forms.Label lblCreateNewVersion;
        private System.Windows.Forms.Button btnExport;
        private System.Windows.Forms.Button btnCreateVersion;
        private System.Windows.Forms.Label lblVersionID;
        private System.Windows.Forms.TreeView tvVersionQA;
        private System.Windows.Forms.Label lblImport;
        private System.Windows.Forms.Button btnImport;
        private System.Windows.Forms.Label lblEffectiveDate;
        private System.Windows.Forms.Label lblBackendName;
        private System.Windows.Forms.Label lblQnATitle;
        private System.Windows.Forms.Label lblNomenclatureName;
        private System.Windows.Forms.Label lblDisplayName;
        private System.Windows.Forms.Label lblEffectiveDateValue;
        private System.Windows.Forms.Label lblDisplayNameValue;
        private System.Windows.Forms.Label lblBackendNameValue;
        private System.Windows.Forms.Label lblVersionIDValue;
        private System.Windows.Forms.Label lblNomenclatureNameValue;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Button btnCreateNomenclature;
        private System.Windows.Forms.Label lblRole;
        private System.Windows.Forms.Label lblRoleValue;
        private System.Windows.Forms.Button btnBackupNomenclatureData;
        private System.Windows.Forms.Button btnRestoreNomenclatureData;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Button btnMapProductTree;
    }
}
