namespace FENMEROConnectivityTests
{
    partial class ControlTestCase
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ControlTestCase));
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.lblTestName = new System.Windows.Forms.Label();
            this.lnkResult = new System.Windows.Forms.LinkLabel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // lblTestName
            // 
            resources.ApplyResources(this.lblTestName, "lblTestName");
            this.lblTestName.Name = "lblTestName";
            // 
            // lnkResult
            // 
            this.lnkResult.ActiveLinkColor = System.Drawing.Color.Green;
            resources.ApplyResources(this.lnkResult, "lnkResult");
            this.lnkResult.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline;
            this.lnkResult.LinkColor = System.Drawing.Color.Green;
            this.lnkResult.Name = "lnkResult";
            this.lnkResult.TabStop = true;
            this.lnkResult.VisitedLinkColor = System.Drawing.Color.Green;
            this.lnkResult.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkResult_LinkClicked);
            // 
            // pictureBox1
            // 
            resources.ApplyResources(this.pictureBox1, "pictureBox1");
            this.pictureBox1.ErrorImage = global::ZALDETIA.FENMEROConnectivityTests.Properties.Resources.wait30trans;
            this.pictureBox1.Image = global::ZALDETIA.FENMEROConnectivityTests.Properties.Resources.wait30trans;
            this.pictureBox1.InitialImage = global::ZALDETIA.FENMEROConnectivityTests.Properties.Resources.wait30trans;
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.TabStop = false;
            // 
            // ControlTestCase
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.lnkResult);
            this.Controls.Add(this.lblTestName);
            this.Controls.Add(this.pictureBox1);
            this.Name = "ControlTestCase";
            this.Load += new System.EventHandler(this.ControlTestCase_Load);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Label lblTestName;
        private System.Windows.Forms.LinkLabel lnkResult;
        private System.Windows.Forms.PictureBox pictureBox1;
    }
}
