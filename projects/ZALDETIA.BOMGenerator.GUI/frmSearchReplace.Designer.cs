namespace ZALDETIA.BOMGenerator.GUI
{
    partial class frmSearchReplace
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

        #region Windows Form Designer generated code

        /// <summary>
        ///  Required method for Designer support - do not modify
        ///  the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSearchReplace));
            this.lblFind = new System.Windows.Forms.Label();
            this.txtFind = new System.Windows.Forms.TextBox();
            this.chkSearch = new System.Windows.Forms.CheckBox();
            this.comboSearch = new System.Windows.Forms.ComboBox();
            this.lblSearch = new System.Windows.Forms.Label();
            this.lblReplace = new System.Windows.Forms.Label();
            this.txtReplace = new System.Windows.Forms.TextBox();
            this.btnFind = new System.Windows.Forms.Button();
            this.btnReplace = new System.Windows.Forms.Button();
            this.btnReplaceAll = new System.Windows.Forms.Button();
            this.tabSearchReplace = new System.Windows.Forms.TabControl();
            this.tpRules = new System.Windows.Forms.TabPage();
            this.dgRules = new System.Windows.Forms.DataGridView();
            this.RulesID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.RulesDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.colRuleListID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.tpTables = new System.Windows.Forms.TabPage();
            this.dgTables = new System.Windows.Forms.DataGridView();
            this.TablesID = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.TablesDescription = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.TablesCount = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.toolTipSearch = new System.Windows.Forms.ToolTip(this.components);
            this.btnClose = new System.Windows.Forms.Button();
            this.chbxValidateFullPartCodes = new System.Windows.Forms.CheckBox();
            this.tableLayoutPanelMain = new System.Windows.Forms.TableLayoutPanel();
            this.flowLayoutPanelCheckBoxes = new System.Windows.Forms.FlowLayoutPanel();
            this.flowLayoutPanelUpperButtons = new System.Windows.Forms.FlowLayoutPanel();
            this.tpRules.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgRules)).BeginInit();
            this.tpTables.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgTables)).BeginInit();
            this.tableLayoutPanelMain.SuspendLayout();
            this.flowLayoutPanelCheckBoxes.SuspendLayout();
            this.flowLayoutPanelUpperButtons.SuspendLayout();
            this.SuspendLayout();
            // 
            // lblFind
            // 
            resources.ApplyResources(this.lblFind, "lblFind");
            this.lblFind.Name = "lblFind";
            // 
            // txtFind
            // 
            resources.ApplyResources(this.txtFind, "txtFind");
            this.txtFind.Name = "txtFind";
            this.txtFind.TextChanged += new System.EventHandler(this.txtFind_TextChanged);
            // 
            // chkSearch
            // 
            resources.ApplyResources(this.chkSearch, "chkSearch");
            this.chkSearch.Name = "chkSearch";
            this.toolTipSearch.SetToolTip(this.chkSearch, resources.GetString("chkSearch.ToolTip"));
            this.chkSearch.UseVisualStyleBackColor = true;
            // 
            // comboSearch
            // 
            resources.ApplyResources(this.comboSearch, "comboSearch");
            this.comboSearch.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboSearch.FormattingEnabled = true;
            this.comboSearch.Name = "comboSearch";
            this.toolTipSearch.SetToolTip(this.comboSearch, resources.GetString("comboSearch.ToolTip"));
            this.comboSearch.SelectedIndexChanged += new System.EventHandler(this.comboSearch_SelectedIndexChanged);
            // 
            // lblSearch
            // 
            resources.ApplyResources(this.lblSearch, "lblSearch");
            this.lblSearch.Name = "lblSearch";
            this.toolTipSearch.SetToolTip(this.lblSearch, resources.GetString("lblSearch.ToolTip"));
            // 
            // lblReplace
            // 
            resources.ApplyResources(this.lblReplace, "lblReplace");
            this.lblReplace.Name = "lblReplace";
            // 
            // txtReplace
            // 
            resources.ApplyResources(this.txtReplace, "txtReplace");
            this.txtReplace.Name = "txtReplace";
            this.txtReplace.TextChanged += new System.EventHandler(this.txtReplace_TextChanged);
            // 
            // btnFind
            // 
            resources.ApplyResources(this.btnFind, "btnFind");
            this.btnFind.Name = "btnFind";
            this.toolTipSearch.SetToolTip(this.btnFind, resources.GetString("btnFind.ToolTip"));
            this.btnFind.UseVisualStyleBackColor = true;
            this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
            // 
            // btnReplace
            // 
            resources.ApplyResources(this.btnReplace, "btnReplace");
            this.btnReplace.Name = "btnReplace";
            this.toolTipSearch.SetToolTip(this.btnReplace, resources.GetString("btnReplace.ToolTip"));
            this.btnReplace.UseVisualStyleBackColor = true;
            this.btnReplace.Click += new System.EventHandler(this.btnReplace_Click);
            // 
            // btnReplaceAll
            // 
            resources.ApplyResources(this.btnReplaceAll, "btnReplaceAll");
            this.btnReplaceAll.Name = "btnReplaceAll";
            this.toolTipSearch.SetToolTip(this.btnReplaceAll, resources.GetString("btnReplaceAll.ToolTip"));
            this.btnReplaceAll.UseVisualStyleBackColor = true;
            this.btnReplaceAll.Click += new System.EventHandler(this.btnReplaceAll_Click);
            // 
            // tabSearchReplace
            // 
            this.tableLayoutPanelMain.SetColumnSpan(this.tabSearchReplace, 2);
            resources.ApplyResources(this.tabSearchReplace, "tabSearchReplace");
            this.tabSearchReplace.Name = "tabSearchReplace";
            this.tabSearchReplace.SelectedIndex = 0;
            this.tpRules.Controls.Add(this.dgRules);
            resources.ApplyResources(this.tpRules, "tpRules");
            this.tpRules.Name = "tpRules";
            this.tpRules.UseVisualStyleBackColor = true;
            // 
            // dgRules
            // 
            this.dgRules.AllowUserToAddRows = false;
            this.dgRules.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgRules.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.RulesID,
            this.RulesDescription,
            this.colRuleListID});
            resources.ApplyResources(this.dgRules, "dgRules");
            this.dgRules.Name = "dgRules";
            this.dgRules.ReadOnly = true;
            this.dgRules.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgrules_CellDoubleClick);
            // 
            // RulesID
            // 
            resources.ApplyResources(this.RulesID, "RulesID");
            this.RulesID.Name = "RulesID";
            this.RulesID.ReadOnly = true;
            // 
            // RulesDescription
            // 
            this.RulesDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.RulesDescription, "RulesDescription");
            this.RulesDescription.Name = "RulesDescription";
            this.RulesDescription.ReadOnly = true;
            // 
            // colRuleListID
            // 
            resources.ApplyResources(this.colRuleListID, "colRuleListID");
            this.colRuleListID.Name = "colRuleListID";
            this.colRuleListID.ReadOnly = true;
            // 
            // tpTables
            // 
            this.tpTables.Controls.Add(this.dgTables);
            resources.ApplyResources(this.tpTables, "tpTables");
            this.tpTables.Name = "tpTables";
            this.tpTables.UseVisualStyleBackColor = true;
            // 
            // dgTables
            // 
            this.dgTables.AllowUserToAddRows = false;
            this.dgTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgTables.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.TablesID,
            this.TablesDescription,
            this.TablesCount});
            resources.ApplyResources(this.dgTables, "dgTables");
            this.dgTables.Name = "dgTables";
            this.dgTables.ReadOnly = true;
            this.dgTables.CellDoubleClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgTables_CellDoubleClick);
            // 
            // TablesID
            // 
            resources.ApplyResources(this.TablesID, "TablesID");
            this.TablesID.Name = "TablesID";
            this.TablesID.ReadOnly = true;
            // 
            // TablesDescription
            // 
            this.TablesDescription.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            resources.ApplyResources(this.TablesDescription, "TablesDescription");
            this.TablesDescription.Name = "TablesDescription";
            this.TablesDescription.ReadOnly = true;
            // 
            // TablesCount
            // 
            resources.ApplyResources(this.TablesCount, "TablesCount");
            this.TablesCount.Name = "TablesCount";
            this.TablesCount.ReadOnly = true;
            // 
            // btnClose
            // 
            resources.ApplyResources(this.btnClose, "btnClose");
            this.btnClose.Name = "btnClose";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // chbxValidateFullPartCodes
            // 
            resources.ApplyResources(this.chbxValidateFullPartCodes, "chbxValidateFullPartCodes");
            this.chbxValidateFullPartCodes.Name = "chbxValidateFullPartCodes";
            this.toolTipSearch.SetToolTip(this.chbxValidateFullPartCodes, resources.GetString("chbxValidateFullPartCodes.ToolTip"));
            this.chbxValidateFullPartCodes.UseVisualStyleBackColor = true;
            this.chbxValidateFullPartCodes.CheckedChanged += new System.EventHandler(this.chbxValidateFullPartCodes_CheckedChanged);
            // 
            // tableLayoutPanelMain
            // 
            resources.ApplyResources(this.tableLayoutPanelMain, "tableLayoutPanelMain");
            this.tableLayoutPanelMain.Controls.Add(this.lblFind, 0, 0);
            this.tableLayoutPanelMain.Controls.Add(this.tabSearchReplace, 0, 5);
            this.tableLayoutPanelMain.Controls.Add(this.btnClose, 1, 6);
            this.tableLayoutPanelMain.Controls.Add(this.txtFind, 1, 0);
            this.tableLayoutPanelMain.Controls.Add(this.flowLayoutPanelCheckBoxes, 0, 1);
            this.tableLayoutPanelMain.Controls.Add(this.comboSearch, 1, 2);
            this.tableLayoutPanelMain.Controls.Add(this.lblSearch, 0, 2);
            this.tableLayoutPanelMain.Controls.Add(this.lblReplace, 0, 3);
            this.tableLayoutPanelMain.Controls.Add(this.txtReplace, 1, 3);
            this.tableLayoutPanelMain.Controls.Add(this.flowLayoutPanelUpperButtons, 0, 4);
            this.tableLayoutPanelMain.Name = "tableLayoutPanelMain";
            // 
            // flowLayoutPanelCheckBoxes
            // 
            resources.ApplyResources(this.flowLayoutPanelCheckBoxes, "flowLayoutPanelCheckBoxes");
            this.tableLayoutPanelMain.SetColumnSpan(this.flowLayoutPanelCheckBoxes, 2);
            this.flowLayoutPanelCheckBoxes.Controls.Add(this.chkSearch);
            this.flowLayoutPanelCheckBoxes.Controls.Add(this.chbxValidateFullPartCodes);
            this.flowLayoutPanelCheckBoxes.Name = "flowLayoutPanelCheckBoxes";
            // 
            // flowLayoutPanelUpperButtons
            // 
            resources.ApplyResources(this.flowLayoutPanelUpperButtons, "flowLayoutPanelUpperButtons");
            this.tableLayoutPanelMain.SetColumnSpan(this.flowLayoutPanelUpperButtons, 2);
            this.flowLayoutPanelUpperButtons.Controls.Add(this.btnFind);
            this.flowLayoutPanelUpperButtons.Controls.Add(this.btnReplace);
            this.flowLayoutPanelUpperButtons.Controls.Add(this.btnReplaceAll);
            this.flowLayoutPanelUpperButtons.Name = "flowLayoutPanelUpperButtons";
            // 
            // frmSearchReplace
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tableLayoutPanelMain);
            this.Name = "frmSearchReplace";
            this.tpRules.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgRules)).EndInit();
            this.tpTables.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgTables)).EndInit();
            this.tableLayoutPanelMain.ResumeLayout(false);
            this.tableLayoutPanelMain.PerformLayout();
            this.flowLayoutPanelCheckBoxes.ResumeLayout(false);
            this.flowLayoutPanelCheckBoxes.PerformLayout();
            this.flowLayoutPanelUpperButtons.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        #endregion

        private System.Windows.Forms.Label lblFind;
        private System.Windows.Forms.TextBox txtFind;
        private System.Windows.Forms.CheckBox chkSearch;
        private System.Windows.Forms.ComboBox comboSearch;
        private System.Windows.Forms.Label lblSearch;
        private System.Windows.Forms.Label lblReplace;
        private System.Windows.Forms.TextBox txtReplace;
        private System.Windows.Forms.Button btnFind;
        private System.Windows.Forms.Button btnReplace;
        private System.Windows.Forms.Button btnReplaceAll;
        private System.Windows.Forms.TabControl tabSearchReplace;
        private System.Windows.Forms.TabPage tpRules;
        private System.Windows.Forms.TabPage tpTables;
        private System.Windows.Forms.DataGridView dgRules;
        private System.Windows.Forms.DataGridView dgTables;
        private System.Windows.Forms.DataGridViewTextBoxColumn TablesID;
        private System.Windows.Forms.DataGridViewTextBoxColumn TablesDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn TablesCount;
        private System.Windows.Forms.ToolTip toolTipSearch;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.CheckBox chbxValidateFullPartCodes;
        private System.Windows.Forms.DataGridViewTextBoxColumn RulesID;
        private System.Windows.Forms.DataGridViewTextBoxColumn RulesDescription;
        private System.Windows.Forms.DataGridViewTextBoxColumn colRuleListID;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanelMain;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelCheckBoxes;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanelUpperButtons;
    }
}
