namespace WeltaRiaEditor
{
   partial class TransWindowsetMapping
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

      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(TransWindowsetMapping));
         this.dgvMain = new System.Windows.Forms.DataGridView();
         this.btnCancel = new System.Windows.Forms.Button();
         this.btnSave = new System.Windows.Forms.Button();
         this.clmSourceWSID = new System.Windows.Forms.DataGridViewTextBoxColumn();
         this.clmSourceName = new System.Windows.Forms.DataGridViewTextBoxColumn();
         this.clmBrand = new System.Windows.Forms.DataGridViewComboBoxColumn();
         this.clmTargetWindowset = new System.Windows.Forms.DataGridViewComboBoxColumn();
         ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).BeginInit();
         this.SuspendLayout();
         // 
         // dgvMain
         // 
         this.dgvMain.AllowUserToAddRows = false;
         this.dgvMain.AllowUserToDeleteRows = false;
         this.dgvMain.AllowUserToResizeRows = false;
         resources.ApplyResources(this.dgvMain, "dgvMain");
         this.dgvMain.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
         this.dgvMain.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.clmSourceWSID,
            this.clmSourceName,
            this.clmBrand,
            this.clmTargetWindowset});
         this.dgvMain.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
         this.dgvMain.Name = "dgvMain";
         this.dgvMain.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
         this.dgvMain.RowHeadersVisible = false;
         this.dgvMain.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect;
         this.dgvMain.CellValueChanged += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgvMain_CellValueChanged);
         // 
         // btnCancel
         // 
         resources.ApplyResources(this.btnCancel, "btnCancel");
         this.btnCancel.Name = "btnCancel";
         this.btnCancel.UseVisualStyleBackColor = true;
         this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
         // 
         // btnSave
         // 
         resources.ApplyResources(this.btnSave, "btnSave");
         this.btnSave.Name = "btnSave";
         this.btnSave.UseVisualStyleBackColor = true;
         this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
         // 
         // clmSourceWSID
         // 
         this.clmSourceWSID.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
         this.clmSourceWSID.FillWeight = 60F;
         resources.ApplyResources(this.clmSourceWSID, "clmSourceWSID");
         this.clmSourceWSID.Name = "clmSourceWSID";
         this.clmSourceWSID.ReadOnly = true;
         // 
         // clmSourceName
         // 
         this.clmSourceName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
         resources.ApplyResources(this.clmSourceName, "clmSourceName");
         this.clmSourceName.Name = "clmSourceName";
         this.clmSourceName.ReadOnly = true;
         // 
         // clmBrand
         // 
         this.clmBrand.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
         resources.ApplyResources(this.clmBrand, "clmBrand");
         this.clmBrand.Name = "clmBrand";
         // 
         // clmTargetWindowset
         // 
         this.clmTargetWindowset.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
         resources.ApplyResources(this.clmTargetWindowset, "clmTargetWindowset");
         this.clmTargetWindowset.Name = "clmTargetWindowset";
         // 
         // TransWindowsetMapping
         // 
         resources.ApplyResources(this, "$this");
         this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
         this.Controls.Add(this.btnSave);
         this.Controls.Add(this.btnCancel);
         this.Controls.Add(this.dgvMain);
         this.Name = "TransWindowsetMapping";
         this.Load += new System.EventHandler(this.TransWindowsetMapping_Load);
         ((System.ComponentModel.ISupportInitialize)(this.dgvMain)).EndInit();
         this.ResumeLayout(false);
      }

      private System.Windows.Forms.DataGridView dgvMain;
      private System.Windows.Forms.Button btnCancel;
      private System.Windows.Forms.Button btnSave;
      private System.Windows.Forms.DataGridViewTextBoxColumn clmSourceWSID;
      private System.Windows.Forms.DataGridViewTextBoxColumn clmSourceName;
      private System.Windows.Forms.DataGridViewComboBoxColumn clmBrand;
      private System.Windows.Forms.DataGridViewComboBoxColumn clmTargetWindowset;
   }
}
