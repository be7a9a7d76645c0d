namespace WeltaRiaEditor
{
    partial class ImportForm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ImportForm));
            this.oDXFImport = new ZALDETIA.EDMLDesigner.Controls.DXFImportControl();
            this.SuspendLayout();
            // 
            // oDXFImport
            // 
            resources.ApplyResources(this.oDXFImport, "oDXFImport");
            this.oDXFImport.Name = "oDXFImport";
            this.oDXFImport.DXFImportComplete += new System.EventHandler<ZALDETIA.EDMLDesigner.Controls.DXFImportCompleteEventArgs>(this.oDXFImport_DXFImportComplete);
            this.oDXFImport.Canceled += new System.EventHandler(this.oDXFImport_Canceled);
            this.oDXFImport.Load += new System.EventHandler(this.oDXFImport_Load);
            // 
            // ImportForm
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.oDXFImport);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ImportForm";
            this.ShowInTaskbar = false;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private ZALDETIA.EDMLDesigner.Controls.DXFImportControl oDXFImport;
    }
}
