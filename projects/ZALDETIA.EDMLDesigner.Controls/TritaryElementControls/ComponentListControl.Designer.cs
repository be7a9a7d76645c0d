namespace ZALDETIA.EDMLDesigner.Controls.TritaryElementControls
{
    partial class ComponentListControl
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        #region Component Designer generated code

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

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ComponentListControl));
            this.pnlComponentControls = new System.Windows.Forms.Panel();
            this.SuspendLayout();
            // 
            // pnlComponentControls
            // 
            resources.ApplyResources(this.pnlComponentControls, "pnlComponentControls");
            this.pnlComponentControls.Name = "pnlComponentControls";
            this.pnlComponentControls.DragDrop += new System.Windows.Forms.DragEventHandler(this.pnlComponentControls_DragDrop);
            this.pnlComponentControls.DragEnter += new System.Windows.Forms.DragEventHandler(this.pnlComponentControls_DragEnter);
            // 
            // ComponentListControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlComponentControls);
            this.Name = "ComponentListControl";
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel pnlComponentControls;

    }
}
