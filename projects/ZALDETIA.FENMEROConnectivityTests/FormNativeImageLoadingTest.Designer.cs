namespace ZALDETIA.FENMEROConnectivityTests
{
    partial class FormNativeImageLoadingTest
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormNativeImageLoadingTest));
            this.lvMainResults = new System.Windows.Forms.ListView();
            this.clmDLLName = new System.Windows.Forms.ColumnHeader();
            this.clmStatus = new System.Windows.Forms.ColumnHeader();
            this.btnRunPKTest = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.btnViewPKResults = new System.Windows.Forms.Button();
            this.pbPKLoad = new System.Windows.Forms.ProgressBar();
            this.lblLoadProgress = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // lvMainResults
            // 
            resources.ApplyResources(this.lvMainResults, "lvMainResults");
            this.lvMainResults.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.clmDLLName,
            this.clmStatus});
            this.lvMainResults.FullRowSelect = true;
            this.lvMainResults.MultiSelect = false;
            this.lvMainResults.Name = "lvMainResults";
            this.lvMainResults.UseCompatibleStateImageBehavior = false;
            this.lvMainResults.View = System.Windows.Forms.View.Details;
            this.lvMainResults.SelectedIndexChanged += new System.EventHandler(this.lvMainResults_SelectedIndexChanged);
            this.lvMainResults.DoubleClick += new System.EventHandler(this.listView1_DoubleClick);
            // 
            // clmDLLName
            // 
            resources.ApplyResources(this.clmDLLName, "clmDLLName");
            // 
            // clmStatus
            // 
            resources.ApplyResources(this.clmStatus, "clmStatus");
            // 
            // btnRunPKTest
            // 
            resources.ApplyResources(this.btnRunPKTest, "btnRunPKTest");
            this.btnRunPKTest.Name = "btnRunPKTest";
            this.btnRunPKTest.UseVisualStyleBackColor = true;
            this.btnRunPKTest.Click += new System.EventHandler(this.btnPKTest_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // btnViewPKResults
            // 
            resources.ApplyResources(this.btnViewPKResults, "btnViewPKResults");
            this.btnViewPKResults.Name = "btnViewPKResults";
            this.btnViewPKResults.UseVisualStyleBackColor = true;
            this.btnViewPKResults.Click += new System.EventHandler(this.btnViewPKResults_Click);
            // 
            // pbPKLoad
            // 
            resources.ApplyResources(this.pbPKLoad, "pbPKLoad");
            this.pbPKLoad.Name = "pbPKLoad";
            // 
            // lblLoadProgress
            // 
            resources.ApplyResources(this.lblLoadProgress, "lblLoadProgress");
            this.lblLoadProgress.Name = "lblLoadProgress";
            // 
            // FormNativeImageLoadingTest
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblLoadProgress);
            this.Controls.Add(this.pbPKLoad);
            this.Controls.Add(this.btnViewPKResults);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnRunPKTest);
            this.Controls.Add(this.lvMainResults);
            this.Name = "FormNativeImageLoadingTest";
            this.Load += new System.EventHandler(this.Form_Loaded);
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion

        private System.Windows.Forms.ListView lvMainResults;
        private System.Windows.Forms.ColumnHeader clmDLLName;
        private System.Windows.Forms.ColumnHeader clmStatus;
        private System.Windows.Forms.Button btnRunPKTest;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.Button btnViewPKResults;
        private System.Windows.Forms.ProgressBar pbPKLoad;
        private System.Windows.Forms.Label lblLoadProgress;
    }
}
