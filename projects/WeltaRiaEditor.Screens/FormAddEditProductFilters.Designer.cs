namespace WeltaRiaEditor
{
    partial class FormAddEditProductFilters
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        private System.Windows.Forms.DataGridView dgvRecords;
        private System.Windows.Forms.GroupBox gpbProperties;
        private System.Windows.Forms.TextBox textBoxName;
        private System.Windows.Forms.Label labelFilterName;
        private System.Windows.Forms.ComboBox comboBoxClientGroup;
        private System.Windows.Forms.Label labelClientGroup;
        private System.Windows.Forms.ComboBox comboBoxSecuritySetting;
        private System.Windows.Forms.Label labelSecuritySetting;
        private System.Windows.Forms.SplitContainer splitContainerRecordsAndProperties;
        private System.Windows.Forms.ToolStrip tsRecords;
        private System.Windows.Forms.ToolStripButton btnAdd;
        private System.Windows.Forms.ToolStripButton btnEdit;
        private System.Windows.Forms.ToolStripButton btnDelete;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.ToolStripButton btnSave;
        private System.Windows.Forms.ToolStripButton btnCancel;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelProperties;
        private System.Windows.Forms.Label labelConfiguratorContext;
        private System.Windows.Forms.ComboBox comboBoxConfiguratorContext;
        private System.Windows.Forms.DataGridViewTextBoxColumn clmnName;
        private System.Windows.Forms.ToolStripButton btnCopy;
        private System.Windows.Forms.Label labelFilterDirection;
        private System.Windows.Forms.ComboBox comboBoxFilterDirection;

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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormAddEditProductFilters));
            this.dgvRecords = new System.Windows.Forms.DataGridView();
            this.clmnName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gpbProperties = new System.Windows.Forms.GroupBox();
            this.tableLayoutPanelProperties = new System.Windows.Forms.TableLayoutPanel();
            this.labelFilterName = new System.Windows.Forms.Label();
            this.textBoxName = new System.Windows.Forms.TextBox();
            this.labelClientGroup = new System.Windows.Forms.Label();
            this.comboBoxClientGroup = new System.Windows.Forms.ComboBox();
            this.labelSecuritySetting = new System.Windows.Forms.Label();
            this.comboBoxSecuritySetting = new System.Windows.Forms.ComboBox();
            this.labelConfiguratorContext = new System.Windows.Forms.Label();
            this.comboBoxConfiguratorContext = new System.Windows.Forms.ComboBox();
            this.labelFilterDirection = new System.Windows.Forms.Label();
            this.comboBoxFilterDirection = new System.Windows.Forms.ComboBox();
            this.splitContainerRecordsAndProperties = new System.Windows.Forms.SplitContainer();
            this.tsRecords = new System.Windows.Forms.ToolStrip();
            this.btnAdd = new System.Windows.Forms.ToolStripButton();
            this.btnEdit = new System.Windows.Forms.ToolStripButton();
            this.btnDelete = new System.Windows.Forms.ToolStripButton();
            this.btnCopy = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.btnSave = new System.Windows.Forms.ToolStripButton();
            this.btnCancel = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.dgvRecords)).BeginInit();
            this.gpbProperties.SuspendLayout();
            this.tableLayoutPanelProperties.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerRecordsAndProperties)).BeginInit();
            this.splitContainerRecordsAndProperties.Panel1.SuspendLayout();
            this.splitContainerRecordsAndProperties.Panel2.SuspendLayout();
            this.splitContainerRecordsAndProperties.SuspendLayout();
            this.tsRecords.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvRecords
            // 
            this.dgvRecords.AllowUserToAddRows = false;
            this.dgvRecords.AllowUserToDeleteRows = false;
            this.dgvRecords.AllowUserToResizeColumns = false;
            this.dgvRecords.AllowUserToResizeRows = false;
            this.dgvRecords.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvRecords.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvRecords.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvRecords.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmnName});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvRecords.DefaultCellStyle = dataGridViewCellStyle2;
            resources.ApplyResources(this.dgvRecords, "dgvRecords");
            this.dgvRecords.MultiSelect = false;
            this.dgvRecords.Name = "dgvRecords";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvRecords.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvRecords.RowHeadersVisible = false;
            this.dgvRecords.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvRecords.ColumnHeaderMouseClick += new System.Windows.Forms.DataGridViewCellMouseEventHandler(this.dgvRecords_ColumnHeaderMouseClick);
            this.dgvRecords.SelectionChanged += new System.EventHandler(this.dgvRecords_SelectionChanged);
            // 
            // clmnName
            // 
            this.clmnName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.clmnName, "clmnName");
            this.clmnName.Name = "clmnName";
            this.clmnName.ReadOnly = true;
            // 
            // gpbProperties
            // 
            this.gpbProperties.Controls.Add(this.tableLayoutPanelProperties);
            resources.ApplyResources(this.gpbProperties, "gpbProperties");
            this.gpbProperties.Name = "gpbProperties";
            this.gpbProperties.TabStop = false;
            // 
            // tableLayoutPanelProperties
            // 
            resources.ApplyResources(this.tableLayoutPanelProperties, "tableLayoutPanelProperties");
            this.tableLayoutPanelProperties.Controls.Add(this.labelFilterName, 0, 0);
            this.tableLayoutPanelProperties.Controls.Add(this.textBoxName, 1, 0);
            this.tableLayoutPanelProperties.Controls.Add(this.labelClientGroup, 0, 2);
            this.tableLayoutPanelProperties.Controls.Add(this.comboBoxClientGroup, 1, 2);
            this.tableLayoutPanelProperties.Controls.Add(this.labelSecuritySetting, 0, 3);
            this.tableLayoutPanelProperties.Controls.Add(this.comboBoxSecuritySetting, 1, 3);
            this.tableLayoutPanelProperties.Controls.Add(this.labelConfiguratorContext, 0, 4);
            this.tableLayoutPanelProperties.Controls.Add(this.comboBoxConfiguratorContext, 1, 4);
            this.tableLayoutPanelProperties.Controls.Add(this.labelFilterDirection, 0, 1);
            this.tableLayoutPanelProperties.Controls.Add(this.comboBoxFilterDirection, 1, 1);
            this.tableLayoutPanelProperties.Name = "tableLayoutPanelProperties";
            // 
            // labelFilterName
            // 
            resources.ApplyResources(this.labelFilterName, "labelFilterName");
            this.labelFilterName.Name = "labelFilterName";
            // 
            // textBoxName
            // 
            resources.ApplyResources(this.textBoxName, "textBoxName");
            this.textBoxName.Name = "textBoxName";
            this.textBoxName.ReadOnly = true;
            this.textBoxName.TabStop = false;
            // 
            // labelClientGroup
            // 
            resources.ApplyResources(this.labelClientGroup, "labelClientGroup");
            this.labelClientGroup.Name = "labelClientGroup";
            // 
            // comboBoxClientGroup
            // 
            resources.ApplyResources(this.comboBoxClientGroup, "comboBoxClientGroup");
            this.comboBoxClientGroup.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxClientGroup.FormattingEnabled = true;
            this.comboBoxClientGroup.Name = "comboBoxClientGroup";
            // 
            // labelSecuritySetting
            // 
            resources.ApplyResources(this.labelSecuritySetting, "labelSecuritySetting");
            this.labelSecuritySetting.Name = "labelSecuritySetting";
            // 
            // comboBoxSecuritySetting
            // 
            resources.ApplyResources(this.comboBoxSecuritySetting, "comboBoxSecuritySetting");
            this.comboBoxSecuritySetting.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxSecuritySetting.FormattingEnabled = true;
            this.comboBoxSecuritySetting.Name = "comboBoxSecuritySetting";
            // 
            // labelConfiguratorContext
            // 
            resources.ApplyResources(this.labelConfiguratorContext, "labelConfiguratorContext");
            this.labelConfiguratorContext.Name = "labelConfiguratorContext";
            // 
            // comboBoxConfiguratorContext
            // 
            resources.ApplyResources(this.comboBoxConfiguratorContext, "comboBoxConfiguratorContext");
            this.comboBoxConfiguratorContext.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxConfiguratorContext.FormattingEnabled = true;
            this.comboBoxConfiguratorContext.Name = "comboBoxConfiguratorContext";
            // 
            // labelFilterDirection
            // 
            resources.ApplyResources(this.labelFilterDirection, "labelFilterDirection");
            this.labelFilterDirection.Name = "labelFilterDirection";
            // 
            // comboBoxFilterDirection
            // 
            resources.ApplyResources(this.comboBoxFilterDirection, "comboBoxFilterDirection");
            this.comboBoxFilterDirection.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxFilterDirection.FormattingEnabled = true;
            this.comboBoxFilterDirection.Name = "comboBoxFilterDirection";
            // 
            // splitContainerRecordsAndProperties
            // 
            resources.ApplyResources(this.splitContainerRecordsAndProperties, "splitContainerRecordsAndProperties");
            this.splitContainerRecordsAndProperties.Name = "splitContainerRecordsAndProperties";
            // 
            // splitContainerRecordsAndProperties.Panel1
            // 
            this.splitContainerRecordsAndProperties.Panel1.Controls.Add(this.dgvRecords);
            this.splitContainerRecordsAndProperties.Panel1.Controls.Add(this.tsRecords);
            // 
            // splitContainerRecordsAndProperties.Panel2
            // 
            this.splitContainerRecordsAndProperties.Panel2.Controls.Add(this.gpbProperties);
            // 
            // tsRecords
            // 
            this.tsRecords.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAdd,
            this.btnEdit,
            this.btnDelete,
            this.btnCopy,
            this.toolStripSeparator1,
            this.btnSave,
            this.btnCancel});
            resources.ApplyResources(this.tsRecords, "tsRecords");
            this.tsRecords.Name = "tsRecords";
            // 
            // btnAdd
            // 
            this.btnAdd.Image = global::WeltaRiaEditor.Properties.Resources.XPNew;
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // btnEdit
            // 
            this.btnEdit.Image = global::WeltaRiaEditor.Properties.Resources.XPEdit;
            resources.ApplyResources(this.btnEdit, "btnEdit");
            this.btnEdit.Name = "btnEdit";
            this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
            // 
            // btnDelete
            // 
            this.btnDelete.Image = global::WeltaRiaEditor.Properties.Resources.XPDelete;
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnCopy
            // 
            this.btnCopy.Image = global::WeltaRiaEditor.Properties.Resources.XPCopy;
            resources.ApplyResources(this.btnCopy, "btnCopy");
            this.btnCopy.Name = "btnCopy";
            this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            resources.ApplyResources(this.toolStripSeparator1, "toolStripSeparator1");
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Image = global::WeltaRiaEditor.Properties.Resources.XPSave;
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Image = global::WeltaRiaEditor.Properties.Resources.Cancel;
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // FormAddEditProductFilters
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerRecordsAndProperties);
            this.MinimizeBox = false;
            this.Name = "FormAddEditProductFilters";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormAddEditProductFilters_FormClosing);
            this.Load += new System.EventHandler(this.FormAddEditProductFilters_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvRecords)).EndInit();
            this.gpbProperties.ResumeLayout(false);
            this.gpbProperties.PerformLayout();
            this.tableLayoutPanelProperties.ResumeLayout(false);
            this.tableLayoutPanelProperties.PerformLayout();
            this.splitContainerRecordsAndProperties.Panel1.ResumeLayout(false);
            this.splitContainerRecordsAndProperties.Panel1.PerformLayout();
            this.splitContainerRecordsAndProperties.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerRecordsAndProperties)).EndInit();
            this.splitContainerRecordsAndProperties.ResumeLayout(false);
            this.tsRecords.ResumeLayout(false);
            this.tsRecords.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion Windows Form Designer generated code
    }
}
