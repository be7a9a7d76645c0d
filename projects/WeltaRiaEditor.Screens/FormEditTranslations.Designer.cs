namespace WeltaRiaEditor
{
    partial class FormEditTranslations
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditTranslations));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.cboTable = new System.Windows.Forms.ComboBox();
            this.btnSave = new System.Windows.Forms.Button();
            this.lblTable = new System.Windows.Forms.Label();
            this.cboCulture = new System.Windows.Forms.ComboBox();
            this.gbxTranslations = new System.Windows.Forms.GroupBox();
            this.dgvTranslation = new System.Windows.Forms.DataGridView();
            this.lblCulture = new System.Windows.Forms.Label();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnExport = new System.Windows.Forms.Button();
            this.btnImport = new System.Windows.Forms.Button();
            this.gbxTranslations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvTranslation)).BeginInit();
            this.SuspendLayout();
            // 
            // cboTable
            // 
            resources.ApplyResources(this.cboTable, "cboTable");
            this.cboTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboTable.FormattingEnabled = true;
            this.cboTable.Name = "cboTable";
            this.cboTable.SelectedIndexChanged += new System.EventHandler(this.cboTable_SelectedIndexChanged);
            // 
            // btnSave
            // 
            resources.ApplyResources(this.btnSave, "btnSave");
            this.btnSave.Name = "btnSave";
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // lblTable
            // 
            resources.ApplyResources(this.lblTable, "lblTable");
            this.lblTable.Name = "lblTable";
            // 
            // cboCulture
            // 
            resources.ApplyResources(this.cboCulture, "cboCulture");
            this.cboCulture.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCulture.FormattingEnabled = true;
            this.cboCulture.Name = "cboCulture";
            this.cboCulture.SelectedIndexChanged += new System.EventHandler(this.cboCulture_SelectedIndexChanged);
            // 
            // gbxTranslations
            // 
            resources.ApplyResources(this.gbxTranslations, "gbxTranslations");
            this.gbxTranslations.Controls.Add(this.dgvTranslation);
            this.gbxTranslations.Name = "gbxTranslations";
            this.gbxTranslations.TabStop = false;
            // 
            // dgvTranslation
            // 
            this.dgvTranslation.AllowUserToAddRows = false;
            this.dgvTranslation.AllowUserToDeleteRows = false;
            this.dgvTranslation.AllowUserToOrderColumns = true;
            dataGridViewCellStyle1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(225)))), ((int)(((byte)(255)))), ((int)(((byte)(255)))));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            this.dgvTranslation.AlternatingRowsDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvTranslation.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvTranslation.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dgvTranslation.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvTranslation.DefaultCellStyle = dataGridViewCellStyle2;
            resources.ApplyResources(this.dgvTranslation, "dgvTranslation");
            this.dgvTranslation.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvTranslation.MultiSelect = false;
            this.dgvTranslation.Name = "dgvTranslation";
            this.dgvTranslation.RowHeadersVisible = false;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvTranslation.RowsDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvTranslation.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvTranslation_CellBeginEdit);
            this.dgvTranslation.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvTranslation_CellEndEdit);
            // 
            // lblCulture
            // 
            resources.ApplyResources(this.lblCulture, "lblCulture");
            this.lblCulture.Name = "lblCulture";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnExport
            // 
            resources.ApplyResources(this.btnExport, "btnExport");
            this.btnExport.Name = "btnExport";
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.Name = "btnImport";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // FormEditTranslations
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.btnImport);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.cboTable);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.lblTable);
            this.Controls.Add(this.cboCulture);
            this.Controls.Add(this.gbxTranslations);
            this.Controls.Add(this.lblCulture);
            this.Name = "FormEditTranslations";
            this.Load += new System.EventHandler(this.FormEditTranslations_Load);
            this.gbxTranslations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvTranslation)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ComboBox cboTable;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Label lblTable;
        private System.Windows.Forms.ComboBox cboCulture;
        private System.Windows.Forms.GroupBox gbxTranslations;
        private System.Windows.Forms.DataGridView dgvTranslation;
        private System.Windows.Forms.Label lblCulture;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnExport;
        private System.Windows.Forms.Button btnImport;
    }
}
