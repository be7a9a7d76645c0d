namespace TrackPointMaintenance
{
	partial class VendorControl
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

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VendorControl));
			this.tsContainerVendor = new System.Windows.Forms.ToolStripContainer();
			this.dgvVendor = new System.Windows.Forms.DataGridView();
			this.cmsVendors = new System.Windows.Forms.ContextMenuStrip(this.components);
			this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
			this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
			this.tsVendors = new System.Windows.Forms.ToolStrip();
			this.tsbtnCopy = new System.Windows.Forms.ToolStripButton();
			this.tsbtnPaste = new System.Windows.Forms.ToolStripButton();
			this.tssepPaste = new System.Windows.Forms.ToolStripSeparator();
			this.tsbtnSelectAll = new System.Windows.Forms.ToolStripButton();
			this.tsSepFilters = new System.Windows.Forms.ToolStripSeparator();
			this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
			this.tsbtnShowDeleted = new System.Windows.Forms.ToolStripButton();
			this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
			this.chName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chVendorNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chIsDeleted = new System.Windows.Forms.DataGridViewCheckBoxColumn();
			this.chVendorTermsID = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.chPOFaxEmailMethod = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.chCurrencyID = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.chIntegrationAssembly = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chIntegrationClass = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chIntegrationFilePath = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chIntegrationGroup = new System.Windows.Forms.DataGridViewComboBoxColumn();
			this.chMaxTotalPurchaseOrderCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chContactName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAddress1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAddress2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chCity = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chState = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chZip = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chCountry = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chPhone = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chFax = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chEmail = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPContactName = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPAddress1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPAddress2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPCity = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPState = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPZip = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPCountry = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPPhone = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPFax = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chAPVendorNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chIntegrationID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.chLastUpdate = new TormeVex.CalendarColumn();
			this.chFENMEROLastUpdate = new TormeVex.CalendarColumn();
			this.chVendorID = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.tsContainerVendor.ContentPanel.SuspendLayout();
			this.tsContainerVendor.TopToolStripPanel.SuspendLayout();
			this.tsContainerVendor.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvVendor)).BeginInit();
			this.cmsVendors.SuspendLayout();
			this.tsVendors.SuspendLayout();
			this.SuspendLayout();
			// 
			// tsContainerVendor
			// 
			this.tsContainerVendor.ContentPanel.Controls.Add(this.dgvVendor);
			this.tsContainerVendor.ContentPanel.Size = new System.Drawing.Size(944, 364);
			this.tsContainerVendor.Dock = System.Windows.Forms.DockStyle.Fill;
			this.tsContainerVendor.Location = new System.Drawing.Point(0, 0);
			this.tsContainerVendor.Name = "tsContainerVendor";
			this.tsContainerVendor.Size = new System.Drawing.Size(944, 389);
			this.tsContainerVendor.TabIndex = 1;
			this.tsContainerVendor.Text = "toolStripContainer1";
			this.tsContainerVendor.TopToolStripPanel.Controls.Add(this.tsVendors);
			// 
			// dgvVendor
			// 
			this.dgvVendor.AllowUserToResizeRows = false;
			this.dgvVendor.BackgroundColor = System.Drawing.Color.White;
			this.dgvVendor.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
			this.dgvVendor.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
			this.dgvVendor.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
				this.chName,
				this.chVendorNumber,
				this.chIsDeleted,
				this.chVendorTermsID,
				this.chPOFaxEmailMethod,
				this.chCurrencyID,
				this.chIntegrationAssembly,
				this.chIntegrationClass,
				this.chIntegrationFilePath,
				this.chIntegrationGroup,
				this.chMaxTotalPurchaseOrderCost,
				this.chContactName,
				this.chAddress1,
				this.chAddress2,
				this.chCity,
				this.chState,
				this.chZip,
				this.chCountry,
				this.chPhone,
				this.chFax,
				this.chEmail,
				this.chAPName,
				this.chAPContactName,
				this.chAPAddress1,
				this.chAPAddress2,
				this.chAPCity,
				this.chAPState,
				this.chAPZip,
				this.chAPCountry,
				this.chAPPhone,
				this.chAPFax,
				this.chAPVendorNumber,
				this.chIntegrationID,
				this.chLastUpdate,
				this.chFENMEROLastUpdate,
				this.chVendorID});
			this.dgvVendor.ContextMenuStrip = this.cmsVendors;
			this.dgvVendor.Dock = System.Windows.Forms.DockStyle.Fill;
			this.dgvVendor.Location = new System.Drawing.Point(0, 0);
			this.dgvVendor.Name = "dgvVendor";
			this.dgvVendor.Size = new System.Drawing.Size(944, 364);
			this.dgvVendor.TabIndex = 2;
			this.dgvVendor.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.dgvVendor_UserDeletingRow);
			this.dgvVendor.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvVendor_CellBeginEdit);
			this.dgvVendor.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvVendor_CellFormatting);
			this.dgvVendor.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvVendor_CellValidating);
			this.dgvVendor.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvVendor_CellEndEdit);
			this.dgvVendor.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgvVendor_DefaultValuesNeeded);
			this.dgvVendor.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvVendor_DataError);
			// 
			// cmsVendors
			// 
			this.cmsVendors.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.tsmnuCopy,
				this.tsmnuPaste});
			this.cmsVendors.Name = "cmsItemMasters";
			this.cmsVendors.Size = new System.Drawing.Size(145, 48);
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
			// tsVendors
			// 
			this.tsVendors.Dock = System.Windows.Forms.DockStyle.None;
			this.tsVendors.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
			this.tsVendors.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
				this.tsbtnCopy,
				this.tsbtnPaste,
				this.tssepPaste,
				this.tsbtnSelectAll,
				this.tsSepFilters,
				this.tslblFilters,
				this.tsbtnShowDeleted,
				this.tsbtnViewDataErrors});
			this.tsVendors.Location = new System.Drawing.Point(3, 0);
			this.tsVendors.Name = "tsVendors";
			this.tsVendors.Size = new System.Drawing.Size(324, 25);
			this.tsVendors.TabIndex = 1;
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
			// tsbtnShowDeleted
			// 
			this.tsbtnShowDeleted.CheckOnClick = true;
			this.tsbtnShowDeleted.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.tsbtnShowDeleted.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnShowDeleted.Image")));
			this.tsbtnShowDeleted.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.tsbtnShowDeleted.Name = "tsbtnShowDeleted";
			this.tsbtnShowDeleted.Size = new System.Drawing.Size(83, 22);
			this.tsbtnShowDeleted.Text = "Show Deleted";
			this.tsbtnShowDeleted.Click += new System.EventHandler(this.tsbtnShowDeleted_Click);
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
			// chName
			// 
			this.chName.DataPropertyName = "Name";
			this.chName.Frozen = true;
			this.chName.HeaderText = "Name";
			this.chName.MaxInputLength = 200;
			this.chName.Name = "chName";
			this.chName.Width = 120;
			// 
			// chVendorNumber
			// 
			this.chVendorNumber.DataPropertyName = "VendorNumber";
			this.chVendorNumber.HeaderText = "Vendor Number";
			this.chVendorNumber.MaxInputLength = 50;
			this.chVendorNumber.Name = "chVendorNumber";
			// 
			// chIsDeleted
			// 
			this.chIsDeleted.DataPropertyName = "IsDeleted";
			this.chIsDeleted.HeaderText = "Deleted";
			this.chIsDeleted.Name = "chIsDeleted";
			this.chIsDeleted.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chIsDeleted.Width = 60;
			// 
			// chVendorTermsID
			// 
			this.chVendorTermsID.DataPropertyName = "VendorTermsID";
			this.chVendorTermsID.HeaderText = "Vendor Terms";
			this.chVendorTermsID.MaxDropDownItems = 100;
			this.chVendorTermsID.Name = "chVendorTermsID";
			this.chVendorTermsID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chVendorTermsID.Width = 120;
			// 
			// chPOFaxEmailMethod
			// 
			this.chPOFaxEmailMethod.DataPropertyName = "POFaxEmailMethod";
			this.chPOFaxEmailMethod.HeaderText = "PO Fax Email Method";
			this.chPOFaxEmailMethod.MaxDropDownItems = 100;
			this.chPOFaxEmailMethod.Name = "chPOFaxEmailMethod";
			this.chPOFaxEmailMethod.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chPOFaxEmailMethod.Width = 120;
			// 
			// chCurrencyID
			// 
			this.chCurrencyID.DataPropertyName = "CurrencyID";
			this.chCurrencyID.HeaderText = "Currency";
			this.chCurrencyID.MaxDropDownItems = 100;
			this.chCurrencyID.Name = "chCurrencyID";
			this.chCurrencyID.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			// 
			// chIntegrationAssembly
			// 
			this.chIntegrationAssembly.DataPropertyName = "IntegrationAssembly";
			this.chIntegrationAssembly.HeaderText = "Integration Assembly";
			this.chIntegrationAssembly.MaxInputLength = 200;
			this.chIntegrationAssembly.Name = "chIntegrationAssembly";
			this.chIntegrationAssembly.Width = 120;
			// 
			// chIntegrationClass
			// 
			this.chIntegrationClass.DataPropertyName = "IntegrationClass";
			this.chIntegrationClass.HeaderText = "Integration Class";
			this.chIntegrationClass.MaxInputLength = 200;
			this.chIntegrationClass.Name = "chIntegrationClass";
			// 
			// chIntegrationFilePath
			// 
			this.chIntegrationFilePath.DataPropertyName = "IntegrationFilePath";
			this.chIntegrationFilePath.HeaderText = "Integration File Path";
			this.chIntegrationFilePath.MaxInputLength = 200;
			this.chIntegrationFilePath.Name = "chIntegrationFilePath";
			// 
			// chIntegrationGroup
			// 
			this.chIntegrationGroup.DataPropertyName = "IntegrationGroup";
			this.chIntegrationGroup.HeaderText = "Integration Group";
			this.chIntegrationGroup.Name = "chIntegrationGroup";
			this.chIntegrationGroup.Resizable = System.Windows.Forms.DataGridViewTriState.True;
			this.chIntegrationGroup.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chIntegrationGroup.Width = 120;
			// 
			// chMaxTotalPurchaseOrderCost
			// 
			this.chMaxTotalPurchaseOrderCost.DataPropertyName = "MaxTotalPurchaseOrderCost";
			this.chMaxTotalPurchaseOrderCost.HeaderText = "Max Total Purchase Order Cost";
			this.chMaxTotalPurchaseOrderCost.Name = "chMaxTotalPurchaseOrderCost";
			this.chMaxTotalPurchaseOrderCost.Width = 165;
			// 
			// chContactName
			// 
			this.chContactName.DataPropertyName = "ContactName";
			this.chContactName.HeaderText = "Contact Name";
			this.chContactName.MaxInputLength = 200;
			this.chContactName.Name = "chContactName";
			this.chContactName.Width = 120;
			// 
			// chAddress1
			// 
			this.chAddress1.DataPropertyName = "Address1";
			this.chAddress1.HeaderText = "Address1";
			this.chAddress1.MaxInputLength = 200;
			this.chAddress1.Name = "chAddress1";
			this.chAddress1.Width = 250;
			// 
			// chAddress2
			// 
			this.chAddress2.DataPropertyName = "Address2";
			this.chAddress2.HeaderText = "Address2";
			this.chAddress2.MaxInputLength = 200;
			this.chAddress2.Name = "chAddress2";
			this.chAddress2.Width = 250;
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
			this.chState.MaxInputLength = 5;
			this.chState.Name = "chState";
			this.chState.Width = 70;
			// 
			// chZip
			// 
			this.chZip.DataPropertyName = "Zip";
			this.chZip.HeaderText = "Zip";
			this.chZip.MaxInputLength = 10;
			this.chZip.Name = "chZip";
			this.chZip.Width = 80;
			// 
			// chCountry
			// 
			this.chCountry.DataPropertyName = "Country";
			this.chCountry.HeaderText = "Country";
			this.chCountry.Name = "chCountry";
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
			// chAPName
			// 
			this.chAPName.DataPropertyName = "APName";
			this.chAPName.HeaderText = "AP Name";
			this.chAPName.MaxInputLength = 200;
			this.chAPName.Name = "chAPName";
			this.chAPName.Width = 120;
			// 
			// chAPContactName
			// 
			this.chAPContactName.DataPropertyName = "APContactName";
			this.chAPContactName.HeaderText = "AP Contact Name";
			this.chAPContactName.MaxInputLength = 200;
			this.chAPContactName.Name = "chAPContactName";
			this.chAPContactName.Width = 120;
			// 
			// chAPAddress1
			// 
			this.chAPAddress1.DataPropertyName = "APAddress1";
			this.chAPAddress1.HeaderText = "AP Address1";
			this.chAPAddress1.MaxInputLength = 200;
			this.chAPAddress1.Name = "chAPAddress1";
			this.chAPAddress1.Width = 250;
			// 
			// chAPAddress2
			// 
			this.chAPAddress2.DataPropertyName = "APAddress2";
			this.chAPAddress2.HeaderText = "AP Address2";
			this.chAPAddress2.MaxInputLength = 200;
			this.chAPAddress2.Name = "chAPAddress2";
			this.chAPAddress2.Width = 250;
			// 
			// chAPCity
			// 
			this.chAPCity.DataPropertyName = "APCity";
			this.chAPCity.HeaderText = "AP City";
			this.chAPCity.MaxInputLength = 50;
			this.chAPCity.Name = "chAPCity";
			this.chAPCity.Width = 80;
			// 
			// chAPState
			// 
			this.chAPState.DataPropertyName = "APState";
			this.chAPState.HeaderText = "AP State";
			this.chAPState.MaxInputLength = 5;
			this.chAPState.Name = "chAPState";
			this.chAPState.Width = 60;
			// 
			// chAPZip
			// 
			this.chAPZip.DataPropertyName = "APZip";
			this.chAPZip.HeaderText = "AP Zip";
			this.chAPZip.MaxInputLength = 10;
			this.chAPZip.Name = "chAPZip";
			this.chAPZip.Width = 70;
			// 
			// chAPCountry
			// 
			this.chAPCountry.DataPropertyName = "APCountry";
			this.chAPCountry.HeaderText = "APCountry";
			this.chAPCountry.Name = "chAPCountry";
			// 
			// chAPPhone
			// 
			this.chAPPhone.DataPropertyName = "APPhone";
			this.chAPPhone.HeaderText = "AP Phone";
			this.chAPPhone.MaxInputLength = 20;
			this.chAPPhone.Name = "chAPPhone";
			// 
			// chAPFax
			// 
			this.chAPFax.DataPropertyName = "APFax";
			this.chAPFax.HeaderText = "AP Fax";
			this.chAPFax.MaxInputLength = 20;
			this.chAPFax.Name = "chAPFax";
			// 
			// chAPVendorNumber
			// 
			this.chAPVendorNumber.DataPropertyName = "APVendorNumber";
			this.chAPVendorNumber.HeaderText = "AP Vendor #";
			this.chAPVendorNumber.MaxInputLength = 50;
			this.chAPVendorNumber.Name = "chAPVendorNumber";
			// 
			// chIntegrationID
			// 
			this.chIntegrationID.DataPropertyName = "IntegrationID";
			this.chIntegrationID.HeaderText = "IntegrationID";
			this.chIntegrationID.MaxInputLength = 50;
			this.chIntegrationID.Name = "chIntegrationID";
			this.chIntegrationID.Visible = false;
			// 
			// chLastUpdate
			// 
			this.chLastUpdate.DataPropertyName = "LastUpdate";
			this.chLastUpdate.HeaderText = "Last Update";
			this.chLastUpdate.MaxDate = new System.DateTime(((long)(0)));
			this.chLastUpdate.MinDate = new System.DateTime(((long)(0)));
			this.chLastUpdate.Name = "chLastUpdate";
			this.chLastUpdate.ShowCheckbox = false;
			this.chLastUpdate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chLastUpdate.Visible = false;
			// 
			// chFENMEROLastUpdate
			// 
			this.chFENMEROLastUpdate.DataPropertyName = "FENMEROLastUpdate";
			this.chFENMEROLastUpdate.HeaderText = "Paradigm Last Update";
			this.chFENMEROLastUpdate.MaxDate = new System.DateTime(((long)(0)));
			this.chFENMEROLastUpdate.MinDate = new System.DateTime(((long)(0)));
			this.chFENMEROLastUpdate.Name = "chFENMEROLastUpdate";
			this.chFENMEROLastUpdate.ShowCheckbox = false;
			this.chFENMEROLastUpdate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
			this.chFENMEROLastUpdate.Visible = false;
			// 
			// chVendorID
			// 
			this.chVendorID.DataPropertyName = "VendorID";
			this.chVendorID.HeaderText = "VendorID";
			this.chVendorID.Name = "chVendorID";
			this.chVendorID.ReadOnly = true;
			this.chVendorID.Visible = false;
			// 
			// VendorControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.tsContainerVendor);
			this.Name = "VendorControl";
			this.Size = new System.Drawing.Size(944, 389);
			this.tsContainerVendor.ContentPanel.ResumeLayout(false);
			this.tsContainerVendor.TopToolStripPanel.ResumeLayout(false);
			this.tsContainerVendor.TopToolStripPanel.PerformLayout();
			this.tsContainerVendor.ResumeLayout(false);
			this.tsContainerVendor.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.dgvVendor)).EndInit();
			this.cmsVendors.ResumeLayout(false);
			this.tsVendors.ResumeLayout(false);
			this.tsVendors.PerformLayout();
			this.ResumeLayout(false);

		}

		private System.Windows.Forms.ToolStripContainer tsContainerVendor;
		private System.Windows.Forms.DataGridView dgvVendor;
		private System.Windows.Forms.ToolStrip tsVendors;
		private System.Windows.Forms.ToolStripButton tsbtnCopy;
		private System.Windows.Forms.ToolStripButton tsbtnPaste;
		private System.Windows.Forms.ToolStripSeparator tssepPaste;
		private System.Windows.Forms.ToolStripButton tsbtnSelectAll;
		private System.Windows.Forms.ContextMenuStrip cmsVendors;
		private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
		private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
		private System.Windows.Forms.ToolStripSeparator tsSepFilters;
		private System.Windows.Forms.ToolStripLabel tslblFilters;
		private System.Windows.Forms.ToolStripButton tsbtnShowDeleted;
		private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
		private System.Windows.Forms.DataGridViewTextBoxColumn chName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chVendorNumber;
		private System.Windows.Forms.DataGridViewCheckBoxColumn chIsDeleted;
		private System.Windows.Forms.DataGridViewComboBoxColumn chVendorTermsID;
		private System.Windows.Forms.DataGridViewComboBoxColumn chPOFaxEmailMethod;
		private System.Windows.Forms.DataGridViewComboBoxColumn chCurrencyID;
		private System.Windows.Forms.DataGridViewTextBoxColumn chIntegrationAssembly;
		private System.Windows.Forms.DataGridViewTextBoxColumn chIntegrationClass;
		private System.Windows.Forms.DataGridViewTextBoxColumn chIntegrationFilePath;
		private System.Windows.Forms.DataGridViewComboBoxColumn chIntegrationGroup;
		private System.Windows.Forms.DataGridViewTextBoxColumn chMaxTotalPurchaseOrderCost;
		private System.Windows.Forms.DataGridViewTextBoxColumn chContactName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAddress1;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAddress2;
		private System.Windows.Forms.DataGridViewTextBoxColumn chCity;
		private System.Windows.Forms.DataGridViewTextBoxColumn chState;
		private System.Windows.Forms.DataGridViewTextBoxColumn chZip;
		private System.Windows.Forms.DataGridViewTextBoxColumn chCountry;
		private System.Windows.Forms.DataGridViewTextBoxColumn chPhone;
		private System.Windows.Forms.DataGridViewTextBoxColumn chFax;
		private System.Windows.Forms.DataGridViewTextBoxColumn chEmail;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPContactName;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPAddress1;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPAddress2;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPCity;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPState;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPZip;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPCountry;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPPhone;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPFax;
		private System.Windows.Forms.DataGridViewTextBoxColumn chAPVendorNumber;
		private System.Windows.Forms.DataGridViewTextBoxColumn chIntegrationID;
		private TormeVex.CalendarColumn chLastUpdate;
		private TormeVex.CalendarColumn chFENMEROLastUpdate;
		private System.Windows.Forms.DataGridViewTextBoxColumn chVendorID;
	}
}
