namespace TrackPointMaintenance
{
    partial class VendorPartLocationsControl
    {
        private System.ComponentModel.IContainer components;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle columnHeadersCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle defaultCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle rowHeadersCellStyle = new System.Windows.Forms.DataGridViewCellStyle();
            this.dgvVendorPartLocations = new System.Windows.Forms.DataGridView();
            this.tsContainerVendorPart = new System.Windows.Forms.ToolStripContainer();
            this.tsVendorPartLocations = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopyItemLocation = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPasteItemLocation = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAllItemLocation = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsFilters = new System.Windows.Forms.ToolStrip();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tslblLocation = new System.Windows.Forms.ToolStripLabel();
            this.tscboLocation = new System.Windows.Forms.ToolStripComboBox();
            this.tslblVendor = new System.Windows.Forms.ToolStripLabel();
            this.tscboVendor = new System.Windows.Forms.ToolStripComboBox();
            this.tslblCode = new System.Windows.Forms.ToolStripLabel();
            this.tstxtCode = new System.Windows.Forms.ToolStripTextBox();
            this.cmsVendorPartLocations = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.chVendorPartLocationItemMasterCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chVendor = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chVendorPartNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPartDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chLeadTime = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBaseCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBaseCostUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chBaseCostPartInstruction = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chMaxOrderQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chMaxOrderQuantityUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chMinReorderQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chMinReorderQuantityUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chFixedReorderQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chFixedReorderQuantityUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chApplyToAllLocationsForItemMaster = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chMaxPurchaseOrderCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chWarehouseID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chPurchaseOrderGroupingMethod = new System.Windows.Forms.DataGridViewComboBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorPartLocations)).BeginInit();
            this.tsContainerVendorPart.ContentPanel.SuspendLayout();
            this.tsContainerVendorPart.TopToolStripPanel.SuspendLayout();
            this.tsContainerVendorPart.SuspendLayout();
            this.tsVendorPartLocations.SuspendLayout();
            this.tsFilters.SuspendLayout();
            this.cmsVendorPartLocations.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvVendorPartLocations
            // 
            this.dgvVendorPartLocations.AllowUserToResizeRows = false;
            this.dgvVendorPartLocations.BackgroundColor = System.Drawing.Color.White;
            this.dgvVendorPartLocations.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            columnHeadersCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            columnHeadersCellStyle.BackColor = System.Drawing.SystemColors.Control;
            columnHeadersCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            columnHeadersCellStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            columnHeadersCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            columnHeadersCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            columnHeadersCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvVendorPartLocations.ColumnHeadersDefaultCellStyle = columnHeadersCellStyle;
            this.dgvVendorPartLocations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvVendorPartLocations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chVendorPartLocationItemMasterCode,
            this.chLocation,
            this.chVendor,
            this.chVendorPartNumber,
            this.chPartDescription,
            this.chLeadTime,
            this.chBaseCost,
            this.chBaseCostUnitID,
            this.chBaseCostPartInstruction,
            this.chMaxOrderQuantity,
            this.chMaxOrderQuantityUnitID,
            this.chMinReorderQuantity,
            this.chMinReorderQuantityUnitID,
            this.chFixedReorderQuantity,
            this.chFixedReorderQuantityUnitID,
            this.chApplyToAllLocationsForItemMaster,
            this.chMaxPurchaseOrderCost,
            this.chWarehouseID,
            this.chItemMasterID,
            this.chPurchaseOrderGroupingMethod});
            defaultCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            defaultCellStyle.BackColor = System.Drawing.SystemColors.Window;
            defaultCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            defaultCellStyle.ForeColor = System.Drawing.SystemColors.ControlText;
            defaultCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            defaultCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            defaultCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvVendorPartLocations.DefaultCellStyle = defaultCellStyle;
            this.dgvVendorPartLocations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvVendorPartLocations.Location = new System.Drawing.Point(0, 0);
            this.dgvVendorPartLocations.Name = "dgvVendorPartLocations";
            rowHeadersCellStyle.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            rowHeadersCellStyle.BackColor = System.Drawing.SystemColors.Control;
            rowHeadersCellStyle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            rowHeadersCellStyle.ForeColor = System.Drawing.SystemColors.WindowText;
            rowHeadersCellStyle.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            rowHeadersCellStyle.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            rowHeadersCellStyle.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvVendorPartLocations.RowHeadersDefaultCellStyle = rowHeadersCellStyle;
            this.dgvVendorPartLocations.Size = new System.Drawing.Size(783, 282);
            this.dgvVendorPartLocations.TabIndex = 5;
            this.dgvVendorPartLocations.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvVendorPartLocations_CellValueChanged);
            this.dgvVendorPartLocations.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvVendorPartLocations_CellBeginEdit);
            this.dgvVendorPartLocations.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvVendorPartLocations_CellFormatting);
            this.dgvVendorPartLocations.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvVendorPartLocations_CellValidating);
            this.dgvVendorPartLocations.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvVendorPartLocations_CellEndEdit);
            this.dgvVendorPartLocations.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvVendorPartLocations_DataError);
            // 
            // tsContainerVendorPart
            // 
            this.tsContainerVendorPart.ContentPanel.AutoScroll = true;
            this.tsContainerVendorPart.ContentPanel.Controls.Add(this.dgvVendorPartLocations);
            this.tsContainerVendorPart.ContentPanel.Size = new System.Drawing.Size(783, 282);
            this.tsContainerVendorPart.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerVendorPart.Location = new System.Drawing.Point(0, 0);
            this.tsContainerVendorPart.Name = "tsContainerVendorPart";
            this.tsContainerVendorPart.Size = new System.Drawing.Size(783, 332);
            this.tsContainerVendorPart.TabIndex = 6;
            this.tsContainerVendorPart.Text = "toolStripContainer1";
            this.tsContainerVendorPart.TopToolStripPanel.Controls.Add(this.tsVendorPartLocations);
            this.tsContainerVendorPart.TopToolStripPanel.Controls.Add(this.tsFilters);
            // 
            // tsVendorPartLocations
            // 
            this.tsVendorPartLocations.Dock = System.Windows.Forms.DockStyle.None;
            this.tsVendorPartLocations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsVendorPartLocations.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopyItemLocation,
            this.tsbtnPasteItemLocation,
            this.toolStripSeparator2,
            this.tsbtnSelectAllItemLocation,
            this.tsbtnViewDataErrors});
            this.tsVendorPartLocations.Location = new System.Drawing.Point(3, 0);
            this.tsVendorPartLocations.Name = "tsVendorPartLocations";
            this.tsVendorPartLocations.Size = new System.Drawing.Size(194, 25);
            this.tsVendorPartLocations.TabIndex = 3;
            // 
            // tsbtnCopyItemLocation
            // 
            this.tsbtnCopyItemLocation.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsbtnCopyItemLocation.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnCopyItemLocation.Name = "tsbtnCopyItemLocation";
            this.tsbtnCopyItemLocation.Size = new System.Drawing.Size(55, 22);
            this.tsbtnCopyItemLocation.Text = "Copy";
            this.tsbtnCopyItemLocation.Click += new System.EventHandler(this.tsbtnCopyItemLocation_Click);
            // 
            // tsbtnPasteItemLocation
            // 
            this.tsbtnPasteItemLocation.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsbtnPasteItemLocation.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPasteItemLocation.Name = "tsbtnPasteItemLocation";
            this.tsbtnPasteItemLocation.Size = new System.Drawing.Size(55, 22);
            this.tsbtnPasteItemLocation.Text = "Paste";
            this.tsbtnPasteItemLocation.Click += new System.EventHandler(this.tsbtnPasteItemLocation_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbtnSelectAllItemLocation
            // 
            this.tsbtnSelectAllItemLocation.Image = global::TrackPointMaintenance.Properties.Resources.XPSelect;
            this.tsbtnSelectAllItemLocation.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSelectAllItemLocation.Name = "tsbtnSelectAllItemLocation";
            this.tsbtnSelectAllItemLocation.Size = new System.Drawing.Size(75, 22);
            this.tsbtnSelectAllItemLocation.Text = "Select All";
            this.tsbtnSelectAllItemLocation.Click += new System.EventHandler(this.tsbtnSelectAllItemLocation_Click);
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
            // 
            // tsFilters
            // 
            this.tsFilters.Dock = System.Windows.Forms.DockStyle.None;
            this.tsFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblFilters,
            this.tslblLocation,
            this.tscboLocation,
            this.tslblVendor,
            this.tscboVendor,
            this.tslblCode,
            this.tstxtCode});
            this.tsFilters.Location = new System.Drawing.Point(3, 25);
            this.tsFilters.Name = "tsFilters";
            this.tsFilters.Size = new System.Drawing.Size(534, 25);
            this.tsFilters.TabIndex = 0;
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
            // 
            // tslblLocation
            // 
            this.tslblLocation.Name = "tslblLocation";
            this.tslblLocation.Size = new System.Drawing.Size(56, 22);
            this.tslblLocation.Text = "Location:";
            // 
            // tscboLocation
            // 
            this.tscboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscboLocation.MaxDropDownItems = 100;
            this.tscboLocation.Name = "tscboLocation";
            this.tscboLocation.Size = new System.Drawing.Size(121, 25);
            this.tscboLocation.SelectedIndexChanged += new System.EventHandler(this.tscboLocation_SelectedIndexChanged);
            // 
            // tslblVendor
            // 
            this.tslblVendor.Name = "tslblVendor";
            this.tslblVendor.Size = new System.Drawing.Size(48, 22);
            this.tslblVendor.Text = "Vendor:";
            // 
            // tscboVendor
            // 
            this.tscboVendor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.tscboVendor.MaxDropDownItems = 100;
            this.tscboVendor.Name = "tscboVendor";
            this.tscboVendor.Size = new System.Drawing.Size(121, 25);
            this.tscboVendor.SelectedIndexChanged += new System.EventHandler(this.tscboVendor_SelectedIndexChanged);
            // 
            // tslblCode
            // 
            this.tslblCode.Name = "tslblCode";
            this.tslblCode.Size = new System.Drawing.Size(38, 22);
            this.tslblCode.Text = "Code:";
            // 
            // tstxtCode
            // 
            this.tstxtCode.Name = "tstxtCode";
            this.tstxtCode.Size = new System.Drawing.Size(100, 25);
            this.tstxtCode.TextChanged += new System.EventHandler(this.tstxtCode_TextChanged);
            // 
            // cmsVendorPartLocations
            // 
            this.cmsVendorPartLocations.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsVendorPartLocations.Name = "cmsItemMasters";
            this.cmsVendorPartLocations.Size = new System.Drawing.Size(145, 48);
            // 
            // tsmnuCopy
            // 
            this.tsmnuCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsmnuCopy.Name = "tsmnuCopy";
            this.tsmnuCopy.ShortcutKeys = System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C;
            this.tsmnuCopy.Size = new System.Drawing.Size(144, 22);
            this.tsmnuCopy.Text = "Copy";
            this.tsmnuCopy.Click += new System.EventHandler(this.tsmnuCopy_Click);
            // 
            // tsmnuPaste
            // 
            this.tsmnuPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsmnuPaste.Name = "tsmnuPaste";
            this.tsmnuPaste.ShortcutKeys = System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V;
            this.tsmnuPaste.Size = new System.Drawing.Size(144, 22);
            this.tsmnuPaste.Text = "Paste";
            this.tsmnuPaste.Click += new System.EventHandler(this.tsmnuPaste_Click);
            // 
            // chVendorPartLocationItemMasterCode
            // 
            this.chVendorPartLocationItemMasterCode.DataPropertyName = "ItemMasterID";
            this.chVendorPartLocationItemMasterCode.Frozen = true;
            this.chVendorPartLocationItemMasterCode.HeaderText = "Code";
            this.chVendorPartLocationItemMasterCode.Name = "chVendorPartLocationItemMasterCode";
            this.chVendorPartLocationItemMasterCode.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chVendorPartLocationItemMasterCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chVendorPartLocationItemMasterCode.Width = 120;
            // 
            // chLocation
            // 
            this.chLocation.DataPropertyName = "BranchID";
            this.chLocation.Frozen = true;
            this.chLocation.HeaderText = "Location";
            this.chLocation.MaxDropDownItems = 100;
            this.chLocation.Name = "chLocation";
            this.chLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chLocation.Width = 120;
            // 
            // chVendor
            // 
            this.chVendor.DataPropertyName = "VendorID";
            this.chVendor.Frozen = true;
            this.chVendor.HeaderText = "Vendor";
            this.chVendor.MaxDropDownItems = 100;
            this.chVendor.Name = "chVendor";
            this.chVendor.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chVendor.Width = 120;
            // 
            // chVendorPartNumber
            // 
            this.chVendorPartNumber.DataPropertyName = "VendorPartNumber";
            this.chVendorPartNumber.HeaderText = "Vendor Part #";
            this.chVendorPartNumber.MaxInputLength = 100;
            this.chVendorPartNumber.Name = "chVendorPartNumber";
            // 
            // chPartDescription
            // 
            this.chPartDescription.DataPropertyName = "PartDescription";
            this.chPartDescription.HeaderText = "Description";
            this.chPartDescription.Name = "chPartDescription";
            this.chPartDescription.Width = 250;
            // 
            // chLeadTime
            // 
            this.chLeadTime.DataPropertyName = "LeadTime";
            this.chLeadTime.HeaderText = "Lead Time";
            this.chLeadTime.Name = "chLeadTime";
            this.chLeadTime.Width = 70;
            // 
            // chBaseCost
            // 
            this.chBaseCost.DataPropertyName = "BaseCost";
            this.chBaseCost.HeaderText = "Base Cost";
            this.chBaseCost.Name = "chBaseCost";
            // 
            // chBaseCostUnitID
            // 
            this.chBaseCostUnitID.DataPropertyName = "BaseCostUnitID";
            this.chBaseCostUnitID.HeaderText = "UoM";
            this.chBaseCostUnitID.Name = "chBaseCostUnitID";
            // 
            // chBaseCostPartInstruction
            // 
            this.chBaseCostPartInstruction.DataPropertyName = "BaseCostPartInstruction";
            this.chBaseCostPartInstruction.HeaderText = "Part Instruction";
            this.chBaseCostPartInstruction.MaxInputLength = 100;
            this.chBaseCostPartInstruction.Name = "chBaseCostPartInstruction";
            // 
            // chMaxOrderQuantity
            // 
            this.chMaxOrderQuantity.DataPropertyName = "MaxOrderQuantity";
            this.chMaxOrderQuantity.HeaderText = "Max Order Qty";
            this.chMaxOrderQuantity.Name = "chMaxOrderQuantity";
            this.chMaxOrderQuantity.Width = 90;
            // 
            // chMaxOrderQuantityUnitID
            // 
            this.chMaxOrderQuantityUnitID.DataPropertyName = "MaxOrderQuantityUnitID";
            this.chMaxOrderQuantityUnitID.HeaderText = "UoM";
            this.chMaxOrderQuantityUnitID.Name = "chMaxOrderQuantityUnitID";
            this.chMaxOrderQuantityUnitID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chMaxOrderQuantityUnitID.Width = 60;
            // 
            // chMinReorderQuantity
            // 
            this.chMinReorderQuantity.DataPropertyName = "MinReorderQuantity";
            this.chMinReorderQuantity.HeaderText = "Min Reorder Qty";
            this.chMinReorderQuantity.Name = "chMinReorderQuantity";
            // 
            // chMinReorderQuantityUnitID
            // 
            this.chMinReorderQuantityUnitID.DataPropertyName = "MinReorderQuantityUnitID";
            this.chMinReorderQuantityUnitID.HeaderText = "UoM";
            this.chMinReorderQuantityUnitID.Name = "chMinReorderQuantityUnitID";
            this.chMinReorderQuantityUnitID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chMinReorderQuantityUnitID.Width = 60;
            // 
            // chFixedReorderQuantity
            // 
            this.chFixedReorderQuantity.DataPropertyName = "FixedReorderQuantity";
            this.chFixedReorderQuantity.HeaderText = "Fixed Reorder Qty";
            this.chFixedReorderQuantity.Name = "chFixedReorderQuantity";
            // 
            // chFixedReorderQuantityUnitID
            // 
            this.chFixedReorderQuantityUnitID.DataPropertyName = "FixedReorderQuantityUnitID";
            this.chFixedReorderQuantityUnitID.HeaderText = "UoM";
            this.chFixedReorderQuantityUnitID.Name = "chFixedReorderQuantityUnitID";
            this.chFixedReorderQuantityUnitID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chFixedReorderQuantityUnitID.Width = 60;
            // 
            // chApplyToAllLocationsForItemMaster
            // 
            this.chApplyToAllLocationsForItemMaster.DataPropertyName = "ApplyToAllLocationsForItemMaster";
            this.chApplyToAllLocationsForItemMaster.HeaderText = "Apply To All Locations";
            this.chApplyToAllLocationsForItemMaster.Name = "chApplyToAllLocationsForItemMaster";
            this.chApplyToAllLocationsForItemMaster.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chApplyToAllLocationsForItemMaster.Width = 120;
            // 
            // chMaxPurchaseOrderCost
            // 
            this.chMaxPurchaseOrderCost.DataPropertyName = "MaxPurchaseOrderCost";
            this.chMaxPurchaseOrderCost.HeaderText = "Max Purchase Order Cost";
            this.chMaxPurchaseOrderCost.Name = "chMaxPurchaseOrderCost";
            this.chMaxPurchaseOrderCost.Width = 140;
            // 
            // chWarehouseID
            // 
            this.chWarehouseID.DataPropertyName = "WarehouseID";
            this.chWarehouseID.HeaderText = "WarehouseID";
            this.chWarehouseID.Name = "chWarehouseID";
            this.chWarehouseID.Visible = false;
            // 
            // chItemMasterID
            // 
            this.chItemMasterID.DataPropertyName = "IteMmasterID";
            this.chItemMasterID.HeaderText = "ItemMasterID";
            this.chItemMasterID.Name = "chItemMasterID";
            this.chItemMasterID.ReadOnly = true;
            this.chItemMasterID.Visible = false;
            // 
            // chPurchaseOrderGroupingMethod
            // 
            this.chPurchaseOrderGroupingMethod.DataPropertyName = "PurchaseOrderGroupingMethod";
            this.chPurchaseOrderGroupingMethod.HeaderText = "Purchase Order Grouping Method";
            this.chPurchaseOrderGroupingMethod.MaxDropDownItems = 100;
            this.chPurchaseOrderGroupingMethod.Name = "chPurchaseOrderGroupingMethod";
            this.chPurchaseOrderGroupingMethod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chPurchaseOrderGroupingMethod.Width = 200;
            // 
            // VendorPartLocationsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerVendorPart);
            this.Name = "VendorPartLocationsControl";
            this.Size = new System.Drawing.Size(783, 332);
            ((System.ComponentModel.ISupportInitialize)(this.dgvVendorPartLocations)).EndInit();
            this.tsContainerVendorPart.ContentPanel.ResumeLayout(false);
            this.tsContainerVendorPart.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerVendorPart.TopToolStripPanel.PerformLayout();
            this.tsContainerVendorPart.ResumeLayout(false);
            this.tsContainerVendorPart.PerformLayout();
            this.tsVendorPartLocations.ResumeLayout(false);
            this.tsVendorPartLocations.PerformLayout();
            this.tsFilters.ResumeLayout(false);
            this.tsFilters.PerformLayout();
            this.cmsVendorPartLocations.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.DataGridView dgvVendorPartLocations;
        private System.Windows.Forms.ToolStripContainer tsContainerVendorPart;
        private System.Windows.Forms.ToolStrip tsFilters;
        private System.Windows.Forms.ToolStripLabel tslblFilters;
        private System.Windows.Forms.ToolStripLabel tslblLocation;
        private System.Windows.Forms.ToolStripComboBox tscboLocation;
        private System.Windows.Forms.ToolStripLabel tslblVendor;
        private System.Windows.Forms.ToolStripComboBox tscboVendor;
        private System.Windows.Forms.ToolStripLabel tslblCode;
        private System.Windows.Forms.ToolStripTextBox tstxtCode;
        private System.Windows.Forms.ToolStrip tsVendorPartLocations;
        private System.Windows.Forms.ToolStripButton tsbtnCopyItemLocation;
        private System.Windows.Forms.ToolStripButton tsbtnPasteItemLocation;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAllItemLocation;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
        private System.Windows.Forms.ContextMenuStrip cmsVendorPartLocations;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.DataGridViewComboBoxColumn chVendorPartLocationItemMasterCode;
        private System.Windows.Forms.DataGridViewComboBoxColumn chLocation;
        private System.Windows.Forms.DataGridViewComboBoxColumn chVendor;
        private System.Windows.Forms.DataGridViewTextBoxColumn chVendorPartNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPartDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn chLeadTime;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBaseCost;
        private System.Windows.Forms.DataGridViewComboBoxColumn chBaseCostUnitID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBaseCostPartInstruction;
        private System.Windows.Forms.DataGridViewTextBoxColumn chMaxOrderQuantity;
        private System.Windows.Forms.DataGridViewComboBoxColumn chMaxOrderQuantityUnitID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chMinReorderQuantity;
        private System.Windows.Forms.DataGridViewComboBoxColumn chMinReorderQuantityUnitID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chFixedReorderQuantity;
        private System.Windows.Forms.DataGridViewComboBoxColumn chFixedReorderQuantityUnitID;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chApplyToAllLocationsForItemMaster;
        private System.Windows.Forms.DataGridViewTextBoxColumn chMaxPurchaseOrderCost;
        private System.Windows.Forms.DataGridViewTextBoxColumn chWarehouseID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterID;
        private System.Windows.Forms.DataGridViewComboBoxColumn chPurchaseOrderGroupingMethod;
    }
}
