namespace InventoryCountUI
{
    partial class FormInventoryCount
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
            this.components = new System.ComponentModel.Container();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormInventoryCount));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.tsContainerParts = new System.Windows.Forms.ToolStripContainer();
            this.dgvParts = new System.Windows.Forms.DataGridView();
            this.chPartCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chLocation = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chOnHandQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chCount = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cbcUom = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chMinTolerance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chMaxTolerance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chActualTolerance = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chVarianceReason = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chSkipCount = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chIncludeWIPQuantity = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chkCountAllSubLocations = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.chNotes = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.contextMenuStrip1 = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.pasteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.tsParts = new System.Windows.Forms.ToolStrip();
            this.tsbAdd = new System.Windows.Forms.ToolStripButton();
            this.tsbRemove = new System.Windows.Forms.ToolStripButton();
            this.grpDetails = new System.Windows.Forms.GroupBox();
            this.chkClosed = new System.Windows.Forms.CheckBox();
            this.txtName = new System.Windows.Forms.TextBox();
            this.lblName = new System.Windows.Forms.Label();
            this.dtpEndDate = new System.Windows.Forms.DateTimePicker();
            this.dtpStartDate = new System.Windows.Forms.DateTimePicker();
            this.lblEndDate = new System.Windows.Forms.Label();
            this.lblStartDate = new System.Windows.Forms.Label();
            this.grpParts = new System.Windows.Forms.GroupBox();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.btnEnterInventoryTags = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnAccept = new System.Windows.Forms.Button();
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.tsContainerParts.ContentPanel.SuspendLayout();
            this.tsContainerParts.TopToolStripPanel.SuspendLayout();
            this.tsContainerParts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParts)).BeginInit();
            this.contextMenuStrip1.SuspendLayout();
            this.tsParts.SuspendLayout();
            this.grpDetails.SuspendLayout();
            this.grpParts.SuspendLayout();
            this.pnlBottom.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // tsContainerParts
            // 
            // 
            // tsContainerParts.ContentPanel
            // 
            this.tsContainerParts.ContentPanel.Controls.Add(this.dgvParts);
            this.tsContainerParts.ContentPanel.Size = new System.Drawing.Size(1538, 291);
            this.tsContainerParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerParts.Location = new System.Drawing.Point(3, 16);
            this.tsContainerParts.Name = "tsContainerParts";
            this.tsContainerParts.Size = new System.Drawing.Size(1538, 316);
            this.tsContainerParts.TabIndex = 0;
            this.tsContainerParts.Text = "toolStripContainer1";
            // 
            // tsContainerParts.TopToolStripPanel
            // 
            this.tsContainerParts.TopToolStripPanel.Controls.Add(this.tsParts);
            // 
            // dgvParts
            // 
            this.dgvParts.AllowUserToAddRows = false;
            this.dgvParts.AllowUserToResizeRows = false;
            this.dgvParts.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvParts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvParts.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chPartCode,
            this.chLocation,
            this.chOnHandQuantity,
            this.chCount,
            this.cbcUom,
            this.chMinTolerance,
            this.chMaxTolerance,
            this.chActualTolerance,
            this.chVarianceReason,
            this.chSkipCount,
            this.chIncludeWIPQuantity,
            this.chkCountAllSubLocations,
            this.chNotes});
            this.dgvParts.ContextMenuStrip = this.contextMenuStrip1;
            this.dgvParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvParts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvParts.Location = new System.Drawing.Point(0, 0);
            this.dgvParts.Name = "dgvParts";
            this.dgvParts.Size = new System.Drawing.Size(1538, 291);
            this.dgvParts.TabIndex = 0;
            this.dgvParts.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvParts_CellBeginEdit);
            this.dgvParts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParts_CellEndEdit);
            this.dgvParts.CellParsing += new System.Windows.Forms.DataGridViewCellParsingEventHandler(this.dgvParts_CellParsing);
            this.dgvParts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvParts_CellValidating);
            this.dgvParts.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvParts_CellValueChanged);
            this.dgvParts.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgvParts_CurrentCellDirtyStateChanged);
            this.dgvParts.Sorted += new System.EventHandler(this.dgvParts_ColumnSorted);
            this.dgvParts.KeyDown += new System.Windows.Forms.KeyEventHandler(this.dgvParts_KeyDown);
            // 
            // chPartCode
            // 
            this.chPartCode.DataPropertyName = "PartCode";
            this.chPartCode.HeaderText = "Part Code";
            this.chPartCode.Name = "chPartCode";
            this.chPartCode.ReadOnly = true;
            this.chPartCode.Width = 85;
            // 
            // chLocation
            // 
            this.chLocation.DataPropertyName = "BranchID";
            this.chLocation.HeaderText = "Location";
            this.chLocation.Name = "chLocation";
            this.chLocation.ReadOnly = true;
            this.chLocation.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chLocation.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chLocation.Width = 110;
            // 
            // chOnHandQuantity
            // 
            this.chOnHandQuantity.DataPropertyName = "OnHandQuantity";
            this.chOnHandQuantity.HeaderText = "Total Location On Hand";
            this.chOnHandQuantity.Name = "chOnHandQuantity";
            this.chOnHandQuantity.ReadOnly = true;
            this.chOnHandQuantity.ToolTipText = "The on-hand quantity for the part at the specified location. Includes quantity in sub locations.";
            // 
            // chCount
            // 
            this.chCount.DataPropertyName = "PartCount";
            this.chCount.HeaderText = "Count";
            this.chCount.Name = "chCount";
            this.chCount.ToolTipText = "The physical count of the part at the specified location.";
            this.chCount.Width = 80;
            // 
            // cbcUom
            // 
            this.cbcUom.DataPropertyName = "UnitID";
            this.cbcUom.HeaderText = "UOM";
            this.cbcUom.Name = "cbcUom";
            this.cbcUom.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.cbcUom.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.cbcUom.Width = 110;
            // 
            // chMinTolerance
            // 
            this.chMinTolerance.DataPropertyName = "MinTolerance";
            this.chMinTolerance.HeaderText = "Min Tolerance (%)";
            this.chMinTolerance.Name = "chMinTolerance";
            this.chMinTolerance.ToolTipText = "The percent below the OnHand Quantity allowed for the part before the part is flagged as a problem.";
            // 
            // chMaxTolerance
            // 
            this.chMaxTolerance.DataPropertyName = "MaxTolerance";
            this.chMaxTolerance.HeaderText = "Max Tolerance (%)";
            this.chMaxTolerance.Name = "chMaxTolerance";
            this.chMaxTolerance.ToolTipText = "The percent above the OnHand Quantity allowed for the part before the part is flagged as a problem.";
            // 
            // chActualTolerance
            // 
            this.chActualTolerance.DataPropertyName = "ActualTolerance";
            this.chActualTolerance.HeaderText = "Actual Tolerance (%)";
            this.chActualTolerance.Name = "chActualTolerance";
            this.chActualTolerance.ReadOnly = true;
            this.chActualTolerance.ToolTipText = "Equal to counted quantity minus on hand quantity, divided by on hand quantity.";
            // 
            // chVarianceReason
            // 
            this.chVarianceReason.DataPropertyName = "InventoryCountVarianceReasonID";
            this.chVarianceReason.HeaderText = "Variance Reason";
            this.chVarianceReason.Name = "chVarianceReason";
            this.chVarianceReason.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chVarianceReason.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chVarianceReason.ToolTipText = "For parts that have exceeded a threshold, a variance reason must be selected from the drop-down list before the count can be closed.";
            // 
            // chSkipCount
            // 
            this.chSkipCount.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            this.chSkipCount.DataPropertyName = "SkipCount";
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle1.NullValue = false;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.chSkipCount.DefaultCellStyle = dataGridViewCellStyle1;
            this.chSkipCount.HeaderText = "Skip Count";
            this.chSkipCount.Name = "chSkipCount";
            this.chSkipCount.ToolTipText = "Select this checkbox to not include the part in the inventory count.";
            this.chSkipCount.Width = 40;
            // 
            // chIncludeWIPQuantity
            // 
            this.chIncludeWIPQuantity.DataPropertyName = "IncludeWIPQuantity";
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle2.NullValue = false;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.chIncludeWIPQuantity.DefaultCellStyle = dataGridViewCellStyle2;
            this.chIncludeWIPQuantity.HeaderText = "Include WIP in Total";
            this.chIncludeWIPQuantity.Name = "chIncludeWIPQuantity";
            this.chIncludeWIPQuantity.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chIncludeWIPQuantity.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chIncludeWIPQuantity.ToolTipText = resources.GetString("chIncludeWIPQuantity.ToolTipText");
            // 
            // chkCountAllSubLocations
            // 
            this.chkCountAllSubLocations.DataPropertyName = "CountAllSubLocations";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter;
            dataGridViewCellStyle3.NullValue = false;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.chkCountAllSubLocations.DefaultCellStyle = dataGridViewCellStyle3;
            this.chkCountAllSubLocations.HeaderText = "Count All At Location";
            this.chkCountAllSubLocations.Name = "chkCountAllSubLocations";
            this.chkCountAllSubLocations.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chkCountAllSubLocations.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chkCountAllSubLocations.ToolTipText = resources.GetString("chkCountAllSubLocations.ToolTipText");
            this.chkCountAllSubLocations.Width = 67;
            // 
            // chNotes
            // 
            this.chNotes.DataPropertyName = "Notes";
            this.chNotes.HeaderText = "Notes";
            this.chNotes.MaxInputLength = 2000;
            this.chNotes.Name = "chNotes";
            this.chNotes.Width = 400;
            // 
            // contextMenuStrip1
            // 
            this.contextMenuStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.pasteToolStripMenuItem});
            this.contextMenuStrip1.Name = "contextMenuStrip1";
            this.contextMenuStrip1.Size = new System.Drawing.Size(144, 26);
            // 
            // pasteToolStripMenuItem
            // 
            this.pasteToolStripMenuItem.Name = "pasteToolStripMenuItem";
            this.pasteToolStripMenuItem.ShortcutKeys = ((System.Windows.Forms.Keys)((System.Windows.Forms.Keys.Control | System.Windows.Forms.Keys.V)));
            this.pasteToolStripMenuItem.Size = new System.Drawing.Size(143, 22);
            this.pasteToolStripMenuItem.Text = "Paste";
            this.pasteToolStripMenuItem.Click += new System.EventHandler(this.pasteToolStripMenuItem_Click);
            // 
            // tsParts
            // 
            this.tsParts.Dock = System.Windows.Forms.DockStyle.None;
            this.tsParts.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsParts.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbAdd,
            this.tsbRemove});
            this.tsParts.Location = new System.Drawing.Point(0, 0);
            this.tsParts.Name = "tsParts";
            this.tsParts.Size = new System.Drawing.Size(1538, 25);
            this.tsParts.Stretch = true;
            this.tsParts.TabIndex = 0;
            // 
            // tsbAdd
            // 
            this.tsbAdd.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPNew;
            this.tsbAdd.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbAdd.Name = "tsbAdd";
            this.tsbAdd.Size = new System.Drawing.Size(49, 22);
            this.tsbAdd.Text = "Add";
            this.tsbAdd.Click += new System.EventHandler(this.tsbAdd_Click);
            // 
            // tsbRemove
            // 
            this.tsbRemove.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
            this.tsbRemove.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRemove.Name = "tsbRemove";
            this.tsbRemove.Size = new System.Drawing.Size(70, 22);
            this.tsbRemove.Text = "Remove";
            this.tsbRemove.Click += new System.EventHandler(this.tsbRemove_Click);
            // 
            // grpDetails
            // 
            this.grpDetails.Controls.Add(this.chkClosed);
            this.grpDetails.Controls.Add(this.txtName);
            this.grpDetails.Controls.Add(this.lblName);
            this.grpDetails.Controls.Add(this.dtpEndDate);
            this.grpDetails.Controls.Add(this.dtpStartDate);
            this.grpDetails.Controls.Add(this.lblEndDate);
            this.grpDetails.Controls.Add(this.lblStartDate);
            this.grpDetails.Dock = System.Windows.Forms.DockStyle.Top;
            this.grpDetails.Location = new System.Drawing.Point(3, 0);
            this.grpDetails.Name = "grpDetails";
            this.grpDetails.Size = new System.Drawing.Size(1544, 77);
            this.grpDetails.TabIndex = 0;
            this.grpDetails.TabStop = false;
            this.grpDetails.Text = "Count Details";
            // 
            // chkClosed
            // 
            this.chkClosed.AutoSize = true;
            this.chkClosed.Location = new System.Drawing.Point(70, 47);
            this.chkClosed.Name = "chkClosed";
            this.chkClosed.Size = new System.Drawing.Size(58, 17);
            this.chkClosed.TabIndex = 2;
            this.chkClosed.Text = "Closed";
            this.toolTip1.SetToolTip(this.chkClosed, "Click to close this count and apply the part counts to the inventory locations");
            this.chkClosed.UseVisualStyleBackColor = true;
            // 
            // txtName
            // 
            this.txtName.Location = new System.Drawing.Point(70, 19);
            this.txtName.Name = "txtName";
            this.txtName.Size = new System.Drawing.Size(193, 20);
            this.txtName.TabIndex = 1;
            // 
            // lblName
            // 
            this.lblName.AutoSize = true;
            this.lblName.Location = new System.Drawing.Point(6, 22);
            this.lblName.Name = "lblName";
            this.lblName.Size = new System.Drawing.Size(38, 13);
            this.lblName.TabIndex = 0;
            this.lblName.Text = "Name:";
            // 
            // dtpEndDate
            // 
            this.dtpEndDate.Location = new System.Drawing.Point(333, 42);
            this.dtpEndDate.Name = "dtpEndDate";
            this.dtpEndDate.Size = new System.Drawing.Size(210, 20);
            this.dtpEndDate.TabIndex = 6;
            // 
            // dtpStartDate
            // 
            this.dtpStartDate.Location = new System.Drawing.Point(333, 16);
            this.dtpStartDate.Name = "dtpStartDate";
            this.dtpStartDate.Size = new System.Drawing.Size(210, 20);
            this.dtpStartDate.TabIndex = 4;
            // 
            // lblEndDate
            // 
            this.lblEndDate.AutoSize = true;
            this.lblEndDate.Location = new System.Drawing.Point(269, 48);
            this.lblEndDate.Name = "lblEndDate";
            this.lblEndDate.Size = new System.Drawing.Size(53, 13);
            this.lblEndDate.TabIndex = 5;
            this.lblEndDate.Text = "End date:";
            // 
            // lblStartDate
            // 
            this.lblStartDate.AutoSize = true;
            this.lblStartDate.Location = new System.Drawing.Point(269, 22);
            this.lblStartDate.Name = "lblStartDate";
            this.lblStartDate.Size = new System.Drawing.Size(56, 13);
            this.lblStartDate.TabIndex = 3;
            this.lblStartDate.Text = "Start date:";
            // 
            // grpParts
            // 
            this.grpParts.Controls.Add(this.tsContainerParts);
            this.grpParts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.grpParts.Location = new System.Drawing.Point(3, 77);
            this.grpParts.Name = "grpParts";
            this.grpParts.Size = new System.Drawing.Size(1544, 335);
            this.grpParts.TabIndex = 1;
            this.grpParts.TabStop = false;
            this.grpParts.Text = "Parts";
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.btnEnterInventoryTags);
            this.pnlBottom.Controls.Add(this.btnCancel);
            this.pnlBottom.Controls.Add(this.btnAccept);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(3, 412);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(1544, 35);
            this.pnlBottom.TabIndex = 2;
            // 
            // btnEnterInventoryTags
            // 
            this.btnEnterInventoryTags.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnEnterInventoryTags.Location = new System.Drawing.Point(9, 6);
            this.btnEnterInventoryTags.Name = "btnEnterInventoryTags";
            this.btnEnterInventoryTags.Size = new System.Drawing.Size(198, 23);
            this.btnEnterInventoryTags.TabIndex = 0;
            this.btnEnterInventoryTags.Text = "&Enter Inventory Tags / Sub Locations";
            this.toolTip1.SetToolTip(this.btnEnterInventoryTags, "Edit tags for this count");
            this.btnEnterInventoryTags.UseVisualStyleBackColor = true;
            this.btnEnterInventoryTags.Click += new System.EventHandler(this.btnEnterInventoryTags_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnCancel.Location = new System.Drawing.Point(1463, 6);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 23);
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "&Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            // 
            // btnAccept
            // 
            this.btnAccept.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.btnAccept.Location = new System.Drawing.Point(1382, 6);
            this.btnAccept.Name = "btnAccept";
            this.btnAccept.Size = new System.Drawing.Size(75, 23);
            this.btnAccept.TabIndex = 1;
            this.btnAccept.Text = "&Accept";
            this.btnAccept.UseVisualStyleBackColor = true;
            this.btnAccept.Click += new System.EventHandler(this.btnAccept_Click);
            // 
            // errorProvider1
            // 
            this.errorProvider1.ContainerControl = this;
            // 
            // toolTip1
            // 
            this.toolTip1.AutoPopDelay = 5000;
            this.toolTip1.InitialDelay = 500;
            this.toolTip1.ReshowDelay = 100;
            // 
            // FormInventoryCount
            // 
            this.AcceptButton = this.btnAccept;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnCancel;
            this.ClientSize = new System.Drawing.Size(1550, 447);
            this.Controls.Add(this.grpParts);
            this.Controls.Add(this.grpDetails);
            this.Controls.Add(this.pnlBottom);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimumSize = new System.Drawing.Size(911, 475);
            this.Name = "FormInventoryCount";
            this.Padding = new System.Windows.Forms.Padding(3, 0, 3, 0);
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Inventory Count";
            this.FormClosed += new System.Windows.Forms.FormClosedEventHandler(this.FormInventoryCount_FormClosed);
            this.Load += new System.EventHandler(this.FormInventoryCount_Load);
            this.Shown += new System.EventHandler(this.FormInventoryCount_Shown);
            this.tsContainerParts.ContentPanel.ResumeLayout(false);
            this.tsContainerParts.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerParts.TopToolStripPanel.PerformLayout();
            this.tsContainerParts.ResumeLayout(false);
            this.tsContainerParts.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvParts)).EndInit();
            this.contextMenuStrip1.ResumeLayout(false);
            this.tsParts.ResumeLayout(false);
            this.tsParts.PerformLayout();
            this.grpDetails.ResumeLayout(false);
            this.grpDetails.PerformLayout();
            this.grpParts.ResumeLayout(false);
            this.pnlBottom.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.ToolStripContainer tsContainerParts;
        private System.Windows.Forms.ToolStrip tsParts;
        private System.Windows.Forms.ToolStripButton tsbAdd;
        private System.Windows.Forms.ToolStripButton tsbRemove;
        private System.Windows.Forms.DataGridView dgvParts;
        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.GroupBox grpDetails;
        private System.Windows.Forms.GroupBox grpParts;
        private System.Windows.Forms.Label lblStartDate;
        private System.Windows.Forms.DateTimePicker dtpEndDate;
        private System.Windows.Forms.DateTimePicker dtpStartDate;
        private System.Windows.Forms.Label lblEndDate;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.Button btnAccept;
        private System.Windows.Forms.TextBox txtName;
        private System.Windows.Forms.Label lblName;
        private System.Windows.Forms.ErrorProvider errorProvider1;
        private System.Windows.Forms.CheckBox chkClosed;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Button btnEnterInventoryTags;
        private System.Windows.Forms.ContextMenuStrip contextMenuStrip1;
        private System.Windows.Forms.ToolStripMenuItem pasteToolStripMenuItem;
        private System.Windows.Forms.DataGridViewTextBoxColumn chPartCode;
        private System.Windows.Forms.DataGridViewComboBoxColumn chLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn chOnHandQuantity;
        private System.Windows.Forms.DataGridViewTextBoxColumn chCount;
        private System.Windows.Forms.DataGridViewComboBoxColumn cbcUom;
        private System.Windows.Forms.DataGridViewTextBoxColumn chMinTolerance;
        private System.Windows.Forms.DataGridViewTextBoxColumn chMaxTolerance;
        private System.Windows.Forms.DataGridViewTextBoxColumn chActualTolerance;
        private System.Windows.Forms.DataGridViewComboBoxColumn chVarianceReason;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chSkipCount;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chIncludeWIPQuantity;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chkCountAllSubLocations;
        private System.Windows.Forms.DataGridViewTextBoxColumn chNotes;
    }
}
