namespace ZALDETIA.SchedulerNET
{
    partial class LandedCostControl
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
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.dgvLandedCosts = new System.Windows.Forms.DataGridView();
            this.panel2 = new System.Windows.Forms.Panel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbAddLandedCost = new System.Windows.Forms.ToolStripButton();
            this.tsbDeleteLandedCost = new System.Windows.Forms.ToolStripButton();
            this.tsbRefresh = new System.Windows.Forms.ToolStripButton();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).BeginInit();
            this.panel2.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.panel3);
            this.panel1.Controls.Add(this.panel2);
            this.panel1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel1.Location = new System.Drawing.Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(800, 231);
            this.panel1.TabIndex = 3;
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.dgvLandedCosts);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 27);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(800, 204);
            this.panel3.TabIndex = 6;
            // 
            // dgvLandedCosts
            // 
            this.dgvLandedCosts.AllowUserToAddRows = false;
            this.dgvLandedCosts.AllowUserToDeleteRows = false;
            this.dgvLandedCosts.AllowUserToResizeRows = false;
            this.dgvLandedCosts.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvLandedCosts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLandedCosts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvLandedCosts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvLandedCosts.Location = new System.Drawing.Point(0, 0);
            this.dgvLandedCosts.Name = "dgvLandedCosts";
            this.dgvLandedCosts.RowHeadersVisible = false;
            this.dgvLandedCosts.Size = new System.Drawing.Size(800, 204);
            this.dgvLandedCosts.TabIndex = 2;
            this.dgvLandedCosts.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellLeave);
            this.dgvLandedCosts.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvLandedCosts_CellFormatting);
            this.dgvLandedCosts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvLandedCosts_CellValidating);
            this.dgvLandedCosts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellEndEdit);
            this.dgvLandedCosts.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellClick);
            this.dgvLandedCosts.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvLandedCosts_EditingControlShowing);
            this.dgvLandedCosts.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellEnter);
            this.dgvLandedCosts.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellContentClick);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.toolStrip1);
            this.panel2.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel2.Location = new System.Drawing.Point(0, 0);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(800, 27);
            this.panel2.TabIndex = 5;
            // 
            // toolStrip1
            // 
            this.toolStrip1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbAddLandedCost,
            this.tsbDeleteLandedCost,
            this.tsbRefresh});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(800, 27);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 2;
            // 
            // tsbAddLandedCost
            // 
            this.tsbAddLandedCost.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
            this.tsbAddLandedCost.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbAddLandedCost.Name = "tsbAddLandedCost";
            this.tsbAddLandedCost.Size = new System.Drawing.Size(49, 24);
            this.tsbAddLandedCost.Text = "Add";
            this.tsbAddLandedCost.Click += new System.EventHandler(this.tsbAddLandedCost_Click);
            // 
            // tsbDeleteLandedCost
            // 
            this.tsbDeleteLandedCost.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbDeleteLandedCost.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbDeleteLandedCost.Name = "tsbDeleteLandedCost";
            this.tsbDeleteLandedCost.Size = new System.Drawing.Size(60, 24);
            this.tsbDeleteLandedCost.Text = "Delete";
            this.tsbDeleteLandedCost.Click += new System.EventHandler(this.tsbDeleteLandedCost_Click);
            // 
            // tsbRefresh
            // 
            this.tsbRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRefresh.Name = "tsbRefresh";
            this.tsbRefresh.Size = new System.Drawing.Size(66, 24);
            this.tsbRefresh.Text = "Refresh";
            this.tsbRefresh.Click += new System.EventHandler(this.tsbRefresh_Click);
            // 
            // LandedCostControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "LandedCostControl";
            this.Size = new System.Drawing.Size(800, 231);
            this.panel1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.DataGridView dgvLandedCosts;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbAddLandedCost;
        private System.Windows.Forms.ToolStripButton tsbDeleteLandedCost;
        private System.Windows.Forms.ToolStripButton tsbRefresh;
    }
}
