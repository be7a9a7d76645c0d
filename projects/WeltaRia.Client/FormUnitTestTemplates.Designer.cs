namespace WeltaRia
{
    partial class FormUnitTestTemplates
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormUnitTestTemplates));
            this.tsContainer = new System.Windows.Forms.ToolStripContainer();
            this.dgvTemplates = new System.Windows.Forms.DataGridView();
            this.colUnitTestTemplateID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colActive = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.tsMain = new System.Windows.Forms.ToolStrip();
            this.tsbtnRefresh = new System.Windows.Forms.ToolStripButton();
            this.tsbtnAdd = new System.Windows.Forms.ToolStripButton();
            this.tsbtnEdit = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDelete = new System.Windows.Forms.ToolStripButton();
            this.tsSepDeleteImport = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnImport = new System.Windows.Forms.ToolStripButton();
            this.tsbtnExport = new System.Windows.Forms.ToolStripButton();
            this.tsSepShowInactive = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnShowInactive = new System.Windows.Forms.ToolStripButton();
            this.tsContainer.ContentPanel.SuspendLayout();
            this.tsContainer.TopToolStripPanel.SuspendLayout();
            this.tsContainer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTemplates)).BeginInit();
            this.tsMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // tsContainer.ContentPanel
            // 
            resources.ApplyResources(this.tsContainer.ContentPanel, "tsContainer.ContentPanel");
            this.tsContainer.ContentPanel.Controls.Add(this.dgvTemplates);
            resources.ApplyResources(this.tsContainer, "tsContainer");
            this.tsContainer.Name = "tsContainer";
            // 
            // tsContainer.TopToolStripPanel
            // 
            this.tsContainer.TopToolStripPanel.Controls.Add(this.tsMain);
            // 
            // dgvTemplates
            // 
            this.dgvTemplates.AllowUserToAddRows = false;
            this.dgvTemplates.AllowUserToDeleteRows = false;
            this.dgvTemplates.AllowUserToResizeRows = false;
            this.dgvTemplates.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvTemplates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvTemplates.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colUnitTestTemplateID,
            this.colName,
            this.colActive});
            resources.ApplyResources(this.dgvTemplates, "dgvTemplates");
            this.dgvTemplates.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically;
            this.dgvTemplates.Name = "dgvTemplates";
            this.dgvTemplates.ReadOnly = true;
            this.dgvTemplates.RowHeadersVisible = false;
            this.dgvTemplates.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvTemplates.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTemplates_CellDoubleClick);
            // 
            // colUnitTestTemplateID
            // 
            this.colUnitTestTemplateID.DataPropertyName = "UnitTestTemplateID";
            resources.ApplyResources(this.colUnitTestTemplateID, "colUnitTestTemplateID");
            this.colUnitTestTemplateID.Name = "colUnitTestTemplateID";
            this.colUnitTestTemplateID.ReadOnly = true;
            // 
            // colName
            // 
            this.colName.DataPropertyName = "Name";
            resources.ApplyResources(this.colName, "colName");
            this.colName.Name = "colName";
            this.colName.ReadOnly = true;
            // 
            // colActive
            // 
            this.colActive.DataPropertyName = "Active";
            resources.ApplyResources(this.colActive, "colActive");
            this.colActive.Name = "colActive";
            this.colActive.ReadOnly = true;
            // 
            // tsMain
            // 
            resources.ApplyResources(this.tsMain, "tsMain");
            this.tsMain.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsMain.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnRefresh,
            this.tsbtnAdd,
            this.tsbtnEdit,
            this.tsbtnDelete,
            this.tsSepDeleteImport,
            this.tsbtnImport,
            this.tsbtnExport,
            this.tsSepShowInactive,
            this.tsbtnShowInactive});
            this.tsMain.Name = "tsMain";
            this.tsMain.Stretch = true;
            // 
            // tsbtnRefresh
            // 
            this.tsbtnRefresh.Image = global::WeltaRia.Properties.Resources.XPRefresh;
            resources.ApplyResources(this.tsbtnRefresh, "tsbtnRefresh");
            this.tsbtnRefresh.Name = "tsbtnRefresh";
            this.tsbtnRefresh.Click += new System.EventHandler(this.tsbtnRefresh_Click);
            // 
            // tsbtnAdd
            // 
            this.tsbtnAdd.Image = global::WeltaRia.Properties.Resources.XPNew;
            resources.ApplyResources(this.tsbtnAdd, "tsbtnAdd");
            this.tsbtnAdd.Name = "tsbtnAdd";
            this.tsbtnAdd.Click += new System.EventHandler(this.tsbtnAdd_Click);
            // 
            // tsbtnEdit
            // 
            this.tsbtnEdit.Image = global::WeltaRia.Properties.Resources.XPEdit;
            resources.ApplyResources(this.tsbtnEdit, "tsbtnEdit");
            this.tsbtnEdit.Name = "tsbtnEdit";
            this.tsbtnEdit.Click += new System.EventHandler(this.tsbtnEdit_Click);
            // 
            // tsbtnDelete
            // 
            this.tsbtnDelete.Image = global::WeltaRia.Properties.Resources.XPDelete;
            resources.ApplyResources(this.tsbtnDelete, "tsbtnDelete");
            this.tsbtnDelete.Name = "tsbtnDelete";
            this.tsbtnDelete.Click += new System.EventHandler(this.tsbtnDelete_Click);
            // 
            // tsSepDeleteImport
            // 
            this.tsSepDeleteImport.Name = "tsSepDeleteImport";
            resources.ApplyResources(this.tsSepDeleteImport, "tsSepDeleteImport");
            // 
            // tsbtnImport
            // 
            this.tsbtnImport.Image = global::WeltaRia.Properties.Resources.XPInsert;
            resources.ApplyResources(this.tsbtnImport, "tsbtnImport");
            this.tsbtnImport.Name = "tsbtnImport";
            this.tsbtnImport.Click += new System.EventHandler(this.tsbtnImport_Click);
            // 
            // tsbtnExport
            // 
            this.tsbtnExport.Image = global::WeltaRia.Properties.Resources.XPExportData;
            resources.ApplyResources(this.tsbtnExport, "tsbtnExport");
            this.tsbtnExport.Name = "tsbtnExport";
            this.tsbtnExport.Click += new System.EventHandler(this.tsbtnExport_Click);
            // 
            // tsSepShowInactive
            // 
            this.tsSepShowInactive.Name = "tsSepShowInactive";
            resources.ApplyResources(this.tsSepShowInactive, "tsSepShowInactive");
            // 
            // tsbtnShowInactive
            // 
            this.tsbtnShowInactive.CheckOnClick = true;
            this.tsbtnShowInactive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.tsbtnShowInactive, "tsbtnShowInactive");
            this.tsbtnShowInactive.Name = "tsbtnShowInactive";
            this.tsbtnShowInactive.Click += new System.EventHandler(this.tsbtnShowInactive_Click);
            // 
            // FormUnitTestTemplates
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainer);
            this.Name = "FormUnitTestTemplates";
            this.tsContainer.ContentPanel.ResumeLayout(false);
            this.tsContainer.TopToolStripPanel.ResumeLayout(false);
            this.tsContainer.TopToolStripPanel.PerformLayout();
            this.tsContainer.ResumeLayout(false);
            this.tsContainer.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTemplates)).EndInit();
            this.tsMain.ResumeLayout(false);
            this.tsMain.PerformLayout();
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.ToolStripContainer tsContainer;
        private System.Windows.Forms.DataGridView dgvTemplates;
        private System.Windows.Forms.ToolStrip tsMain;
        private System.Windows.Forms.ToolStripButton tsbtnAdd;
        private System.Windows.Forms.ToolStripButton tsbtnEdit;
        private System.Windows.Forms.ToolStripButton tsbtnDelete;
        private System.Windows.Forms.ToolStripSeparator tsSepDeleteImport;
        private System.Windows.Forms.ToolStripButton tsbtnImport;
        private System.Windows.Forms.ToolStripButton tsbtnExport;
        private System.Windows.Forms.ToolStripSeparator tsSepShowInactive;
        private System.Windows.Forms.ToolStripButton tsbtnShowInactive;
        private System.Windows.Forms.ToolStripButton tsbtnRefresh;
        private System.Windows.Forms.DataGridViewTextBoxColumn colUnitTestTemplateID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
        private System.Windows.Forms.DataGridViewCheckBoxColumn colActive;
    }
}
