namespace ZALDETIA.SchedulerNET
{
    using System.ComponentModel;
    using System.Drawing;
    using System.Windows.Forms;

    /// <summary>
    /// DiscountControl class
    /// </summary>
    public partial class DiscountControl : UserControl
    {
        /// <summary>
        /// Container for the components 
        /// </summary>
        private IContainer components = null;

        /// <summary>
        /// Panel that holds the Discount Grid
        /// </summary>
        private Panel panel1;

        /// <summary>
        /// DataGridView to display the Discounts on a part
        /// </summary>
        private DataGridView dgvDiscounts;

        /// <summary>
        /// Panel that holds a toolstrip
        /// </summary>
        private Panel panel3;

        /// <summary>
        /// Panel that the Add, Delete, and Refresh button live in
        /// </summary>
        private Panel panel2;

        /// <summary>
        /// ToolStrip
        /// </summary>
        private ToolStrip toolStrip1;

        /// <summary>
        /// Tool strip button for adding a new discount
        /// </summary>
        private ToolStripButton tsbtnAddDiscount;

        /// <summary>
        /// Tool strip button for deleting a discount
        /// </summary>
        private ToolStripButton tsbtnDeleteDiscount;

        /// <summary>
        /// Tool strip button for refreshing the discount grid
        /// </summary>
        private ToolStripButton tsbtnRefreshDiscounts;

        /// <summary>
        /// Releases all resources used by the control.
        /// </summary>
        /// <param name="disposing">A value indicating whether managed resources should be released.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        /// <summary>
        /// Initializes the discount control's members
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.dgvDiscounts = new System.Windows.Forms.DataGridView();
            this.panel2 = new System.Windows.Forms.Panel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.tsbtnAddDiscount = new System.Windows.Forms.ToolStripButton();
            this.tsbtnDeleteDiscount = new System.Windows.Forms.ToolStripButton();
            this.tsbtnRefreshDiscounts = new System.Windows.Forms.ToolStripButton();
            this.panel1.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvDiscounts)).BeginInit();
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
            this.panel3.Controls.Add(this.dgvDiscounts);
            this.panel3.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panel3.Location = new System.Drawing.Point(0, 27);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(800, 204);
            this.panel3.TabIndex = 6;
            // 
            // dgvDiscounts
            // 
            this.dgvDiscounts.AllowUserToAddRows = false;
            this.dgvDiscounts.AllowUserToDeleteRows = false;
            this.dgvDiscounts.AllowUserToResizeRows = false;
            this.dgvDiscounts.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvDiscounts.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvDiscounts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvDiscounts.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvDiscounts.Location = new System.Drawing.Point(0, 0);
            this.dgvDiscounts.Name = "dgvDiscounts";
            this.dgvDiscounts.RowHeadersVisible = false;
            this.dgvDiscounts.Size = new System.Drawing.Size(800, 204);
            this.dgvDiscounts.TabIndex = 2;
            this.dgvDiscounts.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvDiscounts_CellLeave);
            this.dgvDiscounts.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvDiscounts_CellFormatting);
            this.dgvDiscounts.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvDiscounts_CellValidating);
            this.dgvDiscounts.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvDiscounts_CellEndEdit);
            this.dgvDiscounts.CellClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvDiscounts_CellClick);
            this.dgvDiscounts.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgvDiscounts_EditingControlShowing);
            this.dgvDiscounts.CellEnter += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvDiscounts_CellEnter);
            this.dgvDiscounts.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvDiscounts_CellContentClick);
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
            this.tsbtnAddDiscount,
            this.tsbtnDeleteDiscount,
            this.tsbtnRefreshDiscounts});
            this.toolStrip1.Location = new System.Drawing.Point(0, 0);
            this.toolStrip1.Name = "toolStrip1";
            this.toolStrip1.Size = new System.Drawing.Size(800, 27);
            this.toolStrip1.Stretch = true;
            this.toolStrip1.TabIndex = 2;
            // 
            // tsbtnAddDiscount
            // 
            this.tsbtnAddDiscount.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPNew;
            this.tsbtnAddDiscount.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnAddDiscount.Name = "tsbtnAddDiscount";
            this.tsbtnAddDiscount.Size = new System.Drawing.Size(49, 24);
            this.tsbtnAddDiscount.Text = "Add";
            this.tsbtnAddDiscount.Click += new System.EventHandler(this.tsbAddDiscount_Click);
            // 
            // tsbtnDeleteDiscount
            // 
            this.tsbtnDeleteDiscount.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPDelete;
            this.tsbtnDeleteDiscount.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnDeleteDiscount.Name = "tsbtnDeleteDiscount";
            this.tsbtnDeleteDiscount.Size = new System.Drawing.Size(60, 24);
            this.tsbtnDeleteDiscount.Text = "Delete";
            this.tsbtnDeleteDiscount.Click += new System.EventHandler(this.tsbDeleteDiscount_Click);
            // 
            // tsbtnRefreshDiscounts
            // 
            this.tsbtnRefreshDiscounts.Image = global::ZALDETIA.SchedulerNET.Properties.Resources.XPRefresh;
            this.tsbtnRefreshDiscounts.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.tsbtnRefreshDiscounts.Name = "tsbtnRefreshDiscounts";
            this.tsbtnRefreshDiscounts.Size = new System.Drawing.Size(66, 24);
            this.tsbtnRefreshDiscounts.Text = "Refresh";
            this.tsbtnRefreshDiscounts.Click += new System.EventHandler(this.tsbRefresh_Click);
            // 
            // DiscountControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel1);
            this.Name = "DiscountControl";
            this.Size = new System.Drawing.Size(800, 231);
            this.panel1.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvDiscounts)).EndInit();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.ResumeLayout(false);
        }
    }
}
