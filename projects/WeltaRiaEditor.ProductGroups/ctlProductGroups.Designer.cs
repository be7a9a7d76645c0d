namespace WeltaRiaEditor.ProductGroups
{
    partial class ctlProductGroups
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ctlProductGroups));
            this.lvwProductGroups = new System.Windows.Forms.ListView();
            this.colName = new System.Windows.Forms.ColumnHeader();
            this.lblProductGroups = new System.Windows.Forms.Label();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.pnlMain = new System.Windows.Forms.Panel();
            this.pnlTop.SuspendLayout();
            this.pnlMain.SuspendLayout();
            this.SuspendLayout();
            // 
            // lvwProductGroups
            // 
            this.lvwProductGroups.CheckBoxes = true;
            this.lvwProductGroups.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colName});
            resources.ApplyResources(this.lvwProductGroups, "lvwProductGroups");
            this.lvwProductGroups.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lvwProductGroups.Name = "lvwProductGroups";
            this.lvwProductGroups.UseCompatibleStateImageBehavior = false;
            this.lvwProductGroups.View = System.Windows.Forms.View.Details;
            this.lvwProductGroups.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lvwProductGroups_ItemCheck);
            // 
            // colName
            // 
            resources.ApplyResources(this.colName, "colName");
            // 
            // lblProductGroups
            // 
            resources.ApplyResources(this.lblProductGroups, "lblProductGroups");
            this.lblProductGroups.Name = "lblProductGroups";
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.lblProductGroups);
            resources.ApplyResources(this.pnlTop, "pnlTop");
            this.pnlTop.Name = "pnlTop";
            // 
            // pnlMain
            // 
            this.pnlMain.Controls.Add(this.lvwProductGroups);
            resources.ApplyResources(this.pnlMain, "pnlMain");
            this.pnlMain.Name = "pnlMain";
            // 
            // ctlProductGroups
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlMain);
            this.Controls.Add(this.pnlTop);
            this.Name = "ctlProductGroups";
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.pnlMain.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
        private System.Windows.Forms.ListView lvwProductGroups;
        private System.Windows.Forms.Label lblProductGroups;
        private System.Windows.Forms.ColumnHeader colName;
        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.Panel pnlMain;
    }
}
