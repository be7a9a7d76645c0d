namespace ZALDETIA.ZalnoTix.DrawingDiscovery.UI
{
    partial class DrawingOffsetsForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DrawingOffsetsForm));
            this.pnlStatus = new System.Windows.Forms.Panel();
            this.pbStatus = new System.Windows.Forms.ProgressBar();
            this.lblStatusMessage = new System.Windows.Forms.Label();
            this.panel1 = new System.Windows.Forms.Panel();
            this.btnClose = new System.Windows.Forms.Button();
            this.ctlDrawingOffsetGroupListing = new WeltaRiaEditor.DrawingDiscovery.UI.DrawingOffsetGroupListingControl();
            this.pnlStatus.SuspendLayout();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlStatus
            // 
            this.pnlStatus.Controls.Add(this.pbStatus);
            this.pnlStatus.Controls.Add(this.lblStatusMessage);
            resources.ApplyResources(this.pnlStatus, "pnlStatus");
            this.pnlStatus.Name = "pnlStatus";
            // 
            // pbStatus
            // 
            resources.ApplyResources(this.pbStatus, "pbStatus");
            this.pbStatus.Name = "pbStatus";
            // 
            // lblStatusMessage
            // 
            resources.ApplyResources(this.lblStatusMessage, "lblStatusMessage");
            this.lblStatusMessage.Name = "lblStatusMessage";
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.btnClose);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // ctlDrawingOffsetGroupListing
            // 
            this.ctlDrawingOffsetGroupListing.AddingGroup = false;
            this.ctlDrawingOffsetGroupListing.DataContext = null;
            resources.ApplyResources(this.ctlDrawingOffsetGroupListing, "ctlDrawingOffsetGroupListing");
            this.ctlDrawingOffsetGroupListing.Name = "ctlDrawingOffsetGroupListing";
            this.ctlDrawingOffsetGroupListing.SaveGroupRequested += new System.EventHandler(this.ctlDrawingOffsetGroupListing_SaveGroupRequested);
            this.ctlDrawingOffsetGroupListing.RemoveGroupRequested += new System.EventHandler(this.ctlDrawingOffsetGroupListing_RemoveGroupRequested);
            this.ctlDrawingOffsetGroupListing.ListReloadRequested += new System.EventHandler(this.ctlDrawingOffsetGroupListing_ListReloadRequested);
            // 
            // DrawingOffsetsForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btnClose;
            this.Controls.Add(this.ctlDrawingOffsetGroupListing);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.pnlStatus);
            this.Name = "DrawingOffsetsForm";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.DrawingOffsetsForm_FormClosing);
            this.Load += new System.EventHandler(this.DrawingOffsetsForm_Load);
            this.pnlStatus.ResumeLayout(false);
            this.pnlStatus.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private DrawingOffsetGroupListingControl ctlDrawingOffsetGroupListing;
        private System.Windows.Forms.Panel pnlStatus;
        private System.Windows.Forms.ProgressBar pbStatus;
        private System.Windows.Forms.Label lblStatusMessage;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Button btnClose;
    }
}
