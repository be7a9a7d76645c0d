namespace ZALDETIA.EDMLDesigner.Controls
{
    partial class DXFImportControl
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.Button btnBrowse;
        private System.Windows.Forms.TextBox tbxDXFPath;
        private System.Windows.Forms.OpenFileDialog ofdBrowse;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton radLinkedLengthAngleImport;
        private System.Windows.Forms.RadioButton radLineLinkedEndPointImport;
        private System.Windows.Forms.RadioButton radLineStandardImport;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.RadioButton radRadiusStandardImport;
        private System.Windows.Forms.Panel panel4;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.CheckBox cbxImportColor;
        private System.Windows.Forms.CheckBox cbxImportText;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.CheckBox cbxCloseShapes;
        private System.Windows.Forms.CheckBox cbxAutoCalculateShape;
        private System.Windows.Forms.CheckBox cbxAutoSort;
        private System.Windows.Forms.Panel pnlImportingStatus;
        private System.Windows.Forms.ProgressBar pbImportProgress;
        private System.Windows.Forms.Panel panel5;
        private System.Windows.Forms.Label lblImportStatusMessage;
        private System.Windows.Forms.Panel panel6;
        private System.Windows.Forms.Button btnImport;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Button btnCancel;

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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DXFImportControl));
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.radRadiusStandardImport = new System.Windows.Forms.RadioButton();
            this.panel2 = new System.Windows.Forms.Panel();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.radLinkedLengthAngleImport = new System.Windows.Forms.RadioButton();
            this.radLineLinkedEndPointImport = new System.Windows.Forms.RadioButton();
            this.radLineStandardImport = new System.Windows.Forms.RadioButton();
            this.panel1 = new System.Windows.Forms.Panel();
            this.tbxDXFPath = new System.Windows.Forms.TextBox();
            this.panel4 = new System.Windows.Forms.Panel();
            this.btnBrowse = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.ofdBrowse = new System.Windows.Forms.OpenFileDialog();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.cbxImportColor = new System.Windows.Forms.CheckBox();
            this.cbxImportText = new System.Windows.Forms.CheckBox();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.cbxCloseShapes = new System.Windows.Forms.CheckBox();
            this.cbxAutoCalculateShape = new System.Windows.Forms.CheckBox();
            this.cbxAutoSort = new System.Windows.Forms.CheckBox();
            this.pnlImportingStatus = new System.Windows.Forms.Panel();
            this.pbImportProgress = new System.Windows.Forms.ProgressBar();
            this.panel5 = new System.Windows.Forms.Panel();
            this.lblImportStatusMessage = new System.Windows.Forms.Label();
            this.panel6 = new System.Windows.Forms.Panel();
            this.btnImport = new System.Windows.Forms.Button();
            this.panel3 = new System.Windows.Forms.Panel();
            this.btnCancel = new System.Windows.Forms.Button();
            this.groupBox2.SuspendLayout();
            this.panel2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.panel1.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.pnlImportingStatus.SuspendLayout();
            this.panel6.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox2
            // 
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.radRadiusStandardImport);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // radRadiusStandardImport
            // 
            resources.ApplyResources(this.radRadiusStandardImport, "radRadiusStandardImport");
            this.radRadiusStandardImport.Checked = true;
            this.radRadiusStandardImport.Name = "radRadiusStandardImport";
            this.radRadiusStandardImport.TabStop = true;
            this.radRadiusStandardImport.UseVisualStyleBackColor = true;
            this.radRadiusStandardImport.CheckedChanged += new System.EventHandler(this.radRadiusStandardImport_CheckedChanged);
            // 
            // panel2
            // 
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Controls.Add(this.groupBox1);
            this.panel2.Name = "panel2";
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.radLinkedLengthAngleImport);
            this.groupBox1.Controls.Add(this.radLineLinkedEndPointImport);
            this.groupBox1.Controls.Add(this.radLineStandardImport);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // radLinkedLengthAngleImport
            // 
            resources.ApplyResources(this.radLinkedLengthAngleImport, "radLinkedLengthAngleImport");
            this.radLinkedLengthAngleImport.Name = "radLinkedLengthAngleImport";
            this.radLinkedLengthAngleImport.UseVisualStyleBackColor = true;
            this.radLinkedLengthAngleImport.CheckedChanged += new System.EventHandler(this.radLinkedLengthAngleImport_CheckedChanged);
            // 
            // radLineLinkedEndPointImport
            // 
            resources.ApplyResources(this.radLineLinkedEndPointImport, "radLineLinkedEndPointImport");
            this.radLineLinkedEndPointImport.Name = "radLineLinkedEndPointImport";
            this.radLineLinkedEndPointImport.UseVisualStyleBackColor = true;
            this.radLineLinkedEndPointImport.CheckedChanged += new System.EventHandler(this.radLineLinkedEndPointImport_CheckedChanged);
            // 
            // radLineStandardImport
            // 
            resources.ApplyResources(this.radLineStandardImport, "radLineStandardImport");
            this.radLineStandardImport.Checked = true;
            this.radLineStandardImport.Name = "radLineStandardImport";
            this.radLineStandardImport.TabStop = true;
            this.radLineStandardImport.UseVisualStyleBackColor = true;
            this.radLineStandardImport.CheckedChanged += new System.EventHandler(this.radLineStandardImport_CheckedChanged);
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.tbxDXFPath);
            this.panel1.Controls.Add(this.panel4);
            this.panel1.Controls.Add(this.btnBrowse);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // tbxDXFPath
            // 
            resources.ApplyResources(this.tbxDXFPath, "tbxDXFPath");
            this.tbxDXFPath.Name = "tbxDXFPath";
            this.tbxDXFPath.TextChanged += new System.EventHandler(this.tbxDXFPath_TextChanged);
            // 
            // panel4
            // 
            resources.ApplyResources(this.panel4, "panel4");
            this.panel4.Name = "panel4";
            // 
            // btnBrowse
            // 
            resources.ApplyResources(this.btnBrowse, "btnBrowse");
            this.btnBrowse.Name = "btnBrowse";
            this.btnBrowse.UseVisualStyleBackColor = true;
            this.btnBrowse.Click += new System.EventHandler(this.btnBrowse_Click);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // ofdBrowse
            // 
            resources.ApplyResources(this.ofdBrowse, "ofdBrowse");
            this.ofdBrowse.Multiselect = true;
            // 
            // groupBox4
            // 
            resources.ApplyResources(this.groupBox4, "groupBox4");
            this.groupBox4.Controls.Add(this.cbxImportColor);
            this.groupBox4.Controls.Add(this.cbxImportText);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.TabStop = false;
            // 
            // cbxImportColor
            // 
            resources.ApplyResources(this.cbxImportColor, "cbxImportColor");
            this.cbxImportColor.Name = "cbxImportColor";
            this.cbxImportColor.UseVisualStyleBackColor = true;
            // 
            // cbxImportText
            // 
            resources.ApplyResources(this.cbxImportText, "cbxImportText");
            this.cbxImportText.Name = "cbxImportText";
            this.cbxImportText.UseVisualStyleBackColor = true;
            // 
            // groupBox3
            // 
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Controls.Add(this.cbxCloseShapes);
            this.groupBox3.Controls.Add(this.cbxAutoCalculateShape);
            this.groupBox3.Controls.Add(this.cbxAutoSort);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // cbxCloseShapes
            // 
            resources.ApplyResources(this.cbxCloseShapes, "cbxCloseShapes");
            this.cbxCloseShapes.Name = "cbxCloseShapes";
            this.cbxCloseShapes.UseVisualStyleBackColor = true;
            // 
            // cbxAutoCalculateShape
            // 
            resources.ApplyResources(this.cbxAutoCalculateShape, "cbxAutoCalculateShape");
            this.cbxAutoCalculateShape.Name = "cbxAutoCalculateShape";
            this.cbxAutoCalculateShape.UseVisualStyleBackColor = true;
            // 
            // cbxAutoSort
            // 
            resources.ApplyResources(this.cbxAutoSort, "cbxAutoSort");
            this.cbxAutoSort.Name = "cbxAutoSort";
            this.cbxAutoSort.UseVisualStyleBackColor = true;
            this.cbxAutoSort.CheckedChanged += new System.EventHandler(this.cbxAutoSort_CheckedChanged);
            // 
            // pnlImportingStatus
            // 
            resources.ApplyResources(this.pnlImportingStatus, "pnlImportingStatus");
            this.pnlImportingStatus.Controls.Add(this.pbImportProgress);
            this.pnlImportingStatus.Controls.Add(this.panel5);
            this.pnlImportingStatus.Controls.Add(this.lblImportStatusMessage);
            this.pnlImportingStatus.Name = "pnlImportingStatus";
            // 
            // pbImportProgress
            // 
            resources.ApplyResources(this.pbImportProgress, "pbImportProgress");
            this.pbImportProgress.Name = "pbImportProgress";
            // 
            // panel5
            // 
            resources.ApplyResources(this.panel5, "panel5");
            this.panel5.Name = "panel5";
            // 
            // lblImportStatusMessage
            // 
            resources.ApplyResources(this.lblImportStatusMessage, "lblImportStatusMessage");
            this.lblImportStatusMessage.Name = "lblImportStatusMessage";
            // 
            // panel6
            // 
            this.panel6.Controls.Add(this.btnImport);
            this.panel6.Controls.Add(this.panel3);
            this.panel6.Controls.Add(this.btnCancel);
            resources.ApplyResources(this.panel6, "panel6");
            this.panel6.Name = "panel6";
            // 
            // btnImport
            // 
            resources.ApplyResources(this.btnImport, "btnImport");
            this.btnImport.Name = "btnImport";
            this.btnImport.UseVisualStyleBackColor = true;
            this.btnImport.Click += new System.EventHandler(this.btnImport_Click);
            // 
            // panel3
            // 
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // btnCancel
            // 
            resources.ApplyResources(this.btnCancel, "btnCancel");
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // DXFImportControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel6);
            this.Controls.Add(this.pnlImportingStatus);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox4);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Controls.Add(this.label1);
            this.Name = "DXFImportControl";
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.pnlImportingStatus.ResumeLayout(false);
            this.pnlImportingStatus.PerformLayout();
            this.panel6.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();

        }


        #endregion
    }
    
}
