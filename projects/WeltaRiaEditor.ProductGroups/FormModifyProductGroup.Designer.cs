namespace WeltaRiaEditor.ProductGroups {
    partial class FormModifyProductGroup {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing) {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormModifyProductGroup));
            this.lblName = new System.Windows.Forms.Label();
            this.txtName = new System.Windows.Forms.TextBox();
            this.dtStartQuoteDate = new System.Windows.Forms.DateTimePicker();
            this.lblQuoteDate = new System.Windows.Forms.Label();
            this.lblOrderDate = new System.Windows.Forms.Label();
            this.dtStartOrderDate = new System.Windows.Forms.DateTimePicker();
            this.lblShipDate = new System.Windows.Forms.Label();
            this.dtStartShipDate = new System.Windows.Forms.DateTimePicker();
            this.lblEnabled = new System.Windows.Forms.Label();
            this.dtStopShipDate = new System.Windows.Forms.DateTimePicker();
            this.lblStopDate = new System.Windows.Forms.Label();
            this.dtStopOrderDate = new System.Windows.Forms.DateTimePicker();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.dtStopQuoteDate = new System.Windows.Forms.DateTimePicker();
            this.grpBranches = new System.Windows.Forms.GroupBox();
            this.btnDeselectAll = new System.Windows.Forms.Button();
            this.btnSelectAll = new System.Windows.Forms.Button();
            this.lvwClients = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.panel1 = new System.Windows.Forms.Panel();
            this.rdoExclude = new System.Windows.Forms.RadioButton();
            this.rdoInclude = new System.Windows.Forms.RadioButton();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAccept = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.cmbType = new System.Windows.Forms.ComboBox();
            this.chkQuoteStopDateEnabled = new System.Windows.Forms.CheckBox();
            this.chkOrderStopDateEnabled = new System.Windows.Forms.CheckBox();
            this.chkShipStopDateEnabled = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.chkShipStartDateEnabled = new System.Windows.Forms.CheckBox();
            this.chkOrderStartDateEnabled = new System.Windows.Forms.CheckBox();
            this.chkQuoteStartDateEnabled = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.grpSegments = new System.Windows.Forms.GroupBox();
            this.lvwBizSegments = new System.Windows.Forms.ListView();
            this.chkAllSegments = new System.Windows.Forms.CheckBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.grpBranches.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.grpSegments.SuspendLayout();
            this.panel2.SuspendLayout();
            this.pnlButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblName
            // 
            resources.ApplyResources(this.lblName, "lblName");
            this.lblName.Name = "lblName";
            // 
            // txtName
            // 
            resources.ApplyResources(this.txtName, "txtName");
            this.txtName.Name = "txtName";
            // 
            // dtStartQuoteDate
            // 
            resources.ApplyResources(this.dtStartQuoteDate, "dtStartQuoteDate");
            this.dtStartQuoteDate.Name = "dtStartQuoteDate";
            // 
            // lblQuoteDate
            // 
            resources.ApplyResources(this.lblQuoteDate, "lblQuoteDate");
            this.lblQuoteDate.Name = "lblQuoteDate";
            // 
            // lblOrderDate
            // 
            resources.ApplyResources(this.lblOrderDate, "lblOrderDate");
            this.lblOrderDate.Name = "lblOrderDate";
            // 
            // dtStartOrderDate
            // 
            resources.ApplyResources(this.dtStartOrderDate, "dtStartOrderDate");
            this.dtStartOrderDate.Name = "dtStartOrderDate";
            // 
            // lblShipDate
            // 
            resources.ApplyResources(this.lblShipDate, "lblShipDate");
            this.lblShipDate.Name = "lblShipDate";
            // 
            // dtStartShipDate
            // 
            resources.ApplyResources(this.dtStartShipDate, "dtStartShipDate");
            this.dtStartShipDate.Name = "dtStartShipDate";
            // 
            // lblEnabled
            // 
            resources.ApplyResources(this.lblEnabled, "lblEnabled");
            this.lblEnabled.Name = "lblEnabled";
            // 
            // dtStopShipDate
            // 
            resources.ApplyResources(this.dtStopShipDate, "dtStopShipDate");
            this.dtStopShipDate.Name = "dtStopShipDate";
            // 
            // lblStopDate
            // 
            resources.ApplyResources(this.lblStopDate, "lblStopDate");
            this.lblStopDate.Name = "lblStopDate";
            // 
            // dtStopOrderDate
            // 
            resources.ApplyResources(this.dtStopOrderDate, "dtStopOrderDate");
            this.dtStopOrderDate.Name = "dtStopOrderDate";
            // 
            // lblStartDate
            // 
            resources.ApplyResources(this.lblStartDate, "lblStartDate");
            this.lblStartDate.Name = "lblStartDate";
            // 
            // dtStopQuoteDate
            // 
            resources.ApplyResources(this.dtStopQuoteDate, "dtStopQuoteDate");
            this.dtStopQuoteDate.Name = "dtStopQuoteDate";
            // 
            // grpBranches
            // 
            this.grpBranches.Controls.Add(this.btnDeselectAll);
            this.grpBranches.Controls.Add(this.btnSelectAll);
            this.grpBranches.Controls.Add(this.lvwClients);
            this.grpBranches.Controls.Add(this.panel1);
            resources.ApplyResources(this.grpBranches, "grpBranches");
            this.grpBranches.Name = "grpBranches";
            this.grpBranches.TabStop = false;
            // 
            // btnDeselectAll
            // 
            resources.ApplyResources(this.btnDeselectAll, "btnDeselectAll");
            this.btnDeselectAll.Name = "btnDeselectAll";
            this.btnDeselectAll.UseVisualStyleBackColor = true;
            this.btnDeselectAll.Click += new System.EventHandler(this.btnDeselectAll_Click);
            // 
            // btnSelectAll
            // 
            resources.ApplyResources(this.btnSelectAll, "btnSelectAll");
            this.btnSelectAll.Name = "btnSelectAll";
            this.btnSelectAll.UseVisualStyleBackColor = true;
            this.btnSelectAll.Click += new System.EventHandler(this.btnSelectAll_Click);
            // 
            // lvwClients
            // 
            resources.ApplyResources(this.lvwClients, "lvwClients");
            this.lvwClients.CheckBoxes = true;
            this.lvwClients.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName});
            this.lvwClients.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lvwClients.Name = "lvwClients";
            this.lvwClients.UseCompatibleStateImageBehavior = false;
            this.lvwClients.View = System.Windows.Forms.View.Details;
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.rdoExclude);
            this.panel1.Controls.Add(this.rdoInclude);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // rdoExclude
            // 
            resources.ApplyResources(this.rdoExclude, "rdoExclude");
            this.rdoExclude.Name = "rdoExclude";
            this.rdoExclude.TabStop = true;
            this.rdoExclude.UseVisualStyleBackColor = true;
            // 
            // rdoInclude
            // 
            resources.ApplyResources(this.rdoInclude, "rdoInclude");
            this.rdoInclude.Name = "rdoInclude";
            this.rdoInclude.TabStop = true;
            this.rdoInclude.UseVisualStyleBackColor = true;
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnAccept
            // 
            resources.ApplyResources(this.btnAccept, "btnAccept");
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // cmbType
            // 
            this.cmbType.FormattingEnabled = true;
            resources.ApplyResources(this.cmbType, "cmbType");
            this.cmbType.Name = "cmbType";
            this.cmbType.SelectedIndexChanged += new System.EventHandler(this.cmbType_SelectedIndexChanged);
            // 
            // chkQuoteStopDateEnabled
            // 
            resources.ApplyResources(this.chkQuoteStopDateEnabled, "chkQuoteStopDateEnabled");
            this.chkQuoteStopDateEnabled.Checked = true;
            this.chkQuoteStopDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkQuoteStopDateEnabled.Name = "chkQuoteStopDateEnabled";
            this.chkQuoteStopDateEnabled.UseVisualStyleBackColor = true;
            this.chkQuoteStopDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // chkOrderStopDateEnabled
            // 
            resources.ApplyResources(this.chkOrderStopDateEnabled, "chkOrderStopDateEnabled");
            this.chkOrderStopDateEnabled.Checked = true;
            this.chkOrderStopDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkOrderStopDateEnabled.Name = "chkOrderStopDateEnabled";
            this.chkOrderStopDateEnabled.UseVisualStyleBackColor = true;
            this.chkOrderStopDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // chkShipStopDateEnabled
            // 
            resources.ApplyResources(this.chkShipStopDateEnabled, "chkShipStopDateEnabled");
            this.chkShipStopDateEnabled.Checked = true;
            this.chkShipStopDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShipStopDateEnabled.Name = "chkShipStopDateEnabled";
            this.chkShipStopDateEnabled.UseVisualStyleBackColor = true;
            this.chkShipStopDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.chkShipStartDateEnabled);
            this.groupBox1.Controls.Add(this.chkOrderStartDateEnabled);
            this.groupBox1.Controls.Add(this.chkQuoteStartDateEnabled);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.lblStartDate);
            this.groupBox1.Controls.Add(this.chkShipStopDateEnabled);
            this.groupBox1.Controls.Add(this.dtStartQuoteDate);
            this.groupBox1.Controls.Add(this.chkOrderStopDateEnabled);
            this.groupBox1.Controls.Add(this.lblQuoteDate);
            this.groupBox1.Controls.Add(this.chkQuoteStopDateEnabled);
            this.groupBox1.Controls.Add(this.dtStartOrderDate);
            this.groupBox1.Controls.Add(this.lblOrderDate);
            this.groupBox1.Controls.Add(this.dtStartShipDate);
            this.groupBox1.Controls.Add(this.lblShipDate);
            this.groupBox1.Controls.Add(this.dtStopQuoteDate);
            this.groupBox1.Controls.Add(this.dtStopOrderDate);
            this.groupBox1.Controls.Add(this.lblEnabled);
            this.groupBox1.Controls.Add(this.lblStopDate);
            this.groupBox1.Controls.Add(this.dtStopShipDate);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // chkShipStartDateEnabled
            // 
            resources.ApplyResources(this.chkShipStartDateEnabled, "chkShipStartDateEnabled");
            this.chkShipStartDateEnabled.Checked = true;
            this.chkShipStartDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkShipStartDateEnabled.Name = "chkShipStartDateEnabled";
            this.chkShipStartDateEnabled.UseVisualStyleBackColor = true;
            this.chkShipStartDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // chkOrderStartDateEnabled
            // 
            resources.ApplyResources(this.chkOrderStartDateEnabled, "chkOrderStartDateEnabled");
            this.chkOrderStartDateEnabled.Checked = true;
            this.chkOrderStartDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkOrderStartDateEnabled.Name = "chkOrderStartDateEnabled";
            this.chkOrderStartDateEnabled.UseVisualStyleBackColor = true;
            this.chkOrderStartDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // chkQuoteStartDateEnabled
            // 
            resources.ApplyResources(this.chkQuoteStartDateEnabled, "chkQuoteStartDateEnabled");
            this.chkQuoteStartDateEnabled.Checked = true;
            this.chkQuoteStartDateEnabled.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkQuoteStartDateEnabled.Name = "chkQuoteStartDateEnabled";
            this.chkQuoteStartDateEnabled.UseVisualStyleBackColor = true;
            this.chkQuoteStartDateEnabled.CheckedChanged += new System.EventHandler(this.EnableDates_Checked);
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // grpSegments
            // 
            this.grpSegments.Controls.Add(this.lvwBizSegments);
            this.grpSegments.Controls.Add(this.chkAllSegments);
            resources.ApplyResources(this.grpSegments, "grpSegments");
            this.grpSegments.Name = "grpSegments";
            this.grpSegments.TabStop = false;
            // 
            // lvwBizSegments
            // 
            this.lvwBizSegments.BackColor = System.Drawing.SystemColors.Window;
            this.lvwBizSegments.CheckBoxes = true;
            resources.ApplyResources(this.lvwBizSegments, "lvwBizSegments");
            this.lvwBizSegments.Name = "lvwBizSegments";
            this.lvwBizSegments.UseCompatibleStateImageBehavior = false;
            this.lvwBizSegments.View = System.Windows.Forms.View.List;
            // 
            // chkAllSegments
            // 
            resources.ApplyResources(this.chkAllSegments, "chkAllSegments");
            this.chkAllSegments.Checked = true;
            this.chkAllSegments.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAllSegments.Name = "chkAllSegments";
            this.chkAllSegments.UseVisualStyleBackColor = true;
            this.chkAllSegments.CheckedChanged += new System.EventHandler(this.checkBox5_CheckedChanged);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.lblName);
            this.panel2.Controls.Add(this.txtName);
            this.panel2.Controls.Add(this.label1);
            this.panel2.Controls.Add(this.cmbType);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // pnlButtons
            // 
            this.pnlButtons.Controls.Add(this.btnAccept);
            this.pnlButtons.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.pnlButtons, "pnlButtons");
            this.pnlButtons.Name = "pnlButtons";
            // 
            // FormModifyProductGroup
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlButtons);
            this.Controls.Add(this.grpBranches);
            this.Controls.Add(this.grpSegments);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.panel2);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormModifyProductGroup";
            this.ShowInTaskbar = false;
            this.grpBranches.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.grpSegments.ResumeLayout(false);
            this.grpSegments.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.pnlButtons.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.DateTimePicker dtStartQuoteDate;
        private System.Windows.Forms.Label lblQuoteDate;
        private System.Windows.Forms.Label lblOrderDate;
        private System.Windows.Forms.DateTimePicker dtStartOrderDate;
        private System.Windows.Forms.Label lblShipDate;
        private System.Windows.Forms.DateTimePicker dtStartShipDate;
        private System.Windows.Forms.Label lblEnabled;
        private System.Windows.Forms.DateTimePicker dtStopShipDate;
        private System.Windows.Forms.Label lblStopDate;
        private System.Windows.Forms.DateTimePicker dtStopOrderDate;
        private System.Windows.Forms.Label lblStartDate;
        private System.Windows.Forms.DateTimePicker dtStopQuoteDate;
        private System.Windows.Forms.GroupBox grpBranches;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.RadioButton rdoExclude;
        private System.Windows.Forms.RadioButton rdoInclude;
        private System.Windows.Forms.ListView lvwClients;
        private System.Windows.Forms.Button btnDeselectAll;
        private System.Windows.Forms.Button btnSelectAll;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox cmbType;
        private System.Windows.Forms.CheckBox chkQuoteStopDateEnabled;
        private System.Windows.Forms.CheckBox chkOrderStopDateEnabled;
        private System.Windows.Forms.CheckBox chkShipStopDateEnabled;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox grpSegments;
        private System.Windows.Forms.CheckBox chkAllSegments;
        private System.Windows.Forms.ListView lvwBizSegments;
        private System.Windows.Forms.CheckBox chkShipStartDateEnabled;
        private System.Windows.Forms.CheckBox chkOrderStartDateEnabled;
        private System.Windows.Forms.CheckBox chkQuoteStartDateEnabled;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel pnlButtons;
    }
}
