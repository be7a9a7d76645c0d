namespace ZALDETIA.SchedulerNET.ShippingRevised
{
    partial class frmShowPhotosAndSignedDocs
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
            this.btnViewPhoto = new System.Windows.Forms.Button();
            this.btnSaveToLocalPhoto = new System.Windows.Forms.Button();
            this.dgvPhotos = new System.Windows.Forms.DataGridView();
            this.dgvSignedDocs = new System.Windows.Forms.DataGridView();
            this.tabControl1 = new System.Windows.Forms.TabControl();
            this.tabPage1 = new System.Windows.Forms.TabPage();
            this.pnlPhotoButtons = new System.Windows.Forms.Panel();
            this.tabPage2 = new System.Windows.Forms.TabPage();
            this.pnlSignedDocButtons = new System.Windows.Forms.Panel();
            this.btnViewSignedDoc = new System.Windows.Forms.Button();
            this.btnSaveToLocalSignedDoc = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.dgvPhotos)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSignedDocs)).BeginInit();
            this.tabControl1.SuspendLayout();
            this.tabPage1.SuspendLayout();
            this.pnlPhotoButtons.SuspendLayout();
            this.tabPage2.SuspendLayout();
            this.pnlSignedDocButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // btnViewPhoto
            // 
            this.btnViewPhoto.Location = new System.Drawing.Point(4, 5);
            this.btnViewPhoto.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.btnViewPhoto.Name = "btnViewPhoto";
            this.btnViewPhoto.Size = new System.Drawing.Size(112, 35);
            this.btnViewPhoto.TabIndex = 0;
            this.btnViewPhoto.Text = "View";
            this.btnViewPhoto.UseVisualStyleBackColor = true;
            this.btnViewPhoto.Click += new System.EventHandler(this.btnViewPhoto_Click);
            // 
            // btnSaveToLocalPhoto
            // 
            this.btnSaveToLocalPhoto.Location = new System.Drawing.Point(124, 5);
            this.btnSaveToLocalPhoto.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.btnSaveToLocalPhoto.Name = "btnSaveToLocalPhoto";
            this.btnSaveToLocalPhoto.Size = new System.Drawing.Size(138, 35);
            this.btnSaveToLocalPhoto.TabIndex = 1;
            this.btnSaveToLocalPhoto.Text = "Save to Local";
            this.btnSaveToLocalPhoto.UseVisualStyleBackColor = true;
            this.btnSaveToLocalPhoto.Click += new System.EventHandler(this.btnSaveToLocalPhoto_Click);
            // 
            // dgvPhotos
            // 
            this.dgvPhotos.AllowUserToAddRows = false;
            this.dgvPhotos.AllowUserToDeleteRows = false;
            this.dgvPhotos.AllowUserToResizeRows = false;
            this.dgvPhotos.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvPhotos.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvPhotos.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvPhotos.Location = new System.Drawing.Point(3, 49);
            this.dgvPhotos.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dgvPhotos.MultiSelect = false;
            this.dgvPhotos.Name = "dgvPhotos";
            this.dgvPhotos.ReadOnly = true;
            this.dgvPhotos.RowHeadersVisible = false;
            this.dgvPhotos.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvPhotos.Size = new System.Drawing.Size(824, 317);
            this.dgvPhotos.TabIndex = 4;
            // 
            // dgvSignedDocs
            // 
            this.dgvSignedDocs.AllowUserToAddRows = false;
            this.dgvSignedDocs.AllowUserToDeleteRows = false;
            this.dgvSignedDocs.AllowUserToResizeRows = false;
            this.dgvSignedDocs.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells;
            this.dgvSignedDocs.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvSignedDocs.Dock = System.Windows.Forms.DockStyle.Fill;
            this.dgvSignedDocs.Location = new System.Drawing.Point(3, 49);
            this.dgvSignedDocs.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.dgvSignedDocs.MultiSelect = false;
            this.dgvSignedDocs.Name = "dgvSignedDocs";
            this.dgvSignedDocs.ReadOnly = true;
            this.dgvSignedDocs.RowHeadersVisible = false;
            this.dgvSignedDocs.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvSignedDocs.Size = new System.Drawing.Size(824, 317);
            this.dgvSignedDocs.TabIndex = 5;
            // 
            // tabControl1
            // 
            this.tabControl1.Controls.Add(this.tabPage1);
            this.tabControl1.Controls.Add(this.tabPage2);
            this.tabControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabControl1.Location = new System.Drawing.Point(0, 0);
            this.tabControl1.Name = "tabControl1";
            this.tabControl1.SelectedIndex = 0;
            this.tabControl1.Size = new System.Drawing.Size(838, 402);
            this.tabControl1.TabIndex = 6;
            // 
            // tabPage1
            // 
            this.tabPage1.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage1.Controls.Add(this.dgvPhotos);
            this.tabPage1.Controls.Add(this.pnlPhotoButtons);
            this.tabPage1.Location = new System.Drawing.Point(4, 29);
            this.tabPage1.Name = "tabPage1";
            this.tabPage1.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage1.Size = new System.Drawing.Size(830, 369);
            this.tabPage1.TabIndex = 0;
            this.tabPage1.Text = "Photos";
            // 
            // pnlPhotoButtons
            // 
            this.pnlPhotoButtons.Controls.Add(this.btnViewPhoto);
            this.pnlPhotoButtons.Controls.Add(this.btnSaveToLocalPhoto);
            this.pnlPhotoButtons.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlPhotoButtons.Location = new System.Drawing.Point(3, 3);
            this.pnlPhotoButtons.Name = "pnlPhotoButtons";
            this.pnlPhotoButtons.Size = new System.Drawing.Size(824, 46);
            this.pnlPhotoButtons.TabIndex = 5;
            // 
            // tabPage2
            // 
            this.tabPage2.BackColor = System.Drawing.SystemColors.Control;
            this.tabPage2.Controls.Add(this.dgvSignedDocs);
            this.tabPage2.Controls.Add(this.pnlSignedDocButtons);
            this.tabPage2.Location = new System.Drawing.Point(4, 29);
            this.tabPage2.Name = "tabPage2";
            this.tabPage2.Padding = new System.Windows.Forms.Padding(3);
            this.tabPage2.Size = new System.Drawing.Size(830, 369);
            this.tabPage2.TabIndex = 1;
            this.tabPage2.Text = "Signed Docs";
            // 
            // pnlSignedDocButtons
            // 
            this.pnlSignedDocButtons.Controls.Add(this.btnViewSignedDoc);
            this.pnlSignedDocButtons.Controls.Add(this.btnSaveToLocalSignedDoc);
            this.pnlSignedDocButtons.Dock = System.Windows.Forms.DockStyle.Top;
            this.pnlSignedDocButtons.Location = new System.Drawing.Point(3, 3);
            this.pnlSignedDocButtons.Name = "pnlSignedDocButtons";
            this.pnlSignedDocButtons.Size = new System.Drawing.Size(824, 46);
            this.pnlSignedDocButtons.TabIndex = 6;
            // 
            // btnViewSignedDoc
            // 
            this.btnViewSignedDoc.Location = new System.Drawing.Point(4, 5);
            this.btnViewSignedDoc.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.btnViewSignedDoc.Name = "btnViewSignedDoc";
            this.btnViewSignedDoc.Size = new System.Drawing.Size(112, 35);
            this.btnViewSignedDoc.TabIndex = 0;
            this.btnViewSignedDoc.Text = "View";
            this.btnViewSignedDoc.UseVisualStyleBackColor = true;
            this.btnViewSignedDoc.Click += new System.EventHandler(this.btnViewSignedDoc_Click);
            // 
            // btnSaveToLocalSignedDoc
            // 
            this.btnSaveToLocalSignedDoc.Location = new System.Drawing.Point(124, 5);
            this.btnSaveToLocalSignedDoc.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.btnSaveToLocalSignedDoc.Name = "btnSaveToLocalSignedDoc";
            this.btnSaveToLocalSignedDoc.Size = new System.Drawing.Size(138, 35);
            this.btnSaveToLocalSignedDoc.TabIndex = 1;
            this.btnSaveToLocalSignedDoc.Text = "Save to Local";
            this.btnSaveToLocalSignedDoc.UseVisualStyleBackColor = true;
            this.btnSaveToLocalSignedDoc.Click += new System.EventHandler(this.btnSaveToLocalSignedDoc_Click);
            // 
            // frmShowPhotosAndSignedDocs
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(838, 402);
            this.Controls.Add(this.tabControl1);
            this.Margin = new System.Windows.Forms.Padding(4, 5, 4, 5);
            this.Name = "frmShowPhotosAndSignedDocs";
            this.Text = "Photos and Signed Docs";
            ((System.ComponentModel.ISupportInitialize)(this.dgvPhotos)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvSignedDocs)).EndInit();
            this.tabControl1.ResumeLayout(false);
            this.tabPage1.ResumeLayout(false);
            this.pnlPhotoButtons.ResumeLayout(false);
            this.tabPage2.ResumeLayout(false);
            this.pnlSignedDocButtons.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.Button btnViewPhoto;
        private System.Windows.Forms.Button btnSaveToLocalPhoto;
        private System.Windows.Forms.DataGridView dgvPhotos;
        private System.Windows.Forms.DataGridView dgvSignedDocs;
        private System.Windows.Forms.TabControl tabControl1;
        private System.Windows.Forms.TabPage tabPage1;
        private System.Windows.Forms.Panel pnlPhotoButtons;
        private System.Windows.Forms.TabPage tabPage2;
        private System.Windows.Forms.Panel pnlSignedDocButtons;
        private System.Windows.Forms.Button btnViewSignedDoc;
        private System.Windows.Forms.Button btnSaveToLocalSignedDoc;
    }
}
