namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class DetailDrawingActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DetailDrawingActionControl));
            this.pnlEdmlModel = new System.Windows.Forms.Panel();
            this.cbxEDMLModelNames = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.pnlImage = new System.Windows.Forms.Panel();
            this.btnBrowse = new System.Windows.Forms.Button();
            this.txtImageName = new System.Windows.Forms.TextBox();
            this.lblFilePath = new System.Windows.Forms.Label();
            this.pnlSource = new System.Windows.Forms.Panel();
            this.cboSourceType = new System.Windows.Forms.ComboBox();
            this.lblSourceType = new System.Windows.Forms.Label();
            this.pnlEdmlModel.SuspendLayout();
            this.pnlImage.SuspendLayout();
            this.pnlSource.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlEdmlModel
            // 
            resources.ApplyResources(this.pnlEdmlModel, "pnlEdmlModel");
            this.pnlEdmlModel.Controls.Add(this.cbxEDMLModelNames);
            this.pnlEdmlModel.Controls.Add(this.label1);
            this.pnlEdmlModel.Name = "pnlEdmlModel";
            // 
            // cbxEDMLModelNames
            // 
            this.cbxEDMLModelNames.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cbxEDMLModelNames.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cbxEDMLModelNames, "cbxEDMLModelNames");
            this.cbxEDMLModelNames.FormattingEnabled = true;
            this.cbxEDMLModelNames.Name = "cbxEDMLModelNames";
            this.cbxEDMLModelNames.SelectedIndexChanged += new System.EventHandler(this.cbxEDMLModelNames_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // pnlImage
            // 
            resources.ApplyResources(this.pnlImage, "pnlImage");
            this.pnlImage.Controls.Add(this.btnBrowse);
            this.pnlImage.Controls.Add(this.txtImageName);
            this.pnlImage.Controls.Add(this.lblFilePath);
            this.pnlImage.Name = "pnlImage";
            // 
            // btnBrowse
            // 
            resources.ApplyResources(this.btnBrowse, "btnBrowse");
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // txtImageName
            // 
            resources.ApplyResources(this.txtImageName, "txtImageName");
            this.txtImageName.Name = "txtImageName";
            this.txtImageName.Leave += new System.EventHandler(this.txtImageName_Leave);
            // 
            // lblFilePath
            // 
            resources.ApplyResources(this.lblFilePath, "lblFilePath");
            this.lblFilePath.Name = "lblFilePath";
            // 
            // pnlSource
            // 
            resources.ApplyResources(this.pnlSource, "pnlSource");
            this.pnlSource.Controls.Add(this.cboSourceType);
            this.pnlSource.Controls.Add(this.lblSourceType);
            this.pnlSource.Name = "pnlSource";
            // 
            // cboSourceType
            // 
            this.cboSourceType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend;
            this.cboSourceType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems;
            resources.ApplyResources(this.cboSourceType, "cboSourceType");
            this.cboSourceType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSourceType.FormattingEnabled = true;
            this.cboSourceType.Name = "cboSourceType";
            this.cboSourceType.SelectedIndexChanged += new System.EventHandler(this.cboSourceType_SelectedIndexChanged);
            // 
            // lblSourceType
            // 
            resources.ApplyResources(this.lblSourceType, "lblSourceType");
            this.lblSourceType.Name = "lblSourceType";
            // 
            // DetailDrawingActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlImage);
            this.Controls.Add(this.pnlEdmlModel);
            this.Controls.Add(this.pnlSource);
            this.Name = "DetailDrawingActionControl";
            this.pnlEdmlModel.ResumeLayout(false);
            this.pnlImage.ResumeLayout(false);
            this.pnlImage.PerformLayout();
            this.pnlSource.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Panel pnlEdmlModel;
        private System.Windows.Forms.ComboBox cbxEDMLModelNames;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlImage;
        private System.Windows.Forms.Button btnBrowse;
        private System.Windows.Forms.TextBox txtImageName;
        private System.Windows.Forms.Label lblFilePath;
        private System.Windows.Forms.Panel pnlSource;
        private System.Windows.Forms.ComboBox cboSourceType;
        private System.Windows.Forms.Label lblSourceType;
    }
}
