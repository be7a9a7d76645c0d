namespace TrackPointMaintenance
{
    partial class ParentBranchesControl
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

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ParentBranchesControl));
            this.tsContainerBranches = new System.Windows.Forms.ToolStripContainer();
            this.dgvParentBranches = new System.Windows.Forms.DataGridView();
            this.chName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAddress1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAddress2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chCity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chState = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chZip = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPhone = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chFax = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chEmail = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chIsActive = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chCompanyID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chBranchCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBoneyardDefaultLocationID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chBoneyardDefaultGroupID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chDefaultBranch = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chMultiSiteID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chCountryID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBranchID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cmsParentBranches = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.tsBranches = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopy = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPaste = new System.Windows.Forms.ToolStripButton();
            this.tssepPaste = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAll = new System.Windows.Forms.ToolStripButton();
            this.tsSepFilters = new System.Windows.Forms.ToolStripSeparator();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tsbtnShowInactive = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsContainerBranches.ContentPanel.SuspendLayout();
            this.tsContainerBranches.TopToolStripPanel.SuspendLayout();
            this.tsContainerBranches.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParentBranches)).BeginInit();
            this.cmsParentBranches.SuspendLayout();
            this.tsBranches.SuspendLayout();
            this.SuspendLayout();
            // 
            // tsContainerBranches
            // 
            this.tsContainerBranches.ContentPanel.Controls.Add(this.dgvParentBranches);
            this.tsContainerBranches.ContentPanel.Size = new System.Drawing.Size(720, 488);
            this.tsContainerBranches.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerBranches.Location = new System.Drawing.Point(0, 0);
            this.tsContainerBranches.Name = "tsContainerBranches";
            this.tsContainerBranches.Size = new System.Drawing.Size(720, 513);
            this.tsContainerBranches.TabIndex = 0;
            this.tsContainerBranches.Text = "toolStripContainer1";
            this.tsContainerBranches.TopToolStripPanel.Controls.Add(this.tsBranches);
            // 
            // dgvParentBranches
            // 
            this.dgvParentBranches.AllowUserToResizeRows = false;
            this.dgvParentBranches.BackgroundColor = System.Drawing.Color.White;
            this.dgvParentBranches.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvParentBranches.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvParentBranches.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chName,
            this.chAddress1,
            this.chAddress2,
            this.chCity,
            this.chState,
            this.chZip,
            this.chPhone,
            this.chFax,
            this.chEmail,
            this.chIsActive,
            this.chCompanyID,
            this.chBranchCode,
            this.chBoneyardDefaultLocationID,
            this.chBoneyardDefaultGroupID,
            this.chDefaultBranch,
            this.chMultiSiteID,
            this.chCountryID,
            this.chBranchID});
            this.dgvParentBranches.ContextMenuStrip = this.cmsParentBranches;
            this.dgvParentBranches.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParentBranches.Location = new System.Drawing.Point(0, 0);
            this.dgvParentBranches.Name = "dgvParentBranches";
            this.dgvParentBranches.Size = new System.Drawing.Size(720, 488);
            this.dgvParentBranches.TabIndex = 2;
            this.dgvParentBranches.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParentBranches_CellValueChanged);
            this.dgvParentBranches.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvParentBranches_CellFormatting);
            this.dgvParentBranches.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvParentBranches_CellValidating);
            this.dgvParentBranches.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgvParentBranches_DefaultValuesNeeded);
            this.dgvParentBranches.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvParentBranches_CurrentCellDirtyStateChanged);
            this.dgvParentBranches.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvParentBranches_DataError);
            // 
            // chName
            // 
            this.chName.DataPropertyName = "Name";
            this.chName.Frozen = true;
            this.chName.HeaderText = "Name";
            this.chName.MaxInputLength = 20;
            this.chName.Name = "chName";
            this.chName.Width = 120;
            // 
            // chAddress1
            // 
            this.chAddress1.DataPropertyName = "Address1";
            this.chAddress1.HeaderText = "Address 1";
            this.chAddress1.MaxInputLength = 50;
            this.chAddress1.Name = "chAddress1";
            this.chAddress1.Width = 200;
            // 
            // chAddress2
            // 
            this.chAddress2.DataPropertyName = "Address2";
            this.chAddress2.HeaderText = "Address 2";
            this.chAddress2.MaxInputLength = 50;
            this.chAddress2.Name = "chAddress2";
            this.chAddress2.Width = 200;
            // 
            // chCity
            // 
            this.chCity.DataPropertyName = "City";
            this.chCity.HeaderText = "City";
            this.chCity.MaxInputLength = 50;
            this.chCity.Name = "chCity";
            // 
            // chState
            // 
            this.chState.DataPropertyName = "State";
            this.chState.HeaderText = "State";
            this.chState.MaxInputLength = 10;
            this.chState.Name = "chState";
            this.chState.Width = 50;
            // 
            // chZip
            // 
            this.chZip.DataPropertyName = "Zip";
            this.chZip.HeaderText = "Zip";
            this.chZip.MaxInputLength = 10;
            this.chZip.Name = "chZip";
            this.chZip.Width = 70;
            // 
            // chPhone
            // 
            this.chPhone.DataPropertyName = "Phone";
            this.chPhone.HeaderText = "Phone";
            this.chPhone.MaxInputLength = 20;
            this.chPhone.Name = "chPhone";
            // 
            // chFax
            // 
            this.chFax.DataPropertyName = "Fax";
            this.chFax.HeaderText = "Fax";
            this.chFax.MaxInputLength = 20;
            this.chFax.Name = "chFax";
            // 
            // chEmail
            // 
            this.chEmail.DataPropertyName = "Email";
            this.chEmail.HeaderText = "Email";
            this.chEmail.MaxInputLength = 100;
            this.chEmail.Name = "chEmail";
            // 
            // chIsActive
            // 
            this.chIsActive.DataPropertyName = "IsActive";
            this.chIsActive.HeaderText = "Active";
            this.chIsActive.Name = "chIsActive";
            this.chIsActive.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chIsActive.Width = 50;
            // 
            // chCompanyID
            // 
            this.chCompanyID.DataPropertyName = "CompanyID";
            this.chCompanyID.HeaderText = "Company";
            this.chCompanyID.MaxDropDownItems = 100;
            this.chCompanyID.Name = "chCompanyID";
            this.chCompanyID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chCompanyID.Width = 110;
            // 
            // chBranchCode
            // 
            this.chBranchCode.DataPropertyName = "BranchCode";
            this.chBranchCode.HeaderText = "Branch Code";
            this.chBranchCode.MaxInputLength = 10;
            this.chBranchCode.Name = "chBranchCode";
            // 
            // chBoneyardDefaultLocationID
            // 
            this.chBoneyardDefaultLocationID.DataPropertyName = "BoneyardDefaultLocationID";
            this.chBoneyardDefaultLocationID.HeaderText = "Boneyard Default Location";
            this.chBoneyardDefaultLocationID.MaxDropDownItems = 100;
            this.chBoneyardDefaultLocationID.Name = "chBoneyardDefaultLocationID";
            this.chBoneyardDefaultLocationID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chBoneyardDefaultLocationID.Width = 140;
            // 
            // chBoneyardDefaultGroupID
            // 
            this.chBoneyardDefaultGroupID.DataPropertyName = "BoneyardDefaultGroupID";
            this.chBoneyardDefaultGroupID.HeaderText = "Boneyard Default Group";
            this.chBoneyardDefaultGroupID.MaxDropDownItems = 100;
            this.chBoneyardDefaultGroupID.Name = "chBoneyardDefaultGroupID";
            this.chBoneyardDefaultGroupID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chBoneyardDefaultGroupID.Width = 130;
            // 
            // chDefaultBranch
            // 
            this.chDefaultBranch.DataPropertyName = "DefaultBranch";
            this.chDefaultBranch.HeaderText = "Default Branch";
            this.chDefaultBranch.Name = "chDefaultBranch";
            this.chDefaultBranch.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chDefaultBranch.Width = 90;
            // 
            // chMultiSiteID
            // 
            this.chMultiSiteID.DataPropertyName = "MultiSiteID";
            this.chMultiSiteID.HeaderText = "MultiSite";
            this.chMultiSiteID.MaxDropDownItems = 100;
            this.chMultiSiteID.Name = "chMultiSiteID";
            this.chMultiSiteID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chMultiSiteID.Visible = false;
            // 
            // chCountryID
            // 
            this.chCountryID.DataPropertyName = "CountryID";
            this.chCountryID.HeaderText = "CountryID";
            this.chCountryID.Name = "chCountryID";
            this.chCountryID.Visible = false;
            // 
            // chBranchID
            // 
            this.chBranchID.DataPropertyName = "BranchID";
            this.chBranchID.HeaderText = "BranchID";
            this.chBranchID.Name = "chBranchID";
            this.chBranchID.ReadOnly = true;
            this.chBranchID.Visible = false;
            // 
            // cmsParentBranches
            // 
            this.cmsParentBranches.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsParentBranches.Name = "cmsItemMasters";
            this.cmsParentBranches.Size = new System.Drawing.Size(145, 48);
            // 
            // tsmnuCopy
            // 
            this.tsmnuCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsmnuCopy.Name = "tsmnuCopy";
            this.tsmnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.tsmnuCopy.Size = new System.Drawing.Size(144, 22);
            this.tsmnuCopy.Text = "Copy";
            this.tsmnuCopy.Click += new System.EventHandler(this.tsbtnCopy_Click);
            // 
            // tsmnuPaste
            // 
            this.tsmnuPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsmnuPaste.Name = "tsmnuPaste";
            this.tsmnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.tsmnuPaste.Size = new System.Drawing.Size(144, 22);
            this.tsmnuPaste.Text = "Paste";
            this.tsmnuPaste.Click += new System.EventHandler(this.tsbtnPaste_Click);
            // 
            // tsBranches
            // 
            this.tsBranches.Dock = System.Windows.Forms.DockStyle.None;
            this.tsBranches.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsBranches.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopy,
            this.tsbtnPaste,
            this.tssepPaste,
            this.tsbtnSelectAll,
            this.tsSepFilters,
            this.tslblFilters,
            this.tsbtnViewDataErrors,
            this.tsbtnShowInactive});
            this.tsBranches.Location = new System.Drawing.Point(3, 0);
            this.tsBranches.Name = "tsBranches";
            this.tsBranches.Size = new System.Drawing.Size(468, 25);
            this.tsBranches.TabIndex = 1;
            // 
            // tsbtnCopy
            // 
            this.tsbtnCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsbtnCopy.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnCopy.Name = "tsbtnCopy";
            this.tsbtnCopy.Size = new System.Drawing.Size(55, 22);
            this.tsbtnCopy.Text = "Copy";
            this.tsbtnCopy.Click += new System.EventHandler(this.tsbtnCopy_Click);
            // 
            // tsbtnPaste
            // 
            this.tsbtnPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsbtnPaste.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPaste.Name = "tsbtnPaste";
            this.tsbtnPaste.Size = new System.Drawing.Size(55, 22);
            this.tsbtnPaste.Text = "Paste";
            this.tsbtnPaste.Click += new System.EventHandler(this.tsbtnPaste_Click);
            // 
            // tssepPaste
            // 
            this.tssepPaste.Name = "tssepPaste";
            this.tssepPaste.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbtnSelectAll
            // 
            this.tsbtnSelectAll.Image = global::TrackPointMaintenance.Properties.Resources.XPSelect;
            this.tsbtnSelectAll.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSelectAll.Name = "tsbtnSelectAll";
            this.tsbtnSelectAll.Size = new System.Drawing.Size(75, 22);
            this.tsbtnSelectAll.Text = "Select All";
            this.tsbtnSelectAll.Click += new System.EventHandler(this.tsbtnSelectAll_Click);
            // 
            // tsSepFilters
            // 
            this.tsSepFilters.Name = "tsSepFilters";
            this.tsSepFilters.Size = new System.Drawing.Size(6, 25);
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
            // 
            // tsbtnShowInactive
            // 
            this.tsbtnShowInactive.CheckOnClick = true;
            this.tsbtnShowInactive.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbtnShowInactive.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnShowInactive.Image")));
            this.tsbtnShowInactive.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnShowInactive.Name = "tsbtnShowInactive";
            this.tsbtnShowInactive.Size = new System.Drawing.Size(84, 22);
            this.tsbtnShowInactive.Text = "Show Inactive";
            this.tsbtnShowInactive.Click += new System.EventHandler(this.tsbtnShowInactive_Click);
            // 
            // tsbtnViewDataErrors
            // 
            this.tsbtnViewDataErrors.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right;
            this.tsbtnViewDataErrors.Image = global::TrackPointMaintenance.Properties.Resources.HardError;
            this.tsbtnViewDataErrors.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnViewDataErrors.Name = "tsbtnViewDataErrors";
            this.tsbtnViewDataErrors.Size = new System.Drawing.Size(112, 22);
            this.tsbtnViewDataErrors.Text = "View Data Errors";
            this.tsbtnViewDataErrors.Visible = false;
            this.tsbtnViewDataErrors.Click += new System.EventHandler(this.tsbtnViewDataErrors_Click);
            // 
            // ParentBranchesControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerBranches);
            this.Name = "ParentBranchesControl";
            this.Size = new System.Drawing.Size(720, 513);
            this.tsContainerBranches.ContentPanel.ResumeLayout(false);
            this.tsContainerBranches.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerBranches.TopToolStripPanel.PerformLayout();
            this.tsContainerBranches.ResumeLayout(false);
            this.tsContainerBranches.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParentBranches)).EndInit();
            this.cmsParentBranches.ResumeLayout(false);
            this.tsBranches.ResumeLayout(false);
            this.tsBranches.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ToolStripContainer tsContainerBranches;
        private System.Windows.Forms.DataGridView dgvParentBranches;
        private System.Windows.Forms.ToolStrip tsBranches;
        private System.Windows.Forms.ToolStripButton tsbtnCopy;
        private System.Windows.Forms.ToolStripButton tsbtnPaste;
        private System.Windows.Forms.ToolStripSeparator tssepPaste;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAll;
        private System.Windows.Forms.ContextMenuStrip cmsParentBranches;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.ToolStripSeparator tsSepFilters;
        private System.Windows.Forms.ToolStripLabel tslblFilters;
        private System.Windows.Forms.ToolStripButton tsbtnShowInactive;
        private System.Windows.Forms.DataGridViewTextBoxColumn chName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chAddress1;
        private System.Windows.Forms.DataGridViewTextBoxColumn chAddress2;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chState;
        private System.Windows.Forms.DataGridViewTextBoxColumn chZip;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPhone;
        private System.Windows.Forms.DataGridViewTextBoxColumn chFax;
        private System.Windows.Forms.DataGridViewTextBoxColumn chEmail;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chIsActive;
        private System.Windows.Forms.DataGridViewComboBoxColumn chCompanyID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBranchCode;
        private System.Windows.Forms.DataGridViewComboBoxColumn chBoneyardDefaultLocationID;
        private System.Windows.Forms.DataGridViewComboBoxColumn chBoneyardDefaultGroupID;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chDefaultBranch;
        private System.Windows.Forms.DataGridViewComboBoxColumn chMultiSiteID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCountryID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBranchID;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
    }
}
