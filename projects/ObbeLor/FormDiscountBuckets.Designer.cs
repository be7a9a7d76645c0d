namespace ObbeLor
{
    partial class FormDiscountBuckets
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDiscountBuckets));
            this.label1 = new System.Windows.Forms.Label();
            this.pnlDGV = new System.Windows.Forms.Panel();
            this.dgvBucketList = new System.Windows.Forms.DataGridView();
            this.dgvName = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvLowValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvHighValue = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvStartDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvEndDate = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dgvAmount = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.pnlButtons = new System.Windows.Forms.Panel();
            this.pnlClose = new System.Windows.Forms.Panel();
            this.butClose = new System.Windows.Forms.Button();
            this.pnlAECD = new System.Windows.Forms.Panel();
            this.butDelete = new System.Windows.Forms.Button();
            this.butCopy = new System.Windows.Forms.Button();
            this.butEdit = new System.Windows.Forms.Button();
            this.butAdd = new System.Windows.Forms.Button();
            this.pnlTop = new System.Windows.Forms.Panel();
            this.pnlDGV.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvBucketList)).BeginInit();
            this.pnlButtons.SuspendLayout();
            this.pnlClose.SuspendLayout();
            this.pnlAECD.SuspendLayout();
            this.pnlTop.SuspendLayout();
            this.SuspendLayout();
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // pnlDGV
            // 
            this.pnlDGV.Controls.Add(this.dgvBucketList);
            resources.ApplyResources(this.pnlDGV, "pnlDGV");
            this.pnlDGV.Name = "pnlDGV";
            // 
            // dgvBucketList
            // 
            this.dgvBucketList.BackgroundColor = System.Drawing.SystemColors.ControlLightLight;
            this.dgvBucketList.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.dgvBucketList.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            this.dgvBucketList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvBucketList.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.dgvName,
            this.dgvLowValue,
            this.dgvHighValue,
            this.dgvStartDate,
            this.dgvEndDate,
            this.dgvAmount});
            resources.ApplyResources(this.dgvBucketList, "dgvBucketList");
            this.dgvBucketList.MultiSelect = false;
            this.dgvBucketList.Name = "dgvBucketList";
            this.dgvBucketList.ReadOnly = true;
            this.dgvBucketList.RowHeadersVisible = false;
            this.dgvBucketList.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            // 
            // dgvName
            // 
            resources.ApplyResources(this.dgvName, "dgvName");
            this.dgvName.Name = "dgvName";
            this.dgvName.ReadOnly = true;
            // 
            // dgvLowValue
            // 
            resources.ApplyResources(this.dgvLowValue, "dgvLowValue");
            this.dgvLowValue.Name = "dgvLowValue";
            this.dgvLowValue.ReadOnly = true;
            // 
            // dgvHighValue
            // 
            resources.ApplyResources(this.dgvHighValue, "dgvHighValue");
            this.dgvHighValue.Name = "dgvHighValue";
            this.dgvHighValue.ReadOnly = true;
            // 
            // dgvStartDate
            // 
            resources.ApplyResources(this.dgvStartDate, "dgvStartDate");
            this.dgvStartDate.Name = "dgvStartDate";
            this.dgvStartDate.ReadOnly = true;
            // 
            // dgvEndDate
            // 
            resources.ApplyResources(this.dgvEndDate, "dgvEndDate");
            this.dgvEndDate.Name = "dgvEndDate";
            this.dgvEndDate.ReadOnly = true;
            // 
            // dgvAmount
            // 
            resources.ApplyResources(this.dgvAmount, "dgvAmount");
            this.dgvAmount.Name = "dgvAmount";
            this.dgvAmount.ReadOnly = true;
            // 
            // pnlButtons
            // 
            this.pnlButtons.Controls.Add(this.pnlClose);
            this.pnlButtons.Controls.Add(this.pnlAECD);
            resources.ApplyResources(this.pnlButtons, "pnlButtons");
            this.pnlButtons.Name = "pnlButtons";
            // 
            // pnlClose
            // 
            this.pnlClose.Controls.Add(this.butClose);
            resources.ApplyResources(this.pnlClose, "pnlClose");
            this.pnlClose.Name = "pnlClose";
            // 
            // butClose
            // 
            resources.ApplyResources(this.butClose, "butClose");
            this.butClose.Name = "butClose";
            this.butClose.UseVisualStyleBackColor = true;
            this.butClose.Click += new System.EventHandler(this.butClose_Click);
            // 
            // pnlAECD
            // 
            this.pnlAECD.Controls.Add(this.butDelete);
            this.pnlAECD.Controls.Add(this.butCopy);
            this.pnlAECD.Controls.Add(this.butEdit);
            this.pnlAECD.Controls.Add(this.butAdd);
            resources.ApplyResources(this.pnlAECD, "pnlAECD");
            this.pnlAECD.Name = "pnlAECD";
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.UseVisualStyleBackColor = true;
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // butCopy
            // 
            resources.ApplyResources(this.butCopy, "butCopy");
            this.butCopy.Name = "butCopy";
            this.butCopy.UseVisualStyleBackColor = true;
            this.butCopy.Click += new System.EventHandler(this.butCopy_Click);
            // 
            // butEdit
            // 
            resources.ApplyResources(this.butEdit, "butEdit");
            this.butEdit.Name = "butEdit";
            this.butEdit.UseVisualStyleBackColor = true;
            this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.UseVisualStyleBackColor = true;
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // pnlTop
            // 
            this.pnlTop.Controls.Add(this.label1);
            resources.ApplyResources(this.pnlTop, "pnlTop");
            this.pnlTop.Name = "pnlTop";
            // 
            // FormDiscountBuckets
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.pnlDGV);
            this.Controls.Add(this.pnlTop);
            this.Controls.Add(this.pnlButtons);
            this.Name = "FormDiscountBuckets";
            this.pnlDGV.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvBucketList)).EndInit();
            this.pnlButtons.ResumeLayout(false);
            this.pnlClose.ResumeLayout(false);
            this.pnlAECD.ResumeLayout(false);
            this.pnlTop.ResumeLayout(false);
            this.pnlTop.PerformLayout();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Panel pnlDGV;
        private System.Windows.Forms.Panel pnlButtons;
        private System.Windows.Forms.Panel pnlTop;
        private System.Windows.Forms.Panel pnlClose;
        private System.Windows.Forms.Panel pnlAECD;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.Button butCopy;
        private System.Windows.Forms.Button butEdit;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butClose;
        private System.Windows.Forms.DataGridView dgvBucketList;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvName;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvLowValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvHighValue;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvStartDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvEndDate;
        private System.Windows.Forms.DataGridViewTextBoxColumn dgvAmount;
    }
}
