namespace WeltaRiaEditor
{
    partial class frmPopulateWSIDToWIDFromAttr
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPopulateWSIDToWIDFromAttr));
            this.grpMatch = new System.Windows.Forms.GroupBox();
            this.txtAttr3Match = new System.Windows.Forms.TextBox();
            this.lblAttr3Match = new System.Windows.Forms.Label();
            this.txtAttr2Match = new System.Windows.Forms.TextBox();
            this.lblAttr2Match = new System.Windows.Forms.Label();
            this.txtAttr1Match = new System.Windows.Forms.TextBox();
            this.lblAttr1Match = new System.Windows.Forms.Label();
            this.cboGroups = new System.Windows.Forms.ComboBox();
            this.lblGroup = new System.Windows.Forms.Label();
            this.grpRemoveData = new System.Windows.Forms.GroupBox();
            this.rdoAttr3IsWSID = new System.Windows.Forms.RadioButton();
            this.rdoAttr2IsWSID = new System.Windows.Forms.RadioButton();
            this.rdoAttr1IsWSID = new System.Windows.Forms.RadioButton();
            this.txtAttr3Replace = new System.Windows.Forms.TextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.txtAttr2Replace = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.txtAttr1Replace = new System.Windows.Forms.TextBox();
            this.label3 = new System.Windows.Forms.Label();
            this.chkClearDestination = new System.Windows.Forms.CheckBox();
            this.chkRemoveFromAttrTable = new System.Windows.Forms.CheckBox();
            this.btnGo = new System.Windows.Forms.Button();
            this.btnClose = new System.Windows.Forms.Button();
            this.grpMatch.SuspendLayout();
            this.grpRemoveData.SuspendLayout();
            this.SuspendLayout();
            // 
            // grpMatch
            // 
            this.grpMatch.Controls.Add(this.txtAttr3Match);
            this.grpMatch.Controls.Add(this.lblAttr3Match);
            this.grpMatch.Controls.Add(this.txtAttr2Match);
            this.grpMatch.Controls.Add(this.lblAttr2Match);
            this.grpMatch.Controls.Add(this.txtAttr1Match);
            this.grpMatch.Controls.Add(this.lblAttr1Match);
            this.grpMatch.Controls.Add(this.cboGroups);
            this.grpMatch.Controls.Add(this.lblGroup);
            resources.ApplyResources(this.grpMatch, "grpMatch");
            this.grpMatch.Name = "grpMatch";
            this.grpMatch.TabStop = false;
            // 
            // txtAttr3Match
            // 
            resources.ApplyResources(this.txtAttr3Match, "txtAttr3Match");
            this.txtAttr3Match.Name = "txtAttr3Match";
            // 
            // lblAttr3Match
            // 
            resources.ApplyResources(this.lblAttr3Match, "lblAttr3Match");
            this.lblAttr3Match.Name = "lblAttr3Match";
            // 
            // txtAttr2Match
            // 
            resources.ApplyResources(this.txtAttr2Match, "txtAttr2Match");
            this.txtAttr2Match.Name = "txtAttr2Match";
            // 
            // lblAttr2Match
            // 
            resources.ApplyResources(this.lblAttr2Match, "lblAttr2Match");
            this.lblAttr2Match.Name = "lblAttr2Match";
            // 
            // txtAttr1Match
            // 
            resources.ApplyResources(this.txtAttr1Match, "txtAttr1Match");
            this.txtAttr1Match.Name = "txtAttr1Match";
            // 
            // lblAttr1Match
            // 
            resources.ApplyResources(this.lblAttr1Match, "lblAttr1Match");
            this.lblAttr1Match.Name = "lblAttr1Match";
            // 
            // cboGroups
            // 
            this.cboGroups.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboGroups.FormattingEnabled = true;
            resources.ApplyResources(this.cboGroups, "cboGroups");
            this.cboGroups.Name = "cboGroups";
            // 
            // lblGroup
            // 
            resources.ApplyResources(this.lblGroup, "lblGroup");
            this.lblGroup.Name = "lblGroup";
            // 
            // grpRemoveData
            // 
            this.grpRemoveData.Controls.Add(this.rdoAttr3IsWSID);
            this.grpRemoveData.Controls.Add(this.rdoAttr2IsWSID);
            this.grpRemoveData.Controls.Add(this.rdoAttr1IsWSID);
            this.grpRemoveData.Controls.Add(this.txtAttr3Replace);
            this.grpRemoveData.Controls.Add(this.label1);
            this.grpRemoveData.Controls.Add(this.txtAttr2Replace);
            this.grpRemoveData.Controls.Add(this.label2);
            this.grpRemoveData.Controls.Add(this.txtAttr1Replace);
            this.grpRemoveData.Controls.Add(this.label3);
            resources.ApplyResources(this.grpRemoveData, "grpRemoveData");
            this.grpRemoveData.Name = "grpRemoveData";
            this.grpRemoveData.TabStop = false;
            // 
            // rdoAttr3IsWSID
            // 
            resources.ApplyResources(this.rdoAttr3IsWSID, "rdoAttr3IsWSID");
            this.rdoAttr3IsWSID.Name = "rdoAttr3IsWSID";
            this.rdoAttr3IsWSID.UseVisualStyleBackColor = true;
            // 
            // rdoAttr2IsWSID
            // 
            resources.ApplyResources(this.rdoAttr2IsWSID, "rdoAttr2IsWSID");
            this.rdoAttr2IsWSID.Name = "rdoAttr2IsWSID";
            this.rdoAttr2IsWSID.UseVisualStyleBackColor = true;
            // 
            // rdoAttr1IsWSID
            // 
            resources.ApplyResources(this.rdoAttr1IsWSID, "rdoAttr1IsWSID");
            this.rdoAttr1IsWSID.Checked = true;
            this.rdoAttr1IsWSID.Name = "rdoAttr1IsWSID";
            this.rdoAttr1IsWSID.TabStop = true;
            this.rdoAttr1IsWSID.UseVisualStyleBackColor = true;
            // 
            // txtAttr3Replace
            // 
            resources.ApplyResources(this.txtAttr3Replace, "txtAttr3Replace");
            this.txtAttr3Replace.Name = "txtAttr3Replace";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // txtAttr2Replace
            // 
            resources.ApplyResources(this.txtAttr2Replace, "txtAttr2Replace");
            this.txtAttr2Replace.Name = "txtAttr2Replace";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // txtAttr1Replace
            // 
            resources.ApplyResources(this.txtAttr1Replace, "txtAttr1Replace");
            this.txtAttr1Replace.Name = "txtAttr1Replace";
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // chkClearDestination
            // 
            resources.ApplyResources(this.chkClearDestination, "chkClearDestination");
            this.chkClearDestination.Name = "chkClearDestination";
            this.chkClearDestination.UseVisualStyleBackColor = true;
            // 
            // chkRemoveFromAttrTable
            // 
            resources.ApplyResources(this.chkRemoveFromAttrTable, "chkRemoveFromAttrTable");
            this.chkRemoveFromAttrTable.Name = "chkRemoveFromAttrTable";
            this.chkRemoveFromAttrTable.UseVisualStyleBackColor = true;
            // 
            // btnGo
            // 
            resources.ApplyResources(this.btnGo, "btnGo");
            this.btnGo.Name = "btnGo";
            this.btnGo.UseVisualStyleBackColor = true;
            this.btnGo.Click += new System.EventHandler(this.btnGo_Click);
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // frmPopulateWSIDToWIDFromAttr
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.btnGo);
            this.Controls.Add(this.chkRemoveFromAttrTable);
            this.Controls.Add(this.chkClearDestination);
            this.Controls.Add(this.grpRemoveData);
            this.Controls.Add(this.grpMatch);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPopulateWSIDToWIDFromAttr";
            this.ShowInTaskbar = false;
            this.grpMatch.ResumeLayout(false);
            this.grpMatch.PerformLayout();
            this.grpRemoveData.ResumeLayout(false);
            this.grpRemoveData.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.GroupBox grpMatch;
        private System.Windows.Forms.ComboBox cboGroups;
        private System.Windows.Forms.Label lblGroup;
        private System.Windows.Forms.Label lblAttr1Match;
        private System.Windows.Forms.TextBox txtAttr1Match;
        private System.Windows.Forms.TextBox txtAttr3Match;
        private System.Windows.Forms.Label lblAttr3Match;
        private System.Windows.Forms.TextBox txtAttr2Match;
        private System.Windows.Forms.Label lblAttr2Match;
        private System.Windows.Forms.GroupBox grpRemoveData;
        private System.Windows.Forms.TextBox txtAttr3Replace;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtAttr2Replace;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtAttr1Replace;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox chkClearDestination;
        private System.Windows.Forms.CheckBox chkRemoveFromAttrTable;
        private System.Windows.Forms.RadioButton rdoAttr2IsWSID;
        private System.Windows.Forms.RadioButton rdoAttr1IsWSID;
        private System.Windows.Forms.RadioButton rdoAttr3IsWSID;
        private System.Windows.Forms.Button btnGo;
        private System.Windows.Forms.Button btnClose;
    }
}
