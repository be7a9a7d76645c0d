namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    partial class TransformActionControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransformActionControl));
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.lblChangeType = new System.Windows.Forms.Label();
            this.cbxBaseProductType = new System.Windows.Forms.ComboBox();
            this.cbxProductConfig = new System.Windows.Forms.ComboBox();
            this.cbxSeries = new System.Windows.Forms.ComboBox();
            this.cbxShape = new System.Windows.Forms.ComboBox();
            this.lblBaseProductType = new System.Windows.Forms.Label();
            this.lblProductConfig = new System.Windows.Forms.Label();
            this.lblSeries = new System.Windows.Forms.Label();
            this.lblShape = new System.Windows.Forms.Label();
            this.lblProductType = new System.Windows.Forms.Label();
            this.cbxProductType = new System.Windows.Forms.ComboBox();
            this.cbxChangeType = new System.Windows.Forms.ComboBox();
            this.tableLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // tableLayoutPanel1
            // 
            resources.ApplyResources(this.tableLayoutPanel1, "tableLayoutPanel1");
            this.tableLayoutPanel1.Controls.Add(this.lblChangeType, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.cbxBaseProductType, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.cbxProductConfig, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.cbxSeries, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.cbxShape, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblBaseProductType, 0, 5);
            this.tableLayoutPanel1.Controls.Add(this.lblProductConfig, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.lblSeries, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.lblShape, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.lblProductType, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.cbxProductType, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.cbxChangeType, 1, 0);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            // 
            // lblChangeType
            // 
            resources.ApplyResources(this.lblChangeType, "lblChangeType");
            this.lblChangeType.Name = "lblChangeType";
            // 
            // cbxBaseProductType
            // 
            resources.ApplyResources(this.cbxBaseProductType, "cbxBaseProductType");
            this.cbxBaseProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxBaseProductType.DropDownWidth = 375;
            this.cbxBaseProductType.FormattingEnabled = true;
            this.cbxBaseProductType.Name = "cbxBaseProductType";
            this.cbxBaseProductType.SelectedIndexChanged += new System.EventHandler(this.cbxBaseProductType_SelectedIndexChanged);
            // 
            // cbxProductConfig
            // 
            resources.ApplyResources(this.cbxProductConfig, "cbxProductConfig");
            this.cbxProductConfig.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxProductConfig.DropDownWidth = 375;
            this.cbxProductConfig.FormattingEnabled = true;
            this.cbxProductConfig.Name = "cbxProductConfig";
            this.cbxProductConfig.SelectedIndexChanged += new System.EventHandler(this.cbxProductConfig_SelectedIndexChanged);
            // 
            // cbxSeries
            // 
            resources.ApplyResources(this.cbxSeries, "cbxSeries");
            this.cbxSeries.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxSeries.DropDownWidth = 375;
            this.cbxSeries.FormattingEnabled = true;
            this.cbxSeries.Name = "cbxSeries";
            this.cbxSeries.SelectedIndexChanged += new System.EventHandler(this.cbxSeries_SelectedIndexChanged);
            // 
            // cbxShape
            // 
            resources.ApplyResources(this.cbxShape, "cbxShape");
            this.cbxShape.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxShape.FormattingEnabled = true;
            this.cbxShape.Name = "cbxShape";
            this.cbxShape.SelectedIndexChanged += new System.EventHandler(this.cbxShape_SelectedIndexChanged);
            // 
            // lblBaseProductType
            // 
            resources.ApplyResources(this.lblBaseProductType, "lblBaseProductType");
            this.lblBaseProductType.Name = "lblBaseProductType";
            // 
            // lblProductConfig
            // 
            resources.ApplyResources(this.lblProductConfig, "lblProductConfig");
            this.lblProductConfig.Name = "lblProductConfig";
            // 
            // lblSeries
            // 
            resources.ApplyResources(this.lblSeries, "lblSeries");
            this.lblSeries.Name = "lblSeries";
            // 
            // lblShape
            // 
            resources.ApplyResources(this.lblShape, "lblShape");
            this.lblShape.Name = "lblShape";
            // 
            // lblProductType
            // 
            resources.ApplyResources(this.lblProductType, "lblProductType");
            this.lblProductType.Name = "lblProductType";
            // 
            // cbxProductType
            // 
            resources.ApplyResources(this.cbxProductType, "cbxProductType");
            this.cbxProductType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxProductType.FormattingEnabled = true;
            this.cbxProductType.Name = "cbxProductType";
            this.cbxProductType.SelectedIndexChanged += new System.EventHandler(this.cbxProductType_SelectedIndexChanged);
            // 
            // cbxChangeType
            // 
            resources.ApplyResources(this.cbxChangeType, "cbxChangeType");
            this.cbxChangeType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxChangeType.FormattingEnabled = true;
            this.cbxChangeType.Name = "cbxChangeType";
            this.cbxChangeType.SelectedIndexChanged += new System.EventHandler(this.cbxChangeType_SelectedIndexChanged);
            // 
            // TransformActionControl
            // 
            resources.ApplyResources(this, "$this");
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "TransformActionControl";
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        private System.Windows.Forms.ComboBox cbxProductConfig;
        private System.Windows.Forms.Label lblProductConfig;
        private System.Windows.Forms.ComboBox cbxSeries;
        private System.Windows.Forms.Label lblSeries;
        private System.Windows.Forms.ComboBox cbxShape;
        private System.Windows.Forms.Label lblShape;
        private System.Windows.Forms.ComboBox cbxProductType;
        private System.Windows.Forms.Label lblProductType;
        private System.Windows.Forms.ComboBox cbxBaseProductType;
        private System.Windows.Forms.Label lblBaseProductType;
        private System.Windows.Forms.Label lblChangeType;
        private System.Windows.Forms.ComboBox cbxChangeType;
    }
}
