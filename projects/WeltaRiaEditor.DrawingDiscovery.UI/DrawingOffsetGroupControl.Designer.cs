namespace WeltaRiaEditor.DrawingDiscovery.UI
{
    partial class DrawingOffsetGroupControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DrawingOffsetGroupControl));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.dgvCases = new System.Windows.Forms.DataGridView();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.picImage = new System.Windows.Forms.PictureBox();
            this.lblIllustration = new System.Windows.Forms.Label();
            this.pnlOffsets = new System.Windows.Forms.Panel();
            this.lblValues = new System.Windows.Forms.Label();
            this.pnlName = new System.Windows.Forms.Panel();
            this.tbxGroupName = new System.Windows.Forms.TextBox();
            this.lblGroupName = new System.Windows.Forms.Label();
            this.colmSeries = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colmProductType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colmShape = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colmBaseProductType = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.colmProductConfiguration = new System.Windows.Forms.DataGridViewComboBoxColumn();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvCases)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picImage)).BeginInit();
            this.pnlName.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            this.splitContainer1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.dgvCases);
            resources.ApplyResources(this.splitContainer1.Panel1, "splitContainer1.Panel1");
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
            resources.ApplyResources(this.splitContainer1.Panel2, "splitContainer1.Panel2");
            // 
            // dgvCases
            // 
            this.dgvCases.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvCases.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvCases.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmSeries,
            this.colmProductType,
            this.colmShape,
            this.colmBaseProductType,
            this.colmProductConfiguration});
            resources.ApplyResources(this.dgvCases, "dgvCases");
            this.dgvCases.Name = "dgvCases";
            this.dgvCases.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            // 
            // splitContainer2
            // 
            this.splitContainer2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer2, "splitContainer2");
            this.splitContainer2.Name = "splitContainer2";
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.picImage);
            this.splitContainer2.Panel1.Controls.Add(this.lblIllustration);
            resources.ApplyResources(this.splitContainer2.Panel1, "splitContainer2.Panel1");
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.pnlOffsets);
            this.splitContainer2.Panel2.Controls.Add(this.lblValues);
            resources.ApplyResources(this.splitContainer2.Panel2, "splitContainer2.Panel2");
            // 
            // picImage
            // 
            resources.ApplyResources(this.picImage, "picImage");
            this.picImage.Name = "picImage";
            this.picImage.TabStop = false;
            // 
            // lblIllustration
            // 
            resources.ApplyResources(this.lblIllustration, "lblIllustration");
            this.lblIllustration.Name = "lblIllustration";
            // 
            // pnlOffsets
            // 
            resources.ApplyResources(this.pnlOffsets, "pnlOffsets");
            this.pnlOffsets.Name = "pnlOffsets";
            // 
            // lblValues
            // 
            resources.ApplyResources(this.lblValues, "lblValues");
            this.lblValues.Name = "lblValues";
            // 
            // pnlName
            // 
            resources.ApplyResources(this.pnlName, "pnlName");
            this.pnlName.Controls.Add(this.tbxGroupName);
            this.pnlName.Controls.Add(this.lblGroupName);
            this.pnlName.Name = "pnlName";
            // 
            // tbxGroupName
            // 
            resources.ApplyResources(this.tbxGroupName, "tbxGroupName");
            this.tbxGroupName.Name = "tbxGroupName";
            // 
            // lblGroupName
            // 
            resources.ApplyResources(this.lblGroupName, "lblGroupName");
            this.lblGroupName.Name = "lblGroupName";
            // 
            // colmSeries
            // 
            resources.ApplyResources(this.colmSeries, "colmSeries");
            this.colmSeries.Name = "colmSeries";
            this.colmSeries.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmSeries.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colmProductType
            // 
            resources.ApplyResources(this.colmProductType, "colmProductType");
            this.colmProductType.Name = "colmProductType";
            this.colmProductType.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmProductType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colmShape
            // 
            resources.ApplyResources(this.colmShape, "colmShape");
            this.colmShape.Name = "colmShape";
            this.colmShape.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmShape.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colmBaseProductType
            // 
            resources.ApplyResources(this.colmBaseProductType, "colmBaseProductType");
            this.colmBaseProductType.Name = "colmBaseProductType";
            this.colmBaseProductType.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmBaseProductType.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colmProductConfiguration
            // 
            resources.ApplyResources(this.colmProductConfiguration, "colmProductConfiguration");
            this.colmProductConfiguration.Name = "colmProductConfiguration";
            this.colmProductConfiguration.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmProductConfiguration.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // DrawingOffsetGroupControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainer1);
            this.Controls.Add(this.pnlName);
            this.Name = "DrawingOffsetGroupControl";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvCases)).EndInit();
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel1.PerformLayout();
            this.splitContainer2.Panel2.ResumeLayout(false);
            this.splitContainer2.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
            this.splitContainer2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.picImage)).EndInit();
            this.pnlName.ResumeLayout(false);
            this.pnlName.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.DataGridView dgvCases;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.PictureBox picImage;
        private System.Windows.Forms.Panel pnlName;
        private System.Windows.Forms.TextBox tbxGroupName;
        private System.Windows.Forms.Label lblGroupName;
        private System.Windows.Forms.Label lblIllustration;
        private System.Windows.Forms.Label lblValues;
        private System.Windows.Forms.Panel pnlOffsets;
        private System.Windows.Forms.DataGridViewComboBoxColumn colmSeries;
        private System.Windows.Forms.DataGridViewComboBoxColumn colmProductType;
        private System.Windows.Forms.DataGridViewComboBoxColumn colmShape;
        private System.Windows.Forms.DataGridViewComboBoxColumn colmBaseProductType;
        private System.Windows.Forms.DataGridViewComboBoxColumn colmProductConfiguration;
    }
}
