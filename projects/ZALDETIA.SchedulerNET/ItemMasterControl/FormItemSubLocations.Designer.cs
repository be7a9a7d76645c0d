using System;
using System.ComponentModel;
using System.Drawing;

namespace ZALDETIA.ItemMasterControl
{
	partial class FormItemSubLocations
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormItemSubLocations));
            this.gbSubLocations = new System.Windows.Forms.GroupBox();
            this.dgvSubLocations = new System.Windows.Forms.DataGridView();
            this.colParentLocation = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colCode = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colQuantity = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.lblParentLocation = new System.Windows.Forms.ToolStripLabel();
            this.cboParentLocation = new System.Windows.Forms.ToolStripComboBox();
            this.tsbUnlink = new System.Windows.Forms.ToolStripButton();
            this.tsbShowEmpty = new System.Windows.Forms.ToolStripButton();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.gbSubLocations.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSubLocations)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // gbSubLocations
            // 
            this.gbSubLocations.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.gbSubLocations.Controls.Add(this.dgvSubLocations);
            this.gbSubLocations.Location = new System.Drawing.Point(15, 39);
            this.gbSubLocations.Name = "gbSubLocations";
            this.gbSubLocations.Size = new System.Drawing.Size(581, 268);
            this.gbSubLocations.TabIndex = 2;
            this.gbSubLocations.TabStop = false;
            this.gbSubLocations.Text = "Sub Locations";
            // 
            // dgvSubLocations
            // 
            this.dgvSubLocations.AllowUserToAddRows = false;
            this.dgvSubLocations.AllowUserToDeleteRows = false;
            this.dgvSubLocations.AllowUserToResizeRows = false;
            this.dgvSubLocations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvSubLocations.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colParentLocation,
            this.colName,
            this.colCode,
            this.colQuantity});
            this.dgvSubLocations.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvSubLocations.Location = new System.Drawing.Point(3, 16);
            this.dgvSubLocations.MultiSelect = false;
            this.dgvSubLocations.Name = "dgvSubLocations";
            this.dgvSubLocations.ReadOnly = true;
            this.dgvSubLocations.RowHeadersVisible = false;
            this.dgvSubLocations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvSubLocations.Size = new System.Drawing.Size(575, 249);
            this.dgvSubLocations.TabIndex = 0;
            // 
            // colParentLocation
            // 
            this.colParentLocation.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colParentLocation.HeaderText = "Parent Location";
            this.colParentLocation.Name = "colParentLocation";
            this.colParentLocation.ReadOnly = true;
            // 
            // colName
            // 
            this.colName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colName.HeaderText = "Name";
            this.colName.Name = "colName";
            this.colName.ReadOnly = true;
            // 
            // colCode
            // 
            this.colCode.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colCode.HeaderText = "Code";
            this.colCode.Name = "colCode";
            this.colCode.ReadOnly = true;
            // 
            // colQuantity
            // 
            this.colQuantity.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colQuantity.HeaderText = "Quantity";
            this.colQuantity.Name = "colQuantity";
            this.colQuantity.ReadOnly = true;
            // 
            // toolStrip1
            // 
            this.toolStrip1.ImageScalingSize = new System.Drawing.Size(20, 20);
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.lblParentLocation,
            this.cboParentLocation,
            this.tsbUnlink,
            this.tsbShowEmpty});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(609, 27);
            this.toolStrip1.TabIndex = 3;
            this.toolStrip1.Text = "toolStrip1";
            // 
            // lblParentLocation
            // 
            this.lblParentLocation.Name = "lblParentLocation";
            this.lblParentLocation.Size = new System.Drawing.Size(93, 24);
            this.lblParentLocation.Text = "Parent Location:";
            // 
            // cboParentLocation
            // 
            this.cboParentLocation.Name = "cboParentLocation";
            this.cboParentLocation.Size = new System.Drawing.Size(188, 27);
            this.cboParentLocation.SelectedIndexChanged += new System.EventHandler(this.cboParentLocation_SelectedIndexChanged);
            // 
            // tsbUnlink
            // 
            this.tsbUnlink.Image = global::ZALDETIA.ItemMasterControl.Properties.Resources.XPDelete;
            this.tsbUnlink.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbUnlink.Margin = new System.Windows.Forms.Padding(10, 1, 0, 2);
            this.tsbUnlink.Name = "tsbUnlink";
            this.tsbUnlink.Size = new System.Drawing.Size(137, 24);
            this.tsbUnlink.Text = "Unlink Sub Location";
            this.tsbUnlink.TextDirection = System.Windows.Forms.ToolStripTextDirection.Horizontal;
            this.tsbUnlink.Click += new System.EventHandler(this.tsbUnlink_Click);
            // 
            // tsbShowEmpty
            // 
            this.tsbShowEmpty.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.tsbShowEmpty.Image = ((System.Drawing.Image)(resources.GetObject("tsbShowEmpty.Image")));
            this.tsbShowEmpty.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbShowEmpty.Margin = new System.Windows.Forms.Padding(10, 1, 0, 2);
            this.tsbShowEmpty.Name = "tsbShowEmpty";
            this.tsbShowEmpty.Size = new System.Drawing.Size(154, 24);
            this.tsbShowEmpty.Text = "Show Empty Sub Locations";
            this.tsbShowEmpty.Click += new System.EventHandler(this.tsbShowEmpty_Click);
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.HeaderText = "Parent Location";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn2.HeaderText = "Name";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn3.HeaderText = "Code";
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn4.HeaderText = "Quantity";
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.ReadOnly = true;
            // 
            // FormItemSubLocations
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(609, 321);
            this.Controls.Add(this.gbSubLocations);
            this.Controls.Add(this.toolStrip1);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MinimizeBox = false;
            this.Name = "FormItemSubLocations";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Item Sub Locations";
            this.Shown += new System.EventHandler(this.FormItemSubLocations_Shown);
            this.gbSubLocations.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvSubLocations)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

		}

		#endregion

        private System.Windows.Forms.GroupBox gbSubLocations;
        private System.Windows.Forms.DataGridView dgvSubLocations;
        private System.Windows.Forms.DataGridViewTextBoxColumn colParentLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn colName;
        private System.Windows.Forms.DataGridViewTextBoxColumn colCode;
        private System.Windows.Forms.DataGridViewTextBoxColumn colQuantity;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbShowEmpty;
        private System.Windows.Forms.ToolStripLabel lblParentLocation;
        private System.Windows.Forms.ToolStripComboBox cboParentLocation;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private System.Windows.Forms.ToolStripButton tsbUnlink;
	}
}
