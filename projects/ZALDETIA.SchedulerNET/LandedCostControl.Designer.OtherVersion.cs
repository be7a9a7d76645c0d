/*
 * Builds the control's layout: a "Landed Costs" group box filling the control holds a tool strip
 * container, whose top panel carries Add, Delete and Refresh buttons and whose content panel holds
 * the landed cost grid. Grid and button events are wired here to handlers in the other part of the
 * class.
 */
namespace ZALDETIA.SchedulerNET
{
    partial class LandedCostControl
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
            // Runs whether or not disposing is true, so the base control always releases its own
            // resources.
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
            this.dgvLandedCosts = new System.Windows.Forms.DataGridView();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbAddLandedCost = new System.Windows.Forms.ToolStripButton();
            this.tsbDeleteLandedCost = new System.Windows.Forms.ToolStripButton();
            this.tsbRefresh = new System.Windows.Forms.ToolStripButton();
            this.groupBox1.SuspendLayout();
            this.toolStripContainer1.ContentPanel.SuspendLayout();
            this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
            this.toolStripContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).BeginInit();
            this.toolStrip1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.toolStripContainer1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(800, 231);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Landed Costs";
            // 
            // toolStripContainer1
            // 
            //
            // toolStripContainer1.ContentPanel
            // 
            this.toolStripContainer1.ContentPanel.Controls.Add(this.dgvLandedCosts);
            this.toolStripContainer1.ContentPanel.Size = new System.Drawing.Size(794, 187);
            this.toolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.toolStripContainer1.Location = new System.Drawing.Point(3, 16);
            this.toolStripContainer1.Name = "toolStripContainer1";
            this.toolStripContainer1.Size = new System.Drawing.Size(794, 212);
            this.toolStripContainer1.TabIndex = 0;
            this.toolStripContainer1.Text = "toolStripContainer1";
            // 
            // toolStripContainer1.TopToolStripPanel
            // 
            this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStrip1);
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
            this.dgvLandedCosts.MultiSelect = false;
            this.dgvLandedCosts.Name = "dgvLandedCosts";
            this.dgvLandedCosts.RowHeadersVisible = false;
            this.dgvLandedCosts.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
            this.dgvLandedCosts.Size = new System.Drawing.Size(794, 187);
            this.dgvLandedCosts.TabIndex = 0;
            this.dgvLandedCosts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvLandedCosts_CellValidating);
            this.dgvLandedCosts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellEndEdit);
            this.dgvLandedCosts.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellClick);
            this.dgvLandedCosts.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellEnter);
            this.dgvLandedCosts.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvLandedCosts_CellContentClick);
            // 
            // toolStrip1
            // 
            this.toolStrip1.Dock = System.Windows.Forms.DockStyle.None;
            this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbAddLandedCost,
            this.tsbDeleteLandedCost,
            this.tsbRefresh});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(794, 25);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 0;
            // 
            // tsbAddLandedCost
            // 
            this.tsbAddLandedCost.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
            this.tsbAddLandedCost.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbAddLandedCost.Name = "tsbAddLandedCost";
            this.tsbAddLandedCost.Size = new System.Drawing.Size(49, 22);
            this.tsbAddLandedCost.Text = "Add";
            this.tsbAddLandedCost.Click += new System.EventHandler(this.tsbAddLandedCost_Click);
            // 
            // tsbDeleteLandedCost
            // 
            this.tsbDeleteLandedCost.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbDeleteLandedCost.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbDeleteLandedCost.Name = "tsbDeleteLandedCost";
            this.tsbDeleteLandedCost.Size = new System.Drawing.Size(60, 22);
            this.tsbDeleteLandedCost.Text = "Delete";
            this.tsbDeleteLandedCost.Click += new System.EventHandler(this.tsbDeleteLandedCost_Click);
            // 
            // tsbRefresh
            // 
            this.tsbRefresh.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbRefresh.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbRefresh.Name = "tsbRefresh";
            this.tsbRefresh.Size = new System.Drawing.Size(66, 22);
            this.tsbRefresh.Text = "Refresh";
            this.tsbRefresh.Click += new System.EventHandler(this.tsbRefresh_Click);
            // 
            // LandedCostControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Name = "LandedCostControl";
            this.Size = new System.Drawing.Size(800, 231);
            this.groupBox1.ResumeLayout(false);
            this.toolStripContainer1.ContentPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
            this.toolStripContainer1.TopToolStripPanel.PerformLayout();
            this.toolStripContainer1.ResumeLayout(false);
            this.toolStripContainer1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvLandedCosts)).EndInit();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGridView dgvLandedCosts;
        private System.Windows.Forms.ToolStripContainer toolStripContainer1;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton tsbAddLandedCost;
        private System.Windows.Forms.ToolStripButton tsbDeleteLandedCost;
        private System.Windows.Forms.ToolStripButton tsbRefresh;
    }
}
