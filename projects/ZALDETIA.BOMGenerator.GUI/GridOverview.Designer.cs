namespace ZALDETIA.BOMGenerator.GUI
{
    partial class GridOverview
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
            this.dgvMainGrid = new System.Windows.Forms.DataGridView();
            this.ttMain = new System.Windows.Forms.ToolTip(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMainGrid)).BeginInit();
            this.SuspendLayout();
            // 
            // dgvMainGrid
            // 
            this.dgvMainGrid.AllowUserToAddRows = false;
            this.dgvMainGrid.AllowUserToDeleteRows = false;
            this.dgvMainGrid.AllowUserToResizeRows = false;
            this.dgvMainGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells;
            this.dgvMainGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvMainGrid.ColumnHeadersVisible = false;
            this.dgvMainGrid.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvMainGrid.Location = new System.Drawing.Point(0, 0);
            this.dgvMainGrid.Name = "dgvMainGrid";
            this.dgvMainGrid.ReadOnly = true;
            this.dgvMainGrid.RowHeadersVisible = false;
            this.dgvMainGrid.Size = new System.Drawing.Size(858, 610);
            this.dgvMainGrid.TabIndex = 0;
            // 
            // ttMain
            // 
            this.ttMain.ToolTipTitle = "Assignment Descriptions";
            // 
            // GridOverview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dgvMainGrid);
            this.Name = "GridOverview";
            this.Size = new System.Drawing.Size(858, 610);
            this.Load += new System.EventHandler(this.GridOverview_Load);
            ((System.ComponentModel.ISupportInitialize)(this.dgvMainGrid)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.DataGridView dgvMainGrid;
        private System.Windows.Forms.ToolTip ttMain;
    }
}
