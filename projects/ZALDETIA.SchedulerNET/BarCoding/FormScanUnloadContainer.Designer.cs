using System;

namespace ZALDETIA.SchedulerNET.BarCoding
{
    public partial class FormScanUnloadContainer 
    {
        private System.Windows.Forms.PictureBox pictureBox1;
        private System.Windows.Forms.TextBox txtContainerCode;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblChoiceInfo;
        private System.Windows.Forms.TextBox txtNewBranch;
        private System.Windows.Forms.ImageList imageList1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private ScanStatusControl scanStatusControl1;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.LinkLabel linkName;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.ComboBox cboLocation;
        private System.Windows.Forms.Button btnOK;
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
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
        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormScanUnloadContainer));
            this.scanStatusControl1 = new ScanStatusControl();
            this.panel3 = new System.Windows.Forms.Panel();
            this.pictureBox1 = new System.Windows.Forms.PictureBox();
            this.txtContainerCode = new System.Windows.Forms.TextBox();
            this.txtNewBranch = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.lblChoiceInfo = new System.Windows.Forms.Label();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.panel4 = new System.Windows.Forms.Panel();
            this.linkName = new System.Windows.Forms.LinkLabel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.btnOK = new System.Windows.Forms.Button();
            this.cboLocation = new System.Windows.Forms.ComboBox();
            this.label2 = new System.Windows.Forms.Label();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).BeginInit();
            this.panel4.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // scanStatusControl1
            // 
            this.scanStatusControl1.BackColor = System.Drawing.Color.White;
            this.scanStatusControl1.Dock = System.Windows.Forms.DockStyle.Fill;
            this.scanStatusControl1.InputBoxLeft = 53;
            this.scanStatusControl1.Location = new System.Drawing.Point(0, 0);
            this.scanStatusControl1.Name = "scanStatusControl1";
            this.scanStatusControl1.Size = new System.Drawing.Size(658, 80);
            this.scanStatusControl1.StatusInputLabelLeft = 8;
            this.scanStatusControl1.TabIndex = 2;
            this.scanStatusControl1.KeyPressEvent += new System.Windows.Forms.KeyPressEventHandler(this.FormScanUnloadContainer_KeyPress);
            this.scanStatusControl1.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanUnloadContainer_KeyPress);
            // 
            // panel3
            // 
            this.panel3.BackColor = System.Drawing.Color.White;
            this.panel3.Controls.Add(this.scanStatusControl1);
            this.panel3.Location = new System.Drawing.Point(0, 24);
            this.panel3.Name = "panel3";
            this.panel3.Size = new System.Drawing.Size(658, 80);
            this.panel3.TabIndex = 2;
            // 
            // pictureBox1
            // 
            this.pictureBox1.Location = new System.Drawing.Point(472, 120);
            this.pictureBox1.Name = "pictureBox1";
            this.pictureBox1.Size = new System.Drawing.Size(160, 160);
            this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.pictureBox1.TabIndex = 142;
            this.pictureBox1.TabStop = false;
            // 
            // txtContainerCode
            // 
            this.txtContainerCode.Location = new System.Drawing.Point(208, 120);
            this.txtContainerCode.MaxLength = 50;
            this.txtContainerCode.Name = "txtContainerCode";
            this.txtContainerCode.ReadOnly = true;
            this.txtContainerCode.Size = new System.Drawing.Size(176, 20);
            this.txtContainerCode.TabIndex = 139;
            this.txtContainerCode.Enter += new System.EventHandler(this.txtContainerCode_Enter);
            // 
            // txtNewBranch
            // 
            this.txtNewBranch.Location = new System.Drawing.Point(208, 152);
            this.txtNewBranch.MaxLength = 10;
            this.txtNewBranch.Name = "txtNewBranch";
            this.txtNewBranch.ReadOnly = true;
            this.txtNewBranch.Size = new System.Drawing.Size(176, 20);
            this.txtNewBranch.TabIndex = 138;
            this.txtNewBranch.Enter += new System.EventHandler(this.txtNewBranch_Enter);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(24, 160);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(136, 23);
            this.label1.TabIndex = 137;
            this.label1.Text = "New Branch:";
            // 
            // lblChoiceInfo
            // 
            this.lblChoiceInfo.Location = new System.Drawing.Point(24, 128);
            this.lblChoiceInfo.Name = "lblChoiceInfo";
            this.lblChoiceInfo.Size = new System.Drawing.Size(136, 23);
            this.lblChoiceInfo.TabIndex = 136;
            this.lblChoiceInfo.Text = "Container Code:";
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "");
            // 
            // panel4
            // 
            this.panel4.BackColor = System.Drawing.Color.Green;
            this.panel4.Controls.Add(this.linkName);
            this.panel4.Dock = System.Windows.Forms.DockStyle.Top;
            this.panel4.Location = new System.Drawing.Point(0, 0);
            this.panel4.Name = "panel4";
            this.panel4.Size = new System.Drawing.Size(658, 24);
            this.panel4.TabIndex = 143;
            // 
            // linkName
            // 
            this.linkName.AutoSize = true;
            this.linkName.LinkColor = System.Drawing.Color.Blue;
            this.linkName.Location = new System.Drawing.Point(8, 5);
            this.linkName.Name = "linkName";
            this.linkName.Size = new System.Drawing.Size(77, 13);
            this.linkName.TabIndex = 0;
            this.linkName.TabStop = true;
            this.linkName.Text = "New Container";
            this.linkName.Visible = false;
            this.linkName.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkName_LinkClicked);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.btnOK);
            this.groupBox1.Controls.Add(this.cboLocation);
            this.groupBox1.Controls.Add(this.label2);
            this.groupBox1.Location = new System.Drawing.Point(208, 184);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(200, 104);
            this.groupBox1.TabIndex = 144;
            this.groupBox1.TabStop = false;
            this.groupBox1.Visible = false;
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(112, 72);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 23);
            this.btnOK.TabIndex = 2;
            this.btnOK.Text = "OK";
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // cboLocation
            // 
            this.cboLocation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLocation.Location = new System.Drawing.Point(16, 40);
            this.cboLocation.Name = "cboLocation";
            this.cboLocation.Size = new System.Drawing.Size(168, 21);
            this.cboLocation.TabIndex = 1;
            // 
            // label2
            // 
            this.label2.Location = new System.Drawing.Point(8, 16);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(168, 23);
            this.label2.TabIndex = 0;
            this.label2.Text = "Transfer all items to location:";
            // 
            // FormScanUnloadContainer
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(658, 304);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.panel4);
            this.Controls.Add(this.pictureBox1);
            this.Controls.Add(this.txtContainerCode);
            this.Controls.Add(this.txtNewBranch);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lblChoiceInfo);
            this.Controls.Add(this.panel3);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormScanUnloadContainer";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Scan to Unload Container";
            this.Activated += new System.EventHandler(this.FormScanUnloadContainer_Activated);
            this.Deactivate += new System.EventHandler(this.FormScanUnloadContainer_Deactivate);
            this.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.FormScanUnloadContainer_KeyPress);
            this.panel3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.pictureBox1)).EndInit();
            this.panel4.ResumeLayout(false);
            this.panel4.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion
    }
}
