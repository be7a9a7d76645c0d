namespace ZALDETIA.ItemMasterControl
{
    partial class CtrlForecastingPartInfo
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
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            this.dgvUsage = new System.Windows.Forms.DataGridView();
            this.colDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colDocument = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colConsumedQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colPurchasedQty = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colRunningTotal = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.groupBoxPastDueSummary = new System.Windows.Forms.GroupBox();
            this.labelTotal = new System.Windows.Forms.Label();
            this.lblTotalCurrent = new System.Windows.Forms.Label();
            this.lblPurchasePastDue = new System.Windows.Forms.Label();
            this.labelPurchasesPastDue = new System.Windows.Forms.Label();
            this.lblProdPastDue = new System.Windows.Forms.Label();
            this.labelProductionPastDue = new System.Windows.Forms.Label();
            this.lblCurrentOnHandQty = new System.Windows.Forms.Label();
            this.labelAvailable = new System.Windows.Forms.Label();
            this.labelReorderPoint = new System.Windows.Forms.Label();
            this.lblReorderPoint = new System.Windows.Forms.Label();
            this.textBoxDescription = new System.Windows.Forms.TextBox();
            this.splitContainerForecast = new System.Windows.Forms.SplitContainer();
            this.gbLegend = new System.Windows.Forms.GroupBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.panel3 = new System.Windows.Forms.Panel();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel1 = new System.Windows.Forms.Panel();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUsage)).BeginInit();
            this.groupBoxPastDueSummary.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerForecast)).BeginInit();
            this.splitContainerForecast.Panel1.SuspendLayout();
            this.splitContainerForecast.Panel2.SuspendLayout();
            this.splitContainerForecast.SuspendLayout();
            this.gbLegend.SuspendLayout();
            this.SuspendLayout();
            // 
            // dgvUsage
            // 
            this.dgvUsage.AllowUserToAddRows = false;
            this.dgvUsage.AllowUserToDeleteRows = false;
            this.dgvUsage.AllowUserToResizeRows = false;
            this.dgvUsage.BackgroundColor = System.Drawing.Color.White;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvUsage.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvUsage.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing;
            this.dgvUsage.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colDate,
            this.colDocument,
            this.colConsumedQty,
            this.colPurchasedQty,
            this.colRunningTotal});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvUsage.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvUsage.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvUsage.Location = new System.Drawing.Point(0, 0);
            this.dgvUsage.Name = "dgvUsage";
            this.dgvUsage.ReadOnly = true;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvUsage.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvUsage.RowHeadersVisible = false;
            this.dgvUsage.Size = new System.Drawing.Size(454, 277);
            this.dgvUsage.TabIndex = 15;
            // 
            // colDate
            // 
            this.colDate.HeaderText = "Date";
            this.colDate.Name = "colDate";
            this.colDate.ReadOnly = true;
            this.colDate.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            this.colDate.Width = 75;
            // 
            // colDocument
            // 
            this.colDocument.HeaderText = "Document #";
            this.colDocument.Name = "colDocument";
            this.colDocument.ReadOnly = true;
            this.colDocument.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // colConsumedQty
            // 
            this.colConsumedQty.HeaderText = "Demand";
            this.colConsumedQty.Name = "colConsumedQty";
            this.colConsumedQty.ReadOnly = true;
            this.colConsumedQty.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // colPurchasedQty
            // 
            this.colPurchasedQty.HeaderText = "Ordered";
            this.colPurchasedQty.Name = "colPurchasedQty";
            this.colPurchasedQty.ReadOnly = true;
            this.colPurchasedQty.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // colRunningTotal
            // 
            this.colRunningTotal.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.colRunningTotal.HeaderText = "Forecast";
            this.colRunningTotal.Name = "colRunningTotal";
            this.colRunningTotal.ReadOnly = true;
            this.colRunningTotal.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable;
            // 
            // groupBoxPastDueSummary
            // 
            this.groupBoxPastDueSummary.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.groupBoxPastDueSummary.Controls.Add(this.labelTotal);
            this.groupBoxPastDueSummary.Controls.Add(this.lblTotalCurrent);
            this.groupBoxPastDueSummary.Controls.Add(this.lblPurchasePastDue);
            this.groupBoxPastDueSummary.Controls.Add(this.labelPurchasesPastDue);
            this.groupBoxPastDueSummary.Controls.Add(this.lblProdPastDue);
            this.groupBoxPastDueSummary.Controls.Add(this.labelProductionPastDue);
            this.groupBoxPastDueSummary.Controls.Add(this.lblCurrentOnHandQty);
            this.groupBoxPastDueSummary.Controls.Add(this.labelAvailable);
            this.groupBoxPastDueSummary.Location = new System.Drawing.Point(3, 3);
            this.groupBoxPastDueSummary.Name = "groupBoxPastDueSummary";
            this.groupBoxPastDueSummary.Size = new System.Drawing.Size(292, 132);
            this.groupBoxPastDueSummary.TabIndex = 14;
            this.groupBoxPastDueSummary.TabStop = false;
            this.groupBoxPastDueSummary.Text = "Past Due Summary";
            // 
            // labelTotal
            // 
            this.labelTotal.AutoSize = true;
            this.labelTotal.Location = new System.Drawing.Point(8, 104);
            this.labelTotal.Name = "labelTotal";
            this.labelTotal.Size = new System.Drawing.Size(34, 13);
            this.labelTotal.TabIndex = 16;
            this.labelTotal.Text = "Total:";
            // 
            // lblTotalCurrent
            // 
            this.lblTotalCurrent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblTotalCurrent.BackColor = System.Drawing.Color.White;
            this.lblTotalCurrent.Location = new System.Drawing.Point(160, 104);
            this.lblTotalCurrent.Name = "lblTotalCurrent";
            this.lblTotalCurrent.Size = new System.Drawing.Size(126, 17);
            this.lblTotalCurrent.TabIndex = 15;
            this.lblTotalCurrent.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // lblPurchasePastDue
            // 
            this.lblPurchasePastDue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPurchasePastDue.BackColor = System.Drawing.Color.White;
            this.lblPurchasePastDue.Location = new System.Drawing.Point(160, 76);
            this.lblPurchasePastDue.Name = "lblPurchasePastDue";
            this.lblPurchasePastDue.Size = new System.Drawing.Size(126, 17);
            this.lblPurchasePastDue.TabIndex = 14;
            this.lblPurchasePastDue.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelPurchasesPastDue
            // 
            this.labelPurchasesPastDue.AutoSize = true;
            this.labelPurchasesPastDue.Location = new System.Drawing.Point(8, 76);
            this.labelPurchasesPastDue.Name = "labelPurchasesPastDue";
            this.labelPurchasesPastDue.Size = new System.Drawing.Size(152, 13);
            this.labelPurchasesPastDue.TabIndex = 13;
            this.labelPurchasesPastDue.Text = "Purchases/Int Reqs Past Due:";
            // 
            // lblProdPastDue
            // 
            this.lblProdPastDue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblProdPastDue.BackColor = System.Drawing.Color.White;
            this.lblProdPastDue.Location = new System.Drawing.Point(160, 48);
            this.lblProdPastDue.Name = "lblProdPastDue";
            this.lblProdPastDue.Size = new System.Drawing.Size(126, 17);
            this.lblProdPastDue.TabIndex = 12;
            this.lblProdPastDue.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelProductionPastDue
            // 
            this.labelProductionPastDue.AutoSize = true;
            this.labelProductionPastDue.Location = new System.Drawing.Point(8, 48);
            this.labelProductionPastDue.Name = "labelProductionPastDue";
            this.labelProductionPastDue.Size = new System.Drawing.Size(108, 13);
            this.labelProductionPastDue.TabIndex = 11;
            this.labelProductionPastDue.Text = "Production Past Due:";
            // 
            // lblCurrentOnHandQty
            // 
            this.lblCurrentOnHandQty.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblCurrentOnHandQty.BackColor = System.Drawing.Color.White;
            this.lblCurrentOnHandQty.Location = new System.Drawing.Point(160, 20);
            this.lblCurrentOnHandQty.Name = "lblCurrentOnHandQty";
            this.lblCurrentOnHandQty.Size = new System.Drawing.Size(126, 17);
            this.lblCurrentOnHandQty.TabIndex = 10;
            this.lblCurrentOnHandQty.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // labelAvailable
            // 
            this.labelAvailable.AutoSize = true;
            this.labelAvailable.Location = new System.Drawing.Point(8, 20);
            this.labelAvailable.Name = "labelAvailable";
            this.labelAvailable.Size = new System.Drawing.Size(90, 13);
            this.labelAvailable.TabIndex = 9;
            this.labelAvailable.Text = "Current On Hand:";
            // 
            // labelReorderPoint
            // 
            this.labelReorderPoint.AutoSize = true;
            this.labelReorderPoint.Location = new System.Drawing.Point(11, 142);
            this.labelReorderPoint.Name = "labelReorderPoint";
            this.labelReorderPoint.Size = new System.Drawing.Size(75, 13);
            this.labelReorderPoint.TabIndex = 17;
            this.labelReorderPoint.Text = "Reorder Point:";
            // 
            // lblReorderPoint
            // 
            this.lblReorderPoint.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblReorderPoint.BackColor = System.Drawing.Color.White;
            this.lblReorderPoint.Location = new System.Drawing.Point(160, 142);
            this.lblReorderPoint.Name = "lblReorderPoint";
            this.lblReorderPoint.Size = new System.Drawing.Size(126, 17);
            this.lblReorderPoint.TabIndex = 16;
            this.lblReorderPoint.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // textBoxDescription
            // 
            this.textBoxDescription.Dock = System.Windows.Forms.DockStyle.Top;
            this.textBoxDescription.Location = new System.Drawing.Point(0, 0);
            this.textBoxDescription.Multiline = true;
            this.textBoxDescription.Name = "textBoxDescription";
            this.textBoxDescription.ReadOnly = true;
            this.textBoxDescription.Size = new System.Drawing.Size(758, 37);
            this.textBoxDescription.TabIndex = 18;
            // 
            // splitContainerForecast
            // 
            this.splitContainerForecast.Dock = System.Windows.Forms.DockStyle.Fill;
            this.splitContainerForecast.Location = new System.Drawing.Point(0, 37);
            this.splitContainerForecast.Name = "splitContainerForecast";
            // 
            // splitContainerForecast.Panel1
            // 
            this.splitContainerForecast.Panel1.Controls.Add(this.gbLegend);
            this.splitContainerForecast.Panel1.Controls.Add(this.groupBoxPastDueSummary);
            this.splitContainerForecast.Panel1.Controls.Add(this.labelReorderPoint);
            this.splitContainerForecast.Panel1.Controls.Add(this.lblReorderPoint);
            // 
            // splitContainerForecast.Panel2
            // 
            this.splitContainerForecast.Panel2.Controls.Add(this.dgvUsage);
            this.splitContainerForecast.Size = new System.Drawing.Size(758, 277);
            this.splitContainerForecast.SplitterDistance = 300;
            this.splitContainerForecast.TabIndex = 19;
            // 
            // gbLegend
            // 
            this.gbLegend.Controls.Add(this.label3);
            this.gbLegend.Controls.Add(this.label2);
            this.gbLegend.Controls.Add(this.label1);
            this.gbLegend.Controls.Add(this.panel3);
            this.gbLegend.Controls.Add(this.panel2);
            this.gbLegend.Controls.Add(this.panel1);
            this.gbLegend.Location = new System.Drawing.Point(14, 162);
            this.gbLegend.Name = "gbLegend";
            this.gbLegend.Size = new System.Drawing.Size(227, 109);
            this.gbLegend.TabIndex = 18;
            this.gbLegend.TabStop = false;
            this.gbLegend.Text = "Legend";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(53, 84);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(104, 13);
            this.label3.TabIndex = 5;
            this.label3.Text = "Below Reorder Point";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(53, 54);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(51, 13);
            this.label2.TabIndex = 4;
            this.label2.Text = "Past Due";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(53, 24);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(51, 13);
            this.label1.TabIndex = 3;
            this.label1.Text = "Complete";
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.OrangeRed;
            this.panel3.Location = new System.Drawing.Point(6, 79);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(41, 24);
            this.panel3.TabIndex = 2;
            // 
            // panel2
            // 
            this.panel2.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(255)))), ((int)(((byte)(255)))), ((int)(((byte)(128)))));
            this.panel2.Location = new System.Drawing.Point(6, 49);
            this.panel2.Name = "panel2";
            this.panel2.Size = new System.Drawing.Size(41, 24);
            this.panel2.TabIndex = 1;
            // 
            // panel1
            // 
            this.panel1.BackColor = System.Drawing.Color.LightGray;
            this.panel1.Location = new System.Drawing.Point(6, 19);
            this.panel1.Name = "panel1";
            this.panel1.Size = new System.Drawing.Size(41, 24);
            this.panel1.TabIndex = 0;
            // 
            // CtrlForecastingPartInfo
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainerForecast);
            this.Controls.Add(this.textBoxDescription);
            this.MinimumSize = new System.Drawing.Size(758, 314);
            this.Name = "CtrlForecastingPartInfo";
            this.Size = new System.Drawing.Size(758, 314);
            ((System.ComponentModel.ISupportInitialize)(this.dgvUsage)).EndInit();
            this.groupBoxPastDueSummary.ResumeLayout(false);
            this.groupBoxPastDueSummary.PerformLayout();
            this.splitContainerForecast.Panel1.ResumeLayout(false);
            this.splitContainerForecast.Panel1.PerformLayout();
            this.splitContainerForecast.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerForecast)).EndInit();
            this.splitContainerForecast.ResumeLayout(false);
            this.gbLegend.ResumeLayout(false);
            this.gbLegend.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.DataGridView dgvUsage;
        private System.Windows.Forms.GroupBox groupBoxPastDueSummary;
        private System.Windows.Forms.Label labelTotal;
        private System.Windows.Forms.Label lblTotalCurrent;
        private System.Windows.Forms.Label lblPurchasePastDue;
        private System.Windows.Forms.Label labelPurchasesPastDue;
        private System.Windows.Forms.Label lblProdPastDue;
        private System.Windows.Forms.Label labelProductionPastDue;
        private System.Windows.Forms.Label lblCurrentOnHandQty;
        private System.Windows.Forms.Label labelAvailable;
        private System.Windows.Forms.Label labelReorderPoint;
        private System.Windows.Forms.Label lblReorderPoint;
        private System.Windows.Forms.TextBox textBoxDescription;
        private System.Windows.Forms.SplitContainer splitContainerForecast;
        private System.Windows.Forms.DataGridViewTextBoxColumn colDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn colDocument;
        private System.Windows.Forms.DataGridViewTextBoxColumn colConsumedQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn colPurchasedQty;
        private System.Windows.Forms.DataGridViewTextBoxColumn colRunningTotal;
        private System.Windows.Forms.GroupBox gbLegend;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Panel panel1;
    }
}
