namespace ZALDETIA.FENMEROConnectivityTests
{
    partial class FormConnectivityTests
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormConnectivityTests));
            this.pnlTests = new System.Windows.Forms.Panel();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.lblHoverOverDetailsMessage = new System.Windows.Forms.Label();
            this.lnkContactWebsite = new System.Windows.Forms.LinkLabel();
            this.lnkContactEmail = new System.Windows.Forms.LinkLabel();
            this.lblContactInfo = new System.Windows.Forms.Label();
            this.butEmail = new System.Windows.Forms.Button();
            this.butPrint = new System.Windows.Forms.Button();
            this.butClose = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lblLogFileLocation = new System.Windows.Forms.Label();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.pnlButtons.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // pnlTests
            // 
            resources.ApplyResources(this.pnlTests, "pnlTests");
            this.pnlTests.Name = "pnlTests";
            // 
            // pnlButtons
            // 
            this.pnlButtons.Controls.Add(this.lblHoverOverDetailsMessage);
            this.pnlButtons.Controls.Add(this.lnkContactWebsite);
            this.pnlButtons.Controls.Add(this.lnkContactEmail);
            this.pnlButtons.Controls.Add(this.lblContactInfo);
            this.pnlButtons.Controls.Add(this.butEmail);
            this.pnlButtons.Controls.Add(this.butPrint);
            this.pnlButtons.Controls.Add(this.butClose);
            resources.ApplyResources(this.pnlButtons, "pnlButtons");
            this.pnlButtons.Name = "pnlButtons";
            // 
            // lblHoverOverDetailsMessage
            // 
            resources.ApplyResources(this.lblHoverOverDetailsMessage, "lblHoverOverDetailsMessage");
            this.lblHoverOverDetailsMessage.Name = "lblHoverOverDetailsMessage";
            // 
            // lnkContactWebsite
            // 
            resources.ApplyResources(this.lnkContactWebsite, "lnkContactWebsite");
            this.lnkContactWebsite.Name = "lnkContactWebsite";
            this.lnkContactWebsite.TabStop = true;
            this.lnkContactWebsite.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFENMEROContactWebsite_LinkClicked);
            // 
            // lnkContactEmail
            // 
            resources.ApplyResources(this.lnkContactEmail, "lnkContactEmail");
            this.lnkContactEmail.Name = "lnkContactEmail";
            this.lnkContactEmail.TabStop = true;
            this.lnkContactEmail.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFENMEROContactEmail_LinkClicked);
            // 
            // lblContactInfo
            // 
            resources.ApplyResources(this.lblContactInfo, "lblContactInfo");
            this.lblContactInfo.Name = "lblContactInfo";
            // 
            // butEmail
            // 
            resources.ApplyResources(this.butEmail, "butEmail");
            this.butEmail.Name = "butEmail";
            this.butEmail.UseVisualStyleBackColor = true;
            this.butEmail.Click += new System.EventHandler(this.butEmail_Click);
            // 
            // butPrint
            // 
            resources.ApplyResources(this.butPrint, "butPrint");
            this.butPrint.Name = "butPrint";
            this.butPrint.UseVisualStyleBackColor = true;
            this.butPrint.Click += new System.EventHandler(this.butPrint_Click);
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.butClose.Name = "butClose";
            this.butClose.UseVisualStyleBackColor = true;
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.pnlTests);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // lblLogFileLocation
            // 
            resources.ApplyResources(this.lblLogFileLocation, "lblLogFileLocation");
            this.lblLogFileLocation.Cursor = System.Windows.Forms.Cursors.Hand;
            this.lblLogFileLocation.Name = "lblLogFileLocation";
            this.toolTip1.SetToolTip(this.lblLogFileLocation, resources.GetString("lblLogFileLocation.ToolTip"));
            this.lblLogFileLocation.DoubleClick += new System.EventHandler(this.lblLogFileLocation_DoubleClick);
            // 
            // FormConnectivityTests
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.butClose;
            this.Controls.Add(this.lblLogFileLocation);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.pnlButtons);
            this.HelpButton = true;
            this.MaximizeBox = false;
            this.Name = "FormConnectivityTests";
            this.ShowIcon = false;
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show;
            this.TopMost = true;
            this.pnlButtons.ResumeLayout(false);
            this.pnlButtons.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Panel pnlTests;
        private System.Windows.Forms.Panel pnlButtons;
        private System.Windows.Forms.Button butEmail;
        private System.Windows.Forms.Button butPrint;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.Label lblContactInfo;
        private System.Windows.Forms.LinkLabel lnkContactWebsite;
        private System.Windows.Forms.LinkLabel lnkContactEmail;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label lblLogFileLocation;
        private System.Windows.Forms.ToolTip toolTip1;
        private System.Windows.Forms.Label lblHoverOverDetailsMessage;
    }
}
