using System;
using System.Collections.Generic;

namespace TrackPointMaintenance
{
    partial class ItemGroupsControl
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

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.dgvItemGroups = new System.Windows.Forms.DataGridView();
            this.chName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chGLAccountNumber = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chGroupID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.chAutomateInventoryCalculations = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.cmsItemGroups = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.tsmnuCopy = new System.Windows.Forms.ToolStripMenuItem();
            this.tsmnuPaste = new System.Windows.Forms.ToolStripMenuItem();
            this.tsItemGroups = new System.Windows.Forms.ToolStrip();
            this.tsbtnCopy = new System.Windows.Forms.ToolStripButton();
            this.tsbtnPaste = new System.Windows.Forms.ToolStripButton();
            this.tssepPaste = new System.Windows.Forms.ToolStripSeparator();
            this.tsbtnSelectAll = new System.Windows.Forms.ToolStripButton();
            this.tsContainerItemGroups = new System.Windows.Forms.ToolStripContainer();
            this.tsbtnViewDataErrors = new System.Windows.Forms.ToolStripButton();
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemGroups)).BeginInit();
            this.cmsItemGroups.SuspendLayout();
            this.tsItemGroups.SuspendLayout();
            this.tsContainerItemGroups.ContentPanel.SuspendLayout();
            this.tsContainerItemGroups.TopToolStripPanel.SuspendLayout();
            this.tsContainerItemGroups.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvItemGroups
            // 
            this.dgvItemGroups.AllowUserToResizeRows = false;
            this.dgvItemGroups.BackgroundColor = System.Drawing.Color.White;
            this.dgvItemGroups.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.EnableWithoutHeaderText;
            this.dgvItemGroups.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvItemGroups.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.chName,
            this.chGLAccountNumber,
            this.chGroupID,
            this.chAutomateInventoryCalculations});
            this.dgvItemGroups.ContextMenuStrip = this.cmsItemGroups;
            this.dgvItemGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvItemGroups.Location = new System.Drawing.Point(0, 0);
            this.dgvItemGroups.Name = "dgvItemGroups";
            this.dgvItemGroups.Size = new System.Drawing.Size(864, 386);
            this.dgvItemGroups.TabIndex = 2;
            this.dgvItemGroups.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvItemGroups_CellFormatting);
            this.dgvItemGroups.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvItemGroups_CellValidating);
            this.dgvItemGroups.DefaultValuesNeeded += new System.Windows.Forms.DataGridViewRowEventHandler(this.dgvItemGroups_DefaultValuesNeeded);
            this.dgvItemGroups.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgvItemGroups_DataError);
            // 
            // chName
            // 
            this.chName.DataPropertyName = "Name";
            this.chName.HeaderText = "Name";
            this.chName.MaxInputLength = 200;
            this.chName.Name = "chName";
            this.chName.Width = 200;
            // 
            // chGLAccountNumber
            // 
            this.chGLAccountNumber.DataPropertyName = "GLAccountNumber";
            this.chGLAccountNumber.HeaderText = "GL Account Number";
            this.chGLAccountNumber.MaxInputLength = 50;
            this.chGLAccountNumber.Name = "chGLAccountNumber";
            this.chGLAccountNumber.Width = 200;
            // 
            // chGroupID
            // 
            this.chGroupID.DataPropertyName = "GroupID";
            this.chGroupID.HeaderText = "GroupID";
            this.chGroupID.Name = "chGroupID";
            this.chGroupID.ReadOnly = true;
            this.chGroupID.Visible = false;
            // 
            // chAutomateInventoryCalculations
            // 
            this.chAutomateInventoryCalculations.DataPropertyName = "AutomateInventoryCalculations";
            this.chAutomateInventoryCalculations.HeaderText = "Automate Inventory Calculations";
            this.chAutomateInventoryCalculations.Name = "chAutomateInventoryCalculations";
            this.chAutomateInventoryCalculations.ReadOnly = false;
            // 
            // cmsItemGroups
            // 
            this.cmsItemGroups.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsmnuCopy,
            this.tsmnuPaste});
            this.cmsItemGroups.Name = "cmsItemMasters";
            this.cmsItemGroups.Size = new System.Drawing.Size(145, 48);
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
            // tsItemGroups
            // 
            this.tsItemGroups.Dock = System.Windows.Forms.DockStyle.None;
            this.tsItemGroups.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsItemGroups.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnCopy,
            this.tsbtnPaste,
            this.tssepPaste,
            this.tsbtnViewDataErrors,
            this.tsbtnSelectAll});
            this.tsItemGroups.Location = new System.Drawing.Point(3, 0);
            this.tsItemGroups.Name = "tsItemGroups";
            this.tsItemGroups.Size = new System.Drawing.Size(337, 25);
            this.tsItemGroups.TabIndex = 1;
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
            // tsContainerItemGroups
            // 
            // 
            // tsContainerItemGroups.ContentPanel
            // 
            this.tsContainerItemGroups.ContentPanel.Controls.Add(this.dgvItemGroups);
            this.tsContainerItemGroups.ContentPanel.Size = new System.Drawing.Size(864, 386);
            this.tsContainerItemGroups.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tsContainerItemGroups.Location = new System.Drawing.Point(0, 0);
            this.tsContainerItemGroups.Name = "tsContainerItemGroups";
            this.tsContainerItemGroups.Size = new System.Drawing.Size(864, 411);
            this.tsContainerItemGroups.TabIndex = 2;
            this.tsContainerItemGroups.Text = "toolStripContainer1";
            // 
            // tsContainerItemGroups.TopToolStripPanel
            // 
            this.tsContainerItemGroups.TopToolStripPanel.Controls.Add(this.tsItemGroups);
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
            // ItemGroupsControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tsContainerItemGroups);
            this.Name = "ItemGroupsControl";
            this.Size = new System.Drawing.Size(864, 411);
            ((System.ComponentModel.ISupportInitialize)(this.dgvItemGroups)).EndInit();
            this.cmsItemGroups.ResumeLayout(false);
            this.tsItemGroups.ResumeLayout(false);
            this.tsItemGroups.PerformLayout();
            this.tsContainerItemGroups.ContentPanel.ResumeLayout(false);
            this.tsContainerItemGroups.TopToolStripPanel.ResumeLayout(false);
            this.tsContainerItemGroups.TopToolStripPanel.PerformLayout();
            this.tsContainerItemGroups.ResumeLayout(false);
            this.tsContainerItemGroups.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dgvItemGroups;
        private System.Windows.Forms.ToolStrip tsItemGroups;
        private System.Windows.Forms.ToolStripButton tsbtnCopy;
        private System.Windows.Forms.ToolStripButton tsbtnPaste;
        private System.Windows.Forms.ToolStripSeparator tssepPaste;
        private System.Windows.Forms.ToolStripButton tsbtnSelectAll;
        private System.Windows.Forms.ToolStripContainer tsContainerItemGroups;
        private System.Windows.Forms.ContextMenuStrip cmsItemGroups;
        private System.Windows.Forms.ToolStripMenuItem tsmnuCopy;
        private System.Windows.Forms.ToolStripMenuItem tsmnuPaste;
        private System.Windows.Forms.DataGridViewTextBoxColumn chName;
        private System.Windows.Forms.DataGridViewTextBoxColumn chGLAccountNumber;
        private System.Windows.Forms.DataGridViewTextBoxColumn chGroupID;
        private System.Windows.Forms.DataGridViewCheckBoxColumn chAutomateInventoryCalculations;
        private System.Windows.Forms.ToolStripButton tsbtnViewDataErrors;
    }
}
