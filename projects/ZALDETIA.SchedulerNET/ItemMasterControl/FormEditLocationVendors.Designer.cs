namespace ZALDETIA.ItemMasterControl
{
    partial class FormEditLocationVendors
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
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.cboDefaultVendor = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.gbLeadTimes = new System.Windows.Forms.GroupBox();
            this.dgvLocationVendors = new System.Windows.Forms.DataGridView();
            this.VendorName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.LeadTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.VendorID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.ItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.VendorPartNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.BranchID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gbLeadTimes.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLocationVendors)).BeginInit();
            this.SuspendLayout();
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(338, 273);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 0;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(257, 273);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(75, 23);
            this.btnSave.TabIndex = 1;
            this.btnSave.Text = "&Save";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // cboDefaultVendor
            // 
            this.cboDefaultVendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDefaultVendor.FormattingEnabled = true;
            this.cboDefaultVendor.Location = new System.Drawing.Point(180, 6);
            this.cboDefaultVendor.Name = "cboDefaultVendor";
            this.cboDefaultVendor.Size = new System.Drawing.Size(233, 21);
            this.cboDefaultVendor.TabIndex = 2;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(12, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(81, 13);
            this.label1.TabIndex = 3;
            this.label1.Text = "Default Vendor:";
            // 
            // gbLeadTimes
            // 
            this.gbLeadTimes.Controls.Add(this.dgvLocationVendors);
            this.gbLeadTimes.Location = new System.Drawing.Point(12, 33);
            this.gbLeadTimes.Name = "gbLeadTimes";
            this.gbLeadTimes.Size = new System.Drawing.Size(401, 234);
            this.gbLeadTimes.TabIndex = 4;
            this.gbLeadTimes.TabStop = false;
            this.gbLeadTimes.Text = "Lead Times";
            // 
            // dgvLocationVendors
            // 
            this.dgvLocationVendors.AllowUserToAddRows = false;
            this.dgvLocationVendors.AllowUserToDeleteRows = false;
            this.dgvLocationVendors.AllowUserToResizeRows = false;
            this.dgvLocationVendors.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvLocationVendors.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLocationVendors.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.VendorName,
            this.LeadTime,
            this.VendorID,
            this.ItemMasterID,
            this.VendorPartNumber,
            this.BranchID});
            this.dgvLocationVendors.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvLocationVendors.Location = new System.Drawing.Point(3, 16);
            this.dgvLocationVendors.Name = "dgvLocationVendors";
            this.dgvLocationVendors.Size = new System.Drawing.Size(395, 215);
            this.dgvLocationVendors.TabIndex = 0;
            // 
            // VendorName
            // 
            this.VendorName.DataPropertyName = "VendorName";
            this.VendorName.HeaderText = "Vendor";
            this.VendorName.Name = "VendorName";
            this.VendorName.ReadOnly = true;
            this.VendorName.Width = 250;
            // 
            // LeadTime
            // 
            this.LeadTime.DataPropertyName = "LeadTime";
            this.LeadTime.HeaderText = "Lead Time";
            this.LeadTime.Name = "LeadTime";
            // 
            // VendorID
            // 
            this.VendorID.DataPropertyName = "VendorID";
            this.VendorID.HeaderText = "chVendorID";
            this.VendorID.Name = "VendorID";
            this.VendorID.ReadOnly = true;
            this.VendorID.Visible = false;
            // 
            // ItemMasterID
            // 
            this.ItemMasterID.DataPropertyName = "ItemMasterID";
            this.ItemMasterID.HeaderText = "chItemMasterID";
            this.ItemMasterID.Name = "ItemMasterID";
            this.ItemMasterID.ReadOnly = true;
            this.ItemMasterID.Visible = false;
            // 
            // VendorPartNumber
            // 
            this.VendorPartNumber.DataPropertyName = "VendorPartNumber";
            this.VendorPartNumber.HeaderText = "chVendorPartNumber";
            this.VendorPartNumber.Name = "VendorPartNumber";
            this.VendorPartNumber.ReadOnly = true;
            this.VendorPartNumber.Visible = false;
            // 
            // BranchID
            // 
            this.BranchID.DataPropertyName = "BranchID";
            this.BranchID.HeaderText = "chBranchID";
            this.BranchID.Name = "BranchID";
            this.BranchID.ReadOnly = true;
            this.BranchID.Visible = false;
            // 
            // FormEditLocationVendors
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(425, 308);
            this.Controls.Add(this.gbLeadTimes);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.cboDefaultVendor);
            this.Controls.Add(this.btnSave);
            this.Controls.Add(this.btnCancel);
            this.Name = "FormEditLocationVendors";
            this.Text = "Edit Vendors by Location";
            this.gbLeadTimes.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLocationVendors)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.ComboBox cboDefaultVendor;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox gbLeadTimes;
        private System.Windows.Forms.DataGridView dgvLocationVendors;
        private System.Windows.Forms.DataGridViewTextBoxColumn VendorName;
        private System.Windows.Forms.DataGridViewTextBoxColumn LeadTime;
        private System.Windows.Forms.DataGridViewTextBoxColumn VendorID;
        private System.Windows.Forms.DataGridViewTextBoxColumn ItemMasterID;
        private System.Windows.Forms.DataGridViewTextBoxColumn VendorPartNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn BranchID;

    }
}
