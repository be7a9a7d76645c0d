namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    partial class ComplexModelControl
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComplexModelControl));
            this.scMain = new System.Windows.Forms.SplitContainer();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tbxID = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.scDetails = new System.Windows.Forms.SplitContainer();
            this.splitContainer3 = new System.Windows.Forms.SplitContainer();
            this.oComplexModelDetailList = new ZALDETIA.EDMLDesigner.Controls.TritaryElementControls.ComplexModelChildModelDetailItemListControl();
            this.tsModelDetailCommands = new System.Windows.Forms.ToolStrip();
            this.btnAddModel = new System.Windows.Forms.ToolStripButton();
            this.btnEditModel = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveModel = new System.Windows.Forms.ToolStripButton();
            this.label5 = new System.Windows.Forms.Label();
            this.oModelToModelList = new ZALDETIA.EDMLDesigner.Controls.TritaryElementControls.ModelToModelItemListControl();
            this.tsModelConnectionDetailCommands = new System.Windows.Forms.ToolStrip();
            this.btnAddModelConnection = new System.Windows.Forms.ToolStripButton();
            this.btnEditModelConnection = new System.Windows.Forms.ToolStripButton();
            this.btnRemoveModelConnection = new System.Windows.Forms.ToolStripButton();
            this.pnlLoading = new System.Windows.Forms.Panel();
            this.pbLoadingImage = new System.Windows.Forms.PictureBox();
            this.lblLoadingMessage = new System.Windows.Forms.Label();
            this.oComponentRenderer = new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl();
            this.label6 = new System.Windows.Forms.Label();
            this.bwCompileModel = new System.ComponentModel.BackgroundWorker();
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).BeginInit();
            this.scMain.Panel1.SuspendLayout();
            this.scMain.Panel2.SuspendLayout();
            this.scMain.SuspendLayout();
            this.panel1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scDetails)).BeginInit();
            this.scDetails.Panel1.SuspendLayout();
            this.scDetails.Panel2.SuspendLayout();
            this.scDetails.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).BeginInit();
            this.splitContainer3.Panel1.SuspendLayout();
            this.splitContainer3.Panel2.SuspendLayout();
            this.splitContainer3.SuspendLayout();
            this.tsModelDetailCommands.SuspendLayout();
            this.tsModelConnectionDetailCommands.SuspendLayout();
            this.pnlLoading.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).BeginInit();
            this.SuspendLayout();
            // 
            // scMain
            // 
            this.scMain.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.scMain, "scMain");
            this.scMain.Name = "scMain";
            // 
            // scMain.Panel1
            // 
            this.scMain.Panel1.Controls.Add(this.panel1);
            // 
            // scMain.Panel2
            // 
            this.scMain.Panel2.Controls.Add(this.scDetails);
            // 
            // panel1
            // 
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Controls.Add(this.tbxID);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Name = "panel1";
            // 
            // tbxID
            // 
            resources.ApplyResources(this.tbxID, "tbxID");
            this.tbxID.Name = "tbxID";
            this.tbxID.Validated += new System.EventHandler(this.tbxID_Validated);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // scDetails
            // 
            this.scDetails.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.scDetails, "scDetails");
            this.scDetails.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
            this.scDetails.Name = "scDetails";
            // 
            // scDetails.Panel1
            // 
            this.scDetails.Panel1.Controls.Add(this.splitContainer3);
            // 
            // scDetails.Panel2
            // 
            this.scDetails.Panel2.Controls.Add(this.pnlLoading);
            this.scDetails.Panel2.Controls.Add(this.oComponentRenderer);
            this.scDetails.Panel2.Controls.Add(this.label6);
            // 
            // splitContainer3
            // 
            this.splitContainer3.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            resources.ApplyResources(this.splitContainer3, "splitContainer3");
            this.splitContainer3.Name = "splitContainer3";
            // 
            // splitContainer3.Panel1
            // 
            this.splitContainer3.Panel1.Controls.Add(this.oComplexModelDetailList);
            this.splitContainer3.Panel1.Controls.Add(this.tsModelDetailCommands);
            this.splitContainer3.Panel1.Controls.Add(this.label5);
            // 
            // splitContainer3.Panel2
            // 
            this.splitContainer3.Panel2.Controls.Add(this.oModelToModelList);
            this.splitContainer3.Panel2.Controls.Add(this.tsModelConnectionDetailCommands);
            this.splitContainer3.Panel2Collapsed = true;
            // 
            // oComplexModelDetailList
            // 
            this.oComplexModelDetailList.AllowMultiSelect = false;
            resources.ApplyResources(this.oComplexModelDetailList, "oComplexModelDetailList");
            this.oComplexModelDetailList.Name = "oComplexModelDetailList";
            this.oComplexModelDetailList.SelectionChanged += new System.EventHandler(this.oComplexModelDetailList_SelectionChanged);
            this.oComplexModelDetailList.DetailVisibleStateChanged += new System.EventHandler(this.oComplexModelDetailList_DetailVisibleStateChanged);
            // 
            // tsModelDetailCommands
            // 
            this.tsModelDetailCommands.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsModelDetailCommands.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddModel,
            this.btnEditModel,
            this.btnRemoveModel});
            resources.ApplyResources(this.tsModelDetailCommands, "tsModelDetailCommands");
            this.tsModelDetailCommands.Name = "tsModelDetailCommands";
            // 
            // btnAddModel
            // 
            this.btnAddModel.Image = global::EDMLDesigner.Controls.Properties.Resources.XPNew;
            resources.ApplyResources(this.btnAddModel, "btnAddModel");
            this.btnAddModel.Name = "btnAddModel";
            this.btnAddModel.Click += new System.EventHandler(this.btnAddModel_Click);
            // 
            // btnEditModel
            // 
            this.btnEditModel.Image = global::EDMLDesigner.Controls.Properties.Resources.XPEdit;
            resources.ApplyResources(this.btnEditModel, "btnEditModel");
            this.btnEditModel.Name = "btnEditModel";
            this.btnEditModel.Click += new System.EventHandler(this.btnEditModel_Click);
            // 
            // btnRemoveModel
            // 
            this.btnRemoveModel.Image = global::EDMLDesigner.Controls.Properties.Resources.XPDelete;
            resources.ApplyResources(this.btnRemoveModel, "btnRemoveModel");
            this.btnRemoveModel.Name = "btnRemoveModel";
            this.btnRemoveModel.Click += new System.EventHandler(this.btnRemoveModel_Click);
            // 
            // label5
            // 
            resources.ApplyResources(this.label5, "label5");
            this.label5.Name = "label5";
            // 
            // oModelToModelList
            // 
            this.oModelToModelList.AllowMultiSelect = false;
            resources.ApplyResources(this.oModelToModelList, "oModelToModelList");
            this.oModelToModelList.Name = "oModelToModelList";
            // 
            // tsModelConnectionDetailCommands
            // 
            this.tsModelConnectionDetailCommands.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
            this.tsModelConnectionDetailCommands.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnAddModelConnection,
            this.btnEditModelConnection,
            this.btnRemoveModelConnection});
            resources.ApplyResources(this.tsModelConnectionDetailCommands, "tsModelConnectionDetailCommands");
            this.tsModelConnectionDetailCommands.Name = "tsModelConnectionDetailCommands";
            // 
            // btnAddModelConnection
            // 
            this.btnAddModelConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnAddModelConnection, "btnAddModelConnection");
            this.btnAddModelConnection.Name = "btnAddModelConnection";
            this.btnAddModelConnection.Click += new System.EventHandler(this.btnAddModelConnection_Click);
            // 
            // btnEditModelConnection
            // 
            this.btnEditModelConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnEditModelConnection, "btnEditModelConnection");
            this.btnEditModelConnection.Name = "btnEditModelConnection";
            this.btnEditModelConnection.Click += new System.EventHandler(this.btnEditModelConnection_Click);
            // 
            // btnRemoveModelConnection
            // 
            this.btnRemoveModelConnection.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            resources.ApplyResources(this.btnRemoveModelConnection, "btnRemoveModelConnection");
            this.btnRemoveModelConnection.Name = "btnRemoveModelConnection";
            this.btnRemoveModelConnection.Click += new System.EventHandler(this.btnRemoveModelConnection_Click);
            // 
            // pnlLoading
            // 
            this.pnlLoading.Controls.Add(this.pbLoadingImage);
            this.pnlLoading.Controls.Add(this.lblLoadingMessage);
            resources.ApplyResources(this.pnlLoading, "pnlLoading");
            this.pnlLoading.Name = "pnlLoading";
            // 
            // pbLoadingImage
            // 
            resources.ApplyResources(this.pbLoadingImage, "pbLoadingImage");
            this.pbLoadingImage.Name = "pbLoadingImage";
            this.pbLoadingImage.TabStop = false;
            // 
            // lblLoadingMessage
            // 
            resources.ApplyResources(this.lblLoadingMessage, "lblLoadingMessage");
            this.lblLoadingMessage.Name = "lblLoadingMessage";
            // 
            // oComponentRenderer
            // 
            this.oComponentRenderer.AutoFocus = true;
            this.oComponentRenderer.AutoFocusMargin = 2F;
            this.oComponentRenderer.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            resources.ApplyResources(this.oComponentRenderer, "oComponentRenderer");
            this.oComponentRenderer.LastClickedPoint = ((System.Drawing.PointF)(resources.GetObject("oComponentRenderer.LastClickedPoint")));
            this.oComponentRenderer.Name = "oComponentRenderer";
            this.oComponentRenderer.RedrawInterval = 50;
            this.oComponentRenderer.ShowGuide = false;
            this.oComponentRenderer.ZoomFactor = 1F;
            this.oComponentRenderer.SelectionChanged += new ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.ComponentRenderControl.SelectionChangedHandler(this.oComponentRenderer_SelectionChanged);
            this.oComponentRenderer.PointMoved += new System.EventHandler<ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl.PointMovedEventArgs>(this.oComponentRenderer_PointMoved);
            // 
            // label6
            // 
            resources.ApplyResources(this.label6, "label6");
            this.label6.Name = "label6";
            // 
            // bwCompileModel
            // 
            this.bwCompileModel.WorkerSupportsCancellation = true;
            this.bwCompileModel.DoWork += new System.ComponentModel.DoWorkEventHandler(this.bwCompileModel_DoWork);
            this.bwCompileModel.RunWorkerCompleted += new System.ComponentModel.RunWorkerCompletedEventHandler(this.bwCompileModel_RunWorkerCompleted);
            // 
            // ComplexModelControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.scMain);
            this.Name = "ComplexModelControl";
            this.scMain.Panel1.ResumeLayout(false);
            this.scMain.Panel1.PerformLayout();
            this.scMain.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.scMain)).EndInit();
            this.scMain.ResumeLayout(false);
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.scDetails.Panel1.ResumeLayout(false);
            this.scDetails.Panel2.ResumeLayout(false);
            this.scDetails.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.scDetails)).EndInit();
            this.scDetails.ResumeLayout(false);
            this.splitContainer3.Panel1.ResumeLayout(false);
            this.splitContainer3.Panel1.PerformLayout();
            this.splitContainer3.Panel2.ResumeLayout(false);
            this.splitContainer3.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).EndInit();
            this.splitContainer3.ResumeLayout(false);
            this.tsModelDetailCommands.ResumeLayout(false);
            this.tsModelDetailCommands.PerformLayout();
            this.tsModelConnectionDetailCommands.ResumeLayout(false);
            this.tsModelConnectionDetailCommands.PerformLayout();
            this.pnlLoading.ResumeLayout(false);
            this.pnlLoading.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pbLoadingImage)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.SplitContainer scMain;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.TextBox tbxID;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.SplitContainer scDetails;
        private System.Windows.Forms.ToolStrip tsModelDetailCommands;
        private ComplexModelChildModelDetailItemListControl oComplexModelDetailList;
        private System.Windows.Forms.ToolStripButton btnAddModel;
        private System.Windows.Forms.ToolStripButton btnEditModel;
        private System.Windows.Forms.ToolStripButton btnRemoveModel;
        private EDMLRenderControl.ComponentRenderControl oComponentRenderer;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.SplitContainer splitContainer3;
        private ModelToModelItemListControl oModelToModelList;
        private System.Windows.Forms.ToolStrip tsModelConnectionDetailCommands;
        private System.Windows.Forms.ToolStripButton btnAddModelConnection;
        private System.Windows.Forms.ToolStripButton btnEditModelConnection;
        private System.Windows.Forms.ToolStripButton btnRemoveModelConnection;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Panel pnlLoading;
        private System.Windows.Forms.PictureBox pbLoadingImage;
        private System.Windows.Forms.Label lblLoadingMessage;
        private System.ComponentModel.BackgroundWorker bwCompileModel;
    }
}
