namespace ZALDETIA.SchedulerNET.BarCoding
{
    partial class SpecialOrderPartDetailsByLI
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        #region Component Designer generated code

        /// <summary>
        /// Required method for Designer support
        /// </summary>
        private void InitializeComponent()
        {
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnClosePO = new System.Windows.Forms.Button();
            this.lblStatus = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lblBranchZipCode = new System.Windows.Forms.Label();
            this.lblBranchState = new System.Windows.Forms.Label();
            this.lvPurchasedParts = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.chPartNumber = new System.Windows.Forms.ColumnHeader();
            this.chVendorPartNumber = new System.Windows.Forms.ColumnHeader();
            this.chDescription = new System.Windows.Forms.ColumnHeader();
            this.chQuantity = new System.Windows.Forms.ColumnHeader();
            this.chReceivedQuantity = new System.Windows.Forms.ColumnHeader();
            this.chWorkorderNumber = new System.Windows.Forms.ColumnHeader();
            this.chSONumber = new System.Windows.Forms.ColumnHeader();
            this.chClientName = new System.Windows.Forms.ColumnHeader();
            this.lblPurchaseOrderNumber = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.lblBranchCity = new System.Windows.Forms.Label();
            this.lblBranchAddress1 = new System.Windows.Forms.Label();
            this.lblBranchAddress2 = new System.Windows.Forms.Label();
            this.lblBranchName = new System.Windows.Forms.Label();
            this.lblVendorName = new System.Windows.Forms.Label();
            this.lblPurchaseDate = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.chLocation = new System.Windows.Forms.ColumnHeader();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnClosePO);
            this.groupBox1.Controls.Add(this.lblStatus);
            this.groupBox1.Controls.Add(this.label4);
            this.groupBox1.Controls.Add(this.label3);
            this.groupBox1.Controls.Add(this.lblBranchZipCode);
            this.groupBox1.Controls.Add(this.lblBranchState);
            this.groupBox1.Controls.Add(this.lvPurchasedParts);
            this.groupBox1.Controls.Add(this.lblPurchaseOrderNumber);
            this.groupBox1.Controls.Add(this.label11);
            this.groupBox1.Controls.Add(this.lblBranchCity);
            this.groupBox1.Controls.Add(this.lblBranchAddress1);
            this.groupBox1.Controls.Add(this.lblBranchAddress2);
            this.groupBox1.Controls.Add(this.lblBranchName);
            this.groupBox1.Controls.Add(this.lblVendorName);
            this.groupBox1.Controls.Add(this.lblPurchaseDate);
            this.groupBox1.Controls.Add(this.label5);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Controls.Add(this.label1);
            this.groupBox1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.groupBox1.Location = new System.Drawing.Point(0, 0);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(780, 440);
            this.groupBox1.TabIndex = 5;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Details";
            this.groupBox1.Enter += new System.EventHandler(this.groupBox1_Enter);
            // 
            // btnClosePO
            // 
            this.btnClosePO.Enabled = false;
            this.btnClosePO.Location = new System.Drawing.Point(697, 408);
            this.btnClosePO.Name = "btnClosePO";
            this.btnClosePO.Size = new System.Drawing.Size(75, 23);
            this.btnClosePO.TabIndex = 38;
            this.btnClosePO.Text = "Close PO";
            this.btnClosePO.Click += new System.EventHandler(this.btnClosePO_Click);
            // 
            // lblStatus
            // 
            this.lblStatus.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblStatus.Location = new System.Drawing.Point(120, 184);
            this.lblStatus.Name = "lblStatus";
            this.lblStatus.Size = new System.Drawing.Size(641, 20);
            this.lblStatus.TabIndex = 33;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(8, 184);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(40, 13);
            this.label4.TabIndex = 32;
            this.label4.Text = "Status:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(8, 214);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(88, 13);
            this.label3.TabIndex = 31;
            this.label3.Text = "Purchased Parts:";
            // 
            // lblBranchZipCode
            // 
            this.lblBranchZipCode.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchZipCode.Location = new System.Drawing.Point(384, 144);
            this.lblBranchZipCode.Name = "lblBranchZipCode";
            this.lblBranchZipCode.Size = new System.Drawing.Size(380, 23);
            this.lblBranchZipCode.TabIndex = 30;
            this.lblBranchZipCode.Click += new System.EventHandler(this.lblBranchZipCode_Click);
            // 
            // lblBranchState
            // 
            this.lblBranchState.Location = new System.Drawing.Point(282, 144);
            this.lblBranchState.Name = "lblBranchState";
            this.lblBranchState.Size = new System.Drawing.Size(100, 23);
            this.lblBranchState.TabIndex = 29;
            // 
            // lvPurchasedParts
            // 
            this.lvPurchasedParts.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lvPurchasedParts.BackColor = System.Drawing.SystemColors.Control;
            this.lvPurchasedParts.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1,
            this.chPartNumber,
            this.chVendorPartNumber,
            this.chDescription,
            this.chQuantity,
            this.chReceivedQuantity,
            this.chWorkorderNumber,
            this.chSONumber,
            this.chClientName});
            this.lvPurchasedParts.FullRowSelect = true;
            this.lvPurchasedParts.HideSelection = false;
            this.lvPurchasedParts.Location = new System.Drawing.Point(8, 234);
            this.lvPurchasedParts.MultiSelect = false;
            this.lvPurchasedParts.Name = "lvPurchasedParts";
            this.lvPurchasedParts.Size = new System.Drawing.Size(764, 168);
            this.lvPurchasedParts.TabIndex = 26;
            this.lvPurchasedParts.TabStop = false;
            this.lvPurchasedParts.UseCompatibleStateImageBehavior = false;
            this.lvPurchasedParts.View = System.Windows.Forms.View.Details;
            this.lvPurchasedParts.SelectedIndexChanged += new System.EventHandler(this.lvPurchasedParts_SelectedIndexChanged);
            this.lvPurchasedParts.Leave += new System.EventHandler(this.lvPurchasedParts_Leave);
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "Line#";
            this.columnHeader1.Width = 40;
            // 
            // chPartNumber
            // 
            this.chPartNumber.Text = "Part Number";
            this.chPartNumber.Width = 80;
            // 
            // chVendorPartNumber
            // 
            this.chVendorPartNumber.Text = "Vendor Part";
            this.chVendorPartNumber.Width = 80;
            // 
            // chDescription
            // 
            this.chDescription.Text = "Description";
            this.chDescription.Width = 200;
            // 
            // chQuantity
            // 
            this.chQuantity.Text = "Total Qty";
            // 
            // chReceivedQuantity
            // 
            this.chReceivedQuantity.Text = "Received";
            // 
            // chWorkorderNumber
            // 
            this.chWorkorderNumber.Text = "WO#";
            this.chWorkorderNumber.Width = 80;
            // 
            // chSONumber
            // 
            this.chSONumber.Text = "SO#";
            this.chSONumber.Width = 80;
            // 
            // chClientName
            // 
            this.chClientName.Text = "Client";
            this.chClientName.Width = 80;
            // 
            // lblPurchaseOrderNumber
            // 
            this.lblPurchaseOrderNumber.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPurchaseOrderNumber.Location = new System.Drawing.Point(120, 24);
            this.lblPurchaseOrderNumber.Name = "lblPurchaseOrderNumber";
            this.lblPurchaseOrderNumber.Size = new System.Drawing.Size(644, 20);
            this.lblPurchaseOrderNumber.TabIndex = 18;
            // 
            // label11
            // 
            this.label11.Location = new System.Drawing.Point(8, 24);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(96, 20);
            this.label11.TabIndex = 17;
            this.label11.Text = "PO #:";
            // 
            // lblBranchCity
            // 
            this.lblBranchCity.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchCity.Location = new System.Drawing.Point(120, 144);
            this.lblBranchCity.Name = "lblBranchCity";
            this.lblBranchCity.Size = new System.Drawing.Size(378, 23);
            this.lblBranchCity.TabIndex = 13;
            // 
            // lblBranchAddress1
            // 
            this.lblBranchAddress1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchAddress1.Location = new System.Drawing.Point(120, 104);
            this.lblBranchAddress1.Name = "lblBranchAddress1";
            this.lblBranchAddress1.Size = new System.Drawing.Size(644, 20);
            this.lblBranchAddress1.TabIndex = 12;
            // 
            // lblBranchAddress2
            // 
            this.lblBranchAddress2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchAddress2.Location = new System.Drawing.Point(120, 124);
            this.lblBranchAddress2.Name = "lblBranchAddress2";
            this.lblBranchAddress2.Size = new System.Drawing.Size(644, 20);
            this.lblBranchAddress2.TabIndex = 11;
            // 
            // lblBranchName
            // 
            this.lblBranchName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblBranchName.Location = new System.Drawing.Point(120, 84);
            this.lblBranchName.Name = "lblBranchName";
            this.lblBranchName.Size = new System.Drawing.Size(644, 20);
            this.lblBranchName.TabIndex = 10;
            // 
            // lblVendorName
            // 
            this.lblVendorName.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblVendorName.Location = new System.Drawing.Point(120, 64);
            this.lblVendorName.Name = "lblVendorName";
            this.lblVendorName.Size = new System.Drawing.Size(644, 20);
            this.lblVendorName.TabIndex = 9;
            this.lblVendorName.Click += new System.EventHandler(this.lblVendorName_Click);
            // 
            // lblPurchaseDate
            // 
            this.lblPurchaseDate.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lblPurchaseDate.Location = new System.Drawing.Point(120, 44);
            this.lblPurchaseDate.Name = "lblPurchaseDate";
            this.lblPurchaseDate.Size = new System.Drawing.Size(644, 20);
            this.lblPurchaseDate.TabIndex = 8;
            // 
            // label5
            // 
            this.label5.Location = new System.Drawing.Point(8, 84);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(96, 20);
            this.label5.TabIndex = 4;
            this.label5.Text = "Shipping Address:";
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 44);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(96, 20);
            this.label2.TabIndex = 1;
            this.label2.Text = "Purchase Date:";
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 64);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(96, 20);
            this.label1.TabIndex = 0;
            this.label1.Text = "Vendor Name:";
            // 
            // chLocation
            // 
            this.chLocation.Text = "Location";
            // 
            // SpecialOrderPartDetailsByLI
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Name = "SpecialOrderPartDetailsByLI";
            this.Size = new System.Drawing.Size(780, 440);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label lblPurchaseOrderNumber;
        private System.Windows.Forms.Label lblBranchCity;
        private System.Windows.Forms.Label lblBranchAddress1;
        private System.Windows.Forms.Label lblBranchAddress2;
        private System.Windows.Forms.Label lblBranchName;
        private System.Windows.Forms.Label lblVendorName;
        private System.Windows.Forms.Label lblPurchaseDate;
        private System.Windows.Forms.ListView lvPurchasedParts;
        private System.Windows.Forms.ColumnHeader chPartNumber;
        private System.Windows.Forms.ColumnHeader chVendorPartNumber;
        private System.Windows.Forms.ColumnHeader chDescription;
        private System.Windows.Forms.ColumnHeader chQuantity;
        private System.Windows.Forms.ColumnHeader chReceivedQuantity;
        private System.Windows.Forms.Label lblBranchState;
        private System.Windows.Forms.Label lblBranchZipCode;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.ColumnHeader chLocation;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblStatus;
        private System.Windows.Forms.ColumnHeader chWorkorderNumber;
        private System.Windows.Forms.ColumnHeader chSONumber;
        private System.Windows.Forms.ColumnHeader chClientName;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        private System.Windows.Forms.Button btnClosePO;
    }
}
