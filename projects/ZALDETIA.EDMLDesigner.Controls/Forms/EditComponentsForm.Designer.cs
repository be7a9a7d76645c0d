namespace ZALDETIA.EDMLDesigner.Controls.Forms
{
   partial class EditComponentsForm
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

      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(EditComponentsForm));
         this.panel1 = new System.Windows.Forms.Panel();
         this.btnOK = new System.Windows.Forms.Button();
         this.btnCancel = new System.Windows.Forms.Button();
         this.panel2 = new System.Windows.Forms.Panel();
         this.cbxLineLength = new System.Windows.Forms.ComboBox();
         this.label1 = new System.Windows.Forms.Label();
         this.btnSaveComponentDetails = new System.Windows.Forms.ToolStripButton();
         this.toolStrip2 = new System.Windows.Forms.ToolStrip();
         this.btnCancelComponentDetails = new System.Windows.Forms.ToolStripButton();
         this.gbDetails = new System.Windows.Forms.GroupBox();
         this.panel3 = new System.Windows.Forms.Panel();
         this.lblComponentType = new System.Windows.Forms.Label();
         this.label3 = new System.Windows.Forms.Label();
         this.gbAnchorOptions = new System.Windows.Forms.GroupBox();
         this.radEndPoint = new System.Windows.Forms.RadioButton();
         this.radStartPoint = new System.Windows.Forms.RadioButton();
         this.radNone = new System.Windows.Forms.RadioButton();
         this.pnlRadiusDetails = new System.Windows.Forms.Panel();
         this.panel4 = new System.Windows.Forms.Panel();
         this.cbxRadiusRadius = new System.Windows.Forms.ComboBox();
         this.label2 = new System.Windows.Forms.Label();
         this.pnlLineDetails = new System.Windows.Forms.Panel();
         this.btnRemove = new System.Windows.Forms.ToolStripButton();
         this.btnEdit = new System.Windows.Forms.ToolStripButton();
         this.splitContainer1 = new System.Windows.Forms.SplitContainer();
         this.gbComponents = new System.Windows.Forms.GroupBox();
         this.dgvComponents = new System.Windows.Forms.DataGridView();
         this.colmID = new System.Windows.Forms.DataGridViewTextBoxColumn();
         this.toolStrip1 = new System.Windows.Forms.ToolStrip();
         this.panel1.SuspendLayout();
         this.panel2.SuspendLayout();
         this.toolStrip2.SuspendLayout();
         this.gbDetails.SuspendLayout();
         this.panel3.SuspendLayout();
         this.gbAnchorOptions.SuspendLayout();
         this.pnlRadiusDetails.SuspendLayout();
         this.panel4.SuspendLayout();
         this.pnlLineDetails.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
         this.splitContainer1.Panel1.SuspendLayout();
         this.splitContainer1.Panel2.SuspendLayout();
         this.splitContainer1.SuspendLayout();
         this.gbComponents.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.dgvComponents)).BeginInit();
         this.toolStrip1.SuspendLayout();
         this.SuspendLayout();
         // 
         // panel1
         // 
         this.panel1.Controls.Add(this.btnOK);
         this.panel1.Controls.Add(this.btnCancel);
         resources.ApplyResources(this.panel1, "panel1");
         this.panel1.Name = "panel1";
         // 
         // btnOK
         // 
         resources.ApplyResources(this.btnOK, "btnOK");
         this.btnOK.Name = "btnOK";
         this.btnOK.UseVisualStyleBackColor = true;
         this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
         // 
         // btnCancel
         // 
         this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
         resources.ApplyResources(this.btnCancel, "btnCancel");
         this.btnCancel.Name = "btnCancel";
         this.btnCancel.UseVisualStyleBackColor = true;
         this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
         // 
         // panel2
         // 
         resources.ApplyResources(this.panel2, "panel2");
         this.panel2.Controls.Add(this.cbxLineLength);
         this.panel2.Controls.Add(this.label1);
         this.panel2.Name = "panel2";
         // 
         // cbxLineLength
         // 
         resources.ApplyResources(this.cbxLineLength, "cbxLineLength");
         this.cbxLineLength.FormattingEnabled = true;
         this.cbxLineLength.Name = "cbxLineLength";
         // 
         // label1
         // 
         resources.ApplyResources(this.label1, "label1");
         this.label1.Name = "label1";
         // 
         // btnSaveComponentDetails
         // 
         this.btnSaveComponentDetails.Image = global::EDMLDesigner.Controls.Properties.Resources.XPSave;
         resources.ApplyResources(this.btnSaveComponentDetails, "btnSaveComponentDetails");
         this.btnSaveComponentDetails.Name = "btnSaveComponentDetails";
         this.btnSaveComponentDetails.Click += new System.EventHandler(this.btnSaveComponentDetails_Click);
         // 
         // toolStrip2
         // 
         this.toolStrip2.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
         this.toolStrip2.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnSaveComponentDetails,
            this.btnCancelComponentDetails});
         resources.ApplyResources(this.toolStrip2, "toolStrip2");
         this.toolStrip2.Name = "toolStrip2";
         // 
         // btnCancelComponentDetails
         // 
         this.btnCancelComponentDetails.Image = global::EDMLDesigner.Controls.Properties.Resources.XPCancel;
         resources.ApplyResources(this.btnCancelComponentDetails, "btnCancelComponentDetails");
         this.btnCancelComponentDetails.Name = "btnCancelComponentDetails";
         this.btnCancelComponentDetails.Click += new System.EventHandler(this.btnCancelComponentDetails_Click);
         // 
         // gbDetails
         // 
         this.gbDetails.Controls.Add(this.panel3);
         this.gbDetails.Controls.Add(this.gbAnchorOptions);
         this.gbDetails.Controls.Add(this.pnlRadiusDetails);
         this.gbDetails.Controls.Add(this.pnlLineDetails);
         this.gbDetails.Controls.Add(this.toolStrip2);
         resources.ApplyResources(this.gbDetails, "gbDetails");
         this.gbDetails.Name = "gbDetails";
         this.gbDetails.TabStop = false;
         // 
         // panel3
         // 
         this.panel3.Controls.Add(this.lblComponentType);
         this.panel3.Controls.Add(this.label3);
         resources.ApplyResources(this.panel3, "panel3");
         this.panel3.Name = "panel3";
         // 
         // lblComponentType
         // 
         resources.ApplyResources(this.lblComponentType, "lblComponentType");
         this.lblComponentType.Name = "lblComponentType";
         // 
         // label3
         // 
         resources.ApplyResources(this.label3, "label3");
         this.label3.Name = "label3";
         // 
         // gbAnchorOptions
         // 
         this.gbAnchorOptions.Controls.Add(this.radEndPoint);
         this.gbAnchorOptions.Controls.Add(this.radStartPoint);
         this.gbAnchorOptions.Controls.Add(this.radNone);
         resources.ApplyResources(this.gbAnchorOptions, "gbAnchorOptions");
         this.gbAnchorOptions.Name = "gbAnchorOptions";
         this.gbAnchorOptions.TabStop = false;
         // 
         // radEndPoint
         // 
         resources.ApplyResources(this.radEndPoint, "radEndPoint");
         this.radEndPoint.Name = "radEndPoint";
         this.radEndPoint.TabStop = true;
         this.radEndPoint.UseVisualStyleBackColor = true;
         // 
         // radStartPoint
         // 
         resources.ApplyResources(this.radStartPoint, "radStartPoint");
         this.radStartPoint.Name = "radStartPoint";
         this.radStartPoint.TabStop = true;
         this.radStartPoint.UseVisualStyleBackColor = true;
         // 
         // radNone
         // 
         resources.ApplyResources(this.radNone, "radNone");
         this.radNone.Name = "radNone";
         this.radNone.TabStop = true;
         this.radNone.UseVisualStyleBackColor = true;
         // 
         // pnlRadiusDetails
         // 
         resources.ApplyResources(this.pnlRadiusDetails, "pnlRadiusDetails");
         this.pnlRadiusDetails.Controls.Add(this.panel4);
         this.pnlRadiusDetails.Name = "pnlRadiusDetails";
         // 
         // panel4
         // 
         resources.ApplyResources(this.panel4, "panel4");
         this.panel4.Controls.Add(this.cbxRadiusRadius);
         this.panel4.Controls.Add(this.label2);
         this.panel4.Name = "panel4";
         // 
         // cbxRadiusRadius
         // 
         resources.ApplyResources(this.cbxRadiusRadius, "cbxRadiusRadius");
         this.cbxRadiusRadius.FormattingEnabled = true;
         this.cbxRadiusRadius.Name = "cbxRadiusRadius";
         // 
         // label2
         // 
         resources.ApplyResources(this.label2, "label2");
         this.label2.Name = "label2";
         // 
         // pnlLineDetails
         // 
         resources.ApplyResources(this.pnlLineDetails, "pnlLineDetails");
         this.pnlLineDetails.Controls.Add(this.panel2);
         this.pnlLineDetails.Name = "pnlLineDetails";
         // 
         // btnRemove
         // 
         this.btnRemove.Image = global::EDMLDesigner.Controls.Properties.Resources.XPDelete;
         resources.ApplyResources(this.btnRemove, "btnRemove");
         this.btnRemove.Name = "btnRemove";
         this.btnRemove.Click += new System.EventHandler(this.btnRemove_Click);
         // 
         // btnEdit
         // 
         this.btnEdit.Image = global::EDMLDesigner.Controls.Properties.Resources.XPEdit;
         resources.ApplyResources(this.btnEdit, "btnEdit");
         this.btnEdit.Name = "btnEdit";
         this.btnEdit.Click += new System.EventHandler(this.btnEdit_Click);
         // 
         // splitContainer1
         // 
         resources.ApplyResources(this.splitContainer1, "splitContainer1");
         this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
         this.splitContainer1.Name = "splitContainer1";
         // 
         // splitContainer1.Panel1
         // 
         this.splitContainer1.Panel1.Controls.Add(this.gbComponents);
         // 
         // splitContainer1.Panel2
         // 
         this.splitContainer1.Panel2.Controls.Add(this.gbDetails);
         // 
         // gbComponents
         // 
         this.gbComponents.Controls.Add(this.dgvComponents);
         this.gbComponents.Controls.Add(this.toolStrip1);
         resources.ApplyResources(this.gbComponents, "gbComponents");
         this.gbComponents.Name = "gbComponents";
         this.gbComponents.TabStop = false;
         // 
         // dgvComponents
         // 
         this.dgvComponents.AllowUserToAddRows = false;
         this.dgvComponents.AllowUserToDeleteRows = false;
         this.dgvComponents.AllowUserToResizeRows = false;
         this.dgvComponents.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill;
         this.dgvComponents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
         this.dgvComponents.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.colmID});
         resources.ApplyResources(this.dgvComponents, "dgvComponents");
         this.dgvComponents.MultiSelect = false;
         this.dgvComponents.Name = "dgvComponents";
         this.dgvComponents.ReadOnly = true;
         this.dgvComponents.RowHeadersVisible = false;
         this.dgvComponents.CurrentCellChanged += new System.EventHandler(this.dgvComponents_CurrentCellChanged);
         // 
         // colmID
         // 
         this.colmID.DataPropertyName = "ID";
         resources.ApplyResources(this.colmID, "colmID");
         this.colmID.Name = "colmID";
         this.colmID.ReadOnly = true;
         // 
         // toolStrip1
         // 
         this.toolStrip1.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden;
         this.toolStrip1.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.btnEdit,
            this.btnRemove});
         resources.ApplyResources(this.toolStrip1, "toolStrip1");
         this.toolStrip1.Name = "toolStrip1";
         // 
         // EditComponentsForm
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.splitContainer1);
         this.Controls.Add(this.panel1);
         this.Name = "EditComponentsForm";
         this.panel1.ResumeLayout(false);
         this.panel2.ResumeLayout(false);
         this.toolStrip2.ResumeLayout(false);
         this.toolStrip2.PerformLayout();
         this.gbDetails.ResumeLayout(false);
         this.gbDetails.PerformLayout();
         this.panel3.ResumeLayout(false);
         this.gbAnchorOptions.ResumeLayout(false);
         this.gbAnchorOptions.PerformLayout();
         this.pnlRadiusDetails.ResumeLayout(false);
         this.pnlRadiusDetails.PerformLayout();
         this.panel4.ResumeLayout(false);
         this.pnlLineDetails.ResumeLayout(false);
         this.pnlLineDetails.PerformLayout();
         this.splitContainer1.Panel1.ResumeLayout(false);
         this.splitContainer1.Panel2.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
         this.splitContainer1.ResumeLayout(false);
         this.gbComponents.ResumeLayout(false);
         this.gbComponents.PerformLayout();
         ((System.ComponentModel.ISupportInitialize)(this.dgvComponents)).EndInit();
         this.toolStrip1.ResumeLayout(false);
         this.toolStrip1.PerformLayout();
         this.ResumeLayout(false);
      }

      #endregion

      private System.Windows.Forms.Panel panel1;
      private System.Windows.Forms.Button btnOK;
      private System.Windows.Forms.Button btnCancel;
      private System.Windows.Forms.Panel panel2;
      private System.Windows.Forms.Label label1;
      private System.Windows.Forms.ToolStripButton btnSaveComponentDetails;
      private System.Windows.Forms.ToolStrip toolStrip2;
      private System.Windows.Forms.ToolStripButton btnCancelComponentDetails;
      private System.Windows.Forms.GroupBox gbDetails;
      private System.Windows.Forms.ToolStripButton btnRemove;
      private System.Windows.Forms.ToolStripButton btnEdit;
      private System.Windows.Forms.SplitContainer splitContainer1;
      private System.Windows.Forms.GroupBox gbComponents;
      private System.Windows.Forms.DataGridView dgvComponents;
      private System.Windows.Forms.DataGridViewTextBoxColumn colmID;
      private System.Windows.Forms.ToolStrip toolStrip1;
      private System.Windows.Forms.ComboBox cbxLineLength;
      private System.Windows.Forms.Panel pnlLineDetails;
      private System.Windows.Forms.Panel pnlRadiusDetails;
      private System.Windows.Forms.Panel panel4;
      private System.Windows.Forms.ComboBox cbxRadiusRadius;
      private System.Windows.Forms.Label label2;
      private System.Windows.Forms.GroupBox gbAnchorOptions;
      private System.Windows.Forms.RadioButton radEndPoint;
      private System.Windows.Forms.RadioButton radStartPoint;
      private System.Windows.Forms.RadioButton radNone;
      private System.Windows.Forms.Panel panel3;
      private System.Windows.Forms.Label lblComponentType;
      private System.Windows.Forms.Label label3;
   }
}
