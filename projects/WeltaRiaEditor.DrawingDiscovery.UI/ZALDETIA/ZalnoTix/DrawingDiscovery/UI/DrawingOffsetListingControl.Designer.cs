namespace ZALDETIA.ZalnoTix.DrawingDiscovery.UI
{
    partial class DrawingOffsetListingControl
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
            if(disposing && (components != null))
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DrawingOffsetListingControl));
            this.dgvOffsets = new System.Windows.Forms.DataGridView();
            this.colmOffsetType = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmOffset = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.panel1 = new System.Windows.Forms.Panel();
            this.lblListingHeader = new System.Windows.Forms.Label();
            ((System.ComponentModel.ISupportInitialize) (this.dgvOffsets)).BeginInit();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvOffsets
            // 
            this.dgvOffsets.AllowUserToAddRows = false;
            this.dgvOffsets.AllowUserToDeleteRows = false;
            this.dgvOffsets.AllowUserToResizeRows = false;
            this.dgvOffsets.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvOffsets.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvOffsets.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmOffsetType,           this.colmOffset});
            resources.ApplyResources(this.dgvOffsets, "dgvOffsets");
            this.dgvOffsets.MultiSelect = false;
            this.dgvOffsets.Name = "dgvOffsets";
            this.dgvOffsets.RowHeadersVisible = false;
            this.dgvOffsets.CellFormatting += new System.Windows.Forms.DataGridViewCellFormattingEventHandler(this.dgvOffsets_CellFormatting);
            this.dgvOffsets.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgvOffsets_CellValidating);
            this.dgvOffsets.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvOffsets_CellValueChanged);
            // 
            // colmOffsetType
            // 
            this.colmOffsetType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.colmOffsetType, "colmOffsetType");
            this.colmOffsetType.Name = "colmOffsetType";
            this.colmOffsetType.ReadOnly = true;
            // 
            // colmOffset
            // 
            this.colmOffset.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.None;
            resources.ApplyResources(this.colmOffset, "colmOffset");
            this.colmOffset.Name = "colmOffset";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.lblListingHeader);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // lblListingHeader
            // 
            resources.ApplyResources(this.lblListingHeader, "lblListingHeader");
            this.lblListingHeader.Name = "lblListingHeader";
            // 
            // DrawingOffsetListingControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.dgvOffsets);
            this.Controls.Add(this.panel1);
            this.Name = "DrawingOffsetListingControl";
            ((System.ComponentModel.ISupportInitialize) (this.dgvOffsets)).EndInit();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        private System.Windows.Forms.DataGridView dgvOffsets;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmOffsetType;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmOffset;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Label lblListingHeader;
    }
}
