namespace WeltaRiaEditor
{
  partial class FormEntryDoorQuestionAssignment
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
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormEntryDoorQuestionAssignment));
      this.panel1 = new System.Windows.Forms.Panel();
      this.btnSave = new System.Windows.Forms.Button();
      this.btnClose = new System.Windows.Forms.Button();
      this.splitContainer1 = new System.Windows.Forms.SplitContainer();
      this.trvQuestions = new System.Windows.Forms.TreeView();
      this.label1 = new System.Windows.Forms.Label();
      this.splitContainer2 = new System.Windows.Forms.SplitContainer();
      this.splitContainer3 = new System.Windows.Forms.SplitContainer();
      this.btnLeft = new System.Windows.Forms.Button();
      this.btnRight = new System.Windows.Forms.Button();
      this.iGrid1 = new TenTec.Windows.iGridLib.iGrid();
      this.iGrid1DefaultCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
      this.iGrid1DefaultColHdrStyle = new TenTec.Windows.iGridLib.iGColHdrStyle(true);
      this.iGrid1RowTextColCellStyle = new TenTec.Windows.iGridLib.iGCellStyle(true);
      this.label2 = new System.Windows.Forms.Label();
      this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
      this.pnlGroups = new System.Windows.Forms.Panel();
      this.label3 = new System.Windows.Forms.Label();
      this.cboFilterLevel = new System.Windows.Forms.ComboBox();
      this.panel1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
      this.splitContainer1.Panel1.SuspendLayout();
      this.splitContainer1.Panel2.SuspendLayout();
      this.splitContainer1.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).BeginInit();
      this.splitContainer2.Panel1.SuspendLayout();
      this.splitContainer2.Panel2.SuspendLayout();
      this.splitContainer2.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).BeginInit();
      this.splitContainer3.Panel2.SuspendLayout();
      this.splitContainer3.SuspendLayout();
      ((System.ComponentModel.ISupportInitialize)(this.iGrid1)).BeginInit();
      this.pnlGroups.SuspendLayout();
      this.SuspendLayout();
      // 
      // panel1
      // 
      this.panel1.Controls.Add(this.btnSave);
      this.panel1.Controls.Add(this.btnClose);
      resources.ApplyResources(this.panel1, "panel1");
      this.panel1.Name = "panel1";
      // 
      // btnSave
      // 
      resources.ApplyResources(this.btnSave, "btnSave");
      this.btnSave.Name = "btnSave";
      this.btnSave.UseVisualStyleBackColor = true;
      this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
      // 
      // btnClose
      // 
      resources.ApplyResources(this.btnClose, "btnClose");
      this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnClose.Name = "btnClose";
      this.btnClose.UseVisualStyleBackColor = true;
      // 
      // splitContainer1
      // 
      resources.ApplyResources(this.splitContainer1, "splitContainer1");
      this.splitContainer1.Name = "splitContainer1";
      // 
      // splitContainer1.Panel1
      // 
      this.splitContainer1.Panel1.Controls.Add(this.trvQuestions);
      this.splitContainer1.Panel1.Controls.Add(this.label1);
      // 
      // splitContainer1.Panel2
      // 
      this.splitContainer1.Panel2.Controls.Add(this.splitContainer2);
      // 
      // trvQuestions
      // 
      resources.ApplyResources(this.trvQuestions, "trvQuestions");
      this.trvQuestions.Name = "trvQuestions";
      this.trvQuestions.DoubleClick += new System.EventHandler(this.trvQuestions_DoubleClick);
      // 
      // label1
      // 
      resources.ApplyResources(this.label1, "label1");
      this.label1.Name = "label1";
      // 
      // splitContainer2
      // 
      resources.ApplyResources(this.splitContainer2, "splitContainer2");
      this.splitContainer2.Name = "splitContainer2";
      // 
      // splitContainer2.Panel1
      // 
      this.splitContainer2.Panel1.Controls.Add(this.splitContainer3);
      // 
      // splitContainer2.Panel2
      // 
      this.splitContainer2.Panel2.Controls.Add(this.iGrid1);
      this.splitContainer2.Panel2.Controls.Add(this.label2);
      // 
      // splitContainer3
      // 
      resources.ApplyResources(this.splitContainer3, "splitContainer3");
      this.splitContainer3.Name = "splitContainer3";
      // 
      // splitContainer3.Panel2
      // 
      this.splitContainer3.Panel2.Controls.Add(this.btnLeft);
      this.splitContainer3.Panel2.Controls.Add(this.btnRight);
      // 
      // btnLeft
      // 
      resources.ApplyResources(this.btnLeft, "btnLeft");
      this.btnLeft.Name = "btnLeft";
      this.btnLeft.UseVisualStyleBackColor = true;
      this.btnLeft.Click += new System.EventHandler(this.btnLeft_Click);
      // 
      // btnRight
      // 
      resources.ApplyResources(this.btnRight, "btnRight");
      this.btnRight.Name = "btnRight";
      this.btnRight.UseVisualStyleBackColor = true;
      this.btnRight.Click += new System.EventHandler(this.btnRight_Click);
      // 
      // iGrid1
      // 
      resources.ApplyResources(this.iGrid1, "iGrid1");
      this.iGrid1.DefaultCol.CellStyle = this.iGrid1DefaultCellStyle;
      this.iGrid1.DefaultCol.ColHdrStyle = this.iGrid1DefaultColHdrStyle;
      this.iGrid1.Name = "iGrid1";
      this.iGrid1.RowSelectionInCellMode = TenTec.Windows.iGridLib.iGRowSelectionInCellModeTypes.SingleRow;
      this.iGrid1.AfterCommitEdit += new TenTec.Windows.iGridLib.iGAfterCommitEditEventHandler(this.iGrid1_AfterCommitEdit);
      this.iGrid1.RowHdrClick += new TenTec.Windows.iGridLib.iGRowHdrClickEventHandler(this.iGrid1_RowHdrClick);
      this.iGrid1.CurCellChanged += new System.EventHandler(this.iGrid1_CurCellChanged);
      // 
      // label2
      // 
      resources.ApplyResources(this.label2, "label2");
      this.label2.Name = "label2";
      // 
      // dataGridViewTextBoxColumn1
      // 
      resources.ApplyResources(this.dataGridViewTextBoxColumn1, "dataGridViewTextBoxColumn1");
      this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
      // 
      // dataGridViewTextBoxColumn2
      // 
      resources.ApplyResources(this.dataGridViewTextBoxColumn2, "dataGridViewTextBoxColumn2");
      this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
      // 
      // pnlGroups
      // 
      this.pnlGroups.Controls.Add(this.label3);
      this.pnlGroups.Controls.Add(this.cboFilterLevel);
      resources.ApplyResources(this.pnlGroups, "pnlGroups");
      this.pnlGroups.Name = "pnlGroups";
      // 
      // label3
      // 
      resources.ApplyResources(this.label3, "label3");
      this.label3.Name = "label3";
      // 
      // cboFilterLevel
      // 
      this.cboFilterLevel.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.cboFilterLevel.FormattingEnabled = true;
      resources.ApplyResources(this.cboFilterLevel, "cboFilterLevel");
      this.cboFilterLevel.Name = "cboFilterLevel";
      this.cboFilterLevel.SelectedIndexChanged += new System.EventHandler(this.cboFilterLevel_SelectedIndexChanged);
      // 
      // FormEntryDoorQuestionAssignment
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.splitContainer1);
      this.Controls.Add(this.panel1);
      this.Controls.Add(this.pnlGroups);
      this.MinimizeBox = false;
      this.Name = "FormEntryDoorQuestionAssignment";
      this.ShowInTaskbar = false;
      this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormEntryDoorQuestionAssignment_FormClosing);
      this.Load += new System.EventHandler(this.FormEntryDoorQuestionAssignment_Load);
      this.panel1.ResumeLayout(false);
      this.splitContainer1.Panel1.ResumeLayout(false);
      this.splitContainer1.Panel1.PerformLayout();
      this.splitContainer1.Panel2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
      this.splitContainer1.ResumeLayout(false);
      this.splitContainer2.Panel1.ResumeLayout(false);
      this.splitContainer2.Panel2.ResumeLayout(false);
      this.splitContainer2.Panel2.PerformLayout();
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer2)).EndInit();
      this.splitContainer2.ResumeLayout(false);
      this.splitContainer3.Panel2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer3)).EndInit();
      this.splitContainer3.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.iGrid1)).EndInit();
      this.pnlGroups.ResumeLayout(false);
      this.pnlGroups.PerformLayout();
      this.ResumeLayout(false);

    }

    #endregion

    private System.Windows.Forms.Panel panel1;
    private System.Windows.Forms.Button btnSave;
    private System.Windows.Forms.Button btnClose;
    private System.Windows.Forms.SplitContainer splitContainer1;
    private System.Windows.Forms.SplitContainer splitContainer2;
    private System.Windows.Forms.SplitContainer splitContainer3;
    private System.Windows.Forms.Button btnLeft;
    private System.Windows.Forms.Button btnRight;
    private System.Windows.Forms.Label label1;
    private System.Windows.Forms.TreeView trvQuestions;
    private System.Windows.Forms.Label label2;
    private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
    private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
    private TenTec.Windows.iGridLib.iGrid iGrid1;
    private TenTec.Windows.iGridLib.iGCellStyle iGrid1DefaultCellStyle;
    private TenTec.Windows.iGridLib.iGColHdrStyle iGrid1DefaultColHdrStyle;
    private TenTec.Windows.iGridLib.iGCellStyle iGrid1RowTextColCellStyle;
    private System.Windows.Forms.Panel pnlGroups;
    private System.Windows.Forms.Label label3;
    private System.Windows.Forms.ComboBox cboFilterLevel;
  }
}
