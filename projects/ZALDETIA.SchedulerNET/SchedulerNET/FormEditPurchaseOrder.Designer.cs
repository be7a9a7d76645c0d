namespace ZALDETIA.SchedulerNET {
    partial class FormEditPurchaseOrder {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEditPurchaseOrder));
            this.purchaseOrderControlRevised1 = new ZALDETIA.SchedulerNET.PurchaseOrderControlRevised();
            this.SuspendLayout();
            // 
            // purchaseOrderControlRevised1
            // 
            resources.ApplyResources(this.purchaseOrderControlRevised1, "purchaseOrderControlRevised1");
            this.purchaseOrderControlRevised1.InternalRequisition = false;
            this.purchaseOrderControlRevised1.IsStock = true;
            this.purchaseOrderControlRevised1.Name = "purchaseOrderControlRevised1";
            this.purchaseOrderControlRevised1.SetElectronicFileSecurity = false;
            this.purchaseOrderControlRevised1.SetPrintSecurity = false;
            // 
            // FormEditPurchaseOrder
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.purchaseOrderControlRevised1);
            this.Name = "FormEditPurchaseOrder";
            this.Activated += new System.EventHandler(this.FormEditPurchaseOrder_Activated);
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormEditPurchaseOrder_FormClosing);
            this.ResumeLayout(false);

        }

        #endregion

        private PurchaseOrderControlRevised purchaseOrderControlRevised1;
    }
}
