namespace WeltaRiaEditor
{
    partial class CompressEDMLDefinitionsForm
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

        #region Windows Form Designer generated code

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CompressEDMLDefinitionsForm));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.pbLoadingImage = new System.Windows.Forms.PictureBox();
            this.dgvModels = new System.Windows.Forms.DataGridView();
            this.colmCompress = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.colmSimpleModelID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colmSimpleModelName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.panel1 = new System.Windows.Forms.Panel();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.lbxLog = new System.Windows.Forms.ListBox();
            this.pbProgress = new System.Windows.Forms.ProgressBar();
            this.panel2 = new System.Windows.Forms.Panel();
            this.btnBeginCompression = new System.Windows.Forms.Button();
            this.panel3 = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.bwCompress = new System.ComponentModel.BackgroundWorker();
            this.bwLoadModels = new System.ComponentModel.BackgroundWorker();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvModels)).BeginInit();
            this.panel1.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.groupBox1);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.panel1);
            this.splitContainer1.Panel2.Controls.Add(this.panel2);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.pbLoadingImage);
            this.groupBox1.Controls.Add(this.dgvModels);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // pbLoadingImage
            // 
            resources.ApplyResources(this.pbLoadingImage, "pbLoadingImage");
            this.pbLoadingImage.Name = "pbLoadingImage";
            this.pbLoadingImage.TabStop = false;
            // 
            // dgvModels
            // 
            this.dgvModels.AllowUserToAddRows = false;
            this.dgvModels.AllowUserToDeleteRows = false;
            this.dgvModels.AllowUserToResizeRows = false;
            this.dgvModels.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
            this.dgvModels.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvModels.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmCompress,
            this.colmSimpleModelID,
            this.colmSimpleModelName});
            resources.ApplyResources(this.dgvModels, "dgvModels");
            this.dgvModels.MultiSelect = false;
            this.dgvModels.Name = "dgvModels";
            this.dgvModels.RowHeadersVisible = false;
            this.dgvModels.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            // 
            // colmCompress
            // 
            this.colmCompress.DataPropertyName = "Compress";
            this.colmCompress.FillWeight = 200F;
            resources.ApplyResources(this.colmCompress, "colmCompress");
            this.colmCompress.Name = "colmCompress";
            this.colmCompress.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.colmCompress.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // colmSimpleModelID
            // 
            this.colmSimpleModelID.DataPropertyName = "ID";
            resources.ApplyResources(this.colmSimpleModelID, "colmSimpleModelID");
            this.colmSimpleModelID.Name = "colmSimpleModelID";
            this.colmSimpleModelID.ReadOnly = true;
            // 
            // colmSimpleModelName
            // 
            this.colmSimpleModelName.DataPropertyName = "Name";
            this.colmSimpleModelName.FillWeight = 300F;
            resources.ApplyResources(this.colmSimpleModelName, "colmSimpleModelName");
            this.colmSimpleModelName.Name = "colmSimpleModelName";
            this.colmSimpleModelName.ReadOnly = true;
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.groupBox2);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.lbxLog);
            this.groupBox2.Controls.Add(this.pbProgress);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // lbxLog
            // 
            resources.ApplyResources(this.lbxLog, "lbxLog");
            this.lbxLog.FormattingEnabled = true;
            this.lbxLog.Name = "lbxLog";
            // 
            // pbProgress
            // 
            resources.ApplyResources(this.pbProgress, "pbProgress");
            this.pbProgress.Name = "pbProgress";
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.btnBeginCompression);
            this.panel2.Controls.Add(this.panel3);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // btnBeginCompression
            // 
            resources.ApplyResources(this.btnBeginCompression, "btnBeginCompression");
            this.btnBeginCompression.Name = "btnBeginCompression";
            this.btnBeginCompression.UseVisualStyleBackColor = true;
            this.btnBeginCompression.Click += new System.EventHandler(this.btnBeginCompression_Click);
            // 
            // panel3
            // 
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Controls.Add(this.btnCancel);
            this.panel3.Controls.Add(this.btnClose);
            this.panel3.Name = "panel3";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // bwCompress
            // 
            this.bwCompress.WorkerSupportsCancellation = true;
            this.bwCompress.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bwCompress_DoWork);
            this.bwCompress.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bwCompress_RunWorkerCompleted);
            // 
            // bwLoadModels
            // 
            this.bwLoadModels.WorkerSupportsCancellation = true;
            this.bwLoadModels.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bwLoadModels_DoWork);
            this.bwLoadModels.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bwLoadModels_RunWorkerCompleted);
            // 
            // CompressEDMLDefinitionsForm
            // 
            this.AcceptButton = this.btnBeginCompression;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.splitContainer1);
            this.Name = "CompressEDMLDefinitionsForm";
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvModels)).EndInit();
            this.panel1.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGridView dgvModels;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btnBeginCompression;
        private System.Windows.Forms.ProgressBar pbProgress;
        private System.Windows.Forms.ListBox lbxLog;
        private System.ComponentModel.BackgroundWorker bwCompress;
        private System.ComponentModel.BackgroundWorker bwLoadModels;
        private System.Windows.Forms.PictureBox pbLoadingImage;
        private System.Windows.Forms.DataGridViewCheckBoxColumn colmCompress;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmSimpleModelID;
        private System.Windows.Forms.DataGridViewTextBoxColumn colmSimpleModelName;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Button btnClose;
    }
}
