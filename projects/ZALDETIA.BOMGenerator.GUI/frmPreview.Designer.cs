namespace ZALDETIA.BOMGenerator.GUI
{
    partial class frmPreview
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

        private void InitializeComponent()
        {
            this.trvPreview = new System.Windows.Forms.TreeView();
            this.lblPreviewedUnit = new System.Windows.Forms.Label();
            this.cbxWindowBaseUnits = new System.Windows.Forms.ComboBox();
            this.btnExpandAll = new System.Windows.Forms.Button();
            this.btnCollapseAll = new System.Windows.Forms.Button();
            this.btnExpandAllInstructions = new System.Windows.Forms.Button();
            this.btnExpandAllParts = new System.Windows.Forms.Button();
            this.cbxWrappingBaseUnits = new System.Windows.Forms.ComboBox();
            this.lblPreviewedWrapping = new System.Windows.Forms.Label();
            this.cbxMullBaseUnits = new System.Windows.Forms.ComboBox();
            this.lblPreviewedMull = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // trvPreview
            // 
            this.trvPreview.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.trvPreview.Location = new System.Drawing.Point(15, 117);
            this.trvPreview.Name = "trvPreview";
            this.trvPreview.Size = new System.Drawing.Size(483, 620);
            this.trvPreview.TabIndex = 0;
            // 
            // lblPreviewedUnit
            // 
            this.lblPreviewedUnit.AutoSize = true;
            this.lblPreviewedUnit.Location = new System.Drawing.Point(12, 9);
            this.lblPreviewedUnit.Name = "lblPreviewedUnit";
            this.lblPreviewedUnit.Size = new System.Drawing.Size(103, 13);
            this.lblPreviewedUnit.TabIndex = 1;
            this.lblPreviewedUnit.Text = "Previewed template:";
            // 
            // cbxWindowBaseUnits
            // 
            this.cbxWindowBaseUnits.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cbxWindowBaseUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxWindowBaseUnits.FormattingEnabled = true;
            this.cbxWindowBaseUnits.Location = new System.Drawing.Point(127, 6);
            this.cbxWindowBaseUnits.Name = "cbxWindowBaseUnits";
            this.cbxWindowBaseUnits.Size = new System.Drawing.Size(371, 21);
            this.cbxWindowBaseUnits.TabIndex = 2;
            this.cbxWindowBaseUnits.SelectedIndexChanged += new System.EventHandler(this.BaseUnitDropDown_SelectedIndexChanged);
            // 
            // btnExpandAll
            // 
            this.btnExpandAll.Location = new System.Drawing.Point(15, 88);
            this.btnExpandAll.Name = "btnExpandAll";
            this.btnExpandAll.Size = new System.Drawing.Size(75, 23);
            this.btnExpandAll.TabIndex = 3;
            this.btnExpandAll.Text = "Expand All";
            this.btnExpandAll.UseVisualStyleBackColor = true;
            this.btnExpandAll.Click += new System.EventHandler(this.btnExpandAll_Click);
            // 
            // btnCollapseAll
            // 
            this.btnCollapseAll.Location = new System.Drawing.Point(96, 88);
            this.btnCollapseAll.Name = "btnCollapseAll";
            this.btnCollapseAll.Size = new System.Drawing.Size(75, 23);
            this.btnCollapseAll.TabIndex = 4;
            this.btnCollapseAll.Text = "Collapse All";
            this.btnCollapseAll.UseVisualStyleBackColor = true;
            this.btnCollapseAll.Click += new System.EventHandler(this.btnCollapseAll_Click);
            // 
            // btnExpandAllInstructions
            // 
            this.btnExpandAllInstructions.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExpandAllInstructions.Location = new System.Drawing.Point(244, 88);
            this.btnExpandAllInstructions.Name = "btnExpandAllInstructions";
            this.btnExpandAllInstructions.Size = new System.Drawing.Size(124, 23);
            this.btnExpandAllInstructions.TabIndex = 5;
            this.btnExpandAllInstructions.Text = "Expand All Instructions";
            this.btnExpandAllInstructions.UseVisualStyleBackColor = true;
            this.btnExpandAllInstructions.Click += new System.EventHandler(this.btnExpandAllInstructions_Click);
            // 
            // btnExpandAllParts
            // 
            this.btnExpandAllParts.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnExpandAllParts.Location = new System.Drawing.Point(374, 88);
            this.btnExpandAllParts.Name = "btnExpandAllParts";
            this.btnExpandAllParts.Size = new System.Drawing.Size(124, 23);
            this.btnExpandAllParts.TabIndex = 6;
            this.btnExpandAllParts.Text = "Expand All Parts";
            this.btnExpandAllParts.UseVisualStyleBackColor = true;
            this.btnExpandAllParts.Click += new System.EventHandler(this.btnExpandAllParts_Click);
            // 
            // cbxWrappingBaseUnits
            // 
            this.cbxWrappingBaseUnits.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cbxWrappingBaseUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxWrappingBaseUnits.FormattingEnabled = true;
            this.cbxWrappingBaseUnits.Location = new System.Drawing.Point(127, 33);
            this.cbxWrappingBaseUnits.Name = "cbxWrappingBaseUnits";
            this.cbxWrappingBaseUnits.Size = new System.Drawing.Size(371, 21);
            this.cbxWrappingBaseUnits.TabIndex = 8;
            this.cbxWrappingBaseUnits.SelectedIndexChanged += new System.EventHandler(this.BaseUnitDropDown_SelectedIndexChanged);
            // 
            // lblPreviewedWrapping
            // 
            this.lblPreviewedWrapping.AutoSize = true;
            this.lblPreviewedWrapping.Location = new System.Drawing.Point(12, 36);
            this.lblPreviewedWrapping.Name = "lblPreviewedWrapping";
            this.lblPreviewedWrapping.Size = new System.Drawing.Size(106, 13);
            this.lblPreviewedWrapping.TabIndex = 7;
            this.lblPreviewedWrapping.Text = "Previewed wrapping:";
            // 
            // cbxMullBaseUnits
            // 
            this.cbxMullBaseUnits.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.cbxMullBaseUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cbxMullBaseUnits.FormattingEnabled = true;
            this.cbxMullBaseUnits.Location = new System.Drawing.Point(127, 61);
            this.cbxMullBaseUnits.Name = "cbxMullBaseUnits";
            this.cbxMullBaseUnits.Size = new System.Drawing.Size(371, 21);
            this.cbxMullBaseUnits.TabIndex = 10;
            this.cbxMullBaseUnits.SelectedIndexChanged += new System.EventHandler(this.BaseUnitDropDown_SelectedIndexChanged);
            // 
            // lblPreviewedMull
            // 
            this.lblPreviewedMull.AutoSize = true;
            this.lblPreviewedMull.Location = new System.Drawing.Point(12, 64);
            this.lblPreviewedMull.Name = "lblPreviewedMull";
            this.lblPreviewedMull.Size = new System.Drawing.Size(81, 13);
            this.lblPreviewedMull.TabIndex = 9;
            this.lblPreviewedMull.Text = "Previewed mull:";
            // 
            // frmPreview
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(517, 761);
            this.Controls.Add(this.cbxMullBaseUnits);
            this.Controls.Add(this.lblPreviewedMull);
            this.Controls.Add(this.cbxWrappingBaseUnits);
            this.Controls.Add(this.lblPreviewedWrapping);
            this.Controls.Add(this.btnExpandAllParts);
            this.Controls.Add(this.btnExpandAllInstructions);
            this.Controls.Add(this.btnCollapseAll);
            this.Controls.Add(this.btnExpandAll);
            this.Controls.Add(this.cbxWindowBaseUnits);
            this.Controls.Add(this.lblPreviewedUnit);
            this.Controls.Add(this.trvPreview);
            this.MinimizeBox = false;
            this.Name = "frmPreview";
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Multilevel BOM Previewer";
            this.Load += new System.EventHandler(this.frmPreview_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.TreeView trvPreview;
        private System.Windows.Forms.Label lblPreviewedUnit;
        private System.Windows.Forms.ComboBox cbxWindowBaseUnits;
        private System.Windows.Forms.Button btnExpandAll;
        private System.Windows.Forms.Button btnCollapseAll;
        private System.Windows.Forms.Button btnExpandAllInstructions;
        private System.Windows.Forms.Button btnExpandAllParts;
        private System.Windows.Forms.ComboBox cbxWrappingBaseUnits;
        private System.Windows.Forms.Label lblPreviewedWrapping;
        private System.Windows.Forms.ComboBox cbxMullBaseUnits;
        private System.Windows.Forms.Label lblPreviewedMull;
    }
}
