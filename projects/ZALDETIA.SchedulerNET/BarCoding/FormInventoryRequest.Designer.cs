namespace ZALDETIA.SchedulerNET.BarCoding
{
    partial class FormInventoryRequest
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
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormInventoryRequest));
            this.lblLocation = new System.Windows.Forms.Label();
            this.cboLocation = new System.Windows.Forms.ComboBox();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.btnUndoReset = new System.Windows.Forms.Button();
            this.mnuUndo = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.scanStatusControl1 = new ZALDETIA.SchedulerNET.BarCoding.ScanStatusControl();
            this.itemMasterDetails1 = new ZALDETIA.SchedulerNET.BarCoding.ItemMasterDetails();
            this.lblUOM = new System.Windows.Forms.Label();
            this.cboUOM = new System.Windows.Forms.ComboBox();
            this.chkUrgent = new System.Windows.Forms.CheckBox();
            this.lblSubLocation = new System.Windows.Forms.Label();
            this.cboSubLocation = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // lblLocation
            // 
            resources.ApplyResources(this.lblLocation, "lblLocation");
            this.lblLocation.Name = "lblLocation";
            // 
            // cboLocation
            // 
            this.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLocation.FormattingEnabled = true;
            resources.ApplyResources(this.cboLocation, "cboLocation");
            this.cboLocation.Name = "cboLocation";
            this.cboLocation.SelectedIndexChanged += new System.EventHandler(this.cboLocation_SelectedIndexChanged);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "XPStop.jpg");
            // 
            // btnUndoReset
            // 
            resources.ApplyResources(this.btnUndoReset, "btnUndoReset");
            this.btnUndoReset.Name = "btnUndoReset";
            this.btnUndoReset.UseVisualStyleBackColor = true;
            this.btnUndoReset.Click += new System.EventHandler(this.btnUndoReset_Click);
            // 
            // mnuUndo
            // 
            this.mnuUndo.Name = "mnuUndo";
            resources.ApplyResources(this.mnuUndo, "mnuUndo");
            this.mnuUndo.ItemAdded += new System.Windows.Forms.ToolStripItemEventHandler(this.mnuUndo_ItemAdded);
            this.mnuUndo.ItemClicked += new System.Windows.Forms.ToolStripItemClickedEventHandler(this.mnuUndo_ItemClicked);
            this.mnuUndo.ItemRemoved += new System.Windows.Forms.ToolStripItemEventHandler(this.mnuUndo_ItemRemoved);
            // 
            // scanStatusControl1
            // 
            resources.ApplyResources(this.scanStatusControl1, "scanStatusControl1");
            this.scanStatusControl1.InputBoxLeft = 78;
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.StatusInputLabelLeft = 12;
            // 
            // itemMasterDetails1
            // 
            resources.ApplyResources(this.itemMasterDetails1, "itemMasterDetails1");
            this.itemMasterDetails1.Name = "itemMasterDetails1";
            // 
            // lblUOM
            // 
            resources.ApplyResources(this.lblUOM, "lblUOM");
            this.lblUOM.Name = "lblUOM";
            // 
            // cboUOM
            // 
            this.cboUOM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboUOM.FormattingEnabled = true;
            resources.ApplyResources(this.cboUOM, "cboUOM");
            this.cboUOM.Name = "cboUOM";
            // 
            // chkUrgent
            // 
            resources.ApplyResources(this.chkUrgent, "chkUrgent");
            this.chkUrgent.Name = "chkUrgent";
            this.chkUrgent.UseVisualStyleBackColor = true;
            // 
            // lblSubLocation
            // 
            resources.ApplyResources(this.lblSubLocation, "lblSubLocation");
            this.lblSubLocation.Name = "lblSubLocation";
            // 
            // cboSubLocation
            // 
            this.cboSubLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboSubLocation.FormattingEnabled = true;
            resources.ApplyResources(this.cboSubLocation, "cboSubLocation");
            this.cboSubLocation.Name = "cboSubLocation";
            // 
            // FormInventoryRequest
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lblSubLocation);
            this.Controls.Add(this.cboSubLocation);
            this.Controls.Add(this.chkUrgent);
            this.Controls.Add(this.lblUOM);
            this.Controls.Add(this.cboUOM);
            this.Controls.Add(this.scanStatusControl1);
            this.Controls.Add(this.itemMasterDetails1);
            this.Controls.Add(this.btnUndoReset);
            this.Controls.Add(this.lblLocation);
            this.Controls.Add(this.cboLocation);
            this.MinimizeBox = false;
            this.Name = "FormInventoryRequest";
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormInventoryRequest_KeyPress);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Label lblLocation;
        private System.Windows.Forms.ComboBox cboLocation;
        private ScanStatusControl scanStatusControl1;
        private System.Windows.Forms.ImageList imageList1;
        private ItemMasterDetails itemMasterDetails1;
        private System.Windows.Forms.Button btnUndoReset;
        private System.Windows.Forms.ContextMenuStrip mnuUndo;
        private System.Windows.Forms.Label lblUOM;
        private System.Windows.Forms.ComboBox cboUOM;
        private System.Windows.Forms.CheckBox chkUrgent;
        private System.Windows.Forms.Label lblSubLocation;
        private System.Windows.Forms.ComboBox cboSubLocation;
    }
}
