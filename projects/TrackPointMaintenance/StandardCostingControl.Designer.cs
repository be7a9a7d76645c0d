namespace TrackPointMaintenance
{
    partial class StandardCostingControl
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
            // Even though we use the designer, this is called every time the code
            // is run (at that point, tstxtCode is null, so need to check for null.
            if (tstxtCode != null)
            {
                // Need to remove handler for tstxtCode since it is
                // causing an exception that forces TrackPoint to fully shutdown.
                tstxtCode.TextChanged -= new System.EventHandler(tstxtCode_TextChanged);
                tstxtCode.Dispose();
            }

            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.pnlBottom = new System.Windows.Forms.Panel();
            this.lblMessage = new System.Windows.Forms.Label();
            this.cmsStandardCosting = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.tsContainerStandardCosting = new System.Windows.Forms.ToolStripContainer();
            this.dgvStandardCosting = new System.Windows.Forms.DataGridView();
            this.chStandardCostItemMasterCode = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.chStandardCost = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chEffectiveDate = new TormeVex.CalendarColumn();
            this.chID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chItemMasterID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tsStandardCosting = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopyStandardCosting = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPasteStandardCosting = new System.Windows.Forms.ToolStripButton();
            this.toolStripSeparator2 = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAllStandardCosting = new System.Windows.Forms.ToolStripButton();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            this.tsFilters = new System.Windows.Forms.ToolStrip();
            this.tslblFilters = new System.Windows.Forms.ToolStripLabel();
            this.tslblCode = new System.Windows.Forms.ToolStripLabel();
            this.tstxtCode = new System.Windows.Forms.ToolStripTextBox();
            this.pnlBottom.SuspendLayout();
            this.cmsStandardCosting.SuspendLayout();
            this.tsContainerStandardCosting.ContentPanel.SuspendLayout();
            this.tsContainerStandardCosting.TopToolStripPanel.SuspendLayout();
            this.tsContainerStandardCosting.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvStandardCosting)).BeginInit();
            this.tsStandardCosting.SuspendLayout();
            this.tsFilters.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlBottom
            // 
            this.pnlBottom.Controls.Add(this.lblMessage);
            this.pnlBottom.Dock = System.Windows.Forms.DockStyle.Bottom;
            this.pnlBottom.Location = new System.Drawing.Point(0, 133);
            this.pnlBottom.Name = "pnlBottom";
            this.pnlBottom.Size = new System.Drawing.Size(632, 17);
            this.pnlBottom.TabIndex = 5;
            // 
            // lblMessage
            // 
            this.lblMessage.AutoSize = true;
            this.lblMessage.Location = new System.Drawing.Point(3, 3);
            this.lblMessage.Name = "lblMessage";
            this.lblMessage.Size = new System.Drawing.Size(243, 13);
            this.lblMessage.TabIndex = 0;
            this.lblMessage.Text = "*Only 1 standard cost per effective date is allowed";
            // 
            // cmsStandardCosting
            // 
            this.cmsStandardCosting.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsStandardCosting.Name = "cmsItemMasters";
            this.cmsStandardCosting.Size = new System.Drawing.Size(145, 48);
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
            // tsContainerStandardCosting
            // 
            this.tsContainerStandardCosting.ContentPanel.Controls.Add(this.dgvStandardCosting);
            this.tsContainerStandardCosting.ContentPanel.Size = new System.Drawing.Size(632, 83);
            this.tsContainerStandardCosting.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerStandardCosting.Location = new System.Drawing.Point(0, 0);
            this.tsContainerStandardCosting.Name = "tsContainerStandardCosting";
            this.tsContainerStandardCosting.Size = new System.Drawing.Size(632, 133);
            this.tsContainerStandardCosting.TabIndex = 1;
            this.tsContainerStandardCosting.Text = "toolStripContainer1";
            // 
            // tsContainerStandardCosting.TopToolStripPanel
            // 
            this.tsContainerStandardCosting.TopToolStripPanel.Controls.Add(this.tsStandardCosting);
            this.tsContainerStandardCosting.TopToolStripPanel.Controls.Add(this.tsFilters);
            // 
            // dgvStandardCosting
            // 
            this.dgvStandardCosting.AllowUserToResizeRows = false;
            this.dgvStandardCosting.BackgroundColor = System.Drawing.Color.White;
            this.dgvStandardCosting.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvStandardCosting.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvStandardCosting.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chStandardCostItemMasterCode,
            this.chStandardCost,
            this.chEffectiveDate,
            this.chID,
            this.chItemMasterID});
            this.dgvStandardCosting.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvStandardCosting.Location = new System.Drawing.Point(0, 0);
            this.dgvStandardCosting.Name = "dgvStandardCosting";
            this.dgvStandardCosting.Size = new System.Drawing.Size(632, 83);
            this.dgvStandardCosting.TabIndex = 5;
            this.dgvStandardCosting.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvStandardCosting_CellValueChanged);
            this.dgvStandardCosting.CellBeginEdit += new System.Windows.Forms.DataGridViewCellCancelEventHandler(this.dgvStandardCosting_CellBeginEdit);
            this.dgvStandardCosting.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvStandardCosting_CellEndEdit);
            // 
            // chStandardCostItemMasterCode
            // 
            this.chStandardCostItemMasterCode.DataPropertyName = "ItemMasterID";
            this.chStandardCostItemMasterCode.Frozen = true;
            this.chStandardCostItemMasterCode.HeaderText = "Code";
            this.chStandardCostItemMasterCode.Name = "chStandardCostItemMasterCode";
            this.chStandardCostItemMasterCode.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chStandardCostItemMasterCode.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.chStandardCostItemMasterCode.Width = 120;
            // 
            // chStandardCost
            // 
            this.chStandardCost.DataPropertyName = "StandardCost";
            this.chStandardCost.HeaderText = "Standard Cost";
            this.chStandardCost.Name = "chStandardCost";
            this.chStandardCost.Width = 95;
            // 
            // chEffectiveDate
            // 
            this.chEffectiveDate.DataPropertyName = "EffectiveDate";
            this.chEffectiveDate.HeaderText = "Effective Date";
            this.chEffectiveDate.MaxDate = new System.DateTime(((long)(0)));
            this.chEffectiveDate.MinDate = new System.DateTime(((long)(0)));
            this.chEffectiveDate.Name = "chEffectiveDate";
            this.chEffectiveDate.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.chEffectiveDate.ShowCheckbox = false;
            this.chEffectiveDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // chID
            // 
            this.chID.DataPropertyName = "ID";
            this.chID.HeaderText = "ID";
            this.chID.Name = "chID";
            this.chID.ReadOnly = true;
            this.chID.Visible = false;
            // 
            // chItemMasterID
            // 
            this.chItemMasterID.DataPropertyName = "ItemMasterID";
            this.chItemMasterID.HeaderText = "ItemMasterID";
            this.chItemMasterID.Name = "chItemMasterID";
            this.chItemMasterID.ReadOnly = true;
            this.chItemMasterID.Visible = false;
            // 
            // tsStandardCosting
            // 
            this.tsStandardCosting.Dock = System.Windows.Forms.DockStyle.None;
            this.tsStandardCosting.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsStandardCosting.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopyStandardCosting,
            this.tsbtnPasteStandardCosting,
            this.toolStripSeparator2,
            this.tsbtnSelectAllStandardCosting,
            this.tsbtnViewDataErrors});
            this.tsStandardCosting.Location = new System.Drawing.Point(3, 0);
            this.tsStandardCosting.Name = "tsStandardCosting";
            this.tsStandardCosting.Size = new System.Drawing.Size(194, 25);
            this.tsStandardCosting.TabIndex = 9;
            // 
            // tsbtnCopyStandardCosting
            // 
            this.tsbtnCopyStandardCosting.Image = global::TrackPointMaintenance.Properties.Resources.XPCopy;
            this.tsbtnCopyStandardCosting.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnCopyStandardCosting.Name = "tsbtnCopyStandardCosting";
            this.tsbtnCopyStandardCosting.Size = new System.Drawing.Size(55, 22);
            this.tsbtnCopyStandardCosting.Text = "Copy";
            this.tsbtnCopyStandardCosting.Click += new System.EventHandler(this.tsbtnCopyStandardCosting_Click);
            // 
            // tsbtnPasteStandardCosting
            // 
            this.tsbtnPasteStandardCosting.Image = global::TrackPointMaintenance.Properties.Resources.XPPaste;
            this.tsbtnPasteStandardCosting.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnPasteStandardCosting.Name = "tsbtnPasteStandardCosting";
            this.tsbtnPasteStandardCosting.Size = new System.Drawing.Size(55, 22);
            this.tsbtnPasteStandardCosting.Text = "Paste";
            this.tsbtnPasteStandardCosting.Click += new System.EventHandler(this.tsbtnPasteStandardCosting_Click);
            // 
            // toolStripSeparator2
            // 
            this.toolStripSeparator2.Name = "toolStripSeparator2";
            this.toolStripSeparator2.Size = new System.Drawing.Size(6, 25);
            // 
            // tsbtnSelectAllStandardCosting
            // 
            this.tsbtnSelectAllStandardCosting.Image = global::TrackPointMaintenance.Properties.Resources.XPSelect;
            this.tsbtnSelectAllStandardCosting.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnSelectAllStandardCosting.Name = "tsbtnSelectAllStandardCosting";
            this.tsbtnSelectAllStandardCosting.Size = new System.Drawing.Size(75, 22);
            this.tsbtnSelectAllStandardCosting.Text = "Select All";
            this.tsbtnSelectAllStandardCosting.Click += new System.EventHandler(this.tsbtnSelectAllStandardCosting_Click);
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
            this.tslblCode,
            this.tstxtCode});
            this.tsFilters.Location = new System.Drawing.Point(3, 25);
            this.tsFilters.Name = "tsFilters";
            this.tsFilters.Size = new System.Drawing.Size(184, 25);
            this.tsFilters.TabIndex = 8;
            // 
            // tslblFilters
            // 
            this.tslblFilters.Name = "tslblFilters";
            this.tslblFilters.Size = new System.Drawing.Size(41, 22);
            this.tslblFilters.Text = "Filters:";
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
            // StandardCostingControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerStandardCosting);
            this.Controls.Add(this.pnlBottom);
            this.Name = "StandardCostingControl";
            this.Size = new System.Drawing.Size(632, 150);
            this.pnlBottom.ResumeLayout(false);
            this.pnlBottom.PerformLayout();
            this.cmsStandardCosting.ResumeLayout(false);
            this.tsContainerStandardCosting.ContentPanel.ResumeLayout(false);
            this.tsContainerStandardCosting.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerStandardCosting.TopToolStripPanel.PerformLayout();
            this.tsContainerStandardCosting.ResumeLayout(false);
            this.tsContainerStandardCosting.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvStandardCosting)).EndInit();
            this.tsStandardCosting.ResumeLayout(false);
            this.tsStandardCosting.PerformLayout();
            this.tsFilters.ResumeLayout(false);
            this.tsFilters.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel pnlBottom;
        private System.Windows.Forms.Label lblMessage;
        private System.Windows.Forms.ContextMenuStrip cmsStandardCosting;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.ToolStripContainer tsContainerStandardCosting;
        private System.Windows.Forms.DataGridView dgvStandardCosting;
        private System.Windows.Forms.DataGridViewComboBoxColumn chStandardCostItemMasterCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn chStandardCost;
        private TormeVex.CalendarColumn chEffectiveDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn chID;
        private System.Windows.Forms.DataGridViewTextBoxColumn chItemMasterID;
        private System.Windows.Forms.ToolStrip tsStandardCosting;
        private System.Windows.Forms.ToolStripButton tsbtnCopyStandardCosting;
        private System.Windows.Forms.ToolStripButton tsbtnPasteStandardCosting;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator2;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAllStandardCosting;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
        private System.Windows.Forms.ToolStrip tsFilters;
        private System.Windows.Forms.ToolStripLabel tslblFilters;
        private System.Windows.Forms.ToolStripLabel tslblCode;
        private System.Windows.Forms.ToolStripTextBox tstxtCode;       
    }
}
