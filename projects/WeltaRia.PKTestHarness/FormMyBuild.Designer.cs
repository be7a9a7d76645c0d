namespace WeltaRia.PKTestHarness
{
    partial class FormMyBuild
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormMyBuild));
            this.panel1 = new System.Windows.Forms.Panel();
            this.checkBoxLogging = new System.Windows.Forms.CheckBox();
            this.btn_Cancel = new System.Windows.Forms.Button();
            this.btn_OK = new System.Windows.Forms.Button();
            this.panel2 = new System.Windows.Forms.Panel();
            this.toolStrip1 = new System.Windows.Forms.ToolStrip();
            this.toolStripDropDownButton2 = new System.Windows.Forms.ToolStripDropDownButton();
            this.fromFileToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.fromBraberenQuoteToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.toolStripButtonSave = new System.Windows.Forms.ToolStripButton();
            this.toolStripDropDownButton1 = new System.Windows.Forms.ToolStripDropDownButton();
            this.fenmeRoWindowsToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.wideToolStripMenuItem2 = new System.Windows.Forms.ToolStripMenuItem();
            this.wideSingleHungToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasement1WideHalfCircleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasementSideBySideToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wide2HighToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasement1WideTopToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasement3WideTopToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasement2WideTopToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wide2WideSplitCasementToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.mainPKToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideTrapazoidToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.wideTrapazoidToolStripMenuItem1 = new System.Windows.Forms.ToolStripMenuItem();
            this.panel3 = new System.Windows.Forms.Panel();
            this.splitContainer1 = new System.Windows.Forms.SplitContainer();
            this.splitContainer2 = new System.Windows.Forms.SplitContainer();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.dataGridUnits = new System.Windows.Forms.DataGrid();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.dataGridNameValues = new System.Windows.Forms.DataGrid();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.dataGridMulling = new System.Windows.Forms.DataGrid();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.toolStrip1.SuspendLayout();
            this.panel3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
            this.splitContainer1.Panel1.SuspendLayout();
            this.splitContainer1.Panel2.SuspendLayout();
            this.splitContainer1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
            this.splitContainer2.Panel1.SuspendLayout();
            this.splitContainer2.Panel2.SuspendLayout();
            this.splitContainer2.SuspendLayout();
            this.groupBox2.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridUnits)).BeginInit();
            this.groupBox3.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridNameValues)).BeginInit();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dataGridMulling)).BeginInit();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.checkBoxLogging);
            this.panel1.Controls.Add(this.btn_Cancel);
            this.panel1.Controls.Add(this.btn_OK);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // checkBoxLogging
            // 
            resources.ApplyResources(this.checkBoxLogging, "checkBoxLogging");
            this.checkBoxLogging.Checked = true;
            this.checkBoxLogging.CheckState = System.Windows.Forms.CheckState.Checked;
            this.checkBoxLogging.Name = "checkBoxLogging";
            this.checkBoxLogging.UseVisualStyleBackColor = true;
            // 
            // btn_Cancel
            // 
            resources.ApplyResources(this.btn_Cancel, "btn_Cancel");
            this.btn_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.btn_Cancel.Name = "btn_Cancel";
            this.btn_Cancel.UseVisualStyleBackColor = true;
            // 
            // btn_OK
            // 
            resources.ApplyResources(this.btn_OK, "btn_OK");
            this.btn_OK.Name = "btn_OK";
            this.btn_OK.UseVisualStyleBackColor = true;
            this.btn_OK.Click += new System.EventHandler(this.btn_OK_Click);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.toolStrip1);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // toolStrip1
            // 
            this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripDropDownButton2,
            this.toolStripButtonSave,
            this.toolStripDropDownButton1});
            resources.ApplyResources(this.toolStrip1, "toolStrip1");
            this.toolStrip1.Name = "toolStrip1";
            // 
            // toolStripDropDownButton2
            // 
            this.toolStripDropDownButton2.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fromFileToolStripMenuItem,
            this.fromBraberenQuoteToolStripMenuItem});
            resources.ApplyResources(this.toolStripDropDownButton2, "toolStripDropDownButton2");
            this.toolStripDropDownButton2.Name = "toolStripDropDownButton2";
            // 
            // fromFileToolStripMenuItem
            // 
            this.fromFileToolStripMenuItem.Name = "fromFileToolStripMenuItem";
            resources.ApplyResources(this.fromFileToolStripMenuItem, "fromFileToolStripMenuItem");
            this.fromFileToolStripMenuItem.Click += new System.EventHandler(this.fromFileToolStripMenuItem_Click);
            // 
            // fromBraberenQuoteToolStripMenuItem
            // 
            this.fromBraberenQuoteToolStripMenuItem.Name = "fromBraberenQuoteToolStripMenuItem";
            resources.ApplyResources(this.fromBraberenQuoteToolStripMenuItem, "fromBraberenQuoteToolStripMenuItem");
            this.fromBraberenQuoteToolStripMenuItem.Click += new System.EventHandler(this.fromBraberenQuoteToolStripMenuItem_Click);
            // 
            // toolStripButtonSave
            // 
            resources.ApplyResources(this.toolStripButtonSave, "toolStripButtonSave");
            this.toolStripButtonSave.Name = "toolStripButtonSave";
            this.toolStripButtonSave.Click += new System.EventHandler(this.toolStripButtonSave_Click);
            // 
            // toolStripDropDownButton1
            // 
            this.toolStripDropDownButton1.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.fenmeRoWindowsToolStripMenuItem,
            this.mainPKToolStripMenuItem});
            resources.ApplyResources(this.toolStripDropDownButton1, "toolStripDropDownButton1");
            this.toolStripDropDownButton1.Name = "toolStripDropDownButton1";
            // 
            // fenmeRoWindowsToolStripMenuItem
            // 
            this.fenmeRoWindowsToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.wideToolStripMenuItem,
            this.wideToolStripMenuItem1,
            this.wideToolStripMenuItem2,
            this.wideSingleHungToolStripMenuItem,
            this.wideCasement1WideHalfCircleToolStripMenuItem,
            this.wideCasementSideBySideToolStripMenuItem,
            this.wide2HighToolStripMenuItem,
            this.wideCasement1WideTopToolStripMenuItem,
            this.wideCasement3WideTopToolStripMenuItem,
            this.wideCasement2WideTopToolStripMenuItem,
            this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem,
            this.wide2WideSplitCasementToolStripMenuItem});
            this.fenmeRoWindowsToolStripMenuItem.Name = "fenmeRoWindowsToolStripMenuItem";
            resources.ApplyResources(this.fenmeRoWindowsToolStripMenuItem, "fenmeRoWindowsToolStripMenuItem");
            // 
            // wideToolStripMenuItem
            // 
            this.wideToolStripMenuItem.Name = "wideToolStripMenuItem";
            resources.ApplyResources(this.wideToolStripMenuItem, "wideToolStripMenuItem");
            this.wideToolStripMenuItem.Click += new System.EventHandler(this.wideToolStripMenuItem_Click_1);
            // 
            // wideToolStripMenuItem1
            // 
            this.wideToolStripMenuItem1.Name = "wideToolStripMenuItem1";
            resources.ApplyResources(this.wideToolStripMenuItem1, "wideToolStripMenuItem1");
            this.wideToolStripMenuItem1.Click += new System.EventHandler(this.wideToolStripMenuItem1_Click_1);
            // 
            // wideToolStripMenuItem2
            // 
            this.wideToolStripMenuItem2.Name = "wideToolStripMenuItem2";
            resources.ApplyResources(this.wideToolStripMenuItem2, "wideToolStripMenuItem2");
            this.wideToolStripMenuItem2.Click += new System.EventHandler(this.wideToolStripMenuItem2_Click_1);
            // 
            // wideSingleHungToolStripMenuItem
            // 
            this.wideSingleHungToolStripMenuItem.Name = "wideSingleHungToolStripMenuItem";
            resources.ApplyResources(this.wideSingleHungToolStripMenuItem, "wideSingleHungToolStripMenuItem");
            this.wideSingleHungToolStripMenuItem.Click += new System.EventHandler(this.wideSingleHungToolStripMenuItem_Click);
            // 
            // wideCasement1WideHalfCircleToolStripMenuItem
            // 
            this.wideCasement1WideHalfCircleToolStripMenuItem.Name = "wideCasement1WideHalfCircleToolStripMenuItem";
            resources.ApplyResources(this.wideCasement1WideHalfCircleToolStripMenuItem, "wideCasement1WideHalfCircleToolStripMenuItem");
            this.wideCasement1WideHalfCircleToolStripMenuItem.Click += new System.EventHandler(this.wideCasement1WideHalfCircleToolStripMenuItem_Click);
            // 
            // wideCasementSideBySideToolStripMenuItem
            // 
            this.wideCasementSideBySideToolStripMenuItem.Name = "wideCasementSideBySideToolStripMenuItem";
            resources.ApplyResources(this.wideCasementSideBySideToolStripMenuItem, "wideCasementSideBySideToolStripMenuItem");
            this.wideCasementSideBySideToolStripMenuItem.Click += new System.EventHandler(this.wideCasementSideBySideToolStripMenuItem_Click);
            // 
            // wide2HighToolStripMenuItem
            // 
            this.wide2HighToolStripMenuItem.Name = "wide2HighToolStripMenuItem";
            resources.ApplyResources(this.wide2HighToolStripMenuItem, "wide2HighToolStripMenuItem");
            this.wide2HighToolStripMenuItem.Click += new System.EventHandler(this.wide2HighToolStripMenuItem_Click_1);
            // 
            // wideCasement1WideTopToolStripMenuItem
            // 
            this.wideCasement1WideTopToolStripMenuItem.Name = "wideCasement1WideTopToolStripMenuItem";
            resources.ApplyResources(this.wideCasement1WideTopToolStripMenuItem, "wideCasement1WideTopToolStripMenuItem");
            this.wideCasement1WideTopToolStripMenuItem.Click += new System.EventHandler(this.wideCasement1WideTopToolStripMenuItem_Click);
            // 
            // wideCasement3WideTopToolStripMenuItem
            // 
            this.wideCasement3WideTopToolStripMenuItem.Name = "wideCasement3WideTopToolStripMenuItem";
            resources.ApplyResources(this.wideCasement3WideTopToolStripMenuItem, "wideCasement3WideTopToolStripMenuItem");
            this.wideCasement3WideTopToolStripMenuItem.Click += new System.EventHandler(this.wideCasement3WideTopToolStripMenuItem_Click);
            // 
            // wideCasement2WideTopToolStripMenuItem
            // 
            this.wideCasement2WideTopToolStripMenuItem.Name = "wideCasement2WideTopToolStripMenuItem";
            resources.ApplyResources(this.wideCasement2WideTopToolStripMenuItem, "wideCasement2WideTopToolStripMenuItem");
            this.wideCasement2WideTopToolStripMenuItem.Click += new System.EventHandler(this.wideCasement2WideTopToolStripMenuItem_Click);
            // 
            // wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem
            // 
            this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem.Name = "wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem";
            resources.ApplyResources(this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem, "wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem");
            this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem.Click += new System.EventHandler(this.wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem_Click);
            // 
            // wide2WideSplitCasementToolStripMenuItem
            // 
            this.wide2WideSplitCasementToolStripMenuItem.Name = "wide2WideSplitCasementToolStripMenuItem";
            resources.ApplyResources(this.wide2WideSplitCasementToolStripMenuItem, "wide2WideSplitCasementToolStripMenuItem");
            this.wide2WideSplitCasementToolStripMenuItem.Click += new System.EventHandler(this.wide2WideSplitCasementToolStripMenuItem_Click);
            // 
            // mainPKToolStripMenuItem
            // 
            this.mainPKToolStripMenuItem.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.wideTrapazoidToolStripMenuItem,
            this.wideTrapazoidToolStripMenuItem1});
            this.mainPKToolStripMenuItem.Name = "mainPKToolStripMenuItem";
            resources.ApplyResources(this.mainPKToolStripMenuItem, "mainPKToolStripMenuItem");
            // 
            // wideTrapazoidToolStripMenuItem
            // 
            this.wideTrapazoidToolStripMenuItem.Name = "wideTrapazoidToolStripMenuItem";
            resources.ApplyResources(this.wideTrapazoidToolStripMenuItem, "wideTrapazoidToolStripMenuItem");
            this.wideTrapazoidToolStripMenuItem.Click += new System.EventHandler(this.wideTrapazoidToolStripMenuItem_Click);
            // 
            // wideTrapazoidToolStripMenuItem1
            // 
            this.wideTrapazoidToolStripMenuItem1.Name = "wideTrapazoidToolStripMenuItem1";
            resources.ApplyResources(this.wideTrapazoidToolStripMenuItem1, "wideTrapazoidToolStripMenuItem1");
            this.wideTrapazoidToolStripMenuItem1.Click += new System.EventHandler(this.wideTrapazoidToolStripMenuItem1_Click);
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.splitContainer1);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // splitContainer1
            // 
            resources.ApplyResources(this.splitContainer1, "splitContainer1");
            this.splitContainer1.Name = "splitContainer1";
            // 
            // splitContainer1.Panel1
            // 
            this.splitContainer1.Panel1.Controls.Add(this.splitContainer2);
            // 
            // splitContainer1.Panel2
            // 
            this.splitContainer1.Panel2.Controls.Add(this.groupBox1);
            // 
            // splitContainer2
            // 
            resources.ApplyResources(this.splitContainer2, "splitContainer2");
            this.splitContainer2.Name = "splitContainer2";
            // 
            // splitContainer2.Panel1
            // 
            this.splitContainer2.Panel1.Controls.Add(this.groupBox2);
            // 
            // splitContainer2.Panel2
            // 
            this.splitContainer2.Panel2.Controls.Add(this.groupBox3);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.dataGridUnits);
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // dataGridUnits
            // 
            this.dataGridUnits.DataMember = "";
            resources.ApplyResources(this.dataGridUnits, "dataGridUnits");
            this.dataGridUnits.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGridUnits.Name = "dataGridUnits";
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.dataGridNameValues);
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // dataGridNameValues
            // 
            this.dataGridNameValues.DataMember = "";
            resources.ApplyResources(this.dataGridNameValues, "dataGridNameValues");
            this.dataGridNameValues.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGridNameValues.Name = "dataGridNameValues";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.dataGridMulling);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // dataGridMulling
            // 
            this.dataGridMulling.DataMember = "";
            resources.ApplyResources(this.dataGridMulling, "dataGridMulling");
            this.dataGridMulling.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGridMulling.Name = "dataGridMulling";
            // 
            // FormMyBuild
            // 
            this.AcceptButton = this.btn_OK;
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.btn_Cancel;
            this.Controls.Add(this.panel3);
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "FormMyBuild";
            this.panel1.ResumeLayout(false);
            this.panel1.PerformLayout();
            this.panel2.ResumeLayout(false);
            this.panel2.PerformLayout();
            this.toolStrip1.ResumeLayout(false);
            this.toolStrip1.PerformLayout();
            this.panel3.ResumeLayout(false);
            this.splitContainer1.Panel1.ResumeLayout(false);
            this.splitContainer1.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
            this.splitContainer1.ResumeLayout(false);
            this.splitContainer2.Panel1.ResumeLayout(false);
            this.splitContainer2.Panel2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
            this.splitContainer2.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridUnits)).EndInit();
            this.groupBox3.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridNameValues)).EndInit();
            this.groupBox1.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dataGridMulling)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Button btn_Cancel;
        private System.Windows.Forms.Button btn_OK;
        private System.Windows.Forms.ToolStrip toolStrip1;
        private System.Windows.Forms.ToolStripButton toolStripButtonSave;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton1;
        private System.Windows.Forms.CheckBox checkBoxLogging;
        private System.Windows.Forms.ToolStripMenuItem fenmeRoWindowsToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem wideToolStripMenuItem2;
        private System.Windows.Forms.ToolStripMenuItem wide2HighToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideSingleHungToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem mainPKToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideTrapazoidToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideTrapazoidToolStripMenuItem1;
        private System.Windows.Forms.ToolStripMenuItem wideCasement1WideHalfCircleToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideCasementSideBySideToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideCasement1WideTopToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideCasement3WideTopToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideCasement2WideTopToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wideCasementSideBySideWith1WideHalfCircleToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem wide2WideSplitCasementToolStripMenuItem;
        private System.Windows.Forms.ToolStripDropDownButton toolStripDropDownButton2;
        private System.Windows.Forms.ToolStripMenuItem fromFileToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem fromBraberenQuoteToolStripMenuItem;
        private System.Windows.Forms.SplitContainer splitContainer1;
        private System.Windows.Forms.SplitContainer splitContainer2;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.DataGrid dataGridUnits;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.DataGrid dataGridMulling;
        private System.Windows.Forms.DataGrid dataGridNameValues;
    }
}
