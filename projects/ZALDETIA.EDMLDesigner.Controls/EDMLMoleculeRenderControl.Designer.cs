namespace ZALDETIA.EDMLDesigner.Controls
{
    partial class EDMLMoleculeRenderControl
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

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EDMLMoleculeRenderControl));
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.oMoleculeRenderControl = new ZALDETIA.EDMLDesigner.Controls.MoleculeControls.MoleculeRenderControl();
            this.pnlExtraControls = new System.Windows.Forms.Panel();
            this.oEntryFieldTest = new ZALDETIA.EDMLDesigner.Controls.GenericDEC.EntryFieldGroupControl();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            this.pnlExtraControls.SuspendLayout();
            this.SuspendLayout();
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel2;
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.oMoleculeRenderControl);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.pnlExtraControls);
            this.splitContainer1.TabStop = false;
            // 
            // oMoleculeRenderControl
            // 
            this.oMoleculeRenderControl.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(64)))), ((int)(((byte)(64)))), ((int)(((byte)(64)))));
            resources.ApplyResources(this.oMoleculeRenderControl, "oMoleculeRenderControl");
            this.oMoleculeRenderControl.Name = "oMoleculeRenderControl";
            this.oMoleculeRenderControl.ValueEntryMethod = ZALDETIA.EDMLDesigner.Controls.MoleculeControls.MoleculeRenderControl.ValueEntryMethods.None;
            this.oMoleculeRenderControl.ZoomFactor = 1F;
            this.oMoleculeRenderControl.SelectionChanged += new ZALDETIA.EDMLDesigner.Controls.MoleculeControls.MoleculeRenderControl.SelectionChangedHandler(this.oMoleculeRenderControl_SelectionChanged);
            // 
            // pnlExtraControls
            // 
            this.pnlExtraControls.Controls.Add(this.oEntryFieldTest);
            resources.ApplyResources(this.pnlExtraControls, "pnlExtraControls");
            this.pnlExtraControls.Name = "pnlExtraControls";
            // 
            // oEntryFieldTest
            // 
            resources.ApplyResources(this.oEntryFieldTest, "oEntryFieldTest");
            this.oEntryFieldTest.ID = "Element Properties";
            this.oEntryFieldTest.Name = "oEntryFieldTest";
            // 
            // EDMLMoleculeRenderControl
            // 
            this.Controls.Add(this.splitContainer1);
            this.Name = "EDMLMoleculeRenderControl";
            resources.ApplyResources(this, "$this");
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.pnlExtraControls.ResumeLayout(false);
            this.pnlExtraControls.PerformLayout();
            this.ResumeLayout(false);

        }

        private ZALDETIA.EDMLDesigner.Controls.MoleculeControls.MoleculeRenderControl oMoleculeRenderControl;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.Panel pnlExtraControls;
        private ZALDETIA.EDMLDesigner.Controls.GenericDEC.EntryFieldGroupControl oEntryFieldTest;
    }
}
