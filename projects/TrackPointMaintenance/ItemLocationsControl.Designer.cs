namespace TrackPointMaintenance
{
    partial class ItemLocationsControl
    {
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ItemLocationsControl));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dgvItemLocations = new System.Windows.Forms.DataGridView();
            this.tsContainerMain = new System.Windows.Forms.ToolStripContainer();
            this.tsItemLocations = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopyItemLocation = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPasteItemLocation = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAllItemLocation = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsItemLocationFilters = new System.Windows.Forms.ToolStrip();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tssepFilters = new System.Windows.Forms.ToolStripSeparator();
            this.tslblLocation = new System.Windows.Forms.ToolStripLabel();
            this.tscboLocation = new System.Windows.Forms.ToolStripComboBox();
            this.tslblCode = new System.Windows.Forms.ToolStripLabel();
            this.tstxtCode = new System.Windows.Forms.ToolStripTextBox();
            this.tsbtnShowDeleted = new System.Windows.Forms.ToolStripButton();
            this.cmsItemLocations = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.chItemLocationItemMasterCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chILAvailableQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chOnHandQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILWIPQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILCommitedQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILOrderedQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILScrapQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILGLAccountNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILUsagePerWeek = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILReorderPoint = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILReorderPointUnitID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chILDefaultLocation = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chILDefaultVendorID = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chInventoryRequestMethod = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chSourceLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chSourceSubLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chTargetSubLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chRequestTrigger = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chSkipInventoryAllocationOnTransfer = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chReplenishAmount = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chKanBanMinQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chKanBanMaxQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILRecentCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILMaximumOnHandQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILReceivedQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILFixedReorderQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILMinimumReorderQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chBinLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chILAllocatedQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemLocationItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAutoReleaseIR = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chServiceLevel = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chCalculatedSafetyStock = new System.Windows.Forms.DataGridViewTextBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemLocations)).BeginInit();
            this.tsContainerMain.ContentPanel.SuspendLayout();
            this.tsContainerMain.TopToolStripPanel.SuspendLayout();
            this.tsContainerMain.SuspendLayout();
            this.tsItemLocations.SuspendLayout();
            this.tsItemLocationFilters.SuspendLayout();
            this.cmsItemLocations.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvItemLocations
            // 
            this.dgvItemLocations.AllowUserToResizeRows = false;
            this.dgvItemLocations.BackgroundColor = System.Drawing.Color.White;
            this.dgvItemLocations.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvItemLocations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvItemLocations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chItemLocationItemMasterCode,
            this.chLocation,
            this.chILAvailableQuantity,
            this.chOnHandQuantity,
            this.chILWIPQuantity,
            this.chILCommitedQuantity,
            this.chILOrderedQuantity,
            this.chILScrapQty,
            this.chILGLAccountNumber,
            this.chILUsagePerWeek,
            this.chILReorderPoint,
            this.chILReorderPointUnitID,
            this.chILDefaultLocation,
            this.chILDefaultVendorID,
            this.chInventoryRequestMethod,
            this.chSourceLocation,
            this.chSourceSubLocation,
            this.chTargetSubLocation,
            this.chRequestTrigger,
            this.chSkipInventoryAllocationOnTransfer,
            this.chReplenishAmount,
            this.chKanBanMinQty,
            this.chKanBanMaxQty,
            this.chILRecentCost,
            this.chILMaximumOnHandQuantity,
            this.chILReceivedQuantity,
            this.chILFixedReorderQuantity,
            this.chILMinimumReorderQuantity,
            this.chBinLocation,
            this.chILAllocatedQuantity,
            this.chItemLocationItemMasterID,
            this.chAutoReleaseIR,
            this.chServiceLevel,
            this.chCalculatedSafetyStock});
            this.dgvItemLocations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvItemLocations.Location = new System.Drawing.Point(0, 0);
            this.dgvItemLocations.Name = "dgvItemLocations";
            this.dgvItemLocations.Size = new System.Drawing.Size(870, 110);
            this.dgvItemLocations.TabIndex = 2;
            this.dgvItemLocations.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvItemLocations_CellValueChanged);
            this.dgvItemLocations.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvItemLocations_CellBeginEdit);
            this.dgvItemLocations.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvItemLocations_CellFormatting);
            this.dgvItemLocations.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvItemLocations_CellValidating);
            this.dgvItemLocations.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvItemLocations_CellEndEdit);
            this.dgvItemLocations.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgvItemLocations_DefaultValuesNeeded);
            this.dgvItemLocations.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvItemLocations_CurrentCellDirtyStateChanged);
            this.dgvItemLocations.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvItemLocations_DataError);
            // 
            // tsContainerMain
            // 
            // 
            // tsContainerMain.ContentPanel
            // 
            this.tsContainerMain.ContentPanel.Controls.Add(this.dgvItemLocations);
            this.tsContainerMain.ContentPanel.Size = new System.Drawing.Size(870, 110);
            this.tsContainerMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerMain.Location = new System.Drawing.Point(0, 0);
            this.tsContainerMain.Name = "tsContainerMain";
            this.tsContainerMain.Size = new System.Drawing.Size(870, 160);
            this.tsContainerMain.TabIndex = 3;
            this.tsContainerMain.Text = "toolStripContainer1";
            // 
            // tsContainerMain.TopToolStripPanel
            // 
            this.tsContainerMain.TopToolStripPanel.Controls.Add(this.tsItemLocations);
            this.tsContainerMain.TopToolStripPanel.Controls.Add(this.tsItemLocationFilters);
            // 
            // tsItemLocations
            // 
            this.tsItemLocations.Dock = System.Windows.Forms.DockStyle.None;
            this.tsItemLocations.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsItemLocations.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopyItemLocation,
            this.tsbtnPasteItemLocation,
            this.toolStripSeparator2,
            this.tsbtnSelectAllItemLocation,
            this.tsbtnViewDataErrors});
            this.tsItemLocations.Location = new System.Drawing.Point(3, 0);
            this.tsItemLocations.Name = "tsItemLocations";
            this.tsItemLocations.Size = new System.Drawing.Size(194, 25);
            this.tsItemLocations.TabIndex = 2;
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
            this.tsbtnViewDataErrors.Click += new System.EventHandler(this.tsbtnViewDataErrors_Click);
            // 
            // tsItemLocationFilters
            // 
            this.tsItemLocationFilters.Dock = System.Windows.Forms.DockStyle.None;
            this.tsItemLocationFilters.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsItemLocationFilters.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tslblFilters,
            this.tssepFilters,
            this.tslblLocation,
            this.tscboLocation,
            this.tslblCode,
            this.tstxtCode,
            this.tsbtnShowDeleted});
            this.tsItemLocationFilters.Location = new System.Drawing.Point(3, 25);
            this.tsItemLocationFilters.Name = "tsItemLocationFilters";
            this.tsItemLocationFilters.Size = new System.Drawing.Size(457, 25);
            this.tsItemLocationFilters.TabIndex = 3;
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
            // 
            // tssepFilters
            // 
            this.tssepFilters.Name = "tssepFilters";
            this.tssepFilters.Size = new System.Drawing.Size(6, 25);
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
            this.tscboLocation.Name = "tscboLocation";
            this.tscboLocation.Size = new System.Drawing.Size(121, 25);
            this.tscboLocation.SelectedIndexChanged += new System.EventHandler(this.tscboLocation_SelectedIndexChanged);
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
            // tsbtnShowDeleted
            // 
            this.tsbtnShowDeleted.CheckOnClick = true;
            this.tsbtnShowDeleted.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbtnShowDeleted.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnShowDeleted.Image")));
            this.tsbtnShowDeleted.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnShowDeleted.Name = "tsbtnShowDeleted";
            this.tsbtnShowDeleted.Size = new System.Drawing.Size(88, 22);
            this.tsbtnShowDeleted.Text = "Show Deleted?";
            this.tsbtnShowDeleted.Click += new System.EventHandler(this.tsbtnShowDeleted_Click);
            // 
            // cmsItemLocations
            // 
            this.cmsItemLocations.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsItemLocations.Name = "cmsItemMasters";
            this.cmsItemLocations.Size = new System.Drawing.Size(145, 48);
            // 
            // tsmnuCopy
            // 
            this.tsmnuCopy.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsmnuCopy.Name = "tsmnuCopy";
            this.tsmnuCopy.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.C)));
            this.tsmnuCopy.Size = new System.Drawing.Size(144, 22);
            this.tsmnuCopy.Text = "Copy";
            this.tsmnuCopy.Click += new System.EventHandler(this.tsmnuCopy_Click);
            // 
            // tsmnuPaste
            // 
            this.tsmnuPaste.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsmnuPaste.Name = "tsmnuPaste";
            this.tsmnuPaste.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.tsmnuPaste.Size = new System.Drawing.Size(144, 22);
            this.tsmnuPaste.Text = "Paste";
            this.tsmnuPaste.Click += new System.EventHandler(this.tsmnuPaste_Click);
            // 
            // chItemLocationItemMasterCode
            // 
            this.chItemLocationItemMasterCode.DataPropertyName = "ItemMasterID";
            this.chItemLocationItemMasterCode.Frozen = true;
            this.chItemLocationItemMasterCode.HeaderText = "Code";
            this.chItemLocationItemMasterCode.Name = "chItemLocationItemMasterCode";
            this.chItemLocationItemMasterCode.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chItemLocationItemMasterCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chItemLocationItemMasterCode.Width = 120;
            // 
            // chLocation
            // 
            this.chLocation.DataPropertyName = "BranchID";
            this.chLocation.Frozen = true;
            this.chLocation.HeaderText = "Location";
            this.chLocation.MaxDropDownItems = 15;
            this.chLocation.Name = "chLocation";
            this.chLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chLocation.Width = 150;
            // 
            // chILAvailableQuantity
            // 
            this.chILAvailableQuantity.DataPropertyName = "AvailableQuantity";
            dataGridViewCellStyle1.Format = "0.####";
            dataGridViewCellStyle1.NullValue = null;
            this.chILAvailableQuantity.DefaultCellStyle = dataGridViewCellStyle1;
            this.chILAvailableQuantity.HeaderText = "Available Qty";
            this.chILAvailableQuantity.Name = "chILAvailableQuantity";
            this.chILAvailableQuantity.Width = 80;
            // 
            // chOnHandQuantity
            // 
            this.chOnHandQuantity.DataPropertyName = "OnHandQuantity";
            dataGridViewCellStyle2.Format = "0.####";
            dataGridViewCellStyle2.NullValue = null;
            this.chOnHandQuantity.DefaultCellStyle = dataGridViewCellStyle2;
            this.chOnHandQuantity.HeaderText = "On Hand Qty";
            this.chOnHandQuantity.Name = "chOnHandQuantity";
            this.chOnHandQuantity.Width = 80;
            // 
            // chILWIPQuantity
            // 
            this.chILWIPQuantity.DataPropertyName = "WIPQuantity";
            dataGridViewCellStyle3.Format = "0.####";
            this.chILWIPQuantity.DefaultCellStyle = dataGridViewCellStyle3;
            this.chILWIPQuantity.HeaderText = "WIP Qty";
            this.chILWIPQuantity.Name = "chILWIPQuantity";
            this.chILWIPQuantity.Width = 70;
            // 
            // chILCommitedQuantity
            // 
            this.chILCommitedQuantity.DataPropertyName = "CommitedQuantity";
            dataGridViewCellStyle4.Format = "0.####";
            this.chILCommitedQuantity.DefaultCellStyle = dataGridViewCellStyle4;
            this.chILCommitedQuantity.HeaderText = "Committed Qty";
            this.chILCommitedQuantity.Name = "chILCommitedQuantity";
            this.chILCommitedQuantity.Width = 85;
            // 
            // chILOrderedQuantity
            // 
            this.chILOrderedQuantity.DataPropertyName = "OrderedQuantity";
            dataGridViewCellStyle5.Format = "0.####";
            this.chILOrderedQuantity.DefaultCellStyle = dataGridViewCellStyle5;
            this.chILOrderedQuantity.HeaderText = "Ordered Qty";
            this.chILOrderedQuantity.Name = "chILOrderedQuantity";
            this.chILOrderedQuantity.Width = 70;
            // 
            // chILScrapQty
            // 
            this.chILScrapQty.DataPropertyName = "ScrapQty";
            dataGridViewCellStyle6.Format = "0.####";
            this.chILScrapQty.DefaultCellStyle = dataGridViewCellStyle6;
            this.chILScrapQty.HeaderText = "Scrap Qty";
            this.chILScrapQty.Name = "chILScrapQty";
            this.chILScrapQty.Width = 70;
            // 
            // chILGLAccountNumber
            // 
            this.chILGLAccountNumber.DataPropertyName = "GLAccountNumber";
            this.chILGLAccountNumber.HeaderText = "GL Account #";
            this.chILGLAccountNumber.Name = "chILGLAccountNumber";
            // 
            // chILUsagePerWeek
            // 
            this.chILUsagePerWeek.DataPropertyName = "UsagePerWeek";
            this.chILUsagePerWeek.HeaderText = "Usage Per Week";
            this.chILUsagePerWeek.Name = "chILUsagePerWeek";
            // 
            // chILReorderPoint
            // 
            this.chILReorderPoint.DataPropertyName = "ReorderPoint";
            this.chILReorderPoint.HeaderText = "Reorder Point";
            this.chILReorderPoint.Name = "chILReorderPoint";
            this.chILReorderPoint.Width = 90;
            // 
            // chILReorderPointUnitID
            // 
            this.chILReorderPointUnitID.DataPropertyName = "ReorderPointUnitID";
            this.chILReorderPointUnitID.HeaderText = "UoM";
            this.chILReorderPointUnitID.Name = "chILReorderPointUnitID";
            this.chILReorderPointUnitID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chILReorderPointUnitID.Width = 60;
            // 
            // chILDefaultLocation
            // 
            this.chILDefaultLocation.DataPropertyName = "DefaultLocation";
            this.chILDefaultLocation.HeaderText = "Default Location";
            this.chILDefaultLocation.Name = "chILDefaultLocation";
            this.chILDefaultLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // chILDefaultVendorID
            // 
            this.chILDefaultVendorID.DataPropertyName = "DefaultVendorID";
            this.chILDefaultVendorID.HeaderText = "Default Vendor";
            this.chILDefaultVendorID.Name = "chILDefaultVendorID";
            this.chILDefaultVendorID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chILDefaultVendorID.Width = 175;
            // 
            // chInventoryRequestMethod
            // 
            this.chInventoryRequestMethod.DataPropertyName = "InventoryRequestMethod";
            this.chInventoryRequestMethod.HeaderText = "Request Method";
            this.chInventoryRequestMethod.Name = "chInventoryRequestMethod";
            // 
            // chSourceLocation
            // 
            this.chSourceLocation.DataPropertyName = "RequestSourceBranchID";
            this.chSourceLocation.HeaderText = "Source Location";
            this.chSourceLocation.Name = "chSourceLocation";
            // 
            // chSourceSubLocation
            // 
            this.chSourceSubLocation.DataPropertyName = "RequestSourceSubLocationID";
            this.chSourceSubLocation.HeaderText = "Source Sub Location";
            this.chSourceSubLocation.Name = "chSourceSubLocation";
            this.chSourceSubLocation.Width = 120;
            // 
            // chTargetSubLocation
            // 
            this.chTargetSubLocation.DataPropertyName = "RequestTargetSubLocationID";
            this.chTargetSubLocation.HeaderText = "Target Sub Location";
            this.chTargetSubLocation.Name = "chTargetSubLocation";
            this.chTargetSubLocation.Width = 120;
            // 
            // chRequestTrigger
            // 
            this.chRequestTrigger.DataPropertyName = "RequestTrigger";
            this.chRequestTrigger.HeaderText = "Request Trigger";
            this.chRequestTrigger.Name = "chRequestTrigger";
            // 
            // chSkipInventoryAllocationOnTransfer
            // 
            this.chSkipInventoryAllocationOnTransfer.DataPropertyName = "SkipInventoryAllocationOnTransfer";
            this.chSkipInventoryAllocationOnTransfer.HeaderText = "Skip Inv. Alloc. On Transfer";
            this.chSkipInventoryAllocationOnTransfer.Name = "chSkipInventoryAllocationOnTransfer";
            // 
            // chReplenishAmount
            // 
            this.chReplenishAmount.DataPropertyName = "ReplenishAmount";
            this.chReplenishAmount.HeaderText = "Replenish Amount";
            this.chReplenishAmount.Name = "chReplenishAmount";
            // 
            // chKanBanMinQty
            // 
            this.chKanBanMinQty.DataPropertyName = "KanBanMinQuantity";
            dataGridViewCellStyle7.Format = "0.####";
            this.chKanBanMinQty.DefaultCellStyle = dataGridViewCellStyle7;
            this.chKanBanMinQty.HeaderText = "KanBan Min Qty";
            this.chKanBanMinQty.Name = "chKanBanMinQty";
            // 
            // chKanBanMaxQty
            // 
            this.chKanBanMaxQty.DataPropertyName = "KanBanMaxQuantity";
            dataGridViewCellStyle8.Format = "0.####";
            this.chKanBanMaxQty.DefaultCellStyle = dataGridViewCellStyle8;
            this.chKanBanMaxQty.HeaderText = "KanBan Max Qty";
            this.chKanBanMaxQty.Name = "chKanBanMaxQty";
            // 
            // chILRecentCost
            // 
            this.chILRecentCost.DataPropertyName = "RecentCost";
            this.chILRecentCost.HeaderText = "Recent Cost";
            this.chILRecentCost.Name = "chILRecentCost";
            this.chILRecentCost.Visible = false;
            // 
            // chILMaximumOnHandQuantity
            // 
            this.chILMaximumOnHandQuantity.DataPropertyName = "MaximumOnhandQuantity";
            dataGridViewCellStyle9.Format = "0.####";
            this.chILMaximumOnHandQuantity.DefaultCellStyle = dataGridViewCellStyle9;
            this.chILMaximumOnHandQuantity.HeaderText = "Max On Hand Quantity";
            this.chILMaximumOnHandQuantity.Name = "chILMaximumOnHandQuantity";
            this.chILMaximumOnHandQuantity.Visible = false;
            // 
            // chILReceivedQuantity
            // 
            this.chILReceivedQuantity.DataPropertyName = "ReceivedQuantity";
            dataGridViewCellStyle10.Format = "0.####";
            this.chILReceivedQuantity.DefaultCellStyle = dataGridViewCellStyle10;
            this.chILReceivedQuantity.HeaderText = "Received Quantity";
            this.chILReceivedQuantity.Name = "chILReceivedQuantity";
            this.chILReceivedQuantity.Visible = false;
            // 
            // chILFixedReorderQuantity
            // 
            this.chILFixedReorderQuantity.DataPropertyName = "FixedReorderQuantity";
            dataGridViewCellStyle11.Format = "0.####";
            this.chILFixedReorderQuantity.DefaultCellStyle = dataGridViewCellStyle11;
            this.chILFixedReorderQuantity.HeaderText = "Fixed Reorder Quantity";
            this.chILFixedReorderQuantity.Name = "chILFixedReorderQuantity";
            this.chILFixedReorderQuantity.Visible = false;
            // 
            // chILMinimumReorderQuantity
            // 
            this.chILMinimumReorderQuantity.DataPropertyName = "MinimumReorderQuantity";
            dataGridViewCellStyle12.Format = "0.####";
            this.chILMinimumReorderQuantity.DefaultCellStyle = dataGridViewCellStyle12;
            this.chILMinimumReorderQuantity.HeaderText = "Min Reorder Quantity";
            this.chILMinimumReorderQuantity.Name = "chILMinimumReorderQuantity";
            this.chILMinimumReorderQuantity.Visible = false;
            // 
            // chBinLocation
            // 
            this.chBinLocation.DataPropertyName = "BinLocation";
            this.chBinLocation.HeaderText = "Bin Location";
            this.chBinLocation.Name = "chBinLocation";
            this.chBinLocation.Visible = false;
            // 
            // chILAllocatedQuantity
            // 
            this.chILAllocatedQuantity.DataPropertyName = "AllocatedQuantity";
            dataGridViewCellStyle13.Format = "0.####";
            this.chILAllocatedQuantity.DefaultCellStyle = dataGridViewCellStyle13;
            this.chILAllocatedQuantity.HeaderText = "Allocated Quantity";
            this.chILAllocatedQuantity.Name = "chILAllocatedQuantity";
            this.chILAllocatedQuantity.Visible = false;
            // 
            // chItemLocationItemMasterID
            // 
            this.chItemLocationItemMasterID.DataPropertyName = "ItemMasterID";
            this.chItemLocationItemMasterID.HeaderText = "ItemMasterID";
            this.chItemLocationItemMasterID.Name = "chItemLocationItemMasterID";
            this.chItemLocationItemMasterID.ReadOnly = true;
            this.chItemLocationItemMasterID.Visible = false;
            // 
            // chAutoReleaseIR
            // 
            this.chAutoReleaseIR.DataPropertyName = "AutoReleaseIR";
            this.chAutoReleaseIR.HeaderText = "Auto Release IR";
            this.chAutoReleaseIR.Name = "chAutoReleaseIR";
            this.chAutoReleaseIR.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // chServiceLevel
            // 
            this.chServiceLevel.DataPropertyName = "ServiceLevel";
            this.chServiceLevel.HeaderText = "Service Level";
            this.chServiceLevel.Name = "chServiceLevel";
            this.chServiceLevel.ReadOnly = false;
            // 
            // chCalculatedSafetyStock
            // 
            this.chCalculatedSafetyStock.DataPropertyName = "CalculatedSafetyStock";
            this.chCalculatedSafetyStock.HeaderText = "Calculated Safety Stock";
            this.chCalculatedSafetyStock.Name = "chCalculatedSafetyStock";
            this.chCalculatedSafetyStock.ReadOnly = true;
            // 
            // ItemLocationsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerMain);
            this.Name = "ItemLocationsControl";
            this.Size = new System.Drawing.Size(870, 160);
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemLocations)).EndInit();
            this.tsContainerMain.ContentPanel.ResumeLayout(false);
            this.tsContainerMain.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerMain.TopToolStripPanel.PerformLayout();
            this.tsContainerMain.ResumeLayout(false);
            this.tsContainerMain.PerformLayout();
            this.tsItemLocations.ResumeLayout(false);
            this.tsItemLocations.PerformLayout();
            this.tsItemLocationFilters.ResumeLayout(false);
            this.tsItemLocationFilters.PerformLayout();
            this.cmsItemLocations.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dgvItemLocations;
        private System.Windows.Forms.ToolStripContainer tsContainerMain;
        private System.Windows.Forms.ToolStrip tsItemLocations;
        private System.Windows.Forms.ToolStripButton tsbtnCopyItemLocation;
        private System.Windows.Forms.ToolStripButton tsbtnPasteItemLocation;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAllItemLocation;
        private System.Windows.Forms.ToolStrip tsItemLocationFilters;
        private System.Windows.Forms.ToolStripLabel tslblFilters;
        private System.Windows.Forms.ToolStripSeparator tssepFilters;
        private System.Windows.Forms.ToolStripLabel tslblLocation;
        private System.Windows.Forms.ToolStripComboBox tscboLocation;
        private System.Windows.Forms.ToolStripLabel tslblCode;
        private System.Windows.Forms.ToolStripTextBox tstxtCode;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
        private System.Windows.Forms.ToolStripButton tsbtnShowDeleted;
        private System.Windows.Forms.ContextMenuStrip cmsItemLocations;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.DataGridViewComboBoxColumn chItemLocationItemMasterCode;
        private System.Windows.Forms.DataGridViewComboBoxColumn chLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILAvailableQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chOnHandQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILWIPQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILCommitedQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILOrderedQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILScrapQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILGLAccountNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILUsagePerWeek;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILReorderPoint;
        private System.Windows.Forms.DataGridViewComboBoxColumn chILReorderPointUnitID;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chILDefaultLocation;
        private System.Windows.Forms.DataGridViewComboBoxColumn chILDefaultVendorID;
        private System.Windows.Forms.DataGridViewComboBoxColumn chInventoryRequestMethod;
        private System.Windows.Forms.DataGridViewComboBoxColumn chSourceLocation;
        private System.Windows.Forms.DataGridViewComboBoxColumn chSourceSubLocation;
        private System.Windows.Forms.DataGridViewComboBoxColumn chTargetSubLocation;
        private System.Windows.Forms.DataGridViewComboBoxColumn chRequestTrigger;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chSkipInventoryAllocationOnTransfer;
        private System.Windows.Forms.DataGridViewTextBoxColumn chReplenishAmount;
        private System.Windows.Forms.DataGridViewTextBoxColumn chKanBanMinQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn chKanBanMaxQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILRecentCost;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILMaximumOnHandQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILReceivedQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILFixedReorderQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILMinimumReorderQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chBinLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn chILAllocatedQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemLocationItemMasterID;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chAutoReleaseIR;
        private System.Windows.Forms.DataGridViewTextBoxColumn chServiceLevel;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCalculatedSafetyStock;
    }
}
